/*
 * Writes the text of each incoming message to a file in a chosen folder. The constructor fills in
 * default settings from PluginSingleton, and FileWriterPanel edits them. ParseMessage reads these
 * settings on every call to choose the file name, the format and the code page. A successful write
 * marks the message sent and passes it to the base class. Rejected input or any exception returns
 * false without reaching the base class.
 */
using System;
using System.Drawing;
using System.Text;
using System.IO;

using SocialHubLibrary;

namespace SHDumper
{
    [Serializable]
    public class FileWriter:AbstractTarget
    {
        #region Fields
        private Color _color = Color.Transparent;
        /// <summary>
        /// The target's image. The constructor replaces null with the embedded dump resource, and
        /// the finalizer disposes it.
        /// </summary>
        private Image _avatar = null;
        private int _codePageEncoding = 1252; // windows-1252 ANSI
        #endregion

        #region Properties
        public override string Name
        {
            get;
            set;
        }

        public override Color Color
        {
            get
            {
                return _color;
            }
            set
            {
                _color=value;
            }
        }

        public override Image Avatar
        {
            get
            {
                return _avatar;
            }
            set
            {
                _avatar=value;
            }
        }

        /// <summary>
        /// Folder to save the .txt file
        /// </summary>
        public string TargetDir
        {
            get;
            set;
        }

        /// <summary>
        /// Extension of the .txt file
        /// </summary>
        public string FileExtension
        {
            get;
            set;
        }

        /// <summary>
        /// Encoding for the .txt file
        /// </summary>
        public int CodePageEnconding
        {
            get
            {
                return _codePageEncoding;
            }
            set
            {
                _codePageEncoding=value;
            }
        }

        /// <summary>
        /// Use the CG format or not
        /// i.e., CG title to subtitle after extracting the script using Noise
        /// </summary>
        public bool CGFormat
        {
            get;
            set;
        }
        #endregion

        public FileWriter()
        {
            _avatar=Properties.Resources.dump;
            // The default name is looked up by key, and GetKey returns a constant, so it is usable
            // here before any other setup.
            Name=PluginSingleton.GetDefaultName(GetKey());
            TargetDir=PluginSingleton.Instance.DownloadPath;
            FileExtension=".txt";
            _codePageEncoding=1252;
            CGFormat=false;
        }

        /// <summary>
        /// When the writer is collected, the finalizer disposes the avatar image and clears the
        /// reference.
        /// </summary>
        ~FileWriter()
        {
            if(_avatar!=null)
                _avatar.Dispose();
            _avatar=null;
        }

        /// <summary>
        /// Builds text such as "FileWriter - Dump - C:\out". The folder part is left out when
        /// TargetDir is null or empty.
        /// </summary>
        public override string ToDisplay()
        {
            StringBuilder stb=new StringBuilder(GetKey());
            stb.Append(" - ").Append(Name);
            if(!String.IsNullOrEmpty(TargetDir))
                stb.Append(" - ").Append(TargetDir);
            return stb.ToString();
        }

        public override string GetKey()
        {
            return "FileWriter";
        }

        /// <summary>
        /// Returns false and leaves sentMessage null when the sender, the message, TargetDir or the
        /// folder on disk is missing. Otherwise it writes the body and marks the message sent, and
        /// the final result is whatever base.ParseMessage returns.
        /// </summary>
        public override bool ParseMessage(ISource sender,IMessage message,out IMessage sentMessage)
        {
            bool retVal=false;
            sentMessage=null;
            if(sender==null)
                return retVal;
            if(message==null)
                return retVal;
            if(String.IsNullOrEmpty(TargetDir))
                return retVal;
            try
            {
                if(!Directory.Exists(TargetDir))
                    return retVal;
                // When the sender hides bodies, nothing is written, but the message is still
                // marked sent and passed on.
                if(!sender.HideBody)
                {
                    string stmp=message.Body;
                    // An empty Body rejects the message even when BodyModified is set. A non-empty
                    // BodyModified then replaces the text that is written.
                    if(String.IsNullOrEmpty(stmp))
                        return retVal;
                    if(!String.IsNullOrEmpty(message.BodyModified))
                        stmp=message.BodyModified;
                    string path=String.Empty;
                    // Without an Id, the name is the current time in yyyyMMdd_HHmm form, which has
                    // minute resolution, so messages without an Id that arrive in the same minute
                    // share one file.
                    if(String.IsNullOrEmpty(message.Id))
                        path=Path.Combine(TargetDir,String.Format("{0:yyyyMMdd_HHmm}",DateTime.Now)+FileExtension);
                    else
                        path=Path.Combine(TargetDir,message.Id+FileExtension);
                    // An Id that contains separators or ".." could resolve outside the folder. For
                    // example, TargetDir C:\out with Id ..\x gives C:\x.txt, which is refused
                    // here.
                    if(!IsInsideTargetDir(path))
                        return retVal;
                    // CG mode overwrites the file with the body wrapped in <text> tags. The other
                    // mode appends one line per message, so a repeated Id keeps growing the same
                    // file.
                    if(CGFormat)
                    {
                        StringBuilder stbCG=new StringBuilder();
                        stbCG.Append("<text>");
                        stbCG.Append(stmp);
                        stbCG.Append("</text>");
                        File.WriteAllText(path,stbCG.ToString(),Encoding.GetEncoding(_codePageEncoding));
                        stbCG=null;
                    }else
                    {
                        StringBuilder stb=new StringBuilder();
                        // Each line is date,time,body. The "/" and ":" in these formats are
                        // replaced by the current culture's separators, so the output can differ
                        // between machines.
                        stb.AppendFormat("{0:dd/MM/yy}",message.ReceivedDatetime).Append(",");
                        stb.AppendFormat("{0:HH:mm:ss}",message.ReceivedDatetime).Append(",");
                        stb.AppendLine(stmp);
                        File.AppendAllText(path,stb.ToString(),Encoding.GetEncoding(_codePageEncoding));
                        stb=null;
                    }
                }
                message.Sent=true;
                retVal=message.Sent;
            }catch
            {
                // I/O errors and an unknown code page passed to Encoding.GetEncoding both end up
                // here and give false.
                retVal=false;
            }finally
            {
                // The base class only sees messages that were written, or deliberately skipped
                // because the body is hidden.
                if(retVal)
                    retVal=base.ParseMessage(sender,message,out sentMessage);
            }
            return retVal;
        }

        /// <summary>
        /// Resolves both paths to absolute form and compares the prefix, ignoring case. The added
        /// trailing separator stops C:\out2\a.txt from matching a TargetDir of C:\out.
        /// </summary>
        private bool IsInsideTargetDir(string path)
        {
            string baseDir=Path.GetFullPath(TargetDir);
            if(!baseDir.EndsWith(Path.DirectorySeparatorChar.ToString()))
                baseDir+=Path.DirectorySeparatorChar;
            string fullPath=Path.GetFullPath(path);
            return fullPath.StartsWith(baseDir,StringComparison.OrdinalIgnoreCase);
        }
    }
}
