// Stands in for System.Data.OleDb.OleDbException of the Jet OLE DB provider off Windows
// (see OleDbConnection.cs): a SQLite error, a file that is no database among them, comes out as
// Jet reports its errors, with ErrorCode E_FAIL (-2147467259).
using System.Data.Common;

namespace System.Data.OleDb
{
    public sealed class OleDbException : DbException
    {
        internal OleDbException(string message)
            : base(message, -2147467259)
        {
        }
    }
}
