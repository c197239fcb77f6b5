/*
 * Keeps a folder of cached thumbnail files. It builds each cache file name from the source's name,
 * creation time, size, index and position, writes images there, and reads them back. Enqueue
 * clones the image into a queue and at once drains one entry through CreateThumb, so the write
 * happens on the caller's thread. Reads check the file's leading bytes and then fully decode it,
 * deleting files that fail, and they bump LastAccessTime so that ThumbsCacheClear trims the least
 * recently used files first. A separate in-memory dictionary caches encoded resource bitmaps by
 * name. Most public methods catch exceptions and write them to the console instead of throwing.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;

namespace TelneRel {
	public class CacheThumbsManager {
		/// <summary>
		/// Pairs a target path with an image it owns; Dispose releases that image.
		/// </summary>
		private class CacheThumb : IDisposable {
			#region Properties
			public string Filename { get; set; }
			public System.Drawing.Image Image { get; set; }
			#endregion

			#region class CacheThumb
			public CacheThumb(string file, System.Drawing.Image img) {
				Filename = file;
				Image = img;
			}

			/// <summary>
			/// Returns false without writing when the image or path is missing. Errors from writing
			/// are not caught here but by CreateThumb and Dump.
			/// </summary>
			public bool Save() {
				if (Image == null)
					return false;

				if (string.IsNullOrEmpty(Filename))
					return false;

				using (Bitmap bmp = new Bitmap(Image))
					bmp.Save(Filename);

				return true;
			}
			#endregion

			#region IDisposable Members
			public void Dispose() {
				if (Image != null)
					Image.Dispose();

				Image = null;
			}
			#endregion
		}

		#region Properties
		public string ThumbsFolder { get; set; }
		public string ThumbsExtension { get; set; }
		public int ThumbsCacheMaxCount { get; set; }

		/// <summary>
		/// Counts every file in the folder whatever its extension; gives 0 when no folder is set or
		/// the listing fails, for example when the folder does not exist.
		/// </summary>
		public int ThumbsCacheCount {
			get {
				int count = 0;

				if (string.IsNullOrEmpty(ThumbsFolder))
					return count;

				try {
					DirectoryInfo folder = new DirectoryInfo(ThumbsFolder);
					count = folder.GetFiles().Length;
				}
				catch (Exception e) {
					Console.WriteLine("ThumbsCacheCount() Exception: " + e.Message);
				}

				return count;
			}
		}
		#endregion

		#region Members
		/// <summary>
		/// Leading-byte signatures that IsImageFormat compares against a file's first four bytes;
		/// none is longer than four bytes.
		/// </summary>
		private byte[] bmp = Encoding.ASCII.GetBytes("BM");
		private byte[] gif = Encoding.ASCII.GetBytes("GIF");
		private byte[] png = new byte[] { 0x89, 0x50, 0x4E, 0x47 };
		private byte[] tiff = new byte[] { 0x49, 0x49, 0x2A };
		private byte[] tiff2 = new byte[] { 0x4D, 0x4D, 0x2A };
		private byte[] jpeg = new byte[] { 0xFF, 0xD8, 0xFF, 0xE0 };
		private byte[] jpeg2 = new byte[] { 0xFF, 0xD8, 0xFF, 0xE1 };

		/// <summary>
		/// Pending thumbnails; DisposeQueue sets it to null, after which Enqueue and CreateThumb do
		/// nothing.
		/// </summary>
		private Queue<CacheThumb> queue;
		/// <summary>
		/// Encoded bytes of resource bitmaps, keyed by name; the first bitmap stored under a name
		/// is kept.
		/// </summary>
		private Dictionary<string, byte[]> cachedResources = new Dictionary<string, byte[]>();
		#endregion

		#region Helpers
		public CacheThumbsManager() {
			// An empty folder disables the folder-based operations until a path is set.
			ThumbsFolder = string.Empty;
			ThumbsExtension = "jpg";
			ThumbsCacheMaxCount = 10000;
			queue = new Queue<CacheThumb>();
		}

		private void CreateThumb() {
			if (queue == null)
				return;

			try {
				if (queue.Count == 0)
					return;

				// Takes one entry; the image is disposed after a save attempt that returns,
				// whether it succeeded or not.
				CacheThumb ct = queue.Dequeue();

				if (ct == null)
					return;

				lock (ct) {
					if (!ct.Save())
						Console.WriteLine("Cache thumbs manager failed to save " + ct.Filename);

					DisposeThumb(ct);
				}

				ct = null;
			}
			catch (Exception e) {
				Console.WriteLine("CreateThumb() Exception: " + e.Message);
			}
		}

		/// <summary>
		/// Returns true when the file is null or already gone, and false only when Delete throws.
		/// </summary>
		private bool DeleteFile(FileInfo file) {
			bool bReturn = false;

			try {
				if (file != null && file.Exists)
					file.Delete();

				bReturn = true;
			}
			catch (Exception e) {
				Console.WriteLine("DeleteFile() Exception: " + e.Message);
				bReturn = false;
			}

			return bReturn;
		}

		private void DisposeThumb(CacheThumb c) {
			if (c == null)
				return;

			try {
				c.Dispose();
			}
			catch (Exception e) {
				Console.WriteLine("DisposeThumb() Exception: " + e.Message);
			}
			finally {
				c = null;
			}
		}

		private void DisposeQueue() {
			if (queue == null)
				return;

			while (queue.Count > 0)
				DisposeThumb(queue.Dequeue());

			queue = null;
		}

		/// <summary>
		/// Rejects a missing or zero-length file before opening it. ex is set only for these checks
		/// and for IOException; other failures return false with ex left null.
		/// </summary>
		private bool IsValidImage(FileInfo fi, out Exception ex) {
			ex = null;
			bool bReturn = false;

			if (string.IsNullOrEmpty(fi.FullName)) {
				ex = new ArgumentException("File name cannot be empty", "FileName");
				return bReturn;
			}
			if (!fi.Exists) {
				ex = new FileNotFoundException("File could not be found", fi.FullName);
				return bReturn;
			}

			try {
				if (fi.Length == 0) {
					ex = new FileNotFoundException("File is null or empty", fi.FullName);
					return bReturn;
				}

				// FileShare.ReadWrite lets the file be read even while another handle has it open
				// for writing.
				using (FileStream file = new FileStream(fi.FullName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
					using (StreamReader sr = new StreamReader(file))
						bReturn = IsValidImage(file, out ex);
			}
			catch (Exception e) {
				if (e is IOException)
					ex = e;

				bReturn = false;
			}

			return bReturn;
		}
		/// <summary>
		/// The rewind lets the same stream be checked more than once. The result is true only when
		/// the header matches and Image.FromStream decodes the whole image.
		/// </summary>
		private bool IsValidImage(Stream stream, out Exception ex) {
			ex = null;
			bool bReturn = false;

			try {
				// Set the stream position to 0, since we may be retyring
				// on the same stream if the image format is incorrect
				try {
					stream.Position = 0;
					stream.Seek(0, SeekOrigin.Begin);
				}
				catch (Exception e) {
					if (e is IOException)
						ex = e;

					return bReturn;
				}

				if (!IsImageFormat(stream))
					return bReturn;

				using (Image image = Image.FromStream(stream)) {
					image.Dispose();
					bReturn = true;
				}
			}
			catch (Exception e) {
				if (e is IOException)
					ex = e;
			}

			return bReturn;
		}
		private bool IsImageFormat(Stream stream) {
			if (stream == null)
				return false;

			byte[] header = new byte[4];
			// A file shorter than four bytes leaves the remaining header bytes zero, so only the
			// signatures that fit can match.
			stream.Read(header, 0, header.Length);

			if (Enumerable.SequenceEqual(bmp, Enumerable.Take(header, bmp.Length)))
				return true;

			if (Enumerable.SequenceEqual(gif, Enumerable.Take(header, gif.Length)))
				return true;

			if (Enumerable.SequenceEqual(png, Enumerable.Take(header, png.Length)))
				return true;

			if (Enumerable.SequenceEqual(tiff, Enumerable.Take(header, tiff.Length)))
				return true;

			if (Enumerable.SequenceEqual(tiff2, Enumerable.Take(header, tiff2.Length)))
				return true;

			if (Enumerable.SequenceEqual(jpeg, Enumerable.Take(header, jpeg.Length)))
				return true;

			if (Enumerable.SequenceEqual(jpeg2, Enumerable.Take(header, jpeg2.Length)))
				return true;

			return false;
		}
		#endregion

		#region Public
		public void Enqueue(string file, Image img) {
			if (queue == null)
				return;

			try {
				if (string.IsNullOrEmpty(file))
					return;

				if (img == null)
					return;

				// Checks the target cache path itself, so an existing thumbnail is never
				// rewritten.
				if (ThumbExists(file))
					return;

				// Drops the oldest pending entry when the queue exceeds the cap. Because
				// CreateThumb drains one entry right after each add, the queue is normally empty
				// between calls.
				if (queue.Count > ThumbsCacheMaxCount) {
					CacheThumb ct = queue.Dequeue();

					if (ct != null)
						ct.Dispose();

					ct = null;
				}

				// Queues a clone, so the caller keeps its own image and the queued copy is
				// disposed after saving.
				queue.Enqueue(new CacheThumb(file, (Image)img.Clone()));
				CreateThumb();
			}
			catch (Exception e) {
				Console.WriteLine("Enqueue() Exception: " + e.Message);
			}
		}

		public bool Dump(string file, Image img) {
			bool bReturn = false;

			try {
				if (string.IsNullOrEmpty(file))
					return bReturn;

				if (img == null)
					return bReturn;

				// No clone is made: disposing the CacheThumb disposes img, so the caller's image
				// is disposed when Dump returns.
				using (CacheThumb ct = new CacheThumb(file, img))
					bReturn = ct.Save();

			}
			catch (Exception e) {
				bReturn = false;
				Console.WriteLine("Dump() Exception: " + e.Message);
			}

			return bReturn;
		}

		/// <summary>
		/// Deletes every file in the folder. Returns true only when the folder exists and each
		/// deletion succeeded; returns false when no folder is set or it is missing.
		/// </summary>
		public bool ThumbsCacheEmpty() {
			bool bReturn = false;

			if (string.IsNullOrEmpty(ThumbsFolder))
				return bReturn;

			try {
				DirectoryInfo folder = new DirectoryInfo(ThumbsFolder);

				if (folder == null || !folder.Exists)
					return bReturn;

				FileInfo[] files = folder.GetFiles();

				if (files == null)
					return bReturn;

				bReturn = true;

				foreach (FileInfo file in files) {
					if (file == null)
						continue;

					try {
						bReturn &= DeleteFile(file);
					}
					catch {
						bReturn = false;
					}
				}

				files = null;
			}
			catch (Exception e) {
				Console.WriteLine("ThumbsCacheEmpty() Exception: " + e.Message);
				bReturn = false;
			}

			return bReturn;
		}

		public bool ThumbsCacheClear() {
			bool bReturn = false;

			if (string.IsNullOrEmpty(ThumbsFolder))
				return bReturn;

			try {
				// Number of files over the cap: with 10050 files and a cap of 10000, the 50 least
				// recently accessed files are deleted. DeleteFile results are not checked, so true
				// means the pass finished without an exception.
				int num = ThumbsCacheCount - ThumbsCacheMaxCount;

				if (num > 0) {
					DirectoryInfo folder = new DirectoryInfo(ThumbsFolder);
					FileInfo[] files = folder.GetFiles();

					Array.Sort(files, delegate(FileInfo f1, FileInfo f2) { return f1.LastAccessTime.CompareTo(f2.LastAccessTime); });

					for (int i = 0; i < files.Length && i < num; i++)
						DeleteFile(files[i]);

					files = null;
				}

				bReturn = true;
			}
			catch (Exception e) {
				Console.WriteLine("ThumbsCacheClear() Exception: " + e.Message);
				bReturn = false;
			}

			return bReturn;
		}

		/// <summary>
		/// A null or empty name makes FileInfo throw, which is caught and reported as false.
		/// </summary>
		public bool ThumbExists(string sFilename) {
			bool bReturn = false;

			try {
				FileInfo f = new FileInfo(sFilename);

				bReturn = f.Exists;

				f = null;
			}
			catch (Exception e) {
				bReturn = false;
				Console.WriteLine("ThumbExists() Exception: " + e.Message + " - " + sFilename);
			}

			return bReturn;
		}

		/// <summary>
		/// Creation time and length become part of the cache key, so a source whose creation time
		/// or size changes maps to a new thumbnail name.
		/// </summary>
		public bool TryGetThumbFileInfo(string sFilename, out DateTime creation, out long length) {
			creation = DateTime.MinValue;
			length = 0;
			bool bReturn = false;

			if (string.IsNullOrEmpty(sFilename))
				return bReturn;

			try {
				FileInfo f = new FileInfo(sFilename);

				if (!f.Exists)
					return bReturn;

				bReturn = true;
				creation = f.CreationTime;
				length = f.Length;

				f = null;
			}
			catch (Exception e) {
				bReturn = false;
				Console.WriteLine("TryGetThumbFileInfo() Exception: " + e.Message + " - " + sFilename);
			}

			return bReturn;
		}

		/// <summary>
		/// With name "clip", length 2048, index 1 and position 0.505, the result is
		/// "clip_&lt;14-digit timestamp&gt;_2048_1_50.jpg" under ThumbsFolder; the position is
		/// multiplied by 100 and truncated.
		/// </summary>
		public string GetThumbsCacheFullPath(string name, int metadataIndex, double position, DateTime creation, long length) {
			string sReturn = string.Empty;

			if (string.IsNullOrEmpty(ThumbsFolder))
				return sReturn;

			try {
				sReturn = Path.Combine(
					ThumbsFolder,
					string.Format("{0}_{1}_{2}_{3}_{4}.{5}",
						name,
						creation.ToString("yyyyMMddHHmmss"),
						length,
						metadataIndex,
						((int)(position * 100)).ToString(),
						ThumbsExtension));
			}
			catch (Exception e) {
				Console.WriteLine("GetThumbsCacheFullPath() Exception: " + e.Message + " - " + name);
			}

			return sReturn;
		}

		public string GetThumbsCachePath(string sFilename, int metadataIndex, double position) {
			string sReturn = string.Empty;

			if (string.IsNullOrEmpty(ThumbsFolder))
				return sReturn;

			if (string.IsNullOrEmpty(sFilename))
				return sReturn;

			try {
				DateTime creation = DateTime.MinValue;
				long length = 0;

				string name = string.Empty;

				// URL and memory paths have no file info, so their creation time stays
				// DateTime.MinValue and their length stays 0. Only local files must exist and add
				// their real creation time and length.
				if (TelneRel.Functions.File.Helper.IsAbsoluteUrl(sFilename)) {
					name = Path.GetFileNameWithoutExtension(sFilename);
				}
				else if (TelneRel.Functions.File.Helper.IsMemoryPath(sFilename)) {
					string prefix = string.Empty;

					// Uses only the name part of the memory path, swapped for the helper's
					// fixedName when it reports invalid characters.
					if (!TelneRel.Functions.File.Helper.SplitMemoryPath(sFilename, out prefix, out name))
						return sReturn;

					string fixedName = string.Empty;

					if (TelneRel.Functions.File.Helper.FileContainsInvalidChars(name, out fixedName))
						name = fixedName;
				}
				else {
					if (!TryGetThumbFileInfo(sFilename, out creation, out length))
						return sReturn;

					name = Path.GetFileNameWithoutExtension(sFilename);
				}

				sReturn = GetThumbsCacheFullPath(name, metadataIndex, position, creation, length);
			}
			catch (Exception e) {
				Console.WriteLine("GetThumbsCachePath() Exception: " + e.Message + " - " + sFilename);
			}

			return sReturn;
		}

		public string GetThumbsCachePath(string sFilename) {
			return GetThumbsCachePath(sFilename, 0, 0);
		}

		/// <summary>
		/// Deletes a file that fails validation and returns null; a valid file has its
		/// LastAccessTime bumped so ThumbsCacheClear keeps it longer. An exception during
		/// validation is only logged, and the bytes are still read.
		/// </summary>
		public byte[] GetThumbnailFromPath(string bitmapPath) {
			byte[] bmp = null;

			if (string.IsNullOrEmpty(bitmapPath))
				return bmp;

			try {
				FileInfo f = null;

				try {
					f = new FileInfo(bitmapPath);

					Exception ex = null;

					if (!IsValidImage(f, out ex)) {
						if (ex != null) Console.WriteLine("GetBitmapFromPath() Can't validate image: " + ex.Message);

						if (!DeleteFile(f))
							Console.WriteLine("GetBitmapFromPath() Can't delete: " + bitmapPath);

						return bmp;
					}

					f.LastAccessTime = DateTime.Now;
				}
				catch (Exception e) {
					Console.WriteLine("GetBitmapFromPath() Exception: " + e.Message + " - " + bitmapPath);
				}
				finally {
					f = null;
				}

				bmp = File.ReadAllBytes(bitmapPath);
			}
			catch (Exception e) {
				Console.WriteLine("GetBitmapFromPath() Exception: " + e.Message + " - " + bitmapPath);
			}

			return bmp;
		}

		/// <summary>
		/// Returns null when the data cannot be decoded.
		/// </summary>
		public Bitmap GetImageFromThumbnail(byte[] thumb) {
			Bitmap bmp = null;

			if (thumb == null)
				return bmp;

			try {
				// The stream stays open for the bitmap's lifetime, as GDI+ reads from it lazily.
				MemoryStream ms = new MemoryStream(thumb);
				bmp = new Bitmap(ms);
			}
			catch (Exception e) {
				Console.WriteLine("GetBitmapFromPath() Exception: " + e.Message);
			}

			return bmp;
		}

		/// <summary>
		/// With checkImage false, validation, deletion and the access-time bump are all skipped.
		/// </summary>
		public Bitmap GetThumbFromPath(string bitmapPath, bool checkImage) {
			Bitmap bmp = null;

			if (string.IsNullOrEmpty(bitmapPath))
				return bmp;

			try {
				FileInfo f = null;

				if (checkImage) {
					try {
						f = new FileInfo(bitmapPath);

						Exception ex = null;

						if (!IsValidImage(f, out ex)) {
							if (ex != null) Console.WriteLine("GetThumbFromPath() Can't validate image: " + ex.Message);

							if (!DeleteFile(f))
								Console.WriteLine("GetThumbFromPath() Can't delete: " + bitmapPath);

							return bmp;
						}

						f.LastAccessTime = DateTime.Now;
					}
					catch (Exception e) {
						Console.WriteLine("GetThumbFromPath() Exception: " + e.Message + " - " + bitmapPath);
					}
					finally {
						f = null;
					}
				}

				// Bitmap(string) keeps the file locked until the bitmap is disposed, so deleting
				// that file fails in the meantime.
				bmp = new Bitmap(bitmapPath);
			}
			catch (Exception e) {
				Console.WriteLine("GetThumbFromPath() Exception: " + e.Message + " - " + bitmapPath);
			}

			return bmp;
		}

		public Bitmap GetThumbFromPath(string bitmapPath) {
			return GetThumbFromPath(bitmapPath, true);
		}

		/// <summary>
		/// Looks up by name first, so a different bitmap passed under a cached name gets the old
		/// bytes back. A null name throws from the dictionary and is not caught here.
		/// </summary>
		public byte[] GetImageFromResource(string name, Bitmap resource) {
			byte[] bReturn = null;

			if (cachedResources == null)
				return bReturn;

			if (resource == null)
				return bReturn;

			if (cachedResources.ContainsKey(name))
				bReturn = cachedResources[name];
			else {
				using (MemoryStream stm = new MemoryStream()) {
					resource.Save(stm, resource.RawFormat);
					bReturn = stm.ToArray();
				}

				cachedResources.Add(name, bReturn);
			}

			return bReturn;
		}

		/// <summary>
		/// Releases the images still pending; after this call Enqueue ignores new input.
		/// </summary>
		public void Dispose() {
			DisposeQueue();
		}
		#endregion

	}
}
