// ReSharper disable VirtualMemberCallInContructor
// ReSharper disable once CheckNamespace

using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.IO;
using System.Linq;
using System.Reflection;

namespace TelneRel.Reflection
{
    public static class AssemblyHelper
    {
        /// <summary>
        /// Cached result of the directory scan; null means not scanned yet. AddPrefixToRemove and
        /// AddExclusions reset it so that the next GetAllTypes call rescans.
        /// </summary>
        private static IEnumerable<Type> typeList = null;

        /// <summary>
        /// File-name prefixes compared case-insensitively. A matching assembly is loaded, but its
        /// types are left out of the scan.
        /// </summary>
        private static IEnumerable<string> prefixToRemove = null;

        /// <summary>
        /// Patterns that IsNotReflected tests before an assembly is loaded. Entries with a star
        /// after the first character match by start and end; the rest match as substrings of the
        /// path.
        /// </summary>
        private static List<string> mExclusions = new List<string> { "bass*.dll", "Istrib.Sound.dll", "Istrib.Sound.Mp3.dll", "Microsoft.DirectX.dll", "Microsoft.DirectX.DirectSound.dll", "NAudio.dll", "NAudioStuff.dll", "yeti.mmedia.dll", "yeti.mp3.dll" };

        #region Public methods

        /// <summary>
        /// Replaces the whole prefix set with the given sequence rather than adding to it. It also
        /// drops the cached type list.
        /// </summary>
        public static void AddPrefixToRemove(IEnumerable<string> prefixToRemove)
        {
            typeList = null;
            AssemblyHelper.prefixToRemove = prefixToRemove;
        }

        /// <summary>
        /// Appends each pattern not already present, using exact, case-sensitive comparison. A null
        /// argument changes nothing and keeps the cache.
        /// </summary>
        public static void AddExclusions(List<string> exclusions)
        {
            if (mExclusions == null)
                return;
            if (exclusions == null)
                return;
            foreach (string item in exclusions)
                if (!mExclusions.Contains(item))
                    mExclusions.Add(item);
            typeList = null;
        }

        /// <summary>
        /// Filters the cached scan to types assignable to T, which includes T itself. The lazy
        /// Where is re-evaluated on each enumeration.
        /// </summary>
        public static IEnumerable<Type> GetAllTypes<T>() where T : class
        {
            return GetAllTypes().Where(t => typeof(T).IsAssignableFrom(t));
        }

        /// <summary>
        /// Keeps every non-interface type that implements a constructed form of the given open
        /// generic. For example, with typeof(IList&lt;&gt;), a class implementing IList&lt;int&gt;
        /// matches. Abstract classes are included.
        /// </summary>
        public static IEnumerable<Type> GetAllTypesImplementGenericInterace(Type genericInterface)
        {
            List<Type> ret = new List<Type>();
            foreach (var item in GetAllTypes())
            {
                if (!item.IsInterface && item.GetInterfaces().Any(i => i.IsGenericType && i.GetGenericTypeDefinition() == genericInterface))
                {
                    ret.Add(item);
                }
            }
            return ret;
        }

        /// <summary>
        /// Scans only the top level of the folder holding this assembly's file, not subdirectories.
        /// Any exception while handling a file skips that whole file silently. The list is built
        /// once and reused until an exclusion or prefix change clears it.
        /// </summary>
        public static IEnumerable<Type> GetAllTypes()
        {
            if (typeList != null)
                return typeList;

            var files = new List<string>(Directory.GetFiles(Path.GetDirectoryName(typeof(AssemblyHelper).Assembly.Location), "*.dll"));
            var toReturn = new List<Type>();

            foreach (var file in files)
            {
                try
                {
                    if (IsNotReflected(file))
                    {
                        continue;
                    }

                    // The prefix check comes after this load, so an assembly filtered by prefix is
                    // still loaded.
                    var assembly = Assembly.LoadFrom(file);

                    if (prefixToRemove != null)
                    {
                        bool shouldBeExcluded = false;
                        var filename = Path.GetFileName(file);
                        foreach (var prefix in prefixToRemove)
                        {
                            if (filename.StartsWith(prefix, StringComparison.InvariantCultureIgnoreCase))
                            {
                                shouldBeExcluded = true;
                                break;
                            }
                        }
                        if (shouldBeExcluded)
                        {
                            continue;
                        }
                    }

                    // If GetTypes throws, AddRange never runs and none of that file's types are
                    // kept.
                    toReturn.AddRange(assembly.GetTypes());
                }
                catch (Exception)
                {
                }
            }

            typeList = toReturn;

            return typeList;
        }
        #endregion Public methods
        #region Private methods

