/*
 * Loads an XML file into a DataSet with DataSet.ReadXml, letting XmlReadMode.Auto choose how the
 * schema is read or inferred; the file's lines are also read at construction for print.
 */
using System;
using System.Data;
using System.Collections.Generic;
using TelneRel.Data.DataSource.Interfaces_Abstract;

namespace TelneRel.Data.DataSource
{
    public class InputXml : InputXmlGeneric,IInputDataSource
    {
        public InputXml(string sFile)
        {
            sFileName = sFile;
            _lsRows = new List<string>();
            _ds = new DataSet();
            readFile();
        }

        /// <summary>
        /// Any exception, or a file yielding no tables, gives false.
        /// </summary>
        public override bool loadDataSource()
        {
            try
            {
                _ds.ReadXml(sFileName,XmlReadMode.Auto);
                if (_ds.Tables.Count == 0)
                    return false;
                else
                    return true;
            }
            catch (DataException)
            {
                return false;
            }
            catch (Exception)
            {
                return false;
            }
        }
    }
}
