using System;
using System.Windows.Forms;

using ComponentFactory.Krypton.Toolkit;

using TelneRel.Forms;

namespace TelneRel.Logger
{
    public class LoggerViewerGridControl : KryptonDataGridView
    {
        private System.Data.DataTable _dataTable;

        /// <summary>
        /// Make to hide all logs rows with type None
        /// </summary>
        public bool HideNone { get; set; }

        /// <summary>
        /// Make to hide all logs rows with type Info
        /// </summary>
        public bool HideInfo { get; set; }

        /// <summary>
        /// Make to hide all logs rows with type Error
        /// </summary>
        public bool HideError { get; set; }

        /// <summary>
        /// Constructor
        /// </summary>
        public LoggerViewerGridControl()
            : base()
        {
            // Columns are added by hand, so automatic generation is turned off to keep the grid
            // from adding columns of its own when it is bound.
            this.AutoGenerateColumns = false;

            this.Columns.Add("colDateTime", "Date & Time");
            this.Columns.Add("colType", "Type");
            this.Columns.Add("colMessage", "Message");
        }

        /// <summary>
        /// Load Data
        /// </summary>
        /// <param name="sFile">Filename</param>
        /// <param name="_writer">Writer</param>
        public void LoadData(String sFile, ILogWriter _writer)
        {
            // An existing table is only cleared, not replaced, so its columns stay in place; when
            // it is null nothing is cleared.
            if (this._dataTable != null) this._dataTable.Clear();
            if (_writer != null)
            {

            }
            // The grid is always repainted, even when the writer is null.
            this.Refresh();
        }
    }
}
