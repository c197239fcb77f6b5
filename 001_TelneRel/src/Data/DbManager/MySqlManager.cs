/*
 * Wraps one MySQL connection and exposes connection, schema listing and query helpers over it.
 * Callers open the connection first, since every other method checks IsConnected and returns an
 * empty, null or false result when it is closed. The schema helpers (GetRowsValue, GetDatabases,
 * GetTables, GetColumns) store their command and reader in shared fields and clear them through
 * DisposeObjects in a finally block. The Execute methods use local commands instead. Failures are
 * never rethrown: each catch raises OnError if it has subscribers, then returns a failure value.
 */
using System;
using System.Collections.Generic;
using System.Text;
using MySQLDriverCS;
using System.Collections;
using System.Data;
using System.Data.Common;


namespace TelneRel.Data.DbManager
{
    public class MySqlManager :IDBManager, IDisposable
    {
        /// <summary>
        /// Signature for OnError handlers, which receive the exception caught by the failing
        /// method.
        /// </summary>
        public delegate void OnErrorEventHandler(Exception ex);
        /// <summary>
        /// Raised from every catch block in this class, and only when at least one handler is
        /// attached. Without a subscriber, the error text surfaces only through OpenConnection's
        /// return value.
        /// </summary>
        public event OnErrorEventHandler OnError;


        #region Member Variable

        /// <summary>
        /// The single live connection. It is null before the first successful open, after
        /// CloseConnection, and after a failed open.
        /// </summary>
        private MySQLConnection _SqlConnection;
        /// <summary>
        /// Shared command slot for the schema helpers. DisposeObjects only drops the reference.
        /// </summary>
        private MySQLCommand _SqlCommand;
        /// <summary>
        /// Shared reader slot for the schema helpers. DisposeObjects closes it before the
        /// connection is closed.
        /// </summary>
        private DbDataReader _SqlReader;


        /// <summary>
        /// Connection settings kept by the public OpenConnection overloads, so the private overload
        /// and ChangeDatabase can reconnect with them.
        /// </summary>
        private string _SqlServerName;
        private Int32  _SqlServerPort;
        private string _SqlDBName;
        private string _SqlUsername;
        private string _SqlPassword;

        #endregion

        #region Properties


        /// <summary>
        /// True only when a connection object exists and its state is Open. A broken or closed
        /// connection therefore reads as not connected.
        /// </summary>
        public bool IsConnected
        {
            get  
            {
                if (_SqlConnection == null) return false;

                return (_SqlConnection.State == ConnectionState.Open);
 
            }
        }

        #endregion Properties




