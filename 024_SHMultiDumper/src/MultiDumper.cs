/*
 * Appends each incoming message as one line to a text file named after the target in TargetDir,
 * and can also save the message image there as a jpg named by the message GUID. ParseMessage
 * builds the line in plain or CG-tagged form, then reads the existing file with the configured
 * code page. It trims old lines to stay under Limit, adds the new line and rewrites the whole
 * file. Each trimmed line goes through DeleteImage, which removes the jpg named in the line's
 * [[guid:path]] marker.
 */
using System;
using System.Text;
using System.IO;
using System.Drawing;
using System.Windows.Forms;
using System.Text.RegularExpressions;

using TelneRel;
using SocialHubLibrary;
using SHMultiDumper.Properties;

namespace SHMultiDumper
{
	[Serializable()]
	public class MultiDumper : AbstractTarget
	{
		public override string Name { get; set; }
		private Color _color = Color.Transparent;
		public override Color Color
		{
			get { return _color; }
			set { _color = value; }
		}
		private Image _avatar = null;
		public override Image Avatar
		{
			get { return _avatar; }
			set { _avatar = value; }
		}

		public string TargetDir { get; set; }
		public string FileExtension { get; set; }
		/// <summary>
		/// The same code page is used both to read the existing file and to rewrite it.
		/// </summary>
		private int _codePageEncoding = 1252; //1252 => ISO-Latin
		public int CodePageEnconding
		{
			get { return _codePageEncoding; }
			set { _codePageEncoding = value; }
		}
		public bool DumpSender { get; set; }
		public bool DumpImage { get; set; }
		public bool CGFormat { get; set; }
		public SortOrder TimeStampOrder { get; set; }
		public int Limit { get; set; }

		//need Default Constructor (serialize, View.Options...)
		public MultiDumper()
		{
			_avatar = Resources.pencils;
			Name = PluginSingleton.GetDefaultName(GetKey());
			TargetDir = PluginSingleton.Instance.DownloadPath;
			FileExtension = ".txt";
			_codePageEncoding = 1252; //1252 => ISO-Latin encoding
			DumpImage = true;
			DumpSender = true;
			CGFormat = false;
			Limit = 100;
		}

		/// <summary>
		/// Releases the avatar image when the object is finalized.
		/// </summary>
		~MultiDumper()
		{
			if (_avatar != null) _avatar.Dispose(); _avatar = null;
		}

		public override string ToDisplay()
		{
			StringBuilder sb = new StringBuilder(GetKey());
			sb.Append(" - ").Append(this.Name);
			if (!string.IsNullOrEmpty(TargetDir)) sb.Append(" - ").Append(TargetDir);
			return sb.ToString();
		}

		public override string GetKey()
		{
			return "MultiDumper";
		}

