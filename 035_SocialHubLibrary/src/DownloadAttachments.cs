using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Net;
using System.Text.RegularExpressions;

using System.IO;

using TelneRel;
using TelneRel.Logger;
using TelneRel.Functions.File;
using TelneRel.Functions.SystemInfo;

namespace SocialHubLibrary
{
    /// <summary>
    /// Helper for download attachments
    /// </summary>
    public class DownloadAttachments : IDisposable
    {

        #region Events
        /// <summary>
        /// Delegate for OnStarted
        /// </summary>
        /// <param name="mm">Multimedia object set</param>
        /// <param name="sTargetPath">Path</param>
        public delegate void OnStartedEventHandler(IMultiMedia mm, string sTargetPath);
        /// <summary>
        /// Raising event when a download starts
        /// </summary>
        public event OnStartedEventHandler OnStarted;

        /// <summary>
        /// Delegate for OnProgress
        /// </summary>
        /// <param name="mm">Multimedia object set</param>
        /// <param name="percentage">current percentage</param>
        public delegate void OnProgressChangedEventHandler(IMultiMedia mm, int percentage);
        /// <summary>
        /// Raising event during on download progress
        /// </summary>
        public event OnProgressChangedEventHandler OnProgress;

        /// <summary>
        /// Delegate fo OnCompleted
        /// </summary>
        /// <param name="mm">Multimedia object set</param>
        /// <param name="ex">AsyncCompletedEventArgs</param>
        public delegate void OnCompletedEventHandler(IMultiMedia mm, AsyncCompletedEventArgs ex);
        /// <summary>
        /// Raising event when a downlaod finishes
        /// </summary>
        public event OnCompletedEventHandler OnCompleted;

        /// <summary>
        /// Delegate for OnEnqueueEventHandler
        /// </summary>
        /// <param name="mm">Multimedia object set</param>
        public delegate void OnEnqueueEventHandler(IMultiMedia mm);
        /// <summary>
        /// Raising event when Multimedia tem item is queued
        /// </summary>
        public event OnEnqueueEventHandler OnEnqueue;

        /// <summary>
        /// Raising message Alert
        /// </summary>
        public event OnMessageAlertEventHandler OnMessageAlert;

        #endregion Events

        /// <summary>
        /// Time of the last Timer pass, in OLE Automation days, used to throttle Timer to one pass
        /// per second.
        /// </summary>
        private double dLastCheck = 0d;
        private WebClient client;
        /// <summary>
        /// Pending downloads, each paired with the folder computed when it was queued. Index 0 is
        /// always taken next.
        /// </summary>
        private List<Tuple<IMultiMedia, string>> queueAttachment;
        /// <summary>
        /// The item the WebClient is downloading; the progress and completion callbacks report
        /// against it.
        /// </summary>
        private IMultiMedia currentMM;
        /// <summary>
        /// Flag, if it is necessary to download attachment automatically
        /// </summary>
        public bool AutoDownload { get; set; }
        /// <summary>
        /// When confidential application is install path downlaod is
        /// </summary>
        public string DefaultDownloadPath { get; set; }
        /// <summary>
        /// Flag for spliting attachments files from same plugin (Audio, Video, Photo)
        /// </summary>
        public bool SplitFolderAttachments { get; set; }
        /// <summary>
        /// Flag for deleting attachment during quit RSS MyPlaces
        /// </summary>
        public bool DeleteEnabled { get; set; }
        /// <summary>
        /// Is Downlaod in progress
        /// </summary>
        public bool IsRunning { get; private set; }

        /// <summary>
        /// While set, Timer does nothing, so it cannot start a queue item in the middle of the
        /// cancel-and-reorder steps in Download.
        /// </summary>
        private bool bSuspend = false;

        /// <summary>
        /// Total counter of download attachment per startup
        /// </summary>
        private int iTotalDownload = 0;

        /// <summary>
        /// Flag for reference (Active: 1; Inactive: 0)
        /// </summary>
        private int _reference = 0;
        /// <summary>
        /// By reference we can use accelerator attachment if software has register number
        /// </summary>
        public int Reference
        {
            get { return _reference; }
            set { _reference = value; }
        }

        #region Constructors

        /// <summary>
        /// Constructors
        /// </summary>
        public DownloadAttachments()
        {
            // DefaultDownloadPath reads PluginSingleton.Instance, which creates the Plugin
            // singleton if it does not exist yet.
            queueAttachment = new List<Tuple<IMultiMedia, string>>();
            DefaultDownloadPath = PluginSingleton.Instance.DownloadPath;
            DeleteEnabled = true;
        }
        
