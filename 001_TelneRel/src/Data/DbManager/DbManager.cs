/*
 * Declares the database actions a caller can name, from None to Delete, and the contract of a
 * database manager. That contract opens a connection from server, port and credentials, with or
 * without a database name. It can then list databases, network servers, tables and columns, switch
 * the database, run SQL text or stored procedures with optional parameter lists, and release its
 * objects.
 */
using System.Data.Common;
using System.Collections;

namespace TelneRel.Data.DbManager
{
    public enum DbAction
    {
        None,
        Insert,
        Modify,
        Read,
        Delete
    }



    public interface IDBManager
    {
        bool IsConnected { get; }

        /// <summary>
        /// The two OpenConnection overloads differ only in whether a database name is passed; both
        /// return a string.
        /// </summary>
        string OpenConnection(string srv, int port, string db, string user, string pwd);
        string OpenConnection(string srv, int port, string user, string pwd);
        bool CloseConnection();

        string[] GetDatabases();

        string[] GetNetowrkServers();

        string[] GetTables();

        string[] GetTables(string sDatabase);

        string[] GetColumns(string sTableName);

        bool ChangeDatabase(string sDatabaseName);

        string[] GetRowsValue(string tabName, string colName, string colOrder);

        DbDataReader ExecuteReader(string sql);

        bool ExecuteNonQuery(string sql);
        bool ExecuteNonQuery(string sql, ArrayList aParms);
        DbDataReader ExecuteStoredProcedure(string sStoredProcedureName);

        DbDataReader ExecuteStoredProcedure(string sStoredProcedureName, ArrayList inParms);

        void DisposeObjects();
    }
}
