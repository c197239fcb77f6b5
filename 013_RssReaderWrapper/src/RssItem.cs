/*
 * Plain data holder for one feed entry (title, description, image and timestamp), filled in by the
 * wrapper's conversion.
 */
using System;
using System.Drawing;

namespace RssReaderWrapper {
	#region	--- RssItem class ---
	public class RssItem {
		public string Title { get; set;}
		public string Description { get; set; }
		public System.Drawing.Image Image { get; set; }
		public DateTime Datetime { get; set; }

		public RssItem () {
			
		}
	}
	#endregion
}
