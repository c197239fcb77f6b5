using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Runtime.InteropServices;

namespace SocialHubLibrary
{
    /// <summary>
    /// Declaration of Plugin class singleton
    /// </summary>
    public static class PluginSingleton
    {
        /// <summary>
        /// Multiplatform attribute gui attribute
        /// </summary>
        public const string FilterImages = "All image files (*.*)|*.TGA;*.SWF;*.BMP;*.JPG;*.JPEG;*.GIF;*.PNG; *.TIFF;*.TIF;*.ICO;*.WMF;*.EMF;*.EXIF|"
                                                              + "Tga files (*.tga)|*.TGA|"
                                                              + "Flash Swf files (*.swf)|*.SWF|"
                                                              + "Bitmap files (*.bmp)|*.BMP|"
                                                              + "Jpeg files (*.jpg)|*.JPG;*.JPEG|"
                                                              + "Gif files (*.gif)|*.GIF|"
                                                              + "Png files (*.png)|*.PNG|"
                                                              + "Tiff files (*.tiff;*.tif)|*.TIFF;*.TIF|"
                                                              + "Ico files (*.ico)|*.ICO|"
                                                              + "Wmf files (*.wmf)|*.WMF|"
                                                              + "Emf files (*.emf)|*.EMF|"
                                                              + "Exif files (*.exif)|*.EXIF";

        /// <summary>
        /// Declaration of Plugin class instance
        /// </summary>
        private static Plugin _Instance = null;

        /// <summary>
        /// Retrieve unique instance of PluginSingleton
        /// </summary>
        public static Plugin Instance
        {
            get
            {
                // Lazily created on first access; building the Plugin resolves the Downloads
                // folder through GetDownloadsPath.
                if (_Instance == null)
                {
                    _Instance = new Plugin();
                }
                return _Instance;
            }
        }

        /// <summary>
        /// Is a class is initializated
        /// </summary>
        public static bool IsInitialize
        {
            get
            {
                // Reports whether the instance exists yet without creating it, unlike Instance.
                return _Instance != null;
            }
        }

        /// <summary>
        /// Counter of default names per resource name
        /// </summary>
        private static Dictionary<string, int> Counter = new Dictionary<string, int>();
        /// <summary>
        /// Format default name that plugin should be return add number
        /// </summary>
        /// <param name="sName">Resource name</param>
        /// <returns>Name</returns>
        public static string GetDefaultName(string sName)
        {
            string retVal = string.Empty;
            
            if (string.IsNullOrEmpty(sName))
                return retVal;

            if (!Counter.ContainsKey(sName))
                Counter.Add(sName, 0);

            // Each name gets its own counter: "Feed 0", "Feed 1" and so on. After "Feed 8192" the
            // counter resets, so the next name is "Feed 1".
            retVal = sName + " " + Counter[sName].ToString();
            if (Counter[sName] > 8191)
                Counter[sName] = 0;
            
            Counter[sName] += 1;
            
            return retVal;
        }

        #region Manage Image
        /// <summary>
        /// Retrieve image by filename
        /// </summary>
        /// <param name="sFilename">Filename</param>
        /// <returns>Image or NULL</returns>
        public static Image GetAvatar(string sFilename)
        {
            return GetAvatar(sFilename, 0, 0);
        }