        /// <summary>
        /// Returns true when any exclusion pattern matches the given path; with no exclusions it
        /// returns false.
        /// </summary>
        private static bool IsNotReflected(string sAssemblyFilename)
        {
            if (mExclusions == null)
                return false;

            foreach (string exception in mExclusions)
            {
                int index = exception.IndexOf("*");

                // Example: for "bass*.dll" the index is 4, so start is "bass" and end is ".dll",
                // and "bassmix.dll" matches. Only the first star splits the pattern. A star at
                // index 0 falls to the substring branch, where it is searched for literally.
                if (index > 0)
                {
                    string start = exception.Substring(0, index);
                    string end = exception.Substring(index + 1);
                    string filename = Path.GetFileName(sAssemblyFilename);

                    if (filename.StartsWith(start, StringComparison.InvariantCultureIgnoreCase) && filename.EndsWith(end, StringComparison.InvariantCultureIgnoreCase))
                        return true;
                }
                else
                {
                    // Searches the full path, so a pattern such as "NAudio.dll" also matches
                    // "MyNAudio.dll". A match at index 0 does not count.
                    if (sAssemblyFilename.IndexOf(exception, StringComparison.InvariantCultureIgnoreCase) > 0)
                        return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Returns local time; if reading the time throws, the result is DateTime.MaxValue.
        /// </summary>
        public static DateTime AssemblyLastWriteTime(Assembly a)
        {
            try
            {
                return File.GetLastWriteTime(a.Location);
            }
            catch (Exception)
            {
                return DateTime.MaxValue;
            }
        }

        /// <summary>
        /// The version is read as days since the start of 2000 (Build) and two-second units
        /// (Revision). For example, Build 10 with Revision 1800 gives ten days plus 3600 seconds
        /// past that base.
        /// </summary>
        public static DateTime AssemblyBuildDate(Assembly a, bool forceFileDate = false)
        {
            var ver = a.GetName().Version;
            var buildDate = default(DateTime);

            // A forced file date, a Build below 730 or a zero Revision all use the file's write
            // time instead of the version.
            if (forceFileDate || ver.Build < 730 || ver.Revision == 0)
                buildDate = AssemblyLastWriteTime(a);
            else
            {
                buildDate = (new DateTime(2000, 1, 1, 0, 0, 0)).AddDays((double)ver.Build).AddSeconds((double)(ver.Revision * 2));

                // One hour is added when the derived time falls inside daylight saving for that
                // year.
                if (TimeZone.IsDaylightSavingTime(buildDate, TimeZone.CurrentTimeZone.GetDaylightChanges(buildDate.Year)))
                    buildDate = buildDate.AddHours(1);

                // A result in the future or before the base falls back to the file time.
                if (buildDate > DateTime.Now || buildDate < new DateTime(2000, 1, 1, 0, 0, 0))
                    buildDate = AssemblyLastWriteTime(a);
            }

            return buildDate;
        }

        /// <summary>
        /// Uses the same arithmetic from a caller-given start. The lower bound is still fixed at
        /// 2000 whatever startDate is, and an out-of-range result becomes default(DateTime).
        /// </summary>
        [Obsolete("TimeZone is obsolete")]
        public static DateTime AssemblyBuildDate(Version v, DateTime startDate)
        {
            var dt = startDate.AddDays((double)v.Build).AddSeconds((double)(v.Revision * 2));
            if (TimeZone.IsDaylightSavingTime(dt, TimeZone.CurrentTimeZone.GetDaylightChanges(dt.Year)))
                dt = dt.AddHours(1);
            if (dt > DateTime.Now || dt < new DateTime(2000, 1, 1, 0, 0, 0))
                dt = default(DateTime);
            return dt;
        }


        [Obsolete("TimeZone is obsolete")]
        public static DateTime AssemblyBuildDate(Version v)
        {
            var dt = (new DateTime(2000, 1, 1, 0, 0, 0)).AddDays((double)v.Build).AddSeconds((double)(v.Revision * 2));
            if (TimeZone.IsDaylightSavingTime(dt, TimeZone.CurrentTimeZone.GetDaylightChanges(dt.Year)))
                dt = dt.AddHours(1);
            if (dt > DateTime.Now || dt < new DateTime(2000, 1, 1, 0, 0, 0))
                dt = default(DateTime);
            return dt;
        }

        /// <summary>
        /// Walks the reference graph depth-first with an explicit stack, starting at Level 0 for
        /// the target. The Hashtable keyed by full name visits each assembly once, keeping the
        /// level of the first visit. An assembly that fails to load throws out of the method.
        /// </summary>
        private static ArrayList GetAllAssemblyReferenceInfo(string targetAssemblyPath)
        {
            Hashtable ht = new Hashtable();
            ArrayList arrInfo = new ArrayList();
            Stack st = new Stack();
            Assembly asm = Assembly.LoadFrom(targetAssemblyPath);
            st.Push(new Info(asm.ToString(), 0));
            while (st.Count > 0)
            {
                Info info = (Info)st.Pop();
                if (ht.ContainsKey(info.Name) == false)
                {
                    ht.Add(info.Name, info.Name);
                    arrInfo.Add(info);
                    Assembly infoAsm = System.Reflection.Assembly.Load(info.Name);
                    AssemblyName[] asmNames = infoAsm.GetReferencedAssemblies();
                    // Pushes references in reverse so that they are popped in their declared
                    // order.
                    for (int i = asmNames.Length - 1; i >= 0; i--)
                        st.Push(new Info(asmNames[i].ToString(), info.Level + 1));
                }
            }
            return arrInfo;
        }

        /// <summary>
        /// Reads PE headers to see whether the file carries a CLR runtime header. Any read or
        /// format failure returns false, but a missing or unreadable file throws from the
        /// FileStream constructor, which sits outside the try blocks.
        /// </summary>
        public static bool IsDotNetAssembly(string fileName)
        {
            using (FileStream stream = new FileStream(fileName, FileMode.Open, FileAccess.Read))
            {
                try
                {
                    using (var reader = new BinaryReader(stream))
                    {
                        try
                        {
                            stream.Position = 0x3c;
                            uint peOffset = reader.ReadUInt16();
                            // Skipping 24 bytes passes the 4-byte PE signature and the 20-byte
                            // COFF header, landing on the optional header's magic.
                            stream.Position = peOffset + 24;

                            UInt32 peHead = reader.ReadUInt16();
                            int clrOffset = -1;
                            // Magic 0x10b (PE32) and 0x20b (PE32+) place the data directories at
                            // different offsets in the optional header.
                            if (peHead == 0x010b)
                                clrOffset = 0x60;
                            else if (peHead == 0x020b)
                                clrOffset = 0x70;
                            else
                                throw new Exception("Invalid Image Format");

                            // Adding 0x70 to the directory start reaches entry 14, the CLR runtime
                            // header, whose address is nonzero only for managed images.
                            stream.Position = (peOffset + 24 + clrOffset + 0x70);
                            UInt32 res = reader.ReadUInt32();

                            return (uint)res != 0;
                        }
                        catch (Exception) { }
                        finally
                        {
                            reader.Close();
                        }
                    }
                }
                catch (Exception) { }
                finally
                {
                    stream.Close();
                }

                return false;
            }
        }

        #endregion Private methods
    }

    /// <summary>
    /// Holds an assembly full name and its depth from the target in the reference walk.
    /// </summary>
    public class Info
    {
        public readonly string Name;
        public readonly int Level;
        public Info(string _name, int _level)
        {
            Name = _name;
            Level = _level;
        }
    }
}
