/*
 * Copies a Matrix into a DataTable. The constructor takes the matrix's record and field counts and
 * adds that many unnamed columns. fillUserTable then asks getValue for each position, row by row,
 * and adds one DataRow per record.
 */
using System.Data;

namespace TelneRel.Data.DataSource
{
    class UserTable
    {
        private Matrix mMatrix;

        private int iColumns;

        private int iRows;

        public DataTable dt
        {
            get { return _dt; }
        }

        private object[] oaFields = null;

        private DataTable _dt = new DataTable();

        public UserTable(Matrix mMat)
        {
            mMatrix = mMat;
            iRows = mMatrix.iRecords;
            iColumns = mMatrix.iFields;
            prepareTable();
        }

        private void prepareTable()
        {
            for (int i = 0; i < iColumns; i++)
            {
                _dt.Columns.Add();
            }
        }

        public void fillUserTable()
        {
            object[] oArray = new object[iColumns];
            for (int i = 0; i < iRows; i++)
            {
                for (int j = 0; j < iColumns; j++)
                {
                    // Positions with no cell come back null, and cells beyond the field count are
                    // not copied. The array can be reused because Rows.Add copies its values into
                    // the new row.
                    oArray[j] = mMatrix.getValue(i, j);
                }
                _dt.Rows.Add(oArray);
            }
        }
    }
}
