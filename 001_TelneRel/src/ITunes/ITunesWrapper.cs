/*
 * Parses an XML library file into a list of track objects, either synchronously through Load or on
 * a worker thread through LoadAsync, which reports the outcome to a callback. Load clears and
 * refills the shared track list in place, so anyone holding Tracks sees it change during a load.
 * _loadLock keeps loads from overlapping. _threadLock guards the worker-thread field, which
 * LoadAsync replaces and the worker clears when it finishes.
 */
using System;
using System.IO;
using System.Linq;
using System.Threading;
using System.Xml;
using System.Xml.Linq;
using System.Collections.Generic;

namespace TelneRel.ITunes
{
    public class ITunesWrapper : IDisposable
    {
        /// <summary>
        /// Pending worker thread. It is null before the first LoadAsync, and again after that
        /// thread finishes or Dispose runs.
        /// </summary>
        private Thread           tTunes   = null;
        private readonly object  _threadLock = new object();
        private readonly object  _loadLock   = new object();

        public delegate void LoadCallback(ITunesWrapper wrapper, bool bResult);

        private List<ITunesTrack> _tracks  = null;
        private string            _filename       = string.Empty;

        public string Filename
        {
            get { return _filename; }
        }
        public List<ITunesTrack>  Tracks  
        {
            get { return _tracks;   }
        }

        public ITunesWrapper(string sXmlFile)
        {
            _filename = sXmlFile;
            _tracks   = new List <ITunesTrack>();
        }

        public bool Load()
        {
            // Fails without touching the list when no file name was given.
            if (string.IsNullOrEmpty(_filename))      return false;
            if (_tracks == null)                      return false;

            // The list is cleared before parsing, so a failed load leaves it empty or only partly
            // filled.
            _tracks.Clear();

            XElement xDoc  = null;

            try
            {
                // FileShare.ReadWrite lets the file be read while another process still has it
                // open for writing.
                using (FileStream   fs = new FileStream(_filename, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
                {
                    using (StreamReader sr = new StreamReader(fs))
                    {
                        XmlReaderSettings settings = new XmlReaderSettings();
                        // With DTD processing ignored and no resolver, the document type
                        // declaration is skipped and no external resources are fetched.
                        settings.DtdProcessing = DtdProcessing.Ignore;
                        settings.XmlResolver   = null;

                        using (XmlReader xr = XmlReader.Create(sr, settings))
                        {
                            xDoc = XElement.Load(xr);
                        }
                        if (xDoc == null)
                            return false;

                        // Finds each key element whose text is "Tracks", takes its next sibling
                        // element, and yields every dict nested below that sibling, one per track.
                        // A "Tracks" key with no following sibling makes the [0] index throw,
                        // which the catch turns into false.
                        var xitems = xDoc.Descendants("dict")
                                         .Descendants("key")
                                         .Where(key => key.Value == "Tracks")
                                         .Select(key => key.ElementsAfterSelf().ToList()[0])
                                         .Descendants("dict");
                        if (xitems != null)
                        {
                            foreach (var xitem in xitems)
                            {
                                if (xitem == null)
                                    continue;

                                var track = new ITunesTrack(xitem);
                                if (track == null)
                                    continue;

                                _tracks.Add(track);
                            }
                        }

                        xitems           = null;
                    }
                }

            }
            catch
            {
                // Any read or parse error is reported as false instead of propagating.
                return false;
            }
            finally
            {
                xDoc = null;
            }

            return true;
        }

        public void LoadAsync(LoadCallback callback)
        {
            lock (_threadLock)
            {
                // A Thread can be started only once, so a new one is created unless the current
                // one has not started yet.
                if (tTunes == null || tTunes.ThreadState != ThreadState.Unstarted)
                    InitThread();

                // Start the thread parsing the library file
                tTunes.Start(callback); 
            }
        }

        public void Dispose()
        {
            DeInitThread();
        }

        private void ThreadLoadAsync(object vars)
        {
            if (vars     == null) return;

            var callback = vars as LoadCallback;
            if (callback == null) return; 

            bool success;

            // Keeps two workers from clearing and filling the list at the same time.
            lock (_loadLock)
                success  = Load();

            lock (_threadLock)
            {
                // Clears the field only if it still refers to this thread, so a newer thread from
                // a later LoadAsync call is left in place.
                if (tTunes == Thread.CurrentThread)
                    tTunes  = null;
            }

            if (callback != null) callback(this, success);
        }

        private void InitThread()
        {
            // Create a thread
            tTunes      = new Thread(ThreadLoadAsync);
        }
        private void DeInitThread()
        { 
            if (tTunes  == null) return;
            try
            {
                tTunes.Abort();
            }
            finally
            {
                // The finally block clears the field even if Abort throws.
                tTunes  = null;
            }
        }
    }

}