        #endregion Constructors


        #region Public Methods

        /// <summary>
        /// Add a Multimedia Item to download process
        /// </summary>
        /// <param name="mm">Multimedia object</param>
        /// <returns>True if MMObject is in queue, otherwise False</returns>
        public bool Add(IMultiMedia mm)
        {
            //disable downlaod attachment
            if(!(_reference > 0))
                return false;

            // When Reference is 0 or less, nothing is queued and false is returned before any
            // other check.
            if (mm == null)
                return false;

            if (queueAttachment == null)
                queueAttachment = new List<Tuple<IMultiMedia, string>>();

            // Alert Message => Demo Mode
            if (!CheckDownload())
            {
                if (this.OnMessageAlert != null)
                    this.OnMessageAlert(TelneRel.Translator.Instance.T("This software is in demo mode: just 1 attachment download is available."), null);
            }
            // The target folder is fixed at enqueue time, so a later change to
            // SplitFolderAttachments does not move queued items.
            queueAttachment.Add(new Tuple<IMultiMedia,string>(mm, GetPath(mm)));
            // Raising Enqueue
            if (this.OnEnqueue != null)
                this.OnEnqueue(mm);

            // Same thread download
            if (AutoDownload)
            {
                // Start the next queue item first; SetDownloadStart then sets this item's
                // percentage to 0 unless it has already reached 100.
                DownloadAttachment();
                SetDownloadStart(mm);
            }

            return true;
        }

        /// <summary>
        /// remove item and remove attachment, if exists
        /// </summary>
        /// <param name="mm"></param>
        /// <returns></returns>
        public bool Remove(IMultiMedia mm)
        {
            //disable downlaod attachment
            if (!(_reference > 0))
                return false;

            if (queueAttachment == null)
                return false;

            if (mm == null)
                return false;

            // Every queued entry with the same Guid is removed, so duplicates are cleared as well.
            int removed = queueAttachment.RemoveAll(x => x.Item1 != null && string.Compare(x.Item1.Guid, mm.Guid) == 0);

            if(AutoDownload)
                DownloadAttachment();

            // cancel download if Multimedia item is belong to current
            if (currentMM != null && string.Compare(mm.Guid, currentMM.Guid) == 0)
                CancelDownload();
            
			// delted attachment if exist
			DeleteAttachment(mm);
            // The file at TargetDownload is deleted even when nothing was removed from the queue.
            return removed > 0;
        }

        /// <summary>
        /// Download Attachment item
        /// </summary>
        /// <param name="mm"></param>
        /// <returns></returns>
        public bool Download(IMultiMedia mm, bool bCancelCurrent)
        {
            // Unlike Add, this queues the item without checking Reference.
            bool retVal = false;

            if (mm == null)
                return retVal;

            if (string.IsNullOrEmpty(mm.Source))
                return retVal;

            if (queueAttachment == null)
                return retVal;

            InitWebClient();
            if (client == null)
                return retVal;

            // Alert Message => Demo Mode
            if (!CheckDownload())
            {
                if (this.OnMessageAlert != null)
                    this.OnMessageAlert(TelneRel.Translator.Instance.T("This software is in demo mode: just 1 attachment download is available."), null);
            }

            // The item is appended here; when the current download is cancelled, MoveAttachment
            // later brings it to the front.
            queueAttachment.Add(new Tuple<IMultiMedia, string>(mm, GetPath(mm)));
            
            // Raising Enqueue
            if (this.OnEnqueue != null)
                this.OnEnqueue(mm);
            

            // If app si downloading a item, check cancel download and move
            if (client.IsBusy)
            {
                // Order matters: the current item is put back at position 0 first, then
                // MoveAttachment puts the new item in front of it, so the new item downloads next
                // and the interrupted one resumes after it.
                if (bCancelCurrent)
                {
                    // stop timer
                    this.bSuspend = true;
                    // Move current to first position
                    InsertAttachment(currentMM, 0);

                    //cancel download
                    CancelDownload();
                    // set 0 percentage
                    SetDownloadStart(currentMM);

                    currentMM = null;
                    // Move Mutimedia item on to queue
                    MoveAttachment(mm);

                    DownloadAttachment();
                    // Resume internal timer
                    this.bSuspend = false;
                }
                // When the client is busy and bCancelCurrent is false, the item simply waits in
                // the queue and true is still returned.
                retVal = true;
            }
            else
            {
                DownloadAttachment();
                retVal = true;
            }
            SetDownloadStart(mm);
            
            return retVal;
        }


