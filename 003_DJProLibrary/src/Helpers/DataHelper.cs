using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Windows.Forms;

using DJProLibrary.Data;
using DJProLibrary.Databases.Structures;

using TelneRel.Extensions;

using DJProLibrary.Enumerations;
using System.Windows;
using DJProLibrary.Constants;
using TelneRel.INI;

namespace DJProLibrary.Helpers
{
    /// <summary>
    /// Data helper manage comodo objects/methods
    /// </summary>
    public class DataHelper
    {
        Common mCommon;                     // Common tools object
        List<DataRow> mSongs;               // Cached songs rows
        #region Public methods
        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="common"></param>
        public DataHelper(Common common)
        {
            mCommon = common;
        }
        /// <summary>
        /// Calculate a list of data row relative songs (CANFONTI) table
        /// </summary>
        /// <returns>
        /// List of data rows of all songs
        /// </returns>
        #region GetSongs()
        public List<DataRow> GetSongs()
        {
            // Returns null, not an empty list, when no database is available, so callers must
            // check for null.
            if (mCommon == null || mCommon.DataBaseManager == null) return null;
            // The table is loaded only once and then cached; later changes to the table are not
            // seen by this instance.
            if (mSongs == null) mSongs = mCommon.DataBaseManager.LoadTableToListDataRow("CANFONTI");
            return mSongs;
        }
        #endregion

        /// <summary>
        /// Get description of Categori class found with type_code on selected/passed control.
        /// The control is a combo with reference member a list of Categori
        /// </summary>
        /// <param name="comboBox">
        /// Control reference 
        /// </param>
        /// <param name="typeCode">
        /// Code to find
        /// </param>
        /// <returns>
        /// Description string of class
        /// </returns>
        #region GetTypeCodeDescription()
        public string GetTypeCodeDescription(ComboBox comboBox, int typeCode)
        {
            for (int idx = 0; idx < comboBox.Items.Count; idx++)
            {
                // Every item must be a Categori or the cast throws.
                if (((Categori)comboBox.Items[idx]).TypesCode == typeCode)
                    return ((Categori)comboBox.Items[idx]).Description;
            }
            // When no item has the code, the number itself is shown as text.
            return typeCode.ToString();
        }
        #endregion
        /// <summary>
        /// Load the Classes item on empty control
        /// The control is a combo with reference member a list of Categori
        /// code is the list of all table types in the database and description
        /// whit name of table
        /// </summary>
        /// <param name="comboBox">
        /// Control reference 
        /// </param>
        #region LoadControlTypeCode()
        public void LoadControlTypeCode(ListControl listControl)
        {
            LoadControlTypeCode(listControl, false);
        }
        #endregion
        /// <summary>
        /// Load the Classes item on empty control
        /// The control is a combo with reference member a list of Categori
        /// code is the list of all table types in the database and description
        /// whit name of table
        /// </summary>
        /// <param name="comboBox">
        /// Control reference 
        /// </param>
        #region LoadControlTypeCode(bool onlyFromCategori)
        public void LoadControlTypeCode(ListControl listControl, bool onlyFromCategori)
        {
            LoadControlTypeCode(listControl, onlyFromCategori, false);
        }
        #endregion
        /// <summary>
        /// Load the Classes item on empty control
        /// The control is a combo with reference member a list of Categori
        /// code is the list of all table types in the database and description
        /// whit name of table
        /// </summary>
        /// <param name="listControl">Control reference</param>
        /// <param name="onlyFromCategori">If True</param>
        /// <param name="songsToo"></param>
        #region LoadControlTypeCode(bool onlyFromCategori, bool songsToo)
        public void LoadControlTypeCode(ListControl listControl, bool onlyFromCategori, bool songsToo)
        {
            // The list is cleared first, so repeated calls replace the items rather than add to
            // them.
            ListControlClear(listControl);

            // The display and value members are set by name, so Categori must expose properties
            // with these names.
            listControl.DisplayMember = "Description";
            listControl.ValueMember = "TypeCode";

            if (mCommon != null)
            {
                List<Categori> categories = null;
                categories = mCommon.GetCategories(onlyFromCategori, songsToo);
                if (categories != null && categories.Count > 0)
                {
                    for (int idx = 0; idx < categories.Count; idx++)
                    {
                        ListControlAdd(listControl, categories[idx]);
                    }
                }
            }
        }
        #endregion
        /// <summary>
        /// Load the Classes item on empty control
        /// The control is a combo with reference member a list of Categori
        /// code is the list of all table types in the database and description
        /// whit name of table
        /// </summary>
        /// <param name="comboBox">
        /// Control reference 
        /// </param>
        #region LoadControlTypeCode()
        public void LoadControlTypeCodeString(ListControl listControl)
        {
            ListControlClear(listControl);

            listControl.DisplayMember = "Description";
            listControl.ValueMember = "TypeCode";
            // This path dereferences mCommon without a null check, unlike the Categori loader.
            if (mCommon.Tables != null && mCommon.Tables.Length > 0)
            {
                foreach (var table in mCommon.Tables)
                {
                    ListControlAdd(listControl, table);
                }
            }
        }
        #endregion

