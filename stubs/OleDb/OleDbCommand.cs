// Stands in for System.Data.OleDb.OleDbCommand and OleDbParameterCollection of the Jet OLE DB provider
// off Windows (see OleDbConnection.cs): each execution runs as a SQLite command on the connection's file.
using System.Collections.Generic;
using Mono.Data.Sqlite;

namespace System.Data.OleDb
{
    public class OleDbCommand
    {
        private string commandText;
        private OleDbConnection connection;
        private OleDbParameterCollection parameters = new OleDbParameterCollection();

        public OleDbCommand(string cmdText, OleDbConnection connection)
        {
            commandText = cmdText;
            this.connection = connection;
        }

        public string CommandText
        {
            get { return commandText; }
            set { commandText = value; }
        }

        public OleDbConnection Connection
        {
            get { return connection; }
        }

        public OleDbParameterCollection Parameters
        {
            get { return parameters; }
        }

        public object ExecuteScalar()
        {
            object result = Run(delegate(SqliteCommand cmd) { return cmd.ExecuteScalar(); });
            // Jet has no 64-bit integers: COUNT(*) comes back as an Int32
            if (result is long)
            {
                result = checked((int)(long)result);
            }
            return result;
        }

        public int ExecuteNonQuery()
        {
            return (int)Run(delegate(SqliteCommand cmd) { return cmd.ExecuteNonQuery(); });
        }

        internal object Run(Func<SqliteCommand, object> work)
        {
            using (SqliteCommand cmd = new SqliteCommand(commandText, connection.SqliteConnection))
            {
                // OLE DB binds the ? markers by position, whatever the parameters are named
                foreach (object value in parameters.Values)
                {
                    SqliteParameter param = new SqliteParameter();
                    param.Value = value;
                    cmd.Parameters.Add(param);
                }
                try
                {
                    return work(cmd);
                }
                catch (SqliteException e)
                {
                    throw new OleDbException(e.Message);
                }
            }
        }
    }

    public class OleDbParameterCollection
    {
        internal List<object> Values = new List<object>();

        public void AddWithValue(string parameterName, object value)
        {
            Values.Add(value);
        }

        public void Clear()
        {
            Values.Clear();
        }
    }
}
