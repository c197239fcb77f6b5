using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.IO;
using System.Linq;
using TelneRel.Extensions;
using DJProLibrary.Databases.Abstracts;
using DJProLibrary.Databases.Engines;
using DJProLibrary.Databases.Inherited;
using DJProLibrary.Databases.Interfaces;
using DJProLibrary.Enumerations;
using DbAction = TelneRel.Data.DbManager.DbAction;

namespace DJProLibrary
{
    /// <summary>
    /// The radio's database: its tables loaded into rows and data tables, a current record that is
    /// edited and written with the current action, and, for the current table, the table manager
    /// that knows its codes and fields (CANFONTI songs, CATEGORI, CONFIG, DJJPRG schedules,
    /// advertising tables, other category tables as audio).
    /// </summary>
    public class DbManagerDJPro
    {
        /// <summary>The engines a radio database may sit on; here the native one is SQLite.</summary>
        public enum DataBaseEngineType { Native, SQLServer }

        public event OnErrorEventHandler OnError;
        public event OnLogToFileHandler OnLogToFile;
        public event OnMessageHandler OnMessage;
        public event OnMessageHandler OnWarning;

        private DataBaseEngineType engineType = DataBaseEngineType.Native;
        private SqliteEngine engine;
        private string table = "";
        private DataTable dataTable;
        private DbManager manager;

        public DbAction Action { get; set; }
        public DataRow CurrentRow { get; set; }

        /// <summary>The current table; setting it picks the table's manager.</summary>
        public string Table
        {
            get { return table; }
            set
            {
                table = value ?? "";
                manager = ManagerFor(table);
            }
        }

        /// <summary>The rows loaded for the current table; setting it makes that table current.</summary>
        public DataTable DataTable
        {
            get { return dataTable; }
            set
            {
                dataTable = value;
                if (value != null && !string.IsNullOrEmpty(value.TableName)) Table = value.TableName;
            }
        }

        public bool Lock
        {
            get { return engine != null && engine.Lock; }
            set { if (engine != null) engine.Lock = value; }
        }

        public string LockLastCode
        {
            get { return engine == null ? "" : engine.LockLastCode; }
            set { if (engine != null) engine.LockLastCode = value; }
        }

        public void SetDbEngineType(DataBaseEngineType type)
        {
            engineType = type;
        }

        private void Error(Exception ex)
        {
            if (OnError != null) OnError(ex);
        }

        /// <summary>Opens the database in the folder; gives its connection string, empty when it cannot be opened.</summary>
        public string OpenConnection(string databasePath)
        {
            try
            {
                if (engineType == DataBaseEngineType.SQLServer) throw new NotSupportedException("There is no SQL Server engine here.");
                engine = new SqliteEngine();
                engine.OnError += Error;
                string cs = engine.OpenConnection(databasePath);
                if (OnLogToFile != null) OnLogToFile(TelneRel.Logger.ENUM_LogType.DEBUG, "Database opened: " + cs);
                return cs;
            }
            catch (Exception ex)
            {
                engine = null;
                Error(ex);
                return "";
            }
        }

        public string GetConnectionString()
        {
            return engine == null ? "" : engine.GetConnectionString();
        }

        public string GetSingleDBField(string connectionString, string sql, string field)
        {
            return engine == null ? "" : engine.GetSingleDBField(connectionString, sql, field);
        }

        /// <summary>A copy that shares the connection and starts from the same table.</summary>
        public DbManagerDJPro Clone()
        {
            DbManagerDJPro copy = new DbManagerDJPro { engineType = engineType, engine = engine, Action = Action };
            copy.OnError += Error;
            copy.Table = Table;
            return copy;
        }

        public string[] GetTables()
        {
            try
            {
                return engine.GetTables();
            }
            catch (Exception ex)
            {
                Error(ex);
                return new string[0];
            }
        }

        public DataTable LoadTableToDataTable(string tableName)
        {
            try
            {
                return engine.Fill("SELECT * FROM " + tableName, tableName);
            }
            catch (Exception ex)
            {
                Error(ex);
                return null;
            }
        }

        /// <summary>The rows of a table, or of a whole SELECT.</summary>
        public List<DataRow> LoadTableToListDataRow(string tableOrSql)
        {
            return LoadTableToListDataRow(tableOrSql, "");
        }

        /// <summary>
        /// The rows of the table that the second argument selects: a whole SELECT, a WHERE clause
        /// or a bare condition; none gives every row. Null when the query fails.
        /// </summary>
        public List<DataRow> LoadTableToListDataRow(string tableName, string sqlOrFilter)
        {
            string sql = (sqlOrFilter ?? "").Trim();
            if (sql.Length == 0 && tableName.TrimStart().StartsWith("SELECT", StringComparison.OrdinalIgnoreCase)) sql = tableName;
            else if (sql.Length == 0) sql = "SELECT * FROM " + tableName;
            else if (!sql.StartsWith("SELECT", StringComparison.OrdinalIgnoreCase))
                sql = "SELECT * FROM " + tableName + (sql.StartsWith("WHERE", StringComparison.OrdinalIgnoreCase) ? " " : " WHERE ") + sql;
            try
            {
                return engine.Fill(sql, tableName.Contains(" ") ? "" : tableName).Rows.Cast<DataRow>().ToList();
            }
            catch (Exception ex)
            {
                Error(ex);
                return null;
            }
        }