        /// <summary>
        /// Set the selected index of comboBox control with the code specified
        /// </summary>
        /// <param name="comboBox">
        /// Control reference 
        /// </param>
        /// <param name="value">
        /// Code to find
        /// </param>
        #region SetComboTypeCode()
        public void SetComboTypeCode(ComboBox comboBox, int value)
        {
            int selectedIndex = -1;
            for (int idx = 0; idx < comboBox.Items.Count; idx++)
            {
                if (((Categori)comboBox.Items[idx]).TypesCode == value)
                {
                    selectedIndex = idx;
                    break;
                }
            }
            // Selecting -1 clears the selection when no item matches.
            comboBox.SelectedIndex = selectedIndex;
        }
        #endregion
        /// <summary>
        /// Set the selected index of comboBox control with the code specified
        /// </summary>
        /// <param name="comboBox">
        /// Control reference 
        /// </param>
        /// <param name="value">
        /// Code to find
        /// </param>
        #region SetComboTypeCode(string table)
        public void SetComboTypeCode(ComboBox comboBox, string table)
        {
            int selectedIndex = -1;
            for (int idx = 0; idx < comboBox.Items.Count; idx++)
            {
                bool flag = false;
                // The exact type test means subclasses of Categori or String are not matched.
                if (comboBox.Items[idx].GetType() == typeof(Categori))
                {
                    if (((Categori)comboBox.Items[idx]).Table == table) flag = true;
                }
                else if (comboBox.Items[idx].GetType() == typeof(String))
                {
                    if (comboBox.Items[idx].ToString() == table) flag = true;
                }
                if (flag == true)
                {
                    selectedIndex = idx;
                    break;
                }
            }
            comboBox.SelectedIndex = selectedIndex;
        }
        #endregion
        /// <summary>
        /// Set the selected index of listBox control with the code specified
        /// </summary>
        /// <param name="listBox">
        /// Control reference 
        /// </param>
        /// <param name="value">
        /// Code to find
        /// </param>
        #region SetListTypeCode(string table)
        public void SetListTypeCode(ListBox listBox, string table)
        {
            int selectedIndex = -1;
            for (int idx = 0; idx < listBox.Items.Count; idx++)
            {
                bool flag = false;
                if (listBox.Items[idx].GetType() == typeof(Categori))
                {
                    if (((Categori)listBox.Items[idx]).Table == table) flag = true;
                }
                else if (listBox.Items[idx].GetType() == typeof(String))
                {
                    if (listBox.Items[idx].ToString() == table) flag = true;
                }
                if (flag == true)
                {
                    selectedIndex = idx;
                    break;
                }
            }
            listBox.SelectedIndex = selectedIndex;
        }
        #endregion

        /// <summary>
        /// Parse a podcast filename returning an object of type DataExchangeStruct containing
        /// all information of parsed file
        /// </summary>
        /// <param name="sourceFile">
        /// Filename to parse
        /// </param>
        /// <returns>
        /// Object of DataExchangeStruct type
        /// </returns>
        #region ParseDJProFileName
        public DataExchangeStruct ParseDJProFileName(String sourceFile)
        {
            DataExchangeStruct dataExchangeStruct = new DataExchangeStruct();

            dataExchangeStruct.Filename = sourceFile;               // Make a safe copy
            dataExchangeStruct.FilenameParsed = sourceFile;         // Make a safe copy
            // Check podcast header presence
            if (IsPodcastHeader(sourceFile.Left(4).ToUpper()))
            {
                dataExchangeStruct.PodcastHeader = sourceFile.Left(4);
                dataExchangeStruct.FilenameParsed = dataExchangeStruct.FilenameParsed.Substring(4);
            }
            string sourceFileTmp = dataExchangeStruct.FilenameParsed;
            // Check vocal command /B
            dataExchangeStruct.MarkIn = ExtractVocalCommand(ref sourceFileTmp, "/B", dataExchangeStruct.MarkIn);
            // Check vocal command /E
            dataExchangeStruct.MarkOut = ExtractVocalCommand(ref sourceFileTmp, "/E", dataExchangeStruct.MarkOut);
            // Check vocal command /L
            dataExchangeStruct.NLoop = (int)ExtractVocalCommand(ref sourceFileTmp, "/L", dataExchangeStruct.NLoop); ;
            // Update file parsed;
            dataExchangeStruct.FilenameParsed = sourceFileTmp;
            return dataExchangeStruct;
        }
        #endregion