		//Use this method to filter and return the visible message
		public override bool ParseMessage(ISource sender, IMessage message, out IMessage sentMessage)
		{
			bool bDump = false;
			sentMessage = null;
			// Every early exit returns false with sentMessage null, so the base ParseMessage is
			// not reached.
			if (sender == null) return bDump;
			if (message == null) return bDump;
			if (message.Guid == null) return bDump;
			if (string.IsNullOrEmpty(TargetDir)) return bDump;

			try
			{
				if (!Directory.Exists(TargetDir)) return bDump;
				if (!sender.HideBody)
				{
					string sbody = message.Body;
					if (string.IsNullOrEmpty(sbody)) return bDump;
					// BodyModified replaces the body only once Body itself is non-empty, since an
					// empty Body has already returned.
					if (!string.IsNullOrEmpty(message.BodyModified)) sbody = message.BodyModified;

					string filePath = Path.Combine(TargetDir, Name + FileExtension);

					string filePathPic = Path.Combine(TargetDir, message.Guid.Value + ".jpg");

					string s = string.Empty;
					if ((!sender.HideSender) && (DumpSender)) s = message.Sender;

					bool bPicDumped = false;
					if ((!sender.HideImage) && (DumpImage))
					{
						bPicDumped = SaveAttachmentImage(sender, message, filePathPic);
					}

					StringBuilder sbLine = new StringBuilder();

					if (CGFormat)
					{
						// This [[guid:path]] prefix is the marker that DeleteImage later parses to
						// remove the image when the line is trimmed.
						if (bPicDumped) sbLine.Append("[[").Append(message.Guid.Value).Append(":").Append(filePathPic).Append("]]");

						sbLine.Append("<text>");
						if (!string.IsNullOrEmpty(s)) sbLine.Append(s).Append("<br>");
						sbLine.Append(sbody);
						sbLine.Append("</text>");
					}
					else
					{
						// The plain format puts the sender and the body on one line, without the CG tags.
						if (!string.IsNullOrEmpty(s)) sbLine.Append(s).Append(" - ");
						sbLine.Append(sbody);
					}

					int lineCount = 0;
					System.Collections.Generic.List<string> sLine = new System.Collections.Generic.List<string>(); 
					
					if (File.Exists(filePath))
					{							
						sLine.AddRange(File.ReadAllLines(filePath, Encoding.GetEncoding(_codePageEncoding)));
						lineCount = sLine.Count;
					}

					// Trims until Limit - 1 lines remain, leaving room for the new line. With
					// Limit 100 and a 105-line file, six lines go and the file ends at 100.
					for (int i = lineCount; i > (Limit - 1); i--)
					{
						// In ascending order the oldest line is at the top, so the first line is
						// removed. In descending order the oldest is at the bottom, so the last
						// remaining line (index i-1) is removed.
						if (TimeStampOrder != SortOrder.Descending)
						{
							DeleteImage(sLine[0]);
							sLine.RemoveAt(0); //First
						}
						else if(TimeStampOrder == SortOrder.Descending)
						{
							DeleteImage(sLine[i-1]);
							sLine.RemoveAt(i-1); //Last - reading from the end
						}
					}

					// The new line goes at the end in ascending order and at the top in descending
					// order, matching the trimming above.
					if (TimeStampOrder != SortOrder.Descending)
						sLine.Add(sbLine.ToString());
					else if (TimeStampOrder == SortOrder.Descending)
						sLine.Insert(0, sbLine.ToString());

					sbLine = null;

					// Overwrites rather than appends, because lines may have been removed from
					// anywhere in the file.
					using (TextWriter tw = new StreamWriter(filePath, false, Encoding.GetEncoding(_codePageEncoding)))
					{
						for (int i = 0; i < sLine.Count; ++i) tw.WriteLine(sLine[i]);
					}						
					sLine = null;

					sbLine = null;
					
				}
				
				// Reaching here counts as dumped even when nothing was written, such as a hidden
				// body.
				message.Sent = true;				
				bDump = message.Sent;				
			}
			catch
			{

				// Any I/O or encoding failure makes the result false, so the message is not marked
				// as passed to the base.
				bDump = false;
			}
			

			// The base ParseMessage is only called on success, and it is what fills sentMessage.
			if (bDump) return base.ParseMessage(sender, message, out sentMessage);

			return bDump;
		}

		void DeleteImage(string sLine)
		{
			if (string.IsNullOrEmpty(sLine)) return;

			string escapedStart = Regex.Escape("[[");
			string escapedEnd = Regex.Escape("]]");
			// The lazy pattern matches only the first [[...]] in the line.
			Regex rSearch = new Regex(escapedStart + "(.*?)" + escapedEnd);
			Match rMatch = rSearch.Match(sLine);
			rSearch = null;

			if (!rMatch.Success) return;
			if (string.IsNullOrEmpty(rMatch.Value)) return;

			string s = rMatch.Value.Replace("[[",string.Empty).Replace("]]",string.Empty);
			rMatch = null;

			try
			{
				// Splits at the first colon, so a path that contains a drive colon stays whole in
				// sPath.
				int ix = s.IndexOf(':');
				if (ix < 0) return;
				string sGuid = s.Substring(0, ix);
				string sPath = s.Substring(ix+1, s.Length - ix - 1);

				if (string.IsNullOrEmpty(sGuid) || string.IsNullOrEmpty(sPath)) return;
				string sFullPath = Path.GetFullPath(sPath);
				string sDir = Path.GetDirectoryName(sFullPath);
				if (sDir == null) return;
				string sBaseDir = Path.GetFullPath(TargetDir);
				// Deletes only a file directly inside TargetDir, compared case-insensitively with
				// trailing separators ignored.
				if (!string.Equals(sDir.TrimEnd(Path.DirectorySeparatorChar), sBaseDir.TrimEnd(Path.DirectorySeparatorChar), StringComparison.OrdinalIgnoreCase)) return;
				// The file name must also be exactly the GUID plus .jpg, so the marker cannot
				// point at another file in the directory.
				if (!string.Equals(Path.GetFileName(sFullPath), sGuid + ".jpg", StringComparison.OrdinalIgnoreCase)) return;

				FileInfo fi = new FileInfo(sFullPath);
				
				if (!fi.Exists) return;

				fi.Delete();
				fi = null;
			}
			catch
			{
				//handle any exception
			}
		}

	}

	
}
