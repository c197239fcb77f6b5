using System;
using System.IO;
using System.Threading;
using System.Windows.Forms;
using SocialHubLibrary;

namespace BackEnd.Tests.SocialHub
{
    /// <summary>
    /// A hub as the hub program runs it: a source crossed automatically to one target, started,
    /// with the plugins' events handed to this (screen) thread.
    /// </summary>
    public sealed class HubCross : IDisposable
    {
        public readonly Hub Hub;
        public readonly ISource Source;

        public HubCross(ISource source, ITarget target)
        {
            SynchronizationContext.SetSynchronizationContext(new WindowsFormsSynchronizationContext());
            Hub = new Hub();
            Source = source;
            Hub.AddSource(source);
            Hub.AddTarget(target);
            Cross cross = new Cross { Source = source, IsAutomatic = true };
            cross.Targets.Add(target);
            Hub.AddCross(cross);
            source.Start();
        }

        /// <summary>
        /// Writes a file beside the folder and moves it in whole: a watch folder takes a text file
        /// it finds still empty as done with.
        /// </summary>
        public static void Drop(string folder, string name, Action<string> write)
        {
            string staged = Path.Combine(Path.GetDirectoryName(folder.TrimEnd(Path.DirectorySeparatorChar)), Guid.NewGuid().ToString("N") + name);
            write(staged);
            File.Move(staged, Path.Combine(folder, name));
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
