using System.Collections.Generic;
using System.Windows.Forms;
using ComponentFactory.Krypton.Toolkit;

namespace TelneRel.Controls
{
    /// <summary>
    /// A checked list of texts. While ItemCheck is being raised, CheckedListItems already shows
    /// the item with its new state, so a handler can filter on what the user has just chosen.
    /// </summary>
    public class CheckedListBox : KryptonCheckedListBox
    {
        private ItemCheckEventArgs _pending;

        /// <summary>Adds the texts, each one checked.</summary>
        public void AddItems(List<string> items)
        {
            foreach (string item in items)
                Items.Add(item, true);
        }

        public void CheckAll()
        {
            for (int i = 0; i < Items.Count; i++)
                SetItemChecked(i, true);
        }

        /// <summary>The texts of the checked items.</summary>
        public List<string> CheckedListItems
        {
            get
            {
                List<string> list = new List<string>();
                for (int i = 0; i < Items.Count; i++)
                {
                    bool isChecked = (_pending != null && _pending.Index == i) ? _pending.NewValue == CheckState.Checked : GetItemChecked(i);
                    if (isChecked) list.Add(System.Convert.ToString(Items[i]));
                }
                return list;
            }
        }

        protected override void OnItemCheck(ItemCheckEventArgs ice)
        {
            _pending = ice;
            try { base.OnItemCheck(ice); }
            finally { _pending = null; }
        }
    }
}
