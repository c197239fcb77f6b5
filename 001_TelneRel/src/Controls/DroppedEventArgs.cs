/*
 * Carries the details of a drop as settable properties: the operation, the source, the target and
 * the dropped items.
 */
using System;
using System.Windows.Forms;

namespace TelneRel.Controls
{
    public class DroppedEventArgs : EventArgs
    {
        public DropOperation Operation { get; set; }
        public IDragDropSource Source { get; set; }
        public IDragDropSource Target { get; set; }
        public object[] DroppedItems { get; set; }
    }
	
	
}
