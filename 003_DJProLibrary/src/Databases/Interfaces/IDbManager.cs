/*
 * Public, disposable contract for a record manager. It builds SQL and codes from field
 * dictionaries, assigns new codes, and turns DataRow values into objects or Djjprg items.
 */
using System;
using System.Collections.Generic;
using System.Data;
using DJProLibrary.Databases.Structures;

namespace DJProLibrary.Databases.Interfaces;

public interface IDbManager : IDisposable
{
	DbManagerDJPro odbm { get; set; }

	string GetSQLAndCode(Dictionary<string, string> dictionary);

	string AssignNewCode(string sDBTable);

	void FillDataUID(ref Dictionary<string, string> dictionary);

	bool SetMultipleValue(object obj);

	void UpdateFileName(bool MoveThefile);

	string GetCode();

	string GetCodeField();

	string GetDescription();

	string GetFullFileName();

	object GetAllData();

	object GetAllDataFromDataRow(DataRow row);

	Djjprg DataRowToDjjprg(DataRow row);
}
