// Stands in for the MySQLDriverCS library, which no registry serves: the members TelneRel's
// MySqlManager calls, each handed on to the served MySqlConnector. Parameters keep their "?name" form,
// which MySqlConnector takes as it is.
using System;
using System.Data;
using System.Data.Common;
using System.Linq;
using MySqlConnector;

namespace MySQLDriverCS
{
    /// <summary>The text of a connection to a server's database.</summary>
    public class MySQLConnectionString
    {
        public MySQLConnectionString(string server, string database, string user, string password, int port)
        {
            // The connection takes part in no ambient transaction, as the library it stands in for never did.
            AsString = new MySqlConnectionStringBuilder { Server = server, Port = (uint)port, Database = database ?? string.Empty, UserID = user, Password = password, AutoEnlist = false }.ConnectionString;
        }

        public string AsString { get; private set; }
    }

    public class MySQLConnection : IDisposable
    {
        internal readonly MySqlConnection Connection;

        public MySQLConnection(string connectionString) { Connection = new MySqlConnection(connectionString); }

        public ConnectionState State { get { return Connection.State; } }
        public string Database { get { return Connection.Database; } }
        public void Open() { Connection.Open(); }
        public void Close() { Connection.Close(); }
        public void Dispose() { Connection.Dispose(); }
    }

    public class MySQLParameter
    {
        public MySQLParameter(string name, object value)
        {
            ParameterName = name;
            Value = value;
        }

        public string ParameterName { get; private set; }
        public object Value { get; private set; }
    }

    /// <summary>The parameters of a command.</summary>
    public class MySQLParameterCollection
    {
        private readonly MySqlCommand command;

        internal MySQLParameterCollection(MySqlCommand command) { this.command = command; }

        public void Add(MySQLParameter parameter) { command.Parameters.AddWithValue(parameter.ParameterName, parameter.Value); }
    }

    public class MySQLCommand : IDisposable
    {
        private readonly MySqlCommand command = new MySqlCommand();
        private MySQLConnection connection;

        public MySQLCommand() { Parameters = new MySQLParameterCollection(command); }

        public MySQLCommand(string sql, MySQLConnection connection) : this()
        {
            CommandText = sql;
            Connection = connection;
        }

        public MySQLConnection Connection
        {
            get { return connection; }
            set { connection = value; command.Connection = value == null ? null : value.Connection; }
        }

        public string CommandText { get { return command.CommandText; } set { command.CommandText = value; } }
        public CommandType CommandType { get { return command.CommandType; } set { command.CommandType = value; } }
        public MySQLParameterCollection Parameters { get; private set; }

        public DbDataReader ExecuteReader() { FillByPosition(); return command.ExecuteReader(); }
        public int ExecuteNonQuery() { return command.ExecuteNonQuery(); }
        public void Dispose() { command.Dispose(); }

        /// <summary>
        /// A stored procedure's arguments are filled by the parameters' position, whatever their names
        /// (MySqlConnector would match them by name): the procedure is called as CALL name(?a, ?b, ...).
        /// </summary>
        private void FillByPosition()
        {
            if (command.CommandType != CommandType.StoredProcedure) return;
            command.CommandType = CommandType.Text;
            command.CommandText = "CALL " + command.CommandText + "(" + string.Join(", ", command.Parameters.Cast<MySqlParameter>().Select(p => p.ParameterName)) + ")";
        }
    }
}
