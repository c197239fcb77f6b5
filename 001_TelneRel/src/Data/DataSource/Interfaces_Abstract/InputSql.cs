/*
 * Gives the SQL database sources a shared load sequence. Credentials, host and database name are
 * set through write-only properties. loadDataSource then calls the subclass's connectToDb,
 * readTables and closeConnection in that order and reports success by whether any table was read.
 * Connection errors reach callers only as messages through OnSqlConnectionException.
 */
using System;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;

namespace TelneRel.Data.DataSource.Interfaces_Abstract
{
    public abstract class InputSql : IInputDataSource
    {
        protected InputSql()
            : base()
        { }

        #region Variables

        protected DataSet _ds;
        protected DataTable _dt;
        protected string _sUname;
        protected string _sPword;
        protected string _sHost;
        protected string _sDbName;
        #endregion

        #region Events
        public delegate void OnSqlConnectionExceptionEventHandler(string sMessage);

        public event OnSqlConnectionExceptionEventHandler OnSqlConnectionException;
        #endregion

        #region DataPropertys

        public DataSet dsTables
        {
            get { return _ds; }
        }

        public string sUname
        {
            set { _sUname = value; }
        }

        public string sPword
        {
            set { _sPword = value; }
        }

        public string sHost
        {
            set { _sHost = value; }
        }
        public string sDbName
        {
            set { _sDbName = value; }
        }
        #endregion DataPropertys

        #region Commons
        public bool loadDataSource()
        {
            // Connection errors are reported through the event instead of being thrown; readTables
            // then finds no tables and false is returned.
            connectToDb();
            try
            {
                readTables();
                // The connection is closed only here, when at least one table was read. Only
                // DataException is turned into false; other exceptions reach the caller.
                if (_ds.Tables.Count > 0)
                {
                    closeConnection();
                    return true;
                }
                else
                    return false;
            }
            catch (DataException)
            {
                return false;
            }
        }
        abstract protected void connectToDb();

        abstract protected void closeConnection();

        abstract protected void readTables();


        /// <summary>
        /// Passes the message on to OnSqlConnectionException; with no handler attached the message
        /// is dropped.
        /// </summary>
        public void OnConnectEvent(Exception e)
        {
            if (OnSqlConnectionException == null)
                return;
            OnSqlConnectionException(e.Message);
        }
        #endregion


    }
}
