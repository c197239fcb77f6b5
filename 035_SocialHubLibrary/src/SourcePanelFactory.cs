/*
 * Builds the user control that goes with an ISource. GetSourcePanel looks through the types of the
 * assembly that defines the source's class and takes the first concrete ISourcePanel type. It
 * creates that type through the private CreateSource and hands it the source with SetSource. A
 * null source, no panel type or any exception gives null.
 */
using System;
using System.Reflection;

namespace SocialHubLibrary
{
    public static class SourcePanelFactory
    {
        /// <summary>
        /// Find user control within plugins and select it as ISourcePanel
        /// </summary>
        /// <param name="source">ISource object to research</param>
        /// <returns>ISourcePanel or NULL</returns>
        public static ISourcePanel GetSourcePanel(ISource source)
        {
            ISourcePanel retVal = null;

            if (source == null)
                return retVal;

            Type tInterfaceType = typeof(ISourcePanel);
            try
            {
                Assembly assembly = source.GetType().Assembly;
                if (assembly == null)
                    return retVal;

                Type[] types = assembly.GetTypes();
                if (types == null)
                    return retVal;

                // Only the first matching type in GetTypes order is tried. The break runs even
                // when creation failed, so a later panel type in the same assembly is never used.
                foreach (Type tType in types)
                {
                    if (tType.IsAbstract | tType.IsInterface)
                        continue;
                    if (!tInterfaceType.IsAssignableFrom(tType))
                        continue;
                    // Found
                    retVal = CreateSource(tType);
                    // SetSource runs before the panel is returned, so callers receive a panel
                    // already bound to the source.
                    if (retVal != null)
                        retVal.SetSource(source);
                    break;
                }
                types = null;
                assembly = null;
            }
            catch
            {
                retVal = null;
            }
            finally
            {
                tInterfaceType = null;
            }
            return retVal;
        } // GetSourcePanel ------------------------------

        /// <summary>
        ///     Dynamically create user control
        /// </summary>
        /// <param name="t"></param>
        /// <returns></returns>
        private static ISourcePanel CreateSource(System.Type t)
        {
            ISourcePanel guiRetVal = null;
            if (t == null)
                return guiRetVal;

            string sNamespace = null;
            string sClassName = null;

            sNamespace = t.Namespace;
            // A panel type declared outside any namespace is rejected here and never created.
            if (string.IsNullOrEmpty(sNamespace))
                return guiRetVal;

            sClassName = t.ToString();
            if (string.IsNullOrEmpty(sClassName))
                return guiRetVal;

            // CreateInstance with two strings returns an ObjectHandle, so Unwrap is needed to
            // reach the object. A missing parameterless constructor, or one that throws, ends in
            // the catch as null.
            try
            {
                // The full name of the type's own assembly is passed as the assembly name.
                guiRetVal = (System.Activator.CreateInstance(t.Assembly.FullName, sClassName).Unwrap() as ISourcePanel);
            }
            catch
            {
                guiRetVal = null;
            }

            return guiRetVal;
        } // CreateSource ------------------------------

    }
}