        /// <summary>
        /// The categories with the archives every radio has and CATEGORI does not list: the songs
        /// (CANFONTI) and the advertising (PUBBLI).
        /// </summary>
        public List<DataRow> AddDefaultCategories(List<DataRow> rows)
        {
            DataTable categories = rows.Count > 0 ? rows[0].Table : new DataTable("CATEGORI");
            foreach (string column in new[] { "TABELLA", "DESCRIZ", "CODICETIPI" })
                if (!categories.Columns.Contains(column)) categories.Columns.Add(column, column == "CODICETIPI" ? typeof(double) : typeof(string));
            AddDefaultCategory(rows, categories, "CANFONTI", "Songs", EnumTypeDjjprg.Song);
            AddDefaultCategory(rows, categories, "PUBBLI", "Advertising", EnumTypeDjjprg.Advertising);
            return rows;
        }

        private static void AddDefaultCategory(List<DataRow> rows, DataTable categories, string tableName, string description, EnumTypeDjjprg type)
        {
            if (rows.Any(r => string.Equals(r["TABELLA"].ToString(), tableName, StringComparison.OrdinalIgnoreCase))) return;
            DataRow row = categories.NewRow();
            row["TABELLA"] = tableName;
            row["DESCRIZ"] = description;
            row["CODICETIPI"] = (double)type;
            rows.Add(row);
        }

        #region Current record

        /// <summary>A new, empty record of the current table.</summary>
        public void NewRow()
        {
            if (dataTable == null) dataTable = LoadTableToDataTable(table);
            CurrentRow = dataTable == null ? null : dataTable.NewRow();
        }

        /// <summary>The field of the current record as text; empty when there is no such field or value.</summary>
        public string GetValue(string field)
        {
            if (CurrentRow == null || !CurrentRow.Table.Columns.Contains(field) || CurrentRow[field] == DBNull.Value) return "";
            return Convert.ToString(CurrentRow[field], CultureInfo.InvariantCulture);
        }

        /// <summary>Sets a field of the current record from its text, in the column's type; a field the table lacks is left out.</summary>
        public void SetValue(string field, string value)
        {
            if (CurrentRow == null || !CurrentRow.Table.Columns.Contains(field)) return;
            Type type = CurrentRow.Table.Columns[field].DataType;
            if (value == null) CurrentRow[field] = DBNull.Value;
            else if (type == typeof(double)) CurrentRow[field] = value.ToDouble();
            else if (type == typeof(bool)) CurrentRow[field] = value.ToBool();
            else CurrentRow[field] = value;
        }

        public void BeginEdit()
        {
            if (CurrentRow != null) CurrentRow.BeginEdit();
        }

        public void EndEdit()
        {
            if (CurrentRow != null) CurrentRow.EndEdit();
        }

        /// <summary>Adds every field of the current record that the dictionary does not hold yet.</summary>
        public void FillData(ref Dictionary<string, string> dictionary)
        {
            if (CurrentRow == null) return;
            foreach (DataColumn column in CurrentRow.Table.Columns)
                if (!dictionary.ContainsKey(column.ColumnName) && CurrentRow[column] != DBNull.Value)
                    dictionary.Add(column.ColumnName, GetValue(column.ColumnName));
        }

        /// <summary>Writes the current record with the current action: Insert, Modify or Delete.</summary>
        public bool Execute()
        {
            return Execute(new Dictionary<string, string>());
        }

        /// <summary>As Execute, with more fields written beside the record's own.</summary>
        public bool Execute(Dictionary<string, string> extraFields)
        {
            if (engine == null || manager == null || CurrentRow == null) return false;
            Dictionary<string, string> uid = new Dictionary<string, string>();
            manager.FillDataUID(ref uid);
            Dictionary<string, string> values = new Dictionary<string, string>();
            FillData(ref values);
            foreach (KeyValuePair<string, string> extra in extraFields) values[extra.Key] = extra.Value;
            string code = manager.GetCode();
            bool done;
            switch (Action)
            {
                case DbAction.Insert:
                    done = engine.Insert(table, Action, values);
                    if (done && CurrentRow.RowState == DataRowState.Detached) CurrentRow.Table.Rows.Add(CurrentRow);
                    break;
                case DbAction.Modify:
                    done = engine.Modify(table, Action, values, manager.GetSQLAndCode(uid));
                    break;
                case DbAction.Delete:
                    done = engine.Delete(table, Action, manager.GetSQLAndCode(uid));
                    if (done && CurrentRow.RowState != DataRowState.Detached) CurrentRow.Delete();
                    break;
                default:
                    return false;
            }
            if (done && OnLogToFile != null) OnLogToFile(TelneRel.Logger.ENUM_LogType.INFO, Action + " " + table + " " + code);
            return done;
        }

