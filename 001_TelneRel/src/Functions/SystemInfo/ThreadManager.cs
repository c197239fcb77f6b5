using System;
using System.Threading;

namespace TelneRel.Functions.SystemInfo
{
    /// <summary>
    /// Runs ExecuteDoWork over and over on a worker thread of its own, from Start until Stop sets
    /// Cancel; while Suspend is set the worker skips its turns.
    /// </summary>
    public abstract class ThreadManager
    {
        private Thread _thread;
        private volatile bool _suspend;
        private volatile bool _cancel;

        /// <summary>Pause between two turns of the worker, in milliseconds.</summary>
        protected int IntervalMsec { get; set; } = 50;

        public string ThreadName { get; set; }
        public bool IsBackground { get; set; }
        public bool Suspend { get { return _suspend; } set { _suspend = value; } }
        public bool Cancel { get { return _cancel; } }

        public bool IsActive
        {
            get { return _thread != null && _thread.IsAlive; }
        }

        public void Start(object o)
        {
            if (IsActive) return;
            _cancel = false;
            _thread = new Thread(Run) { IsBackground = IsBackground, Name = ThreadName ?? GetType().Name };
            _thread.Start(o);
        }

        /// <summary>Asks the worker to end after its current turn.</summary>
        public void Stop()
        {
            _cancel = true;
        }

        protected abstract void ExecuteDoWork(object o);

        private void Run(object o)
        {
            while (!_cancel)
            {
                if (!_suspend)
                {
                    try { ExecuteDoWork(o); } catch (Exception) { }
                }
                Thread.Sleep(IntervalMsec);
            }
        }
    }
}
