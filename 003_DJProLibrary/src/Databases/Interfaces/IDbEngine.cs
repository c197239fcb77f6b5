/*
 * Internal contract for a database engine. It covers opening and closing a connection, running raw
 * SQL, asking about tables and fields, and inserting, modifying or deleting rows, with error and
 * progress events.
 */
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using TelneRel.Data;

namespace DJProLibrary.Databases.Interfaces;

internal interface IDbEngine
{
	/// <summary>
	/// Lock and LockLastCode are a settable pair of values; nothing in the interface ties them to
	/// any other member.
	/// </summary>
	bool Lock { get; set; }

	string LockLastCode { get; set; }

	event OnErrorEventHandler OnError;

	event OnProgressHandler OnProgress;

	/// <summary>
	/// Takes its own connection string as an argument instead of using the one set up by
	/// OpenConnection.
	/// </summary>
	string GetSingleDBField(string ConnectionString, string sCommand, string sField);

	string GetConnectionString();

	DbDataReader ExecuteReader(string SQLString);

	bool ExecuteNonQuery(string sql);

	string OpenConnection(string databasePath);

	bool CloseConnection();

	string[] GetColumns(string table);

	bool Pack(string sourceTable);

	/// <summary>
	/// Each edit takes a DbAction from TelneRel.Data, so callers state the action alongside the
	/// table and values.
	/// </summary>
	bool Insert(string currentTable, TelneRel.Data.DbManager.DbAction Action, Dictionary<string, string> updateValues);

	bool Modify(string currentTable, TelneRel.Data.DbManager.DbAction Action, Dictionary<string, string> updateValues, string sConditions);

	bool Delete(string currentTable, TelneRel.Data.DbManager.DbAction Action, string sConditions);

	void MakeRoomForNewCode(string table, string filter, string field, string newCode);

	/// <summary>
	/// Dialect hooks return the engine's wildcard character and its case-insensitive comparison
	/// operator, so callers can build filters without knowing the engine.
	/// </summary>
	string GetWildChar();

	string GetCaseInsensitiveOp();

	string[] GetTables();

	bool TableExists(string table);

	bool FieldExists(string table, string field);

	bool ResetLastPassages(string table, Dictionary<string, string> updateValues);

	bool IsAReservedWord(string table);

	bool CreateTable(string table);

	/// <summary>
	/// The CreateTable overloads add, in turn, a DataTable for the layout and then a primary key
	/// name.
	/// </summary>
	bool CreateTable(string table, DataTable dataTable);

	bool CreateTable(string table, DataTable dataTable, string primaryKey);

	bool CloneTable(string source, string dest);

	bool DeleteTableIndexes(string table);
}