        /// <summary>
        ///     Cancel current 
        /// </summary>
        public bool Cancel(IMultiMedia mm)
        {
            // Stops the active download; a given item is then only re-announced and its percentage
            // reset, and it is not requeued.
            bool retVal = false;
            if (queueAttachment == null)
                return retVal;
            
            if (client == null)
                return retVal;

            // Cancelling raises DownloadFileCompleted with Cancelled set, which clears
            // TargetDownload on the current item.
            CancelDownload();

            retVal = true;
            if (mm == null)
                return retVal;

            if (string.IsNullOrEmpty(mm.Source))
                return retVal;            
    
            if (this.OnEnqueue != null)
                this.OnEnqueue(mm);
            SetDownloadStart(mm);

            return retVal;
        }


        /// <summary>
        ///     Cancel current 
        /// </summary>
        public bool Cancel()
        {
            return Cancel(null);
        }

        public void Dispose()
        {
            DeInitWebClient();
        }

        /// <summary>
        /// All attachments are deleted
        /// </summary>
        public void DeleteAll()
        {
            // Deletes every file under DefaultDownloadPath, subfolders included, when
            // DeleteEnabled is set.
            if (!DeleteEnabled)
                return;
            string sFullPath = string.Empty;
            if (string.IsNullOrEmpty(DefaultDownloadPath))
                DefaultDownloadPath = PluginSingleton.Instance.DownloadPath;
            
            sFullPath = DefaultDownloadPath;

            try
            {
                if (!System.IO.Directory.Exists(sFullPath))
                    return;
                
                string[] asFiles = System.IO.Directory.GetFiles(sFullPath, "*.*", System.IO.SearchOption.AllDirectories);
                if (asFiles == null || asFiles.Length == 0)
                    return;

                for (int i = 0; i < asFiles.Length; i++) 
                {
                    string sFile = asFiles[i];
                    if (string.IsNullOrEmpty(sFile))
                        continue;

                    // Files that cannot be deleted, for example because they are in use, are
                    // skipped so the rest still go.
                    try
                    {
                        System.IO.File.Delete(sFile);
                    }
                    catch { }
                }
            }
            catch (Exception ex)
            {
                LoggerFactory.Instance.AddLog(ENUM_LogType.EXCEPTION, string.Format("Attachments files can't be deleted: {0}", ex.Message)); 
            }
        }
        #endregion Public Methods


        #region Private Methods

        /// <summary>
        /// Timer that is called into mainform to check downloads
        /// </summary>
        public void Timer()
        {
            // Called repeatedly from the main form; each call may start the next queued download.
            if (bSuspend)
                return;

            // OLE Automation dates count in days, so 1.1574074074074073E-05 is 1/86400, one
            // second.
            if (DateTime.UtcNow.ToOADate() - dLastCheck < 1.1574074074074073E-05)
                return;
            dLastCheck = DateTime.UtcNow.ToOADate();

            DownloadAttachment();
        }

        private bool CheckDownload()
        {
            return _reference > 0;
        }

        /// <summary>
        /// Control is there not other item in queue
        /// </summary>
        /// <returns>True if exists otherwise False</returns>
        private bool CheckReferenceCounter()
        {
            // With Reference > 0 this is always true. In demo mode the first call gives true
            // (counter 1) and every later call gives false.
            bool bRetVal = CheckDownload();
            if (!bRetVal)
            {
                iTotalDownload++;

                bRetVal = iTotalDownload <= 1;
                if (iTotalDownload > 1)
                    iTotalDownload = 1;
            }
            else
            {
                iTotalDownload = 0;
            }
            return bRetVal;
        }

        /// <summary>
        /// Delete attachment file if exists
        /// </summary>
        /// <param name="mm"></param>
        private void DeleteAttachment(IMultiMedia mm)
        {
            if (mm == null)
                return;
            if (string.IsNullOrEmpty(mm.TargetDownload))
                return;
            // Not exists
            try
            {
                System.IO.File.Delete(mm.TargetDownload);
            }
            catch { }
        }
        /// <summary>
        ///     Move at first position given Mutimedia Item
        /// </summary>
        /// <param name="mm"></param>
        private void MoveAttachment(IMultiMedia mm)
        {
            // Removes every entry for the item and puts a single one back at the front; does
            // nothing if the item was not queued.
            if (queueAttachment == null)
                queueAttachment = new List<Tuple<IMultiMedia, string>>();

            if (mm == null)
                return;

            // remove
            int removed = queueAttachment.RemoveAll(x => x.Item1 != null && string.Compare(x.Item1.Guid, mm.Guid) == 0);
            if (removed > 0)
            {
                InsertAttachment(mm, 0);
            }
        }

