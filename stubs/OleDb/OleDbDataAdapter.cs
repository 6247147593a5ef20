// Stands in for System.Data.OleDb.OleDbDataAdapter of the Jet OLE DB provider off Windows
// (see OleDbConnection.cs): fills through Mono.Data.Sqlite's SqliteDataAdapter.
using Mono.Data.Sqlite;

namespace System.Data.OleDb
{
    public class OleDbDataAdapter
    {
        private OleDbCommand selectCommand;

        public OleDbDataAdapter(OleDbCommand selectCommand)
        {
            this.selectCommand = selectCommand;
        }

        public OleDbCommand SelectCommand
        {
            get { return selectCommand; }
            set { selectCommand = value; }
        }

        public int Fill(DataSet dataSet)
        {
            return Fill(dataSet, 0, 0, "Table");
        }

        public int Fill(DataSet dataSet, string srcTable)
        {
            return Fill(dataSet, 0, 0, srcTable);
        }

        /// <summary>
        /// The real OleDbDataAdapter opens a closed connection for the fill and closes it again;
        /// this stub never opens it.
        /// </summary>
        public int Fill(DataSet dataSet, int startRecord, int maxRecords, string srcTable)
        {
            return (int)selectCommand.Run(delegate(SqliteCommand cmd)
            {
                return new SqliteDataAdapter(cmd).Fill(dataSet, startRecord, maxRecords, srcTable);
            });
        }
    }
}
