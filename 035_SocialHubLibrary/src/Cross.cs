using System.Collections.Generic;
using System.Linq;
using TelneRel;

namespace SocialHubLibrary
{
    /// <summary>
    /// A route from one source to its targets. An automatic cross carries every message the source
    /// brings; any cross carries a message sent through it by hand.
    /// </summary>
    public class Cross
    {
        public Cross()
        {
            Guid = new NWGuid();
            Targets = new List<ITarget>();
        }

        public NWGuid Guid { get; set; }
        public bool IsAutomatic { get; set; }
        public ISource Source { get; set; }
        public List<ITarget> Targets { get; set; }

        /// <summary>Raised when the cross carries a message, before the targets get it.</summary>
        public event OnMessageArrivedEventHandler OnMessageArrived;

        /// <summary>
        /// Hands the message to each target; the copy a target reports sent goes into its Sent.
        /// Returns how many targets sent it.
        /// </summary>
        public int Send(IMessage message)
        {
            if (message == null || Source == null || Targets == null) return 0;
            if (OnMessageArrived != null) OnMessageArrived(this, message);
            int count = 0;
            foreach (ITarget target in Targets.ToList())
            {
                if (target == null) continue;
                IMessage sent;
                if (!target.ParseMessage(Source, message, out sent)) continue;
                if (sent != null) target.AddMessage(sent);
                count++;
            }
            return count;
        }

        public override string ToString()
        {
            string source = Source == null ? string.Empty : Source.Name;
            string targets = Targets == null ? string.Empty : string.Join(", ", Targets.Where(t => t != null).Select(t => t.Name));
            return source + " -> " + targets + (IsAutomatic ? " (automatic)" : string.Empty);
        }
    }

    /// <summary>The crosses of a hub; adding or removing one raises OnCrossAdded or OnCrossRemoved.</summary>
    public class CrossList : System.Collections.ObjectModel.Collection<Cross>
    {
        public event OnCrossAddedEventHandler OnCrossAdded;
        public event OnCrossRemovedEventHandler OnCrossRemoved;

        protected override void InsertItem(int index, Cross item)
        {
            base.InsertItem(index, item);
            if (OnCrossAdded != null) OnCrossAdded(item);
        }

        protected override void RemoveItem(int index)
        {
            Cross item = this[index];
            base.RemoveItem(index);
            if (OnCrossRemoved != null) OnCrossRemoved(item);
        }
    }
}
