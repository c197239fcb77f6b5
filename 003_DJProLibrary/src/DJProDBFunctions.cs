/*
 * Helps build database statements. QuoteField wraps a value in single quotes only for the GIORNO
 * field of the DJJPRGIO table and returns every other value unchanged. IsDBNativeDAO treats a path
 * as native unless it carries connection-string markers.
 */
using TelneRel.Encodings;
using TelneRel.Extensions;
using System;
using System.Data.OleDb;

namespace DJProLibrary
{
    static public class DJProDBFunctions
    {
        public static string QuoteField(string table, string field, string value)
        {
            switch (table.ToUpper())
            {
                case "DJJPRGIO":
                    switch (field.ToUpper())
                    {
                        case "GIORNO":
                            return value.Quote("'");
                    }
                    break;
                default:
                    break;
            }
            return value;
        }
        public static bool IsDBNativeDAO(string databasePath)
        {
            if (string.IsNullOrEmpty(databasePath)) return true;
            // Any one marker is enough, so "DRIVER={x};" gives false. Matching is case-sensitive,
            // so a lowercase "driver=" still returns true.
            if (databasePath.IndexOf("{") >= 0 || databasePath.IndexOf("ODBC;") >= 0 || databasePath.IndexOf("DRIVER") >= 0 || databasePath.IndexOf("DATA SOURCE=") >= 0) return false;
            return true;
        }
    }
}
