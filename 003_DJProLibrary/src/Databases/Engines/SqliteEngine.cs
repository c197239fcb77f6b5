using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using Mono.Data.Sqlite;
using TelneRel.Extensions;
using DJProLibrary.Databases.Interfaces;
using DbAction = TelneRel.Data.DbManager.DbAction;

namespace DJProLibrary.Databases.Engines
{
    /// <summary>
    /// The radio's database as one SQLite file (DJPro.db) in its database folder, in place of the
    /// Jet/dBase tables of Windows. The library's Jet SQL is translated where SQLite differs
    /// (TOP n, one-argument ISNULL; VAL is a function of the connection), and numeric columns
    /// come back as double, as the code reads them.
    /// </summary>
    internal class SqliteEngine : IDbEngine
    {
        public const string DatabaseFile = "DJPro.db";

        private SqliteConnection connection;

        public bool Lock { get; set; }
        public string LockLastCode { get; set; } = "";

        public event OnErrorEventHandler OnError;
        public event OnProgressHandler OnProgress;

        static SqliteEngine()
        {
            SqliteFunction.RegisterFunction(typeof(ValFunction));
        }

        /// <summary>Jet's VAL: the number at the start of the text, 0 when there is none.</summary>
        [SqliteFunction(Name = "VAL", Arguments = 1, FuncType = FunctionType.Scalar)]
        private class ValFunction : SqliteFunction
        {
            public override object Invoke(object[] args)
            {
                Match m = Regex.Match(Convert.ToString(args[0]) ?? "", @"^\s*[-+]?\d*\.?\d+");
                return m.Success ? m.Value.ToDouble() : 0d;
            }
        }

        /// <summary>Jet SQL in SQLite's words: "SELECT TOP n" becomes a LIMIT, "ISNULL(x)" becomes "(x) IS NULL".</summary>
        internal static string Translate(string sql)
        {
            Match top = Regex.Match(sql, @"^\s*SELECT\s+TOP\s+(\d+)\s+", RegexOptions.IgnoreCase);
            if (top.Success)
                sql = "SELECT " + sql.Substring(top.Length).TrimEnd().TrimEnd(';') + " LIMIT " + top.Groups[1].Value;
            return Regex.Replace(sql, @"\bISNULL\s*\(([^(),]+)\)", "($1) IS NULL", RegexOptions.IgnoreCase);
        }

        private void Error(Exception ex)
        {
            if (OnError != null) OnError(ex);
        }

        private SqliteCommand Command(string sql, Dictionary<string, string> values)
        {
            SqliteCommand cmd = connection.CreateCommand();
            cmd.CommandText = Translate(sql);
            if (values != null)
                foreach (KeyValuePair<string, string> v in values.Select((v, i) => new KeyValuePair<string, string>("@p" + i, v.Value)))
                    cmd.Parameters.AddWithValue(v.Key, (object)v.Value ?? DBNull.Value);
            return cmd;
        }

        public string OpenConnection(string databasePath)
        {
            string file = Path.Combine(databasePath ?? "", DatabaseFile);
            // A missing database is reported, not created empty.
            if (!File.Exists(file)) throw new FileNotFoundException("The radio's database is missing.", file);
            // The radio's database takes part in no ambient transaction of the calling thread.
            connection = new SqliteConnection("Data Source=" + file + ";Enlist=N");
            connection.Open();
            return connection.ConnectionString;
        }

        public bool CloseConnection()
        {
            if (connection != null) connection.Close();
            return true;
        }

        public string GetConnectionString()
        {
            return connection == null ? "" : connection.ConnectionString;
        }

        public string GetSingleDBField(string ConnectionString, string sCommand, string sField)
        {
            try
            {
                using (SqliteConnection own = new SqliteConnection(ConnectionString))
                {
                    own.Open();
                    using (SqliteCommand cmd = own.CreateCommand())
                    {
                        cmd.CommandText = Translate(sCommand);
                        using (SqliteDataReader reader = cmd.ExecuteReader())
                            return reader.Read() ? Convert.ToString(reader[sField], System.Globalization.CultureInfo.InvariantCulture) : "";
                    }
                }
            }
            catch (Exception ex)
            {
                Error(ex);
                return "";
            }
        }

