// Stands in for the Jet (Access) OLE DB provider's System.Data.OleDb.OleDbConnection off Windows, where
// Jet does not exist and Mono's OleDb throws NotImplementedException (FileSend.csproj compiles stubs/OleDb
// in only when the OS is not Windows). The database is a SQLite file opened through Mono.Data.Sqlite.
using Mono.Data.Sqlite;
using System.Data.Common;

namespace System.Data.OleDb
{
    public class OleDbConnection
    {
        private string dataSource;
        internal SqliteConnection SqliteConnection;

        public OleDbConnection(string connectionString)
        {
            DbConnectionStringBuilder builder = new DbConnectionStringBuilder();
            builder.ConnectionString = connectionString;
            dataSource = (string)builder["Data Source"];
        }

        public ConnectionState State
        {
            get { return SqliteConnection == null ? ConnectionState.Closed : SqliteConnection.State; }
        }

        public void Open()
        {
            SqliteConnectionStringBuilder builder = new SqliteConnectionStringBuilder();
            builder.DataSource = dataSource;
            builder.FailIfMissing = true;
            SqliteConnection cnn = new SqliteConnection(builder.ToString());
            long tables;
            try
            {
                cnn.Open();
                using (SqliteCommand cmd = new SqliteCommand("SELECT COUNT(*) FROM sqlite_master", cnn))
                {
                    tables = (long)cmd.ExecuteScalar();
                }
            }
            catch (SqliteException e)
            {
                cnn.Dispose();
                throw new OleDbException(e.Message);
            }
            // Jet refuses a file that holds no database, an empty file as well
            if (tables == 0)
            {
                cnn.Dispose();
                throw new OleDbException(string.Format("Unrecognized database format '{0}'.", dataSource));
            }
            SqliteConnection = cnn;
        }

        public void Close()
        {
            if (SqliteConnection != null)
            {
                SqliteConnection.Dispose();
                SqliteConnection = null;
            }
        }

        public OleDbCommand CreateCommand()
        {
            return new OleDbCommand(string.Empty, this);
        }
    }
}
