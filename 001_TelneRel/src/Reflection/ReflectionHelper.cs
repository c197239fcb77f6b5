/*
 * Copies property values between two objects by reflection, pairing properties that have the same
 * name and exactly the same public type, where the source can be read and the target written. Each
 * pair is copied on its own, and a failing get or set is skipped silently. A null argument means
 * nothing is copied.
 */
using System;
using System.Linq;
using System.Reflection;

// ReSharper disable once CheckNamespace

namespace TelneRel.Reflection
{
    public class ReflectionHelper
    {
        /// <summary>
        /// Private pair holding the matched source and target PropertyInfo.
        /// </summary>
        private struct Tuple<X, Y>
        {
            public X Item1;
            public Y Item2;

            public Tuple(X item1, Y item2)
            {
                Item1 = item1;
                Item2 = item2;
            }
        }

        public static void CopyProperties(object source, object target)
        {
            if (source == null || target == null)
                return;

            PropertyInfo[] sourceProps = source.GetType().GetProperties();
            PropertyInfo[] targetProps = target.GetType().GetProperties();
            // A cross join of both property lists with an ordinal, case-sensitive name test.
            // Indexers named Item can pair up, but GetValue with no index arguments throws for
            // them and the catch skips them.
            var matches =
                (
                    from s in sourceProps
                    from t in targetProps
                    where s.Name == t.Name
                    where s.CanRead
                    where t.CanWrite
                    where s.PropertyType.IsPublic || s.PropertyType.IsNestedPublic
                    where t.PropertyType.IsPublic || t.PropertyType.IsNestedPublic
                    where s.PropertyType == t.PropertyType
                    select new Tuple<PropertyInfo, PropertyInfo>(s, t)
                ).ToList();

            foreach (var match in matches)
            {
                try
                {
                    match.Item2.SetValue(target, match.Item1.GetValue(source, null), null);
                }
                catch (Exception)
                {
                }
            }
        }
    }
}