        public DbDataReader ExecuteReader(string SQLString)
        {
            return Command(SQLString, null).ExecuteReader();
        }

        /// <summary>The rows the query gives, numeric columns as double.</summary>
        internal DataTable Fill(string sql, string tableName, Dictionary<string, string> values = null)
        {
            DataTable table = new DataTable(tableName);
            using (SqliteCommand cmd = Command(sql, values))
            using (SqliteDataReader reader = cmd.ExecuteReader())
            {
                for (int i = 0; i < reader.FieldCount; i++)
                {
                    string declared = reader.GetDataTypeName(i).ToUpperInvariant();
                    bool numeric = Regex.IsMatch(declared, "INT|REAL|FLOA|DOUB|NUM|DEC");
                    table.Columns.Add(reader.GetName(i), numeric ? typeof(double) : declared.Contains("BOOL") ? typeof(bool) : typeof(string));
                }
                while (reader.Read())
                {
                    object[] row = new object[reader.FieldCount];
                    for (int i = 0; i < row.Length; i++)
                        row[i] = reader.IsDBNull(i) ? DBNull.Value
                            : table.Columns[i].DataType == typeof(double) ? (object)Convert.ToString(reader.GetValue(i), System.Globalization.CultureInfo.InvariantCulture).ToDouble()
                            : table.Columns[i].DataType == typeof(bool) ? (object)Convert.ToString(reader.GetValue(i)).ToBool()
                            : Convert.ToString(reader.GetValue(i), System.Globalization.CultureInfo.InvariantCulture);
                    table.Rows.Add(row);
                }
            }
            table.AcceptChanges();
            return table;
        }

        public bool ExecuteNonQuery(string sql)
        {
            try
            {
                using (SqliteCommand cmd = Command(sql, null)) cmd.ExecuteNonQuery();
                return true;
            }
            catch (Exception ex)
            {
                Error(ex);
                return false;
            }
        }

        internal bool Run(string sql, Dictionary<string, string> values)
        {
            try
            {
                using (SqliteCommand cmd = Command(sql, values)) cmd.ExecuteNonQuery();
                return true;
            }
            catch (Exception ex)
            {
                Error(ex);
                return false;
            }
        }

        internal static string Name(string identifier)
        {
            return "\"" + identifier.Replace("\"", "\"\"") + "\"";
        }

        /// <summary>
        /// The values with a BOOLEAN column's text ("True", "False") as 1 or 0: SQLite keeps that as a number,
        /// which reads back as a bool, where the text would read back as false.
        /// </summary>
        private Dictionary<string, string> BoolsAsNumbers(string table, Dictionary<string, string> values)
        {
            HashSet<string> bools = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
            using (SqliteCommand cmd = Command("PRAGMA table_info(" + Name(table) + ")", null))
            using (SqliteDataReader reader = cmd.ExecuteReader())
                while (reader.Read())
                    if (Convert.ToString(reader["type"]).ToUpperInvariant().Contains("BOOL")) bools.Add(Convert.ToString(reader["name"]));
            return values.ToDictionary(v => v.Key, v => bools.Contains(v.Key) && v.Value != null ? (v.Value.ToBool() ? "1" : "0") : v.Value);
        }

        public bool Insert(string currentTable, DbAction Action, Dictionary<string, string> updateValues)
        {
            updateValues = BoolsAsNumbers(currentTable, updateValues);
            string fields = string.Join(", ", updateValues.Keys.Select(Name));
            string values = string.Join(", ", updateValues.Keys.Select((k, i) => "@p" + i));
            return Run("INSERT INTO " + Name(currentTable) + " (" + fields + ") VALUES (" + values + ")", updateValues);
        }

        public bool Modify(string currentTable, DbAction Action, Dictionary<string, string> updateValues, string sConditions)
        {
            updateValues = BoolsAsNumbers(currentTable, updateValues);
            string set = string.Join(", ", updateValues.Keys.Select((k, i) => Name(k) + " = @p" + i));
            return Run("UPDATE " + Name(currentTable) + " SET " + set + " " + sConditions, updateValues);
        }

