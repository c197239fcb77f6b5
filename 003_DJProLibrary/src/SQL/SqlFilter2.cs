using System;
using System.Collections.Generic;
using System.Globalization;
using TelneRel.Extensions;

namespace DJProLibrary.SQL
{
    /// <summary>
    /// The SELECT of a table's rows that meet every filter added. A value is written as a number
    /// when its type is numeric, else as a quoted string with its quotes doubled.
    /// </summary>
    public class SqlFilter2
    {
        private readonly List<string> conditions = new List<string>();

        public string Table { get; set; }

        public void AddFilter(string field, SqlOperators op, string value, Type type)
        {
            bool numeric = type == typeof(double) || type == typeof(float) || type == typeof(int) || type == typeof(long) || type == typeof(decimal);
            string text = numeric ? value.ToDouble().ToString(CultureInfo.InvariantCulture) : "'" + (value ?? "").Replace("'", "''") + "'";
            string likeText = "'" + (value ?? "").Replace("'", "''");
            switch (op)
            {
                case SqlOperators.Greater: conditions.Add(field + " > " + text); break;
                case SqlOperators.Less: conditions.Add(field + " < " + text); break;
                case SqlOperators.GreaterOrEqual: conditions.Add(field + " >= " + text); break;
                case SqlOperators.LessOrEqual: conditions.Add(field + " <= " + text); break;
                case SqlOperators.NotEqual: conditions.Add(field + " <> " + text); break;
                case SqlOperators.StartsLike: conditions.Add(field + " LIKE " + likeText + "%'"); break;
                case SqlOperators.EndsLike: conditions.Add(field + " LIKE '%" + likeText.Substring(1) + "'"); break;
                case SqlOperators.Like: conditions.Add(field + " LIKE '%" + likeText.Substring(1) + "%'"); break;
                case SqlOperators.NotLike: conditions.Add(field + " NOT LIKE '%" + likeText.Substring(1) + "%'"); break;
                default: conditions.Add(field + " = " + text); break;
            }
        }

        public string GetSQLString()
        {
            return "SELECT * FROM " + Table + (conditions.Count > 0 ? " WHERE " + string.Join(" AND ", conditions) : "");
        }
    }
}
