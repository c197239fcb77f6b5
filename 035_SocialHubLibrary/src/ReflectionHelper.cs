/*
 * Finds plugin classes at run time. InitSources and InitTargets gather the DLLs in the startup
 * folder's BIN subfolder and in the startup folder, plus the executable. They load each .NET
 * assembly not on the exclusion list and collect every concrete type assignable to ISource or
 * ITarget. GetSources and GetTargets then turn each collected type into a new instance through
 * CreateSource or CreateTarget, dropping any that cannot be built. A failure in one assembly skips
 * only that assembly, and each call repeats the whole scan.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading.Tasks;

using TelneRel.Reflection;
using TelneRel.Functions.File;

namespace SocialHubLibrary
{
    /// <summary>
    /// Implementation of Reflection performance 
    /// </summary>
    public class ReflectionHelper
    {

		/// <summary>
		/// IsNotReflected tests these names as case-insensitive substrings of each candidate path,
		/// and a matching DLL is never loaded or scanned.
		/// </summary>
		private static readonly List<string> Exclusions = new List<string>()
		{
			"Istrib.Sound.dll",
			"Istrib.Sound.Mp3.dll",
			"Microsoft.DirectX.dll",
			"Microsoft.DirectX.DirectSound.dll",
			"NAudio.dll",
			"NAudioStuff.dll",
			"yeti.mmedia.dll",
			"yeti.mp3.dll"
		};

        /// <summary>
        /// View ISouce item
        /// </summary>
        /// <returns></returns>
        private static List<Type> InitSources()
        {
            List<Type> lType = new List<Type>();
            List<string> lAssemblies = new  List<string>();
            // The BIN folder is optional and is listed first, then the startup folder, then the
            // executable itself, and types are collected in that order.
            string sPathAssemblyBIN = Path.Combine(System.Windows.Forms.Application.StartupPath, "BIN");
            //Add reference to external shared directory
            if (Directory.Exists(sPathAssemblyBIN))
                lAssemblies.AddRange(Directory.GetFiles(LibFile.AddSlash(sPathAssemblyBIN), "*.dll"));
            //Add reference to internal directory
            lAssemblies.AddRange(Directory.GetFiles(LibFile.AddSlash(System.Windows.Forms.Application.StartupPath), "*.dll"));
            lAssemblies.Add(System.Windows.Forms.Application.ExecutablePath);

            if (lAssemblies == null)
                return lType;

            Type tInterfaceType = typeof(ISource);
            foreach (string sAssembly in lAssemblies)
            {
                if (string.IsNullOrEmpty(sAssembly)) 
                    continue;
                try
                {
                    if(!File.Exists(sAssembly))
                        continue;
                    // Native DLLs are filtered out here, before Assembly.LoadFrom, which would
                    // throw BadImageFormatException on them.
                    if (!AssemblyHelper.IsDotNetAssembly(sAssembly)) 
                        continue;
                    if (IsNotReflected(sAssembly))
                         continue;

                    // An assembly loaded this way cannot be unloaded from the default application
                    // domain, so every scanned plugin DLL stays in the process after the scan.
                    Assembly assembly = Assembly.LoadFrom(sAssembly);
                    if (assembly == null)
                        continue;

                    // If any type cannot be loaded, GetTypes throws ReflectionTypeLoadException.
                    // The catch below then skips this assembly entirely, including its loadable
                    // types.
                    Type[] types = assembly.GetTypes();
                    if (types == null)
                        continue;

                    foreach (Type tType in types)
                    {
                            // Abstract classes and interfaces cannot be instantiated, so only
                            // concrete types go on. The non-short-circuit | gives the same result
                            // here because both operands are plain property reads.
                            if (tType.IsAbstract | tType.IsInterface)
                                continue;
                            // True for a class that implements ISource directly or through a base
                            // class.
                            if (!tInterfaceType.IsAssignableFrom(tType)) 
                                continue;
                            lType.Add(tType);
                    }
                    types = null;
                    assembly = null;
                }
                catch { }
            }
            // cleaner memory
            lAssemblies = null;
            tInterfaceType = null;
            return lType;
        }

        /// <summary>
        ///     Get all sources in all plugins
        /// </summary>
        /// <returns>List of Source</returns>
        public static List<ISource> GetSources()
        {
            List<ISource> lSource = new List<ISource>();
            List<Type> lType = InitSources();
            if (lType == null || !lType.Any())
                return lSource;

            foreach (var type in lType)
            {
                if (type == null)
                    continue;
                // Each call builds a new instance per type, so two calls to GetSources return
                // distinct objects. Types that CreateSource cannot build come back null and are
                // left out.
                ISource source = CreateSource(type);
                if (source == null)
                    continue;
                lSource.Add(source);
            }
            // cleaner memory
            lType = null;
            return lSource;
        }
        //------------------------------------------------

        /// <summary>
        ///     View ITarget item
        /// </summary>
        /// <returns></returns>
        private static List<Type> InitTargets()
        {
            List<Type> lType = new List<Type>();
            List<string> lAssemblies = new List<string>();
            string sPathAssemblyBIN = Path.Combine(System.Windows.Forms.Application.StartupPath, "BIN");
            //Add reference to external shared directory
            if (Directory.Exists(sPathAssemblyBIN))
                lAssemblies.AddRange(Directory.GetFiles(LibFile.AddSlash(sPathAssemblyBIN), "*.dll"));
            //Add reference to internal directory
            lAssemblies.AddRange(Directory.GetFiles(LibFile.AddSlash(System.Windows.Forms.Application.StartupPath), "*.dll"));
            lAssemblies.Add(System.Windows.Forms.Application.ExecutablePath);

            if (lAssemblies == null)
                return lType;

            // The scan is the same as in InitSources and differs only in the interface tested, so
            // a class implementing both ISource and ITarget is returned by both.
            Type tInterfaceType = typeof(ITarget);
            foreach (string sAssembly in lAssemblies)
            {
                if (string.IsNullOrEmpty(sAssembly))
                    continue;
                try
                {
                    if (!File.Exists(sAssembly))
                        continue;
                    if (!AssemblyHelper.IsDotNetAssembly(sAssembly))
                        continue;
                    if (IsNotReflected(sAssembly))
                        continue;
                    Assembly assembly = Assembly.LoadFrom(sAssembly);
                    if (assembly == null)
                        continue;

                    Type[] types = assembly.GetTypes();
                    if (types == null)
                        continue;

                    foreach (Type tType in types)
                    {
                            if (tType.IsAbstract | tType.IsInterface)
                                continue;
                            if (!tInterfaceType.IsAssignableFrom(tType)) 
                                continue;
                            lType.Add(tType);
                    }
                    types = null;
                    assembly = null;
                }
                catch { }
            }
            // cleaner memory
            lAssemblies = null;
            tInterfaceType = null;
            return lType;
        }

        /// <summary>
        ///     Get all targets in all plugins
        /// </summary>
        /// <returns>List of Target</returns>
        public static List<ITarget> GetTargets()
        {
            List<ITarget> lTarget = new List<ITarget>();
            List<Type> lType = InitTargets();
            if (lType == null || !lType.Any())
                return lTarget;

            foreach (Type tType in lType)
            {
                if (tType == null)
                    continue;
                // A null result, from a missing parameterless constructor or one that throws,
                // drops the type without stopping the loop.
                ITarget target = CreateTarget(tType);
                if (target == null)
                    continue;
                lTarget.Add(target);
            }
            // cleaner memory
            lType = null;
            return lTarget;
        }
        //------------------------------------------------

        /// <summary>
        ///     Create a Target from Type
        /// </summary>
        /// <param name="t"></param>
        /// <returns></returns>
        public static ITarget CreateTarget(Type t)
        {
            ITarget target = null;
            if (t == null)
                return target;

            string sNamespace = null;
            string sClassName = null;

            sNamespace = t.Namespace;
            // A type declared outside any namespace is rejected here and never instantiated.
            if (string.IsNullOrEmpty(sNamespace))
                return target;
            // Type.ToString gives the full name, for example "Ns.MyTarget".
            sClassName = t.ToString();
            if (string.IsNullOrEmpty(sClassName))
                return target;

            try
            {
                // The instance is built from the Type itself, whatever assembly it was loaded from.
                target = (System.Activator.CreateInstance(t) as ITarget);
            }
            catch
            {
                // Activator.CreateInstance throws MissingMethodException when there is no public
                // parameterless constructor, and an exception from the constructor arrives wrapped
                // in TargetInvocationException. Both end here as null.
                target = null;
            }

            return target;
        }

        /// <summary>
        ///     Create a Source from Type
        /// </summary>
        /// <param name="t"></param>
        /// <returns></returns>
        public static ISource CreateSource(Type t)
        {
            ISource source = null;
            if (t == null)
                return source;

            string sNamespace = null;
            string sClassName = null;

            sNamespace = t.Namespace;
            // CreateSource applies the same namespace check as CreateTarget, so a source class in
            // the global namespace is never created.
            if (string.IsNullOrEmpty(sNamespace))
                return source;
            sClassName = t.ToString();
            if (string.IsNullOrEmpty(sClassName))
                return source;

            try
            {
                // The instance is built from the Type itself, whatever assembly it was loaded from.
                source = (System.Activator.CreateInstance(t) as ISource);
            }
            catch
            {
                source = null;
            }

            return source;
        }


        /// <summary>
        /// Used by both scans to skip the DLLs listed in Exclusions; the path must not be null,
        /// because IndexOf is called on it directly.
        /// </summary>
        public static bool IsNotReflected(string sAssemblyFilename)
        {
            if (Exclusions == null)
                return false;
            foreach (string sExclude in Exclusions)
            {
                // The match must start after the first character and may sit anywhere in the path.
                // C:\App\NAudio.dll contains NAudio.dll at index 7 and is skipped, and
                // C:\App\MyNAudio.dll matches too.
                if (sAssemblyFilename.IndexOf(sExclude, StringComparison.InvariantCultureIgnoreCase) > 0)
                    return true;
            }
            return false;
        }

    }
}
