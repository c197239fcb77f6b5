/*
 * A checked list box filled with the descriptions of ENUM_LogType values, all checked at start. It
 * keeps _checkedFilters as the bitwise OR of the values of the checked items and rebuilds it on
 * every item check. The item being toggled is given its new state, because ItemCheck is raised
 * before the change takes effect. Setting CheckedFilters checks the items that share bits with the
 * new value.
 */
namespace TelneRel.Logger
{
    using System;
    using System.ComponentModel;
    using System.Windows.Forms;
    using ComponentFactory.Krypton.Toolkit;

    /// <summary>
    /// Classe di filttraggio per le log 
    /// </summary>
    public partial class LogFilter : KryptonCheckedListBox
    {
        /// <summary>
        /// While true, OnItemCheck skips recomputing so that CheckAll recomputes only once, at the
        /// end.
        /// </summary>
        private bool bLoading = false;
        private ENUM_LogType _checkedFilters = ENUM_LogType.NONE;

        /// <summary>
        /// Costruttore
        /// </summary>
        public LogFilter()
            : base()
        {
            InitializeComponent();
            InitializeLanguage();
            this.CheckOnClick = true;
            AddItems();
        }

        private void InitializeLanguage()
        {
        }

        /// <summary>
        /// Imposta la selezione di tutti gli elementi di filtraggio
        /// </summary>
        public void CheckAll()
        {
            bLoading = true;
            for(int iCtr = 0; iCtr <Items.Count; iCtr ++)
                SetItemChecked(iCtr, true);
            bLoading = false;
            // Passes NONE's description as checked so that this item also counts, since every item
            // is now checked.
            _checkedFilters = GetCheckedItems(EnumDescription.GetDescription(ENUM_LogType.NONE), true);
        }

        /// <summary>
        /// Verifica se tutti gli item sono selezionati
        /// </summary>
        /// <returns>Ritorna true se sono presenti tutti gli di selezionati</returns>
        public bool AreAllChecked()
        {
            return Items.Count == this.CheckedItems.Count;
        }

        /// <summary>
        /// Prende  tutti gli item selezionati ed esegue il filtro
        /// </summary>
        private ENUM_LogType GetCheckedItems(string sLastFilter, bool bLastFilterChecked)
        {
            // GetItemChecked still reports the old state of the item being toggled, so the item
            // whose text matches sLastFilter uses bLastFilterChecked instead. Example: A and B are
            // checked and B is being unchecked; A is included, B matches and is skipped, and the
            // result is A's value.
            ENUM_LogType iResult = ENUM_LogType.NONE;
            if (!(Items.Count > 0))
                return iResult;
            for(int iCtr =0; iCtr < Items.Count;iCtr ++)
            {
                string sData = Convert.ToString(Items[iCtr]);
                if (String.IsNullOrEmpty(sData))
                    continue;
                if (String.Compare(sData, sLastFilter) != 0)
                    if (!GetItemChecked(iCtr))
                        continue;
                // The value is looked up from the item's description text.
                ENUM_LogType iTemp = (ENUM_LogType)EnumDescription.GetValue(typeof(ENUM_LogType), sData);
                if (String.Compare(sData, sLastFilter) == 0)
                    if (!bLastFilterChecked)
                        continue;
                iResult |= iTemp;
            }
            return iResult;
        }

        /// <summary>
        /// Proprietà del filtro percentuale di tutti i Filtri
        /// </summary>
        public ENUM_LogType CheckedFilters
        {
            get 
            {
                return _checkedFilters;
            }

            set 
            {
                // Each SetItemChecked raises ItemCheck, so _checkedFilters is rebuilt by
                // OnItemCheck as items change and is not assigned here. An item is checked when it
                // shares any bit with the value.
                if (_checkedFilters == value) return;
                for (int iCtr = 0; iCtr < Items.Count; iCtr++)
                {
                    string sData = Convert.ToString(Items[iCtr]);
                    if (String.IsNullOrEmpty(sData))
                        continue;
                    ENUM_LogType iValue = (ENUM_LogType)EnumDescription.GetValue(typeof(ENUM_LogType), sData);
                    SetItemChecked(iCtr, ((value & iValue) > 0));
                }
            }
        }

        /// <summary>
        /// Evento cambio selezione
        /// </summary>
        /// <param name="e"></param>
        protected override void OnItemCheck(ItemCheckEventArgs e)
        {
            if (bLoading) return;
            string sLastData = Convert.ToString(Items[e.Index]);
            _checkedFilters = GetCheckedItems(sLastData, e.NewValue == CheckState.Checked);
            base.OnItemCheck(e);
        }

        /// <summary>
        /// Aggiunge elementi alto di <see cref="Items"/> 
        /// </summary>
        private void AddItems()
        {
            // The list is left empty in the designer. At run time the first item is selected and
            // every item is checked.
            if (LicenseManager.UsageMode == LicenseUsageMode.Designtime)
                return;
            KryptonCheckedListBox listControl = this;
            EnumDescription.FillEnumCombo(ref listControl, typeof(ENUM_LogType), true);
            listControl = null;
            if (Items.Count > 0)
                SelectedIndex = 0;
            this.CheckAll();
        }
    }
}