        /// <summary>
        /// Points the file field of the current record at the folder of its category, moving or
        /// copying the file there as the operation says, and writes the new name to the row with
        /// the same code.
        /// </summary>
        public void UpdateFileName(string fileField, string codeField, DbManager.UpdateFileNameOperation operation)
        {
            string oldFile = GetValue(fileField);
            string folder = CategoryFolder(table);
            if (string.IsNullOrEmpty(oldFile) || string.IsNullOrEmpty(folder)) return;
            string newFile = Path.Combine(folder, Path.GetFileName(oldFile));
            if (newFile == oldFile) return;
            try
            {
                if (operation == DbManager.UpdateFileNameOperation.MoveTheFile && File.Exists(oldFile)) File.Move(oldFile, newFile);
                else if (operation == DbManager.UpdateFileNameOperation.CopyTheFile && File.Exists(oldFile)) File.Copy(oldFile, newFile);
                SetValue(fileField, newFile);
                engine.Run("UPDATE " + SqliteEngine.Name(table) + " SET " + SqliteEngine.Name(fileField) + " = @p0 WHERE " + SqliteEngine.Name(codeField) + " = @p1",
                    new Dictionary<string, string> { { fileField, newFile }, { codeField, GetValue(codeField) } });
            }
            catch (Exception ex)
            {
                Error(ex);
            }
        }

        private string CategoryFolder(string tableName)
        {
            DataTable rows = engine.Fill("SELECT PERCORSO FROM CATEGORI WHERE TABELLA = @p0", "CATEGORI", new Dictionary<string, string> { { "TABELLA", tableName } });
            return rows.Rows.Count == 0 ? "" : rows.Rows[0][0].ToString();
        }

        #endregion

        #region Handed on to the table manager

        private DbManager ManagerFor(string tableName)
        {
            string name = tableName.ToUpperInvariant();
            DbManager m;
            if (name == "CANFONTI") m = new DbManagerSong();
            else if (name == "CATEGORI") m = new DbManagerCategori();
            else if (name == "CONFIG") m = new DbManagerConfig();
            else if (name.StartsWith("DJJPRG")) m = new DbManagerDjjprg();
            else if (name == "PUBBLI" || IsAdvertising(tableName)) m = new DbManagerAdvertising();
            else m = new DbManagerAudio();
            m.Odbm = this;
            return m;
        }

        private bool IsAdvertising(string tableName)
        {
            if (engine == null || string.IsNullOrEmpty(tableName)) return false;
            try
            {
                DataTable type = engine.Fill("SELECT CODICETIPI FROM CATEGORI WHERE TABELLA = @p0", "CATEGORI", new Dictionary<string, string> { { "TABELLA", tableName } });
                return type.Rows.Count > 0 && type.Rows[0][0].ToString().ToDouble() == (double)EnumTypeDjjprg.Advertising;
            }
            catch (Exception)
            {
                return false;
            }
        }

        public string AssignNewCode(string tableName) { return manager.AssignNewCode(tableName); }

        public void FillDataUID(ref Dictionary<string, string> dictionary) { manager.FillDataUID(ref dictionary); }

        public string GetSQLAndCode(Dictionary<string, string> dictionary) { return manager.GetSQLAndCode(dictionary); }

        public object GetAllData() { return manager.GetAllData(); }

        public object GetAllDataFromDataRow(DataRow row) { return manager.GetAllDataFromDataRow(row); }

        public string GetFullFileName() { return manager.GetFullFileName(); }

        /// <summary>
        /// Writes an object's values into the current record through the table's manager. An
        /// audio file's tags (AudioTAGsDJPro), as an import gives them, fill the columns of an
        /// audio archive: code, name, file, genre and duration.
        /// </summary>
        public bool SetMultipleValue(object obj)
        {
            AudioTAGsDJPro tags = obj as AudioTAGsDJPro;
            if (tags == null) return manager.SetMultipleValue(obj);
            BeginEdit();
            SetValue("CODICE", tags.Code);
            SetValue("NOME", tags.Title);
            SetValue("PERCORSO", tags.File);
            SetValue("GENERE_", tags.Genre);
            SetValue("DURATA", tags.Duration.ToString(CultureInfo.InvariantCulture));
            SetValue("LASTCHANGE", DateTime.Now.ToOADate().ToString(CultureInfo.InvariantCulture));
            EndEdit();
            return true;
        }

        #endregion
    }
}
