using System;
using System.IO;
using System.Threading;
using System.Windows.Forms;
using SHWatchFolder;
using SocialHubLibrary;

namespace BackEnd.Tests.SocialHub
{
    /// <summary>
    /// A hub as the hub program runs it: a WatchFolder source on a folder, crossed automatically to
    /// one target, with the plugins' events handed to this (screen) thread.
    /// </summary>
    public sealed class WatchFolderCross : IDisposable
    {
        public readonly Hub Hub;
        public readonly WatchFolder Source;

        public WatchFolderCross(string folder, string pattern, ITarget target)
        {
            SynchronizationContext.SetSynchronizationContext(new WindowsFormsSynchronizationContext());
            Hub = new Hub();
            Source = new WatchFolder { Name = "inbox", FolderPath = folder, FolderPathSearchPattern = pattern, Interval = 1 };
            Hub.AddSource(Source);
            Hub.AddTarget(target);
            Cross cross = new Cross { Source = Source, IsAutomatic = true };
            cross.Targets.Add(target);
            Hub.AddCross(cross);
            Source.Start();
        }

        /// <summary>
        /// Writes a file beside the folder and moves it in whole: the source takes a text file it
        /// finds still empty as done with.
        /// </summary>
        public void Drop(string name, Action<string> write)
        {
            string staged = Path.Combine(Path.GetDirectoryName(Source.FolderPath.TrimEnd(Path.DirectorySeparatorChar)), Guid.NewGuid().ToString("N") + name);
            write(staged);
            File.Move(staged, Path.Combine(Source.FolderPath, name));
        }

        /// <summary>Runs the hub until done holds, for 20 seconds at most.</summary>
        public void RunUntil(Func<bool> done)
        {
            for (int i = 0; i < 200 && !done(); i++)
            {
                Hub.SourceDispatcher.Timer(false);
                Application.DoEvents();
                Thread.Sleep(100);
            }
        }

        public void Dispose()
        {
            Source.Stop();
            SynchronizationContext.SetSynchronizationContext(null);
        }
    }
}