        /// <summary>
        /// Retrieve image by filename and resize it
        /// </summary>
        /// <param name="sFilename">Filename</param>
        /// <param name="iWidth">Width</param>
        /// <param name="iHeight">Height</param>
        /// <returns>Image or NULL</returns>
        public static Image GetAvatar(string sFilename, int iWidth, int iHeight)
        {
            Image retVal = null;
            if (string.IsNullOrEmpty(sFilename))
                return retVal;
            try
            {
                if (!File.Exists(sFilename))
                    return retVal;

                // The file is read through a stream and copied into a new Bitmap, so the returned
                // image does not keep the file open or locked.
                using (FileStream fs = new FileStream(sFilename, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
                {
                    Image img = Image.FromStream(fs);
                    // The image is resized only when both width and height are positive; otherwise
                    // a full-size copy is returned.
                    if (iHeight > 0 && iWidth > 0 && img != null)
                    {
                        retVal = ResizetAvatar(img, iWidth, iHeight);
                        img.Dispose();
                    }
                    else
                    {
                        retVal = new Bitmap(img);
                        img.Dispose();
                    }
                    img = null;
                    fs.Close();
                }
            }
            catch
            {
                retVal = null;
            }
            return retVal;

        }
        /// <summary>
        /// Resize Image 
        /// </summary>
        /// <param name="bmp">Image</param>
        /// <param name="iWidth">Width</param>
        /// <param name="iHeight">Height</param>
        /// <returns>Resized Image or NULL</returns>
        public static Image ResizetAvatar(Image bmp, int iWidth, int iHeight)
        {
            Image retVal = null;
            if (bmp == null)
                return retVal;

            // A zero or negative size gives null rather than an exception.
            if (iHeight <= 0 || iWidth <= 0)
                return retVal;

            try
            {
                // The Bitmap(Image, Size) constructor stretches the image to the exact size given,
                // without keeping its aspect ratio.
                retVal = new Bitmap(bmp, new Size(iWidth, iHeight));
            }
            catch
            {
                retVal = null;
            }
            return retVal;
        }
        
        #endregion Manage Image

        #region Manage Path

        /// <summary>
        /// Downlaod path
        /// </summary>
        private static Guid FolderDownloads =  new Guid("374DE290-123F-4565-9164-39C4925E467B");


        /// <summary>
        /// Retrieves the full path of a known folder identified by the folder's KNOWNFOLDERID.
        /// </summary>
        /// <param name="id">The KNOWNFOLDERID that identifies the folder.</param>
        /// <param name="flags">One or more KNOWN_FOLDER_FLAG values that can be used to customize the search or path returned.</param>
        /// <param name="token">An access token that can be used to represent a particular user. Pointer to an access token that represents a particular user. If this parameter is NULL, which is the most common usage, the function requests the known folder for the current user. Assigning a value of –1 indicates the Default User.The Default User settings are used when creating the initial settings for new users.</param>
        /// <param name="path">When this method returns, contains the address of a pointer to a null-terminated Unicode string that specifies the path of the known folder. The calling process is responsible for freeing this resource once it is no longer needed by calling CoTaskMemFree.</param>
        /// <returns></returns>
        [DllImport("shell32.dll", EntryPoint = "SHGetKnownFolderPath", CharSet = CharSet.Auto)]
        private static extern int SHGetKnownFolderPath(ref Guid id, int flags, IntPtr token, out IntPtr path);

        /// <summary>
        /// True when a temporary file can be created in the folder; it is deleted again when it is
        /// closed.
        /// </summary>
        public static bool CanWriteToFolder(string folder)
        {
            try
            {
                using (new FileStream(Path.Combine(folder, Path.GetRandomFileName()), FileMode.CreateNew, FileAccess.Write, FileShare.None, 1, FileOptions.DeleteOnClose)) { }
                return true;
            }
            catch (UnauthorizedAccessException)
            {
                return false;
            }
            catch (IOException)
            {
                return false;
            }
        }

        /// <summary>
        /// Retrieve downloads path by specific folder
        /// </summary>
        /// <returns></returns>
        public static string GetDownloadsPath()
        {
            return GetDownloadsPath(string.Empty);
        }

        /// <summary>
        /// Retrieve downloads path by specific folder
        /// </summary>
        /// <param name="sSpecificFolder">If included then created specific folder accord to user convention</param>
        /// <returns></returns>
        public static string GetDownloadsPath(string sSpecificFolder)
        {
            string sPath = string.Empty;

            // Visit Windows release like Windows 8, Windows 7 and Windows Vista
            if (Environment.OSVersion.Platform == PlatformID.Win32NT && Environment.OSVersion.Version.Major >= 6)
            {
                IntPtr pPath;
                // The returned string is allocated by the shell and must be freed with CoTaskMem,
                // as is done below.
                int result = SHGetKnownFolderPath(ref FolderDownloads, 0, IntPtr.Zero, out pPath);
                if (result == 0)
                {
                    sPath = Marshal.PtrToStringUni(pPath);
                    Marshal.FreeCoTaskMem(pPath);
                }
            }
            // Retro-Compatibility
            if (string.IsNullOrEmpty(sPath))
            {
                // Fallback: the user profile (the home folder off Windows), plus "Downloads".
                sPath = Environment.GetFolderPath(Environment.SpecialFolder.UserProfile);
                sPath = Path.Combine(sPath, "Downloads");
                // Create it, for precaution
                try
                {
                    if (!System.IO.Directory.Exists(sPath))
                        System.IO.Directory.CreateDirectory(sPath);
                }
                catch { }
            }

            // Specific 
            if (!string.IsNullOrEmpty(sSpecificFolder) && !string.IsNullOrEmpty(sPath))
                sPath = Path.Combine(sPath, sSpecificFolder);
            return sPath;
        }
        #endregion Manage Path


    }
}
