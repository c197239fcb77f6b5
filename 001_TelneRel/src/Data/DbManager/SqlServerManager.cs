/*
 * Wraps one SqlConnection to SQL Server. The connection is opened from a server name, port,
 * optional database and SQL login, and is then used to list servers, databases, tables and
 * columns, to run commands and readers, to build INSERT, UPDATE and DELETE text from a
 * column-to-value dictionary, and to create or copy tables. The connection, plus a shared
 * _SqlCommand and _SqlReader pair, are kept in fields and reused across calls; DisposeObjects
 * closes the shared reader so the next command can run. Most methods expect OpenConnection to have
 * succeeded first. Many methods catch errors, raise OnError and return false, null or a message,
 * but some let exceptions reach the caller.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.Sql;
using System.Data.SqlClient;
using System.Linq;
using System.Text;
using TelneRel.Extensions;

namespace TelneRel.Data.DbManager
{
    /// <summary>
    /// Dispose closes the shared reader and the connection; a second OpenConnection replaces
    /// _SqlConnection, so one instance works with one connection at a time.
    /// </summary>
    public class SqlServerManager : IDBManager, IDisposable
    {
        /// <summary>
        /// Set by the private OpenConnection, and set back to null when opening fails or when
        /// CloseConnection runs, which is what IsConnected tests.
        /// </summary>
        private SqlConnection _SqlConnection;
        /// <summary>
        /// Shared by GetDatabases, GetRowsValue, GetTables, GetColumns and HasPermsByName; each of
        /// them ends with DisposeObjects, so only one shared reader is open at a time.
        /// </summary>
        private SqlCommand _SqlCommand;
        private SqlDataReader _SqlReader;
        /// <summary>
        /// Server, port, database and credentials are kept so that GetTables(string) can reopen the
        /// connection on another database with the same login.
        /// </summary>
        private string _SqlServerName;
        private int _SqlServerPort;
        private string _SqlDBName;
        private string _SqlUsername;
        private string _SqlPassword;
        public delegate void OnErrorEventHandler(Exception ex);

        /// <summary>
        /// Raised with the caught exception by the methods that report errors; when no handler is
        /// attached, the error is only reflected in the return value.
        /// </summary>
        public event OnErrorEventHandler OnError;

        /// <summary>
        /// Asks SqlDataSourceEnumerator for the SQL Server instances visible on the network and
        /// keeps column 0 (the server name) of each row. The instance name is dropped, so a host
        /// with several instances appears more than once.
        /// </summary>
        public string[] GetNetowrkServers()
        {
            ArrayList alServers = new ArrayList();
            SqlDataSourceEnumerator instance = SqlDataSourceEnumerator.Instance;
            DataTable dt = instance.GetDataSources();

            foreach (DataRow dr in dt.Rows)
            {
                alServers.Add(dr[0].ToString());
            }

            // ArrayList.ToArray(typeof(string)) builds a real string[], so the "as" cast yields an
            // empty array, not null, when no server answers.
            return alServers.ToArray(typeof(string)) as string[];
        }

        /// <summary>
        /// Like GetNetowrkServers, but joins server and instance as "server\instance"; for example
        /// "HOST" with "SQLEXPRESS" gives "HOST\SQLEXPRESS". Rows with fewer than two columns or an
        /// empty server name are skipped, and a default instance is listed by server name alone.
        /// </summary>
        public string[] GetNetowrkServersInstance()
        {
            ArrayList alServers = new ArrayList();
            SqlDataSourceEnumerator instance = SqlDataSourceEnumerator.Instance;
            DataTable dt = instance.GetDataSources();

            foreach (DataRow dr in dt.Rows)
            {
                if (dr == null)
                    continue;
                if (dr.ItemArray == null)
                    continue;

                if (dr.ItemArray.Length < 2)
                    continue;

                string sVal = dr[0].ToString();
                if (string.IsNullOrEmpty(sVal))
                    continue;

                string sInst = dr[1].ToString();
                if (!string.IsNullOrEmpty(sInst))
                    alServers.Add(sVal + "\\" + sInst);
                else
                    alServers.Add(sVal);
            }

            return alServers.ToArray(typeof(string)) as string[];
        }

        /// <summary>
        /// Runs the sp_databases system procedure and collects column 0, the database name, of each
        /// row. Returns null when the connection is not open. Errors while reading go to OnError,
        /// and any names read before the error are still returned.
        /// </summary>
        public string[] GetDatabases()
        {
            if (_SqlConnection.State != ConnectionState.Open)
                return null;

            ArrayList alDBs = new ArrayList();

            _SqlCommand = new SqlCommand();
            _SqlCommand.Connection = _SqlConnection;
            _SqlCommand.CommandType = CommandType.StoredProcedure;
            _SqlCommand.CommandText = "sp_databases";

            // ExecuteReader runs outside the try block, so a failure here reaches the caller
            // instead of OnError.
            _SqlReader = _SqlCommand.ExecuteReader();
            if (_SqlReader == null)
                return alDBs.ToArray(typeof(string)) as string[];

            try
            {
                while (_SqlReader.Read())
                {
                    alDBs.Add(_SqlReader.GetString(0));
                }
            }
            catch (Exception ex)
            {
                if (OnError != null)
                {
                    OnError(ex);
                }
            }
            finally
            {
                // The reader must be closed before the connection can run another command, which
                // is why this runs in finally.
                DisposeObjects();
            }

            return alDBs.ToArray(typeof(string)) as string[];
        }

        /// <summary>
        /// Returns true also when there is no connection. The shared reader is closed first, then
        /// the connection is closed, disposed and nulled, so IsConnected reports false afterwards.
        /// </summary>
        public bool CloseConnection()
        {
            if (_SqlConnection == null)
                return true;

            try
            {
                DisposeObjects();
                _SqlConnection.Close();
                _SqlConnection.Dispose();
                _SqlConnection = null;
                return true;
            }
            catch (Exception ex)
            {
                if (OnError != null)
                {
                    OnError(ex);
                }
                return false;
            }
        }

        /// <summary>
        /// Only the shared command and reader fields are touched; readers handed out by
        /// ExecuteReader or ExecuteStoredProcedure are not tracked here and stay the caller's to
        /// close.
        /// </summary>
        public void DisposeObjects()
        {
            if (_SqlCommand != null)
            {
                _SqlCommand = null;
            }

            if (_SqlReader != null)
            {
                if (!_SqlReader.IsClosed)
                    _SqlReader.Close();
                _SqlReader = null;
            }
        }

        /// <summary>
        /// Runs SELECT * on tabName ordered by colOrder and returns the colName value of each row
        /// as text, in row order, so three rows give three strings. Returns null, never an empty
        /// array, when colName is empty, the connection is not open, an error occurs or no row is
        /// found. A DBNull value becomes an empty string through ToString.
        /// </summary>
        public string[] GetRowsValue(string tabName, string colName, string colOrder)
        {
            ArrayList alVals = new ArrayList();

            string[] retVal = null;

            if (string.IsNullOrEmpty(colName))
                return retVal;

            if (_SqlConnection.State != ConnectionState.Open)
                return retVal;
            try
            {
                // tabName and colOrder become part of the SQL text as given, so they must be valid
                // SQL fragments; an empty colOrder leaves a bare ORDER BY, which fails and returns
                // null through the catch.
                _SqlCommand = new SqlCommand("SELECT * FROM " + tabName + " ORDER BY " + colOrder, _SqlConnection);
                _SqlReader = _SqlCommand.ExecuteReader();
                if (_SqlReader != null)
                {
                    while (_SqlReader.Read())
                    {
                        alVals.Add(_SqlReader[colName]);
                    }
                }
            }
            catch (Exception ex)
            {
                if (OnError != null)
                {
                    OnError(ex);
                }
                // Returning from the catch still runs the finally block, so the reader is closed
                // on the error path too.
                return retVal;
            }
            finally
            {
                DisposeObjects();
            }

            if (alVals.Count > 0)
            {
                retVal = new string[alVals.Count];
                for (int i = 0; i < alVals.Count; i++)
                    retVal[i] = alVals[i].ToString();
            }

            return retVal;
        }

        /// <summary>
        /// Clears the database name, so the private OpenConnection builds a string without Initial
        /// Catalog and the login's default database is used.
        /// </summary>
        public string OpenConnection(string srv, int port, string user, string pwd)
        {
            _SqlServerName = srv;
            _SqlServerPort = port;
            _SqlDBName = "";
            _SqlUsername = user;
            _SqlPassword = pwd;
            return OpenConnection();
        }

        /// <summary>
        /// Stores every parameter for later reuse by GetTables(string) before opening.
        /// </summary>
        public string OpenConnection(string srv, int port, string db, string user, string pwd)
        {
            _SqlServerName = srv;
            _SqlServerPort = port;
            _SqlDBName = db;
            _SqlUsername = user;
            _SqlPassword = pwd;
            return OpenConnection();
        }

        /// <summary>
        /// Builds the connection string from the stored fields and opens it. A port above zero is
        /// appended after a comma, so server "srv" with port 1433 gives "srv,1433"; a port of 0
        /// leaves the name alone. Returns an empty string on success and the exception message on
        /// failure, so callers test for "" to know whether the connection is open.
        /// </summary>
        private string OpenConnection()
        {
            string s = null;
            string dataSource = _SqlServerPort > 0 ? _SqlServerName + "," + _SqlServerPort.ToString() : _SqlServerName;
            if (_SqlDBName.Length > 0)
            {
                s = "Data Source=" + dataSource + ";Initial Catalog=" + _SqlDBName + ";User ID=" + _SqlUsername + ";Password=" + _SqlPassword;
            }
            else
            {
                s = "Data Source=" + dataSource + ";User ID=" + _SqlUsername + ";Password=" + _SqlPassword;
            }

            try
            {
                _SqlConnection = new SqlConnection(s);
                _SqlConnection.Open();
            }
            catch (Exception ex)
            {
                if (OnError != null)
                {
                    OnError(ex);
                }

                // Nulled so that IsConnected reports false after a failed open.
                _SqlConnection = null;
                return ex.Message;
            }

            return "";
        }

        /// <summary>
        /// Returns false only when no connection exists. The database is switched only when the
        /// name differs from the current one by String.CompareTo, and an error thrown by
        /// ChangeDatabase is not caught here.
        /// </summary>
        public bool ChangeDatabase(string sDatabaseName)
        {
            if (_SqlConnection == null)
                return false;

            if (_SqlConnection.Database.CompareTo(sDatabaseName) != 0)
            {
                _SqlConnection.ChangeDatabase(sDatabaseName);
            }

            return true;
        }

        /// <summary>
        /// Checks for null before reading State, so it can be called before any connection exists.
        /// </summary>
        public bool IsConnected
        {
            get
            {
                if (_SqlConnection == null)
                    return false;

                return _SqlConnection.State == ConnectionState.Open;
            }
        }

        /// <summary>
        /// When the requested database differs from the current one, the whole connection is closed
        /// and reopened with the stored server and login, not switched with ChangeDatabase. The
        /// result of OpenConnection is ignored; if reopening fails, _SqlConnection is null,
        /// IsConnected is false and GetTables() returns an empty array.
        /// </summary>
        public string[] GetTables(string sDatabase)
        {
            if (String.Compare(_SqlConnection.Database, sDatabase) != 0)
            {
                if (IsConnected)
                    CloseConnection();

                OpenConnection(_SqlServerName, _SqlServerPort, sDatabase, _SqlUsername, _SqlPassword);
            }

            return GetTables();
        }

        /// <summary>
        /// Runs sp_tables and reads column 2, the table name, of each row. Returns an empty array
        /// when not connected and null on error, so callers have to handle both.
        /// </summary>
        public string[] GetTables()
        {
            ArrayList alTables = new ArrayList();

            if (!IsConnected)
                return alTables.ToArray(typeof(string)) as string[];

            try
            {
                _SqlCommand = new SqlCommand();
                _SqlCommand.Connection = _SqlConnection;
                _SqlCommand.CommandType = CommandType.StoredProcedure;
                _SqlCommand.CommandText = "sp_tables";
                // The value carries its own single quotes because the procedure reads table_type
                // as a list of quoted type names.
                _SqlCommand.Parameters.AddWithValue("table_type", "'TABLE'");
                _SqlReader = _SqlCommand.ExecuteReader();

                if (_SqlReader != null)
                {
                    while (_SqlReader.Read())
                    {
                        alTables.Add(_SqlReader[2]);
                    }
                }
            }
            catch (Exception ex)
            {
                if (OnError != null)
                {
                    OnError(ex);
                }
                return null;
            }
            finally
            {
                DisposeObjects();
            }

            return alTables.ToArray(typeof(string)) as string[];
        }

        /// <summary>
        /// Runs sp_columns for sTableName and reads column 3, the column name, of each row; empty
        /// array when not connected, null on error.
        /// </summary>
        public string[] GetColumns(string sTableName)
        {
            ArrayList alColumns = new ArrayList();

            if (!IsConnected)
                return alColumns.ToArray(typeof(string)) as string[];

            try
            {
                _SqlCommand = new SqlCommand();
                _SqlCommand.Connection = _SqlConnection;
                _SqlCommand.CommandType = CommandType.StoredProcedure;
                _SqlCommand.CommandText = "sp_columns";
                _SqlCommand.Parameters.AddWithValue("table_name", sTableName);
                _SqlReader = _SqlCommand.ExecuteReader();

                if (_SqlReader != null)
                {
                    while (_SqlReader.Read())
                    {
                        alColumns.Add(_SqlReader[3]);
                    }
                }
            }
            catch (Exception ex)
            {
                if (OnError != null)
                {
                    OnError(ex);
                }
                return null;
            }
            finally
            {
                DisposeObjects();
            }

            return alColumns.ToArray(typeof(string)) as string[];
        }

        /// <summary>
        /// Returns an open reader that belongs to the caller, who has to close it before this
        /// connection can run any other command. Errors are not sent to OnError; the result is
        /// simply null, as it is for an empty sql or a closed connection.
        /// </summary>
        public DbDataReader ExecuteReader(string sql)
        {
            if (!IsConnected)
                return null;

            SqlDataReader reader = null;

            if (string.IsNullOrEmpty(sql))
                return reader;

            SqlCommand cmd = null;
            try
            {
                cmd = new SqlCommand(sql, _SqlConnection);
                reader = cmd.ExecuteReader();
            }
            catch (Exception)
            {
                reader = null;
            }
            finally
            {
                // Disposing the command leaves the returned reader open.
                if (cmd != null)
                    cmd.Dispose();
            }

            return reader;
        }

        /// <summary>
        /// Reads HAS_PERMS_BY_NAME for the current database with permission 'ANY', which returns 1
        /// when the login holds any permission there. GetInt32 reads that int and Convert.ToBoolean
        /// turns 1 into true and 0 into false. Returns false when the connection is not open; a
        /// NULL result makes GetInt32 throw, which goes to OnError and leaves false.
        /// </summary>
        public bool HasPermsByName()
        {
            bool bAnswer = false;

            if (_SqlConnection.State != ConnectionState.Open)
                return bAnswer;

            _SqlCommand = new SqlCommand();
            _SqlCommand.Connection = _SqlConnection;
            _SqlCommand.CommandType = CommandType.Text;
            _SqlCommand.CommandText = "SELECT HAS_PERMS_BY_NAME(db_name(), 'DATABASE', 'ANY') AS can_create;";

            // This ExecuteReader is outside the try block, so its errors reach the caller.
            _SqlReader = _SqlCommand.ExecuteReader();
            if (_SqlReader == null)
                return bAnswer;

            try
            {
                while (_SqlReader.Read())
                {
                    bAnswer = Convert.ToBoolean(_SqlReader.GetInt32(0));
                }
            }
            catch (Exception ex)
            {
                if (OnError != null)
                    OnError(ex);
            }
            finally
            {
                DisposeObjects();
            }

            return bAnswer;
        }

        /// <summary>
        /// Returns true once the statement ran, whatever the count of affected rows; false for a
        /// closed connection, an empty sql, or an error sent to OnError.
        /// </summary>
        public bool ExecuteNonQuery(string sql)
        {
            if (!IsConnected)
                return false;

            if (string.IsNullOrEmpty(sql))
                return false;

            SqlCommand cmd = null;
            try
            {
                cmd = new SqlCommand(sql, _SqlConnection);
                cmd.ExecuteNonQuery();
            }
            catch (Exception ex)
            {
                if (OnError != null)
                {
                    OnError(ex);
                }
                return false;
            }
            finally
            {
                if (cmd != null) cmd.Dispose();
            }

            return true;
        }

        public bool ExecuteNonQuery(string sql, ArrayList aParms)
        {
            if (!IsConnected)
                return false;

            if (aParms == null)
                return false;

            if (string.IsNullOrEmpty(sql))
                return false;

            SqlCommand cmd = null;
            try
            {
                cmd = new SqlCommand();
                cmd.Connection = _SqlConnection;
                StringBuilder queryBuilder = new StringBuilder();
                queryBuilder.Append(sql).Append(" VALUES (");
                for (short i = 0; i <= aParms.Count - 1; i++)
                {
                    queryBuilder.Append("@parms" + i.ToString()).Append(", ");
                    // Null items are replaced by DBNull.Value in the caller's own list, so the
                    // list is changed by this call.
                    if (aParms[i] == null) aParms[i] = DBNull.Value;
                    cmd.Parameters.Add(new SqlParameter("@parms" + i.ToString(), aParms[i]));
                }
                // Removes the trailing ", " left after the last placeholder.
                queryBuilder.Remove(queryBuilder.Length - 2, 2);
                queryBuilder.Append(")");
                cmd.CommandText = queryBuilder.ToString();
                cmd.ExecuteNonQuery();

                queryBuilder = null;
            }
            catch (Exception ex)
            {
                if (OnError != null)
                {
                    OnError(ex);
                }
                return false;
            }
            finally
            {
                if (cmd != null) cmd.Dispose();
            }

            return true;
        }

        public DbDataReader ExecuteStoredProcedure(string sStoredProcedureName, ArrayList inParms)
        {
            if (!IsConnected)
                return null;

            SqlDataReader reader = null;

            if (string.IsNullOrEmpty(sStoredProcedureName))
                return reader;

            SqlCommand cmd = null;
            try
            {
                cmd = new SqlCommand();
                cmd.Connection = _SqlConnection;
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.CommandText = sStoredProcedureName;

                if (inParms != null)
                {
                    for (short i = 0; i <= inParms.Count - 1; i++)
                    {
                        cmd.Parameters.Add(new SqlParameter("@parms" + i.ToString(), inParms[i]));
                    }
                }

                reader = cmd.ExecuteReader();
            }
            catch (Exception ex)
            {
                if (OnError != null)
                {
                    OnError(ex);
                }
                reader = null;
            }
            finally
            {
                if (cmd != null) cmd.Dispose();
            }

            return reader;
        }

        /// <summary>
        /// Calls the procedure with no parameters.
        /// </summary>
        public DbDataReader ExecuteStoredProcedure(string sStoredProcedureName)
        {
            return ExecuteStoredProcedure(sStoredProcedureName, null);
        }

        #region IDisposable Support
        private bool disposedValue = false;

        /// <summary>
        /// disposedValue is set even when disposing is false, so every later call does nothing.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (!disposedValue)
            {
                if (disposing)
                {
                    DisposeObjects();
                    CloseConnection();
                }
            }
            disposedValue = true;
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
        #endregion

        #region IDBManager Members

        /// <summary>
        /// Stored only; no code in this class reads it.
        /// </summary>
        public bool Lock
        {
            get;
            set;
        }

        /// <summary>
        /// Reads the current connection's string; after opening, SqlConnection may leave out the
        /// password.
        /// </summary>
        public string GetConnectionString()
        {
            return _SqlConnection.ConnectionString;
        }

        /// <summary>
        /// Runs command on the current connection after changing " VAL(" to " (" without regard to
        /// case, and returns the named field of the first row, or "" when there is no row. Nothing
        /// is caught here, so any error reaches the caller.
        /// </summary>
        public string GetSingleDBField(string connectionString, string command, string field)
        {
            command = command.Replace(" VAL(", " (", StringComparison.InvariantCultureIgnoreCase);

            SqlCommand cmd = new SqlCommand(command, _SqlConnection);
            SqlDataReader dr = cmd.ExecuteReader();

            bool read = dr.Read();
            string value = "";
            if (read)
                value = dr[field].ToString();

            dr.Close();
            dr = null;

            cmd.Dispose();
            cmd = null;

            return value;
        }

        /// <summary>
        /// Passes an empty dictionary, which suits Delete; Insert and Modify need column values.
        /// </summary>
        public string GetSQLCommand(string table, DbAction action, string conditions)
        {
            Dictionary<string, string> dictionary = new Dictionary<string, string>();
            return GetSQLCommand(table, action, dictionary, conditions);
        }

        public string GetSQLCommand(string table, DbAction action, Dictionary<string, string> updateValues)
        {
            return GetSQLCommand(table, action, updateValues, "");
        }

        /// <summary>
        /// Only builds the SQL text and does not run it; an action other than Insert, Modify or
        /// Delete gives an empty string. conditions is appended as given, so it must begin with its
        /// own separator, for example " WHERE ID=5".
        /// </summary>
        public string GetSQLCommand(string table, DbAction action, Dictionary<string, string> dictionary, string conditions)
        {
            string command = "";

            switch (action)
            {
                case DbAction.Insert:
                    command = GetSQLCommandInsert(table, action, dictionary);
                    break;
                case DbAction.Modify:
                    command = GetSQLCommandModify(table, action, dictionary, conditions);
                    break;
                case DbAction.Delete:
                    command = GetSQLCommandDelete(table, conditions);
                    break;
            }

            return command;
        }

        /// <summary>
        /// Values are written into the text as literals through ToSqlLiteral rather than bound as
        /// parameters. For example, an int column given "42" is rendered as 42 and a varchar value
        /// has each apostrophe doubled before quoting. Null slots are skipped; they appear when
        /// GetSQLCommandPart1 leaves out a column.
        /// </summary>
        private string GetSQLCommandInsert(string table, DbAction action, Dictionary<string, string> dictionary)
        {
            SqlParameter[] para = new SqlParameter[0];
            string fields = "", @params = "", strSQLCommand = "";
            bool b = GetSQLCommandPart1(table, action, dictionary, ref para, ref fields, ref @params);
            if (!b)
                return "";

            string values = "";
            foreach (SqlParameter p in para)
            {
                if (p != null)
                    values += ToSqlLiteral(p) + ",";
            }
            strSQLCommand = "INSERT INTO " + table + "(" + fields + ") VALUES(" + values.TrimEnd(new char[] { ',' }) + ")";

            return strSQLCommand;
        }

        /// <summary>
        /// Builds "UPDATE table SET col=value, ..." and appends conditions. Slot i of para and the
        /// i-th name in fields stay aligned because GetSQLCommandPart1 fills both in the same order
        /// starting at 0. The values are rendered as ToSqlLiteral does, and date values use the
        /// invariant "yyyy-MM-ddTHH:mm:ss" form.
        /// </summary>
        private string GetSQLCommandModify(string table, DbAction action, Dictionary<string, string> dictionary, string conditions)
        {
            SqlParameter[] para = new SqlParameter[0];
            string fields = "", @params = "", strSQLCommand = "";
            bool b = GetSQLCommandPart1(table, action, dictionary, ref para, ref fields, ref @params);
            if (!b)
                return "";

            strSQLCommand = "UPDATE " + table + " SET ";

            char charDecimalSep = Convert.ToChar(System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator);
            for (int i = 0; i < para.Count(); i++)
            {
                if (para[i] == null)
                {
                    continue;
                }
                else if (para[i] != null)
                {
                    strSQLCommand += fields.Split(',')[i] + "=";
                    switch (para[i].DbType)
                    {
                        case System.Data.DbType.Boolean:
                        case System.Data.DbType.Int16:
                            strSQLCommand += ToSqlNumericLiteral(para[i].Value) + ", ";
                            break;
                        case System.Data.DbType.Double:
                            // Writes the value with a dot as the decimal mark, so 3,5 under a
                            // comma culture becomes 3.5 in the SQL text.
                            para[i].Value = para[i].Value.ToString().ReplaceDecimalSeparatorWithDot();
                            strSQLCommand += (para[i].Value?.ToString()) + ", ";
                            break;
                        case System.Data.DbType.Date:
                        case System.Data.DbType.DateTime:
                            para[i].DbType = System.Data.DbType.DateTime;

                            strSQLCommand += ((DateTime)para[i].Value).ToString("yyyy-MM-dd'T'HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture).Quote("'") + ", ";
                            break;
                        default:
                            strSQLCommand += para[i].Value.ToString().Replace("'", "''").Quote("'") + ", ";
                            break;
                    }
                }
            }
            // Trim removes the space after the last comma, then TrimEnd removes the comma itself.
            strSQLCommand = strSQLCommand.Trim().TrimEnd(new char[] { ',' });

            strSQLCommand += conditions;

            return strSQLCommand;
        }

        /// <summary>
        /// Renders one value as SQL text according to the DbType chosen in GetSQLCommandPart1:
        /// numbers bare, dates as quoted invariant text, and anything else as quoted text with
        /// apostrophes doubled.
        /// </summary>
        private static string ToSqlLiteral(SqlParameter p)
        {
            switch (p.DbType)
            {
                case DbType.Boolean:
                case DbType.Int16:
                    return ToSqlNumericLiteral(p.Value);
                case DbType.Double:
                    return p.Value.ToString().ReplaceDecimalSeparatorWithDot();
                case DbType.Date:
                case DbType.DateTime:
                    return ((DateTime)p.Value).ToString("yyyy-MM-dd'T'HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture).Quote("'");
                default:
                    return p.Value.ToString().Replace("'", "''").Quote("'");
            }
        }

        /// <summary>
        /// Null or DBNull gives NULL. Text that parses as an invariant decimal is written back in
        /// invariant form, so "1,000" becomes 1000 and "3.50" stays 3.50. Any other text, such as
        /// "True", is quoted with apostrophes doubled.
        /// </summary>
        private static string ToSqlNumericLiteral(object value)
        {
            if (value == null || value == DBNull.Value)
                return "NULL";

            string text = value.ToString();
            decimal number;
            if (decimal.TryParse(text, System.Globalization.NumberStyles.Number, System.Globalization.CultureInfo.InvariantCulture, out number))
                return number.ToString(System.Globalization.CultureInfo.InvariantCulture);

            return text.Replace("'", "''").Quote("'");
        }

        /// <summary>
        /// conditions is appended as given; when it is empty, the statement covers every row of the
        /// table.
        /// </summary>
        private string GetSQLCommandDelete(string table, string conditions)
        {
            string strSQLCommand = "";
            strSQLCommand = "DELETE FROM " + table + conditions;

            return strSQLCommand;
        }

        private bool GetSQLCommandPart1(string table, DbAction action, Dictionary<string, string> dictionary, ref SqlParameter[] para, ref string fields, ref string @params)
        {
            int number_Of_Fields = 0;
            SqlCommand cmd=new SqlCommand("SELECT * FROM [" + table  + "]", _SqlConnection);
            SqlDataReader dr = cmd.ExecuteReader();
            DataTable schemaTable = dr.GetSchemaTable();

            number_Of_Fields = dictionary.Count;
            para = new SqlParameter[number_Of_Fields];
            int para_index = 0;
            fields = "";
            @params = "";
            for (int i = 0; i < number_Of_Fields; i++)
            {
                string colName = dictionary.ElementAt(i).Key;

                int ordinalCol = -1;
                for (int c = 0; c < dr.FieldCount; c++)
                {
                    if (string.Equals(dr.GetName(c), colName, StringComparison.OrdinalIgnoreCase))
                    {
                        ordinalCol = c;
                        break;
                    }
                }
                if (ordinalCol == -1)
                    continue;

                if (IsFieldPrimaryKey(schemaTable, colName))
                    continue;

                DataRow colRow = schemaTable.Rows[ordinalCol];
                // Read-only columns, such as identity or computed columns, cannot take a value, so
                // they are left out of both INSERT and UPDATE.
                if (colRow.Field<bool>("IsReadOnly"))
                    continue;

                para[para_index] = new SqlParameter();
                para[para_index].ParameterName = "@parms" + para_index.ToString();

                // Text longer than the column size is cut; for a varchar(10) column, a
                // 15-character value keeps its first 10 characters.
                int colSize = colRow.Field<int>("ColumnSize");
                if (colSize > 0 && colSize < dictionary.ElementAt(i).Value.Length)
                    para[para_index].Value = dictionary.ElementAt(i).Value.Substring(0, colSize);
                else
                    para[para_index].Value = dictionary.ElementAt(i).Value;

                // The DbType chosen here only decides how ToSqlLiteral renders the value; an empty
                // value becomes 0 for bit, int and float columns.
                string dataTypeName = colRow.Field<string>("DataTypeName").ToLower();
                switch (dataTypeName)
                {
                    case "bit":
                    case "boolean":
                        para[para_index].DbType = DbType.Boolean;
                        if (string.IsNullOrEmpty(para[para_index].Value.ToString()))
                            para[para_index].Value = 0;
                        break;
                    case "int":
                    case "integer":
                        // Int16 here marks the value as numeric for rendering; the value itself
                        // stays as text and is not limited to the Int16 range.
                        para[para_index].DbType = DbType.Int16;
                        if (string.IsNullOrEmpty(para[para_index].Value.ToString()))
                            para[para_index].Value = 0;
                        break;
                    case "float":
                        para[para_index].DbType = DbType.Double;
                        if (string.IsNullOrEmpty(para[para_index].Value.ToString()))
                            para[para_index].Value = 0;
                        else
                            para[para_index].Value = para[para_index].Value.ToString().ToDouble();
                        break;
                    case "date":
                    case "datetime":
                        // Empty values and values earlier than dDefaultSql are replaced by
                        // dDefaultSql, so the stored value is never earlier than that floor.
                        para[para_index].DbType = DbType.Date;
                        DateTime dDefaultSql = new DateTime(1899,12,30);
                        DateTime dDt;

                        if (string.IsNullOrEmpty(para[para_index].Value.ToString()))
                            dDt = dDefaultSql;
                        else
                        {
                            dDt = para[para_index].Value.ToString().ToDateTime();
                            if (dDt < dDefaultSql)
                                dDt = dDefaultSql;
                        }

                        para[para_index].Value = dDt;
                        break;
                    default:
                        para[para_index].DbType = DbType.String;
                        break;
                }
                // The dictionary key is written as the caller gave it, not with the casing of the
                // matched column.
                fields += (dictionary.ElementAt(i).Key) + ",";
                @params += ("@parms" + para_index) + ",";
                para_index++;
            }

            fields = fields.TrimEnd(new char[] { ',' });
            @params = @params.TrimEnd(new char[] { ',' });

            schemaTable.Dispose();
            schemaTable = null;

            dr.Close();
            dr = null;

            cmd.Dispose();
            cmd = null;

            return true;
        }

        /// <summary>
        /// Compares, with case, each column of the schema table's PrimaryKey against columnName;
        /// false when the schema table declares no primary key.
        /// </summary>
        private bool IsFieldPrimaryKey(DataTable schemaTable, string columnName)
        {
            if (schemaTable.PrimaryKey == null || schemaTable.PrimaryKey.Length == 0)
                return false;

            foreach (DataColumn item in schemaTable.PrimaryKey)
            {
                if (item.ColumnName == columnName)
                    return true;
            }

            return false;
        }

        /// <summary>
        /// Creates a table with one int column named ID.
        /// </summary>
        public bool CreateTable(string table)
        {
            string structure = " [ID] Int ";

            return CreateTable(table, structure);
        }

        /// <summary>
        /// Builds the column list from dataTable: each .NET type is mapped to a SQL type, followed
        /// by IDENTITY(1,1) for auto-increment, NOT NULL when nulls are not allowed, and PRIMARY
        /// KEY for columns in dataTable.PrimaryKey. An unknown type is printed to the console and
        /// the column is written with no type.
        /// </summary>
        public bool CreateTable(string table, DataTable dataTable, string primaryKey)
        {
            string structure = "";

            for (int i = 0; i < dataTable.Columns.Count; i++)
            {
                DataColumn column = dataTable.Columns[i];
                string colType = "";
                switch (column.DataType.Name.ToLower())
                {
                    case "boolean":
                        colType = "bit";
                        break;
                    case "byte":
                        colType = "tinyint";
                        break;
                    case "int16":
                        colType = "smallint";
                        break;
                    case "integer":
                    case "int32":
                        colType = "int";
                        break;
                    case "int64":
                        colType = "bigint";
                        break;
                    // Decimal columns become float, as double columns do.
                    case "decimal":
                        colType = "float";
                        break;
                    case "float":
                    case "double":
                        colType = "float";
                        break;
                    case "date":
                    case "datetime":
                        colType = "datetime";
                        break;
                    case "string":
                        // The DataTable column is changed in place: a MaxLength of 0 or below
                        // becomes 254. So -1 gives varchar(254), 50 gives varchar(50) and 1000
                        // gives text.
                        if (column.MaxLength<=0)
                            column.MaxLength = 254;
                        if (column.MaxLength <= 254)
                            colType = "varchar(" + column.MaxLength.ToString() + ")";
                        else
                            colType = "text";
                        break;
                    default:
                        Console.WriteLine("Unknown column type: " + column.DataType.Name);
                        break;
                }

                structure += " [" + column.ColumnName + "] " + colType;

                if (column.AutoIncrement)
                    structure += " IDENTITY(1,1)";
                if (!column.AllowDBNull)
                    structure += " NOT NULL";
                if (dataTable.PrimaryKey != null && dataTable.PrimaryKey.Length > 0)
                {
                    if (Array.Find(dataTable.PrimaryKey, x => x.ColumnName == column.ColumnName) != null)
                        structure += " PRIMARY KEY";
                }

                structure += ", ";
            }

            // The RemoveLast extension is given the trailing ", " added after the last column.
            structure = structure.RemoveLast(", ") + " ";

            return CreateTable(table, structure);
        }

        /// <summary>
        /// SELECT ... INTO creates dest with source's columns and copies its rows; dest must not
        /// exist yet. Any error gives false without raising OnError.
        /// </summary>
        public bool CloneTable(string source, string dest)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = _SqlConnection;
            cmd.CommandText = "SELECT " + source + ".* INTO " + dest + " FROM " + source;

            try
            {
                cmd.ExecuteNonQuery();
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>
        /// Wraps structure in CREATE TABLE table(...) on the current connection. Returns true
        /// whenever the command runs, whatever count ExecuteNonQuery reports, and false on any
        /// error without raising OnError.
        /// </summary>
        private bool CreateTable(string table, string structure)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = _SqlConnection;
            cmd.CommandText = "CREATE TABLE " + table + "(" + structure + ")";
            try
            {
                int i = cmd.ExecuteNonQuery();
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }
        #endregion
    }
}