        /// <summary>
        /// Returns true when there is nothing to close or the close succeeds. It returns false only
        /// if closing throws, and in that case the connection field is left unchanged.
        /// </summary>
        public bool CloseConnection()
        {
            if (_SqlConnection == null) return true;

            try
            {

                // Releases the shared reader first, so it is not still open against a connection
                // that is being closed.
                DisposeObjects();

                _SqlConnection.Close();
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
        /// Clears the shared command and reader fields. It can be called repeatedly: the reader is
        /// closed only if it is still open, and both fields end up null.
        /// </summary>
        public void DisposeObjects()
        {
            if (_SqlCommand != null) _SqlCommand = null;

            if (_SqlReader != null)
            {
                if (!_SqlReader.IsClosed) _SqlReader.Close();                
                _SqlReader = null;
            }
        }

        /// <summary>
        /// Reads every row of tabName, ordered by colOrder, and collects the value of colName from
        /// each as a string. It returns null when colName is empty, when not connected, when the
        /// query fails, or when the table has no rows.
        /// </summary>
        public String[] GetRowsValue(string tabName, string colName, string colOrder)
        {
            ArrayList arrResult = new ArrayList();
            String[] strResult = null;

            if (string.IsNullOrEmpty(colName)) return strResult;

            if (!IsConnected) return strResult;

            try
            {
                // Both names go through QuoteIdentifier, so a name such as a`b becomes `a``b` and
                // is read as a single identifier.
                _SqlCommand = new MySQLCommand("SELECT * FROM " + QuoteIdentifier(tabName) + " ORDER BY " + QuoteIdentifier(colOrder), _SqlConnection);
                _SqlReader = _SqlCommand.ExecuteReader();

                if (_SqlReader != null)
                {
                    while (_SqlReader.Read())
                    {
                        // Each value is converted with ToString, so a database NULL arrives as
                        // whatever string the driver's null value produces.
                        arrResult.Add(_SqlReader[colName].ToString());
                    }
                }
            }
            catch (Exception ex)
            {
                if (OnError != null)
                {
                    OnError(ex);
                }
                return strResult;
            }
            finally
            {
                DisposeObjects();
            }

            // A zero-row result leaves strResult null rather than an empty array.
            if (arrResult.Count > 0)
            {
                strResult = new String[arrResult.Count];
                Array.Copy(arrResult.ToArray(), strResult, arrResult.Count);
            }

            return strResult;
        }



        /// <summary>
        /// Stores all five settings and opens the connection. It returns an empty string on
        /// success, or the exception message on failure.
        /// </summary>
        public String OpenConnection(String srv, int port, String db, String user, String pwd)
        {
            _SqlServerName = srv;
            _SqlServerPort = port;
            _SqlDBName = db;
            _SqlUsername = user;
            _SqlPassword = pwd;

            return OpenConnection();
        }

        /// <summary>
        /// The same as the five-argument overload but with an empty database name, which connects
        /// to the server without selecting a database. This form is what GetDatabases and the
        /// GetTables(string) overload can work with.
        /// </summary>
        public String OpenConnection(String srv, int port, String user, String pwd)
        {
            _SqlServerName = srv;
            _SqlServerPort = port;
            _SqlDBName = "";
            _SqlUsername = user;
            _SqlPassword = pwd;

            return OpenConnection();
        }

        /// <summary>
        /// Builds the connection string from the stored fields. A failed Open leaves the connection
        /// field null, so IsConnected reports false afterwards.
        /// </summary>
        private String OpenConnection()
        {

            try
            {
                _SqlConnection = new MySQLConnection(new MySQLConnectionString(_SqlServerName, _SqlDBName,
                                                     _SqlUsername, _SqlPassword, _SqlServerPort).AsString);
                _SqlConnection.Open();
            }
            catch (Exception ex)
            {
                if (OnError != null)
                {
                    OnError(ex);
                }

                _SqlConnection = null;
                return ex.Message;
            }

            return "";
 
        }


        /// <summary>
        /// Returns false for an empty name or when no connection object exists, and true once those
        /// checks pass. If the name differs from the connection's current database and the
        /// connection is open, it reconnects with the new name. A reconnect failure shows up only
        /// through OnError and IsConnected. If the connection is not open, only the stored name
        /// changes.
        /// </summary>
        public bool ChangeDatabase(String sDatabaseName)
        {
            if (string.IsNullOrEmpty(sDatabaseName)) return false;
            if (_SqlConnection == null) return false;

            // CompareTo is a culture-sensitive string comparison. A name that differs only in
            // letter case counts as different and triggers a reconnect.
            if (_SqlConnection.Database.CompareTo(sDatabaseName) != 0)
            {
                _SqlDBName = sDatabaseName;

                if (_SqlConnection.State == ConnectionState.Open)
                {
                    CloseConnection();
                    OpenConnection();
                }
            }

            return true;
        }


        /// <summary>
        /// Lists the server's database names from the first column of SHOW DATABASES. Errors are
        /// swallowed after OnError, so a failure returns an empty array rather than null.
        /// </summary>
        public String[] GetDatabases()
        {
            ArrayList arrList = new ArrayList();

            if (!IsConnected) return ((String[])arrList.ToArray(typeof(String)));
           
            _SqlCommand = new MySQLCommand();
            _SqlCommand.Connection = _SqlConnection;
            _SqlCommand.CommandType = CommandType.Text;
            _SqlCommand.CommandText = "SHOW databases";

            try
            {
                _SqlReader = _SqlCommand.ExecuteReader();

                if (_SqlReader == null) return ((String[])arrList.ToArray(typeof(String)));

                while (_SqlReader.Read())
                {
                    arrList.Add(_SqlReader.GetString(0));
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
                DisposeObjects();
            }

            return ((String[])arrList.ToArray(typeof(String)));
        }





        public String[] GetNetowrkServers()
        {
            ArrayList arrList = new ArrayList();
            return ((String[])arrList.ToArray(typeof(String)));
        }

        /// <summary>
        /// Lists table names through SHOW TABLES, either for the current database or, when
        /// sDatabase is given, for that database after backtick-escaping it. It returns an empty
        /// array when not connected but null when the query throws, so callers must handle both.
        /// </summary>
        public String[] GetTables(String sDatabase)
        {
            ArrayList arrList = new ArrayList();

            if (!IsConnected) return ((String[])arrList.ToArray(typeof(String)));

            try
            {
                _SqlCommand = new MySQLCommand();
                _SqlCommand.Connection = _SqlConnection;
                _SqlCommand.CommandType = CommandType.Text;

                if (String.IsNullOrEmpty(sDatabase))
                {
                    _SqlCommand.CommandText = "SHOW tables";
                }
                else
                {
                    _SqlCommand.CommandText = "SHOW tables FROM `" + sDatabase.Replace("`", "``") + "`";
                }

                _SqlReader = _SqlCommand.ExecuteReader();
                if (_SqlReader != null)
                {
                    while (_SqlReader.Read())
                    {
                        // Column 0 of SHOW TABLES holds the table name. The later cast to String[]
                        // expects each value to be a string.
                        arrList.Add(_SqlReader[0]);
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

            return ((String[])arrList.ToArray(typeof(String)));
        }


        /// <summary>
        /// Uses the connection's current database.
        /// </summary>
        public String[] GetTables()
        {
            return GetTables(String.Empty);
        }

        /// <summary>
        /// Wraps a name in backticks and doubles any backtick inside it, so the name cannot close
        /// the quoting early. Null becomes an empty quoted identifier.
        /// </summary>
        private static string QuoteIdentifier(string name)
        {
            return "`" + (name ?? String.Empty).Replace("`", "``") + "`";
        }

        /// <summary>
        /// Returns the column names of a table from the first field of SHOW COLUMNS. Like
        /// GetTables, it gives an empty array when not connected and null on error.
        /// </summary>
        public String[] GetColumns(String sTableName)
        {
            ArrayList arrList = new ArrayList();


            if (!IsConnected) return ((String[])arrList.ToArray(typeof(String)));

            try
            {
                _SqlCommand = new MySQLCommand();
                _SqlCommand.Connection = _SqlConnection;
                _SqlCommand.CommandType = CommandType.Text;
                _SqlCommand.CommandText = "SHOW columns FROM " + QuoteIdentifier(sTableName);
                _SqlReader = _SqlCommand.ExecuteReader();
                if (_SqlReader != null)
                {
                    while (_SqlReader.Read())
                    {
                        arrList.Add(_SqlReader[0]);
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

            return ((String[])arrList.ToArray(typeof(String)));
        }

        /// <summary>
        /// Runs arbitrary SQL text and hands the open reader to the caller, who must close it
        /// before the shared connection can be used for another query. It returns null when not
        /// connected, for empty SQL, or on error.
        /// </summary>
        public DbDataReader ExecuteReader(string sql)
        {
            if (!IsConnected) return null;

            DbDataReader Reader = null;

            if (String.IsNullOrEmpty(sql)) return Reader;

            MySQLCommand myCommand = null;
            try
            {
                myCommand = new MySQLCommand(sql, _SqlConnection);
                Reader = myCommand.ExecuteReader();

            }
            catch (Exception ex)
            {
                if (OnError != null)
                {
                    OnError(ex);
                }

                Reader = null;
            }
            finally
            {
                if (myCommand != null) myCommand.Dispose();
            }

            return Reader;

        }

        /// <summary>
        /// Runs SQL that returns no rows. It reports only success or failure, not the affected row
        /// count.
        /// </summary>
        public bool ExecuteNonQuery(string sql)
        {
            if (!IsConnected) return false;
            if (String.IsNullOrEmpty(sql)) return false;

            MySQLCommand myCommand = null;
            try
            {
                myCommand = new MySQLCommand(sql, _SqlConnection);
                myCommand.ExecuteNonQuery();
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
                if (myCommand != null) myCommand.Dispose();
            }

            return true;
        }



        /// <summary>
        /// Appends a VALUES clause with one placeholder per list item to the given statement
        /// prefix. For example, "INSERT INTO t (a, b)" with two items runs as "INSERT INTO t (a, b)
        /// VALUES (?parms0, ?parms1)", with each item bound by name.
        /// </summary>
        public bool ExecuteNonQuery(string sql, ArrayList aParms)
        {
            if (!IsConnected) return false;
            if (aParms == null) return false;
            if (String.IsNullOrEmpty(sql)) return false;

            MySQLCommand myCommand = null;
            try
            {
                myCommand = new MySQLCommand();
                myCommand.Connection = _SqlConnection;
                StringBuilder sbTemp = new StringBuilder();
                sbTemp.Append(sql).Append(" VALUES (");
                for (short i = 0; i <= aParms.Count - 1; i++)
                {
                    sbTemp.Append("?parms" + i.ToString()).Append(", ");
                    // Null entries are replaced with DBNull.Value in the caller's own list, so the
                    // caller sees that change after the call.
                    if (aParms[i] == null) aParms[i] = DBNull.Value;
                    myCommand.Parameters.Add(new MySQLParameter("?parms" + i.ToString(), aParms[i]));
                }
                // Removes the trailing ", " left after the last placeholder before closing the
                // parenthesis.
                sbTemp.Remove(sbTemp.Length - 2, 2);
                sbTemp.Append(")");
                myCommand.CommandText = sbTemp.ToString();
                myCommand.ExecuteNonQuery();
                sbTemp = null;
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
                if (myCommand != null) myCommand.Dispose();
            }

            return true;

        }


        /// <summary>
        /// Calls a stored procedure and returns its reader, which the caller must close. Arguments
        /// are bound in list order as ?parms0, ?parms1 and so on. Unlike the parameterised
        /// ExecuteNonQuery, null items are passed through unchanged.
        /// </summary>
        public DbDataReader ExecuteStoredProcedure(string sStoredProcedureName, ArrayList inParms)
        {
            if (!IsConnected) return null;

            DbDataReader Reader = null;

            if (String.IsNullOrEmpty(sStoredProcedureName)) return Reader;

            MySQLCommand myCommand = null;
            try
            {
                myCommand = new MySQLCommand();
                myCommand.Connection = _SqlConnection;
                myCommand.CommandType = CommandType.StoredProcedure;
                myCommand.CommandText = sStoredProcedureName;

                // A null argument list means the procedure is called with no parameters.
                if (inParms != null)
                {
                    for (short i = 0; i <= inParms.Count - 1; i++)
                    {
                        myCommand.Parameters.Add(new MySQLParameter("?parms" + i.ToString(), inParms[i]));
                    }
                }

                Reader = myCommand.ExecuteReader();

            }
            catch (Exception ex)
            {
                if (OnError != null)
                {
                    OnError(ex);
                }

                Reader = null;
            }
            finally
            {
                if (myCommand != null) myCommand.Dispose();
            }

            return Reader;

        }


        public DbDataReader ExecuteStoredProcedure(string sStoredProcedureName)
        {
            return ExecuteStoredProcedure(sStoredProcedureName, null);

        }




        #region IDisposable Members



        /// <summary>
        /// Standard dispose pattern. The first call with disposing true releases the shared objects
        /// and the connection, and the disposedValue flag makes later calls do nothing.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (!this.disposedValue)
            {
                if (disposing)
                {
                    // The shared reader and command are released, then the connection is closed.
                    DisposeObjects();
                    CloseConnection();
                }
            }
            this.disposedValue = true;
        }

        #region IDisposable Members

        /// <summary>
        /// Disposes managed resources and tells the garbage collector that finalization is not
        /// needed for this instance.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
        #endregion

        /// <summary>
        /// Set by the first Dispose(bool) call, whether or not disposing was true.
        /// </summary>
        private bool disposedValue = false;        // To detect redundant calls

        #endregion
    }
}
