using System;
using System.Diagnostics;

using Microsoft.Win32;

namespace DJProLibrary.Functions
{
    /// <summary>
    /// Provides a series of utilities to manage the Windows registry.
    /// </summary>
    public static class RegistryFunctions
    {
        /// <summary>
        /// Returns a boolean value that says whether the Windows auto-run on
        /// CD-ROM is enabled (true) or not (false).
        /// </summary>
        /// <returns>
        /// Boolean value that says whether the Windows auto-run is
        /// enabled(true) or not (false).
        /// </returns>
        public static bool GetCDRomAutoPlay()
        {
            // Get the values of CurrentControlSet and ControlSet00X.
            // ControlSet00X is associated with the last patches or updates made
            // to Windows, so this may change.
            int cref = 0;
            // The three control-set values are summed, so autorun counts as on if any one of them
            // is positive.
            cref += ParseIntSafe(Registry.GetValue(
                "HKEY_LOCAL_MACHINE\\SYSTEM\\ControlSet001\\Services\\Cdrom",
                "Autorun", null));
            cref += ParseIntSafe(Registry.GetValue(
                "HKEY_LOCAL_MACHINE\\SYSTEM\\ControlSet002\\Services\\Cdrom",
                "Autorun", null));
            cref += ParseIntSafe(Registry.GetValue(
                "HKEY_LOCAL_MACHINE\\SYSTEM\\CurrentControlSet\\Services\\Cdrom",
                "Autorun", null));

            // If cref contains a value greater than 0, auto-run is enabled.
            if (cref > 0)
                return true;
            else
                return false;
        }
        /// <summary>
        /// Sets the Windows auto-run on CD-ROM to the indicated value.
        /// </summary>
        /// <param name="value">
        /// Boolean value that specifies whether to turn the auto-run on (true)
        /// or off (false).
        /// </param>
        public static void SetCDRomAutoPlay(bool value)
        {
            // If value is true, turn the auto-run on, otherwise turn it off.
            int cref;
            // Autorun is written as 1 for on and 0 for off.
            if (value)
                cref = 1;
            else
                cref = 0;

            // Set the values of CurrentControlSet and ControlSet00X.
            try
            {
                // Writing under HKEY_LOCAL_MACHINE needs administrator rights; a failure is logged
                // and rethrown, and any keys written before the failure keep the new value.
                Registry.SetValue(
                    "HKEY_LOCAL_MACHINE\\SYSTEM\\ControlSet001\\Services\\Cdrom",
                    "Autorun", cref);
                Registry.SetValue(
                    "HKEY_LOCAL_MACHINE\\SYSTEM\\ControlSet002\\Services\\Cdrom",
                    "Autorun", cref);
                Registry.SetValue(
                    "HKEY_LOCAL_MACHINE\\SYSTEM\\CurrentControlSet\\Services\\Cdrom",
                    "Autorun", cref);
            }
            catch (Exception ex)
            {
                Debug.WriteLine("SetCDRomAutoPlay - Error = " + ex.Message);
                throw;
            }
        }
        /// <summary>
        /// Try to parse value as int.
        /// </summary>
        /// <param name="value">
        /// Value we want to convert as int
        /// </param>
        /// <returns>
        /// Int of converted value
        /// </returns>
        public static int ParseIntSafe(object value)
        {
            // A null or non-numeric value gives 0, which counts as autorun off.
            if (value == null) return 0;
            int newValue = 0;
            Int32.TryParse(value.ToString(), out newValue);
            return newValue;
        }
    }
}