        /// <summary>
        /// Remove category of specified type in CheckListBox passed
        /// </summary>
        /// <param name="listBox">
        /// Source of CatcheckedListBoxegory
        /// </param>
        /// <param name="type">
        /// Type of category to remove
        /// </param>
        #region RemoveCategoryInControl
        public void RemoveCategoryInControl(CheckedListBox listBox, EnumTypeDjjprg type)
        {
            // The scan runs from the end so RemoveAt does not shift indexes still to be visited;
            // only the last matching item is removed before returning.
            for (int idx = (listBox.Items.Count - 1); idx >= 0; idx--)
            {
                Categori categori = (Categori)listBox.Items[idx];
                if (categori.TypesCode == (int)type)
                {
                    listBox.Items.RemoveAt(idx);
                    return;
                }
            }
        }
        #endregion

        public void SelectCategoriesInControl(CheckedListBox listBox, string text, EnumTableMatch tableMatch)
        {
            int idx = 0;
            // An empty text gives one empty entry, so the loop body never runs.
            string[] secs = text.Split(',');
            string item = secs[idx];
            // An empty entry, such as from two commas in a row, stops processing of the remaining
            // entries.
            while (!String.IsNullOrEmpty(item))
            {
                for (int idxIn = 0; idxIn < listBox.Items.Count; idxIn++)
                {
                    Categori categori = (Categori)listBox.Items[idxIn];
                    bool flagSel = false;
                    // Automatic mode is resolved from the first entry and then kept, so later
                    // entries all use that same match mode.
                    if (tableMatch == EnumTableMatch.Automatic)
                    {
                        if (item.IsNumeric()) tableMatch = EnumTableMatch.ByID;
                        else tableMatch = EnumTableMatch.ByName;
                    }
                    switch (tableMatch)
                    {
                        case EnumTableMatch.ByName:
                            String cmpItem = GetCATTable(categori.TypesCode);
                            // This is a substring test, so "CAT2" matches table "CAT20" as well.
                            if (cmpItem.IndexOf(item) >= 0) flagSel = true;
                            break;
                        case EnumTableMatch.ByID:
                            if (categori.TypesCode == item.ToDouble()) flagSel = true;
                            break;
                    }
                    if (flagSel)
                    {
                        listBox.SetItemChecked(idxIn, true);
                        // Only the first matching item is checked for each entry.
                        break;
                    }
                }
                idx++;
                if (idx >= secs.Length) break;
                item = secs[idx];
            }
            // After checking, the first item is selected whenever the list is not empty.
            if (listBox.Items.Count > 0) listBox.SelectedIndex = 0;
        }
        /// <summary>
        /// Remove an entire section from INIFile
        /// </summary>
        /// <param name="iniFile">
        /// Source file
        /// </param>
        /// <param name="section">
        /// Section to remove
        /// </param>
        #region DeleteINISection
        public void DeleteINISection(INIFIle iniFile, string section)
        {
            INISection iNISection = new INISection(section);
            // Setting a fresh section with the same name replaces the existing one with an empty
            // section.
            iniFile.SetSection(iNISection);
        }
        #endregion
        /// <summary>
        /// Check type of element specified in scheduler
        /// </summary>
        /// <param name="entity">
        /// Item name
        /// </param>
        /// <returns>
        /// FromOrigin type of element
        /// </returns>
        #region GetEntityOrigin
        public FromOrigin GetEntityOrigin(string entity)
        {
            // Check if is a bic type element
            if (entity.StartsWith(VJProConsts.FILLERBYCODE)) return FromOrigin.ByCode;
            // Check if is a number type element
            if (entity.IsANumber()) return FromOrigin.ByGenreID;
            // Check if is a path type element
            if (entity.Contains("\\"))
            {
                // A name containing a backslash is a folder if it exists as one, and is otherwise
                // treated as a file.
                if (DirectoryFunctions.IsDirectory(entity)) return FromOrigin.ByPath;
                else return FromOrigin.ByFile;
            }
            // Anything that is not a code, number or path is taken as a genre name.
            return FromOrigin.ByGenre;
        }
        #endregion
        /// <summary>
        /// List of commands used in scheduler
        /// </summary>
        /// <returns>
        /// List of items
        /// </returns>
        #region GetAvailableScriptsSimple
        public String[] GetAvailableScriptsSimple()
        {
            // The first entry is empty so the picker can offer "no command".
            String[] itemsArray = { "", "^^STARTNEXT", "^^OPENAUDIOCARDS", "^^CLOSEPROGRAMM", "^^FORCEREBOOT" };
            return itemsArray;
        }
        #endregion
        /// <summary>
        /// List of format used to define the "end" of item
        /// </summary>
        /// <returns>
        /// List of items
        /// </returns>
        #region GetAvailableTimeFormats
        public String[] GetAvailableTimeFormats()
        {
            // The leading empty entry stands for "no format".
            String[] timeFormats = { "", "HH:MM:SS.DD", "HH:MM:SS.D", "H:MM:SS.D", "HH:MM:SS", "HH:MM", "MM:SS.DD", "MM:SS.D", "MM:SS", "SS.DD", "S.D", "S.DD", "HHMMSS.DD", "HHMMSS", "HHMM", "MMSS.DD", "MMSS.D", "MMSS" };
            return timeFormats;
        }
        #endregion
        #endregion
        #region Private methods
        #region ListControlClear
        private void ListControlClear(ListControl listControl)
        {
            // Controls that are neither a ComboBox nor a ListBox are left untouched.
            if (listControl is ComboBox) ((ComboBox)listControl).Items.Clear();
            else if (listControl is ListBox) ((ListBox)listControl).Items.Clear();
        }
        #endregion
        #region ListControlAdd
        private void ListControlAdd(ListControl listControl, Categori item)
        {
            if (listControl is ComboBox) ((ComboBox)listControl).Items.Add(item);
            else if (listControl is ListBox) ((ListBox)listControl).Items.Add(item);
        }
        #endregion
        #region ListControlAdd
        private void ListControlAdd(ListControl listControl, string item)
        {
            if (listControl is ComboBox) ((ComboBox)listControl).Items.Add(item);
            else if (listControl is ListBox) ((ListBox)listControl).Items.Add(item);
        }
        #endregion
        private String GetCATTable(double codeType)
        {
            // Find returns null when no category row has the code, which gives an empty table
            // name.
            var row = mCommon.Categories.Find(x => x.Field<double>("CODICETIPI") == codeType);
            if (row != null) return row["TABELLA"].ToString();
            return "";
        }
        /// <summary>
        /// Check the presence of verbal command in file name passed
        /// </summary>
        /// <param name="filename">
        /// Name to inspect
        /// </param>
        /// <param name="command">
        /// Command to search
        /// </param>
        /// <param name="value">
        /// Variable to update
        /// </param>
        /// <returns>
        /// Value command
        /// </returns>
        #region ExtractVocalCommand
        private double ExtractVocalCommand(ref string filename, string command, double value)
        {
            int index = filename.IndexOf(command, StringComparison.InvariantCultureIgnoreCase);
            // When the command is absent the name is left unchanged and 0 is returned.
            if (index < 0) return 0;
            // A second copy of the same command ends the value; failing that, the next space ends
            // it.
            int idxNext = filename.IndexOf(command, index + 1, StringComparison.InvariantCultureIgnoreCase);
            // Possible another command as /L will change points by /B so the ending is not command is a space
            if (idxNext < 0) idxNext = filename.IndexOf(" ", index + 1, StringComparison.InvariantCultureIgnoreCase);
            if (idxNext > index)
            {
                // Index arithmetic here uses the name positions; for "X/B12 Y" with /B at 1 and
                // the space at 5, the text read starts at 3.
                value = (filename.Substring(index + command.Length, idxNext - (index + command.Length))).ToDouble();
                filename = filename.Left(index-1) + filename.Substring(idxNext);
            }
            else
            {
                value = (filename.Substring(index + command.Length)).ToDouble();
                // With no terminator the value runs to the end of the name, and everything from
                // the command onward is cut off.
                filename = filename.Left(index - 1);
            }
            return value;
        }
        #endregion
        #region IsPodcastHeader
        private bool IsPodcastHeader(string header)
        {
            switch (header)
            {
                // Only these six upper-case four-character prefixes are recognised as headers.
                case "SEQ-": case "FIN-": case "REG-": case "END-": case "PAU-": case "RES-": 
                    return true;
                default: 
                    return false;
            }
        }
        #endregion
        #endregion
    }
}