        /// <summary>
        ///     Insert at given position the Mutimedia Item
        /// </summary>
        /// <param name="mm">Mutimedia Item</param>
        private void InsertAttachment(IMultiMedia mm, int iPosition)
        {
            if (queueAttachment == null)
                queueAttachment = new List<Tuple<IMultiMedia, string>>();

            if (mm == null)
                return;

            // Rebuilds the tuple with a freshly computed path rather than reusing the one stored
            // when it was queued.
            queueAttachment.Insert(iPosition, new Tuple<IMultiMedia, string>(mm, GetPath(mm)));
        }

        /// <summary>
        /// Cancel current download
        /// </summary>
        private void CancelDownload()
        {
            try
            {
                if (client != null && client.IsBusy)
                    client.CancelAsync();

                // Short pause after CancelAsync so the cancellation can settle before the caller
                // touches the queue or the client.
                LibSystem.ShortWaitMsec(101);
            }
            catch { }
        }

        /// <summary>
        /// Retrieve download folder for the Multimedia item
        /// </summary>
        /// <param name="mm">Mutlimedia item</param>
        /// <returns></returns>
        private string GetPath(IMultiMedia mm)
        {
            if (string.IsNullOrEmpty(DefaultDownloadPath))
                DefaultDownloadPath = PluginSingleton.Instance.DownloadPath;
            
            string retVal = DefaultDownloadPath;
            if (SplitFolderAttachments && mm != null)
            {
                // The subfolder is the concrete class name, for example "Photo", and is not added
                // again if the base path already ends with it.
                string sTypePath = mm.GetType().Name;
                if(!retVal.EndsWith(sTypePath))
                    retVal = System.IO.Path.Combine(retVal,sTypePath);
            }
            return retVal;
        }

        /// <summary>
        /// Retrieve correct Mutimedia t watch 
        /// </summary>
        /// <returns></returns>
        private Tuple<IMultiMedia, string> GetCorrectMultiMedia()
        {
            Tuple<IMultiMedia, string>  retVal = null;

            if (queueAttachment == null)
                return retVal;
            
            try
            {
                if (queueAttachment.Count == 0)
                    return retVal;

                // Dequeues from the front; null entries are thrown away and the method recurses
                // until it finds a valid item or the queue is empty.
                retVal = queueAttachment[0];
                queueAttachment.RemoveAt(0);

                // Item not correct
                if (retVal == null || retVal.Item1 == null)
                    retVal = GetCorrectMultiMedia();
            }
            catch
            {
                retVal = null;
            }

            return retVal;
        }

        /// <summary>
        /// Make a download attachment
        /// </summary>
        private void DownloadAttachment()
        {
            // Flag use for reduce the calling this function
            if (IsRunning)
                return;
            // Re-entrancy guard; finally always resets it, including on the early "busy" return.
            IsRunning = true;

            if (queueAttachment == null)
            {
                IsRunning = false;
                return;
            }
            
            InitWebClient();
            if (client == null)
            {
                IsRunning = false;
                return;
            }

            try
            {
                if (client.IsBusy)
                    return; // Work in progress

                Tuple<IMultiMedia, string> tpmm = GetCorrectMultiMedia();
                if (tpmm == null)
                {
                    IsRunning = false;
                    return;
                }

                currentMM = tpmm.Item1;
                if (currentMM == null)
                {
                    IsRunning = false;
                    return;
                }
                //add last path
                string sPath = tpmm.Item2;
                if (string.IsNullOrEmpty(sPath))
                    sPath = GetPath(tpmm.Item1);
                if (string.IsNullOrEmpty(sPath))
                {
                    IsRunning = false;
                    return;
                }
                DirectoryInfo dir = null;
                
                // Creates the target folder on first use; CreateDirectory also creates missing
                // parent folders.
                if (!System.IO.Directory.Exists(sPath))
                    dir = System.IO.Directory.CreateDirectory(sPath);
                else
                    dir = new DirectoryInfo(sPath);
                
                // Not to check: Empty queue
                if (!CheckReferenceCounter())
                {
                    IsRunning = false;
                    return;
                }

                if (currentMM == null)
                {
                    IsRunning = false;
                    return;
                }


                // The file name is built from the item's own Guids, so the same item always writes
                // to the same file.
                currentMM.TargetDownload = System.IO.Path.Combine(dir.FullName, GetDownloadName());
                if (!currentMM.Download(client))
                {
                    IsRunning = false;
                    return;
                }
                // Raising event
                if (this.OnStarted != null)
                    this.OnStarted(currentMM, currentMM.TargetDownload);
                tpmm = null;
            }
            catch { }
            finally { IsRunning = false; }
            
        }

