/*
 * Audio, photo and video items that hold their content in memory and save it to disk on request.
 * Each class keeps its bytes in Data, and Download writes them to the TargetDownload path when
 * Source and Data are set, then marks the item fully downloaded.
 */
#region Using Directives
using System.Collections.Concurrent;
using System.IO;
using System.Net;
#endregion
namespace SHLine
{
	#region Audio
	public class Audio : SocialHubLibrary.Audio
	{
		public Audio()
		{
		}
		#region Properties
		/// <summary>
		/// Holds the whole audio content, and Download returns false while it is null.
		/// </summary>
		public byte[] Data
		{
			get;
			set;
		}
		#endregion
		#region Methods
		public override bool Download(WebClient client)
		{
			// A missing target path, source or content returns false before any file is created.
			if (string.IsNullOrEmpty(this.TargetDownload))
				return false
					;
			if (string.IsNullOrEmpty(this.Source))
				return false;
			if (this.Data == null)
				return false;
			// FileMode.Create replaces an existing file at this path, and an empty array gives an
			// empty file.
			using (FileStream stream = new FileStream(this.TargetDownload, FileMode.Create))
			{
				stream.Write(this.Data, 0, this.Data.Length);
			}
			// Reached only after the write finishes, so 100 means the file is complete.
			this.PercentageDownload = 100;
			return true
				;
		}
		#endregion
	}
	#endregion
	#region Photo
	public class Photo : SocialHubLibrary.Photo
	{
		public Photo()
		{
		}
		#region Properties
		/// <summary>
		/// Photo bytes, saved the same way as Audio.Data.
		/// </summary>
		public byte[] Data
		{
			get;
			set;
		}
		#endregion
		#region Methods
		public override bool Download(WebClient client)
		{
			if (string.IsNullOrEmpty(this.TargetDownload))
				return false
					;
			if (string.IsNullOrEmpty(this.Source))
				return false;
			if (this.Data == null)
				return false;
			using (FileStream stream = new FileStream(this.TargetDownload, FileMode.Create))
			{
				stream.Write(this.Data, 0, this.Data.Length);
			}
			this.PercentageDownload = 100;
			return true
				;
		}
		#endregion
	}
	#endregion
	#region Video
	public class Video : SocialHubLibrary.Video
	{
		public Video()
		{
		}
		#region Properties
		public byte[] Data
		{
			get;
			set;
		}
		#endregion
		#region Methods
		public override bool Download(WebClient client)
		{
			if (string.IsNullOrEmpty(this.TargetDownload))
				return false
					;
			if (string.IsNullOrEmpty(this.Source))
				return false;
			if (this.Data == null)
				return false;
			// Same steps as Audio.Download, writing the video bytes.
			using (FileStream stream = new FileStream(this.TargetDownload, FileMode.Create))
			{
				stream.Write(this.Data, 0, this.Data.Length);
			}
			this.PercentageDownload = 100;
			return true
				;
		}
		#endregion
	}
	#endregion
}