        public bool Delete(string currentTable, DbAction Action, string sConditions)
        {
            return Run("DELETE FROM " + Name(currentTable) + " " + sConditions, null);
        }

        public string[] GetColumns(string table)
        {
            using (SqliteCommand cmd = Command("SELECT * FROM " + Name(table) + " LIMIT 0", null))
            using (SqliteDataReader reader = cmd.ExecuteReader())
                return Enumerable.Range(0, reader.FieldCount).Select(reader.GetName).ToArray();
        }

        /// <summary>SQLite frees deleted rows when it is vacuumed.</summary>
        public bool Pack(string sourceTable)
        {
            return ExecuteNonQuery("VACUUM");
        }

        /// <summary>Moves every code from newCode on up by one, so that newCode is free.</summary>
        public void MakeRoomForNewCode(string table, string filter, string field, string newCode)
        {
            Dictionary<string, string> code = new Dictionary<string, string> { { field, newCode } };
            string where = string.IsNullOrEmpty(filter) ? " WHERE " : " " + filter + " AND ";
            Run("UPDATE " + Name(table) + " SET " + Name(field) + " = " + Name(field) + " + 1" + where + Name(field) + " >= @p0", code);
        }

        public string GetWildChar() { return "%"; }

        public string GetCaseInsensitiveOp() { return "LIKE"; }

        public string[] GetTables()
        {
            return Fill("SELECT name FROM sqlite_master WHERE type = 'table' ORDER BY name", "tables").Rows.Cast<DataRow>().Select(r => (string)r[0]).ToArray();
        }

        public bool TableExists(string table)
        {
            return GetTables().Any(t => string.Equals(t, table, StringComparison.OrdinalIgnoreCase));
        }

        public bool FieldExists(string table, string field)
        {
            return TableExists(table) && GetColumns(table).Any(c => string.Equals(c, field, StringComparison.OrdinalIgnoreCase));
        }

        /// <summary>Sets the given columns (the last-played ones) to the given values in every row.</summary>
        public bool ResetLastPassages(string table, Dictionary<string, string> updateValues)
        {
            return Modify(table, DbAction.Modify, updateValues, "");
        }

        public bool IsAReservedWord(string table)
        {
            return new[] { "SELECT", "TABLE", "ORDER", "GROUP", "WHERE", "INDEX", "KEY", "VALUES" }.Contains(table.ToUpperInvariant());
        }

        public bool CreateTable(string table)
        {
            return CreateTable(table, new DataTable(table));
        }

        public bool CreateTable(string table, DataTable dataTable)
        {
            return CreateTable(table, dataTable, null);
        }

        public bool CreateTable(string table, DataTable dataTable, string primaryKey)
        {
            List<string> columns = dataTable.Columns.Cast<DataColumn>()
                .Select(c => Name(c.ColumnName) + (c.DataType == typeof(string) ? " TEXT" : c.DataType == typeof(bool) ? " BOOLEAN" : " REAL")
                    + (string.Equals(c.ColumnName, primaryKey, StringComparison.OrdinalIgnoreCase) ? " PRIMARY KEY" : "")).ToList();
            if (columns.Count == 0) columns.Add("ID INTEGER PRIMARY KEY");
            return ExecuteNonQuery("CREATE TABLE " + Name(table) + " (" + string.Join(", ", columns) + ")");
        }

        public bool CloneTable(string source, string dest)
        {
            return ExecuteNonQuery("CREATE TABLE " + Name(dest) + " AS SELECT * FROM " + Name(source));
        }

        public bool DeleteTableIndexes(string table)
        {
            foreach (DataRow index in Fill("SELECT name FROM sqlite_master WHERE type = 'index' AND sql IS NOT NULL AND tbl_name = @p0", "indexes", new Dictionary<string, string> { { "table", table } }).Rows)
                if (!ExecuteNonQuery("DROP INDEX " + Name((string)index[0]))) return false;
            return true;
        }
    }
}