        /// <summary>
        /// Generate name of file
        /// </summary>
        /// <returns></returns>
        private string GetDownloadName()
        {
            string sRetVal = string.Empty;
            if (currentMM == null)
                return sRetVal;

            // For example ParentGuid "p1", Guid "g2" and Extension ".mp3" give "p1_g2.mp3" before
            // invalid characters are stripped.
            sRetVal = currentMM.ParentGuid + "_" + currentMM.Guid + currentMM.Extension;
            // Remove invalid char
            string invalid = new string(Path.GetInvalidFileNameChars()) + new string(Path.GetInvalidPathChars());
            Regex removeInvalidChars = new Regex(string.Format("[{0}]", Regex.Escape(invalid)));
            sRetVal = removeInvalidChars.Replace(sRetVal, string.Empty);
            removeInvalidChars = null;
            return sRetVal;
        }

        
        /// <summary>
        /// Event download progress changed
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void DownloadProgressCallback(object sender, DownloadProgressChangedEventArgs e)
        {
            // The value is clamped: below 0 becomes 0, and an item already at 100 or more keeps
            // 100.
            int iPercentage = SetDownloadStart(currentMM, e.ProgressPercentage);
            // Raising event
            if (this.OnProgress != null)
                this.OnProgress(currentMM, iPercentage);
        }

        /// <summary>
        /// Event download completed
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void DownloadCompletedCallback(object sender, AsyncCompletedEventArgs e)
        {
            // Counts as an error when the args are null, when the download was cancelled, or when
            // it failed.
            bool bHasError = (!(e != null && !e.Cancelled) || e.Error != null);

            if(bHasError)
                // Delete Path
                if (currentMM != null)
                    currentMM.TargetDownload = string.Empty;

            // Raising event
            if (this.OnCompleted != null)
                this.OnCompleted(currentMM, e);
            
            // clear counter
            currentMM = null;
            // The queue only moves on by itself after a successful download; after a cancel or an
            // error it waits for Timer or a new request.
            if(!bHasError)
                DownloadAttachment();
        }

        /// <summary>
        /// Update percentage and raising event
        /// </summary>
        /// <param name="mm"></param>
        private int SetDownloadStart(IMultiMedia mm)
        {
            if (mm == null)
                return -1;
            return SetDownloadStart(mm, 0);
        }

        /// <summary>
        /// Update percentage and raising event
        /// </summary>
        /// <param name="mm"></param>
        /// <param name="iPercentage"></param>
        private int SetDownloadStart(IMultiMedia mm, int iPercentage)
        {
            if (mm == null)
                return -1;
            // Final value
            if (mm.PercentageDownload >= 100)
                return 100;
            // Negative input is stored as 0, so a reset item never goes back to -1.
            if (iPercentage < 0)
                iPercentage = 0;
            
            mm.PercentageDownload = iPercentage;
            return iPercentage;
        }

        /// <summary>
        /// Init webclient and add events
        /// </summary>
        private void InitWebClient()
        {
            // One client is created lazily and reused for every download; its handlers are
            // attached only once.
            if (client != null)
                return;
            client = new WebClient();
            client.DownloadFileCompleted += new AsyncCompletedEventHandler(DownloadCompletedCallback);
            client.DownloadProgressChanged += new DownloadProgressChangedEventHandler(DownloadProgressCallback);
        }

        /// <summary>
        /// DeInit webclient, remove events and delete allocator area
        /// </summary>
        private void DeInitWebClient()
        {
            // The handlers are detached and the client disposed here; finally clears the field so
            // a later InitWebClient builds a new client.
            try
            {
                CancelDownload();
				client.DownloadFileCompleted -= new AsyncCompletedEventHandler(DownloadCompletedCallback);
                client.DownloadProgressChanged -= new DownloadProgressChangedEventHandler(DownloadProgressCallback);
                if (client != null)
                    client.Dispose();
            }
            catch { }
            finally
            {
                client = null;
            }
        }

        #endregion Private Methods

    }// ------------------------------------------------
}
