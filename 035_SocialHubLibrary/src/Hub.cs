using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using TelneRel;

namespace SocialHubLibrary
{
    /// <summary>
    /// The hub: its sources, targets and crosses. A message a source brings goes into the source's
    /// Incoming, then through every automatic cross of that source to the cross's targets. The
    /// plugins' events are handled, and the hub's own raised, on the thread that created the hub
    /// (the screen's), whatever thread the plugin raised them on.
    /// </summary>
    public class Hub : IHub
    {
        private readonly SynchronizationContext _context;

        public Hub()
        {
            _context = SynchronizationContext.Current;
            Sources = new List<ISource>();
            Targets = new List<ITarget>();
            Crosses = new CrossList();
            SourceDispatcher = new SourceDispatcher();
        }

        public CrossList Crosses { get; private set; }
        public List<ISource> Sources { get; private set; }
        public List<ITarget> Targets { get; private set; }

        /// <summary>Gives each kind of source its turn; a timer of the program calls its Timer.</summary>
        public SourceDispatcher SourceDispatcher { get; private set; }

        public event OnMessageSourceArrivedEventHandler OnMessageArrived;
        public event OnMessageTargetSentEventHandler OnMessageTargetSent;
        public event OnPluignStatusChangedHandler OnPluignStatusChanged;
        public event OnSourceStartedEventHandler OnSourceStarted;
        public event OnSourceStoppedEventHandler OnSourceStopped;

        public void AddSource(ISource s)
        {
            if (s == null || Sources.Contains(s)) return;
            Sources.Add(s);
            s.OnMessageArrived += Source_OnMessageArrived;
            s.OnPluignStatusChanged += Plugin_OnStatusChanged;
            s.OnSourceStarted += Source_OnStarted;
            s.OnSourceStopped += Source_OnStopped;
            SourceDispatcher.Add(s);
        }

        public void AddTarget(ITarget t)
        {
            if (t == null || Targets.Contains(t)) return;
            Targets.Add(t);
            t.OnMessageTargetSent += Target_OnMessageSent;
            t.OnPluignStatusChanged += Plugin_OnStatusChanged;
        }

        public void AddCross(Cross c)
        {
            if (c == null || Crosses.Contains(c)) return;
            Crosses.Add(c);
        }

        /// <summary>Stops the source and takes it out of the hub, with the crosses that start from it.</summary>
        public void RemoveSource(ISource s)
        {
            if (s == null || !Sources.Remove(s)) return;
            if (s.IsRunning) s.Stop();
            s.OnMessageArrived -= Source_OnMessageArrived;
            s.OnPluignStatusChanged -= Plugin_OnStatusChanged;
            s.OnSourceStarted -= Source_OnStarted;
            s.OnSourceStopped -= Source_OnStopped;
            SourceDispatcher.Remove(s);
            foreach (Cross c in Crosses.Where(c => c.Source == s).ToList())
                Crosses.Remove(c);
        }

        /// <summary>Takes the target out of the hub and out of the crosses that lead to it.</summary>
        public void RemoveTarget(ITarget t)
        {
            if (t == null || !Targets.Remove(t)) return;
            t.OnMessageTargetSent -= Target_OnMessageSent;
            t.OnPluignStatusChanged -= Plugin_OnStatusChanged;
            foreach (Cross c in Crosses)
                if (c.Targets != null) c.Targets.Remove(t);
        }

        public void RemoveCross(Cross c)
        {
            Crosses.Remove(c);
        }

        /// <summary>Sends the message through every cross of its source, automatic or not; returns how many targets sent it.</summary>
        public int Send(ISource source, IMessage message)
        {
            int count = 0;
            foreach (Cross c in Crosses.Where(c => c.Source == source).ToList())
                count += c.Send(message);
            return count;
        }

        private void OnScreenThread(Action action)
        {
            if (_context == null || _context == SynchronizationContext.Current) action();
            else _context.Post(_ => action(), null);
        }

        private void Source_OnMessageArrived(ISource sender, IMessage message)
        {
            OnScreenThread(() =>
            {
                sender.AddMessage(message);
                if (OnMessageArrived != null) OnMessageArrived(sender, message);
                foreach (Cross c in Crosses.Where(c => c.Source == sender && c.IsAutomatic).ToList())
                    c.Send(message);
            });
        }

        private void Target_OnMessageSent(ITarget target, IMessage message)
        {
            OnScreenThread(() => { if (OnMessageTargetSent != null) OnMessageTargetSent(target, message); });
        }

        private void Plugin_OnStatusChanged(IPlugin plugin, Status s)
        {
            OnScreenThread(() => { if (OnPluignStatusChanged != null) OnPluignStatusChanged(plugin, s); });
        }

        private void Source_OnStarted(ISource source)
        {
            OnScreenThread(() => { if (OnSourceStarted != null) OnSourceStarted(source); });
        }

        private void Source_OnStopped(ISource source)
        {
            OnScreenThread(() => { if (OnSourceStopped != null) OnSourceStopped(source); });
        }
    }
}
