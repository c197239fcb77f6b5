/*
 * Persists the window layout and default HTTP format in an XML settings file, and a list of
 * RESTOperation entries in a separate per-caller history XML file. Paths come from Program's
 * static fields in the constructor, so those fields must be set before a Settings is built. Load
 * reads the settings file, or creates it from defaults when it is missing, and Save rewrites the
 * whole file from the current field values. SaveHistory and LoadHistory share one layout: each
 * RESTOperation element holds Operation, Method, Format, OriginalUriPath, a Parameters block of
 * alternating key and value elements, AbsoluteUriPath and an AdditionalParameters block in the
 * same form. File and XML failures are caught inside each method and reported through its return
 * value, and the XML load and save paths also log them.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using TelneRel.Functions.XML;
using TelneRel.Logger;
using System.IO;
using System.Xml;
using TelneRel.VBLikeFunction;
using System.Windows.Forms;
using TelneRel.WCF;

namespace RESTfulAPITool
{
    public class Settings
    {
        /// <summary>
        /// Both paths are fixed in the constructor. sFileHistory combines AppFolder and
        /// AppNameCaller, so an AppFolder of C:\App and a caller named Shop give C:\App\Shop.xml.
        /// </summary>
        private string sFileSettings = String.Empty;
        private string sFileHistory = String.Empty;
        /// <summary>
        /// Fields start as an 800x600 window at 0,0 with XML as the default format, and Load
        /// overwrites only the values it finds as numbers.
        /// </summary>
        private HttpFormat _defaultHttpFormat = HttpFormat.Xml;
        public HttpFormat DefaultHttpFormat
        {
            get { return _defaultHttpFormat; }
            set { _defaultHttpFormat = value; }
        }

        private int _mfX = 0;
        public int MainFormX
        {
            get { return _mfX; }
            set { _mfX = value; }
        }
        private int _mfY = 0;
        public int MainFormY
        {
            get { return _mfY; }
            set { _mfY = value; }
        }
        private int _mfWidth = 800;
        public int MainFormWidth
        {
            get { return _mfWidth; }
            set { _mfWidth = value; }
        }
        private int _mfHeight = 600;
        public int MainFormHeight
        {
            get { return _mfHeight; }
            set { _mfHeight = value; }
        }
       
        private bool _mfMaximized = false;
        public bool MainFormMaximized
        {
            get { return _mfMaximized; }
            set { _mfMaximized = value; }
        }

        /// <summary>
        /// Program's static fields are read once here, so a Settings built before Main assigns them
        /// keeps empty paths. With an empty settings path, Exists reports false and Save fails.
        /// </summary>
        public Settings()
        {
            sFileSettings = Program.AppSettingsFile;
            sFileHistory = Path.Combine(Program.AppFolder, Program.AppNameCaller + ".xml");
            _defaultHttpFormat = HttpFormat.Xml;
        }

        /// <summary>
        /// Returns false both for an empty path and for any exception from File.Exists, so callers
        /// treat both like a missing file.
        /// </summary>
        public bool Exists()
        {
            bool bResult = false;

            if (String.IsNullOrEmpty(sFileSettings))
                return bResult;

            try
            {
                bResult = File.Exists(sFileSettings);
            }
            catch
            {
                bResult = false;
            }

            return bResult;
        }

        public bool Load()
        {
            return Load(true);
        }

        /// <summary>
        /// The parameterless Load passes true, so a first run writes a default settings file
        /// instead of reading one.
        /// </summary>
        bool Load(bool bCreateIfNotExists)
        {
            if (!Exists())
            {
                if (bCreateIfNotExists)
                {
                    // Save(true) centres the window on the primary screen before writing, so the
                    // created file already holds centred coordinates. A failed save only writes a
                    // debug line, and Load still returns true.
                    if (!Save(bCreateIfNotExists))
                        Debug.WriteLine("Settings can't be saved.");
                }
            }
            else
            {
                XmlDocument xdDocument = new XmlDocument();
                // With no resolver, DTDs or entities that the file references are not fetched from
                // outside.
                xdDocument.XmlResolver = null;
                try
                {
                    //load document
                    xdDocument.Load(sFileSettings);

                    XmlNode xnNode = null;
                    XmlNodeList xmlList;
                    XmlElement xmlElem;

                    // A missing Settings root is the only case that returns false, and the finally
                    // block still runs.
                    xmlElem = (XmlElement)xdDocument.GetElementsByTagName("Settings").Item(0);
                    if (xmlElem == null)
                        return false;

                    xmlList = xmlElem.GetElementsByTagName("General");
                    if (xmlList != null && xmlList.Count > 0)
                    {
                        XmlElement xmlGeneral = (XmlElement)xmlList.Item(0);
                        // GetElementsByTagName searches all descendants, not only direct children.
                        // Item(0) yields null when the tag is absent, which the null checks rely
                        // on.
                        xnNode = xmlGeneral.GetElementsByTagName("DefaultHttpFormat").Item(0);
                        if (xnNode != null)
                        {
                            // Non-numeric text leaves the current value. A numeric value is cast
                            // to HttpFormat as it stands, whatever integer it is.
                            if (VBLikeFunction.IsNumeric(xnNode.InnerText))
                                _defaultHttpFormat = (HttpFormat)Convert.ToInt32(xnNode.InnerText);
                        }
                    }

                    xmlList = xmlElem.GetElementsByTagName("MainForm");
                    if (xmlList != null && xmlList.Count > 0)
                    {
                        // xmlElem now points at MainForm, so the Settings element is not used
                        // below.
                        xmlElem = (XmlElement)xmlList.Item(0);
                        xnNode = xmlElem.GetElementsByTagName("MainFormX").Item(0);
                        if (xnNode != null)
                        {
                            if (VBLikeFunction.IsNumeric(xnNode.InnerText))
                                _mfX = Convert.ToInt32(xnNode.InnerText);
                        }

                        xnNode = xmlElem.GetElementsByTagName("MainFormY").Item(0);
                        if (xnNode != null)
                        {
                            if (VBLikeFunction.IsNumeric(xnNode.InnerText))
                                _mfY = Convert.ToInt32(xnNode.InnerText);
                        }

                        xnNode = xmlElem.GetElementsByTagName("MainFormWidth").Item(0);
                        if (xnNode != null)
                        {
                            if (VBLikeFunction.IsNumeric(xnNode.InnerText))
                                _mfWidth = Convert.ToInt32(xnNode.InnerText);
                        }

                        xnNode = xmlElem.GetElementsByTagName("MainFormHeight").Item(0);
                        if (xnNode != null)
                        {
                            if (VBLikeFunction.IsNumeric(xnNode.InnerText))
                                _mfHeight = Convert.ToInt32(xnNode.InnerText);
                        }

                        xnNode = xmlElem.GetElementsByTagName("MainFormMaximized").Item(0);
                        if (xnNode != null)
                        {
                            if (VBLikeFunction.IsNumeric(xnNode.InnerText))
                                _mfMaximized = Convert.ToBoolean(Convert.ToInt32(xnNode.InnerText));
                        }
                    }
                    else
                    {
                        // Without a MainForm section the window is centred using the current size.
                        // On a 1920x1080 screen with an 800x600 window, X = 960 - 400 = 560 and Y
                        // = 540 - 300 = 240.
                        Screen screen = Screen.PrimaryScreen;
                        _mfX = ((screen.Bounds.Width / 2) - (_mfWidth / 2));
                        _mfY = ((screen.Bounds.Height / 2) - (_mfHeight / 2));
                        screen = null;
                    }
                }
                catch (Exception e)
                {
                    // Values read before the failure stay applied and Load still returns true, so
                    // a damaged file yields partial settings rather than an error.
                    LoggerFactory.Instance.AddLog(ENUM_LogType.ERROR, "Failed to load settings  (" + sFileSettings + "): " + e.Message);
                }
                finally
                {
                    xdDocument = null;
                }
            }

            return true;
        }

        /// <summary>
        /// Rebuilds the whole document from the fields and overwrites the file. Returns true only
        /// when the write succeeded, and false after any exception, which is logged.
        /// </summary>
        public bool Save(bool bFirstTimeSaving)
        {
            bool bResult = false;
            XmlDocument xdDocument = null;
            try
            {
                xdDocument = new XmlDocument();
                XmlNode xnNode = null;
                XmlDeclaration xmldecl = xdDocument.CreateXmlDeclaration("1.0", "utf-8", null);
                xdDocument.AppendChild(xmldecl);
                // The root is attached to the document only after its General and MainForm
                // children are built.
                xnNode = xdDocument.CreateElement("Settings");

                XmlElement xeElement = xdDocument.CreateElement("General");
                // The format is written as its numeric enum value, which Load reads back with
                // ToInt32.
                xeElement.AppendChild(LibXML.GetXMLNode(ref xdDocument, "DefaultHttpFormat", Convert.ToInt16(_defaultHttpFormat).ToString()));
                xnNode.AppendChild(xeElement);

                xeElement = xdDocument.CreateElement("MainForm");
                // Only a first-time save recentres X and Y, replacing whatever they held. Later
                // saves keep the position the fields carry.
                if (bFirstTimeSaving)
                {
                    Screen screen = Screen.PrimaryScreen;
                    _mfX = ((screen.Bounds.Width / 2) - (_mfWidth / 2));
                    _mfY = ((screen.Bounds.Height / 2) - (_mfHeight / 2));
                    screen = null;
                }
                xeElement.AppendChild(LibXML.GetXMLNode(ref xdDocument, "MainFormX", _mfX.ToString()));
                xeElement.AppendChild(LibXML.GetXMLNode(ref xdDocument, "MainFormY", _mfY.ToString()));
                xeElement.AppendChild(LibXML.GetXMLNode(ref xdDocument, "MainFormWidth", _mfWidth.ToString()));
                xeElement.AppendChild(LibXML.GetXMLNode(ref xdDocument, "MainFormHeight", _mfHeight.ToString()));
                xeElement.AppendChild(LibXML.GetXMLNode(ref xdDocument, "MainFormMaximized", Convert.ToInt32(_mfMaximized).ToString()));
                xnNode.AppendChild(xeElement);

                xdDocument.AppendChild(xnNode);
                xdDocument.Save(sFileSettings);

                bResult = true;

            }
            catch (Exception e)
            {
                LoggerFactory.Instance.AddLog(ENUM_LogType.ERROR, "Failed to save settings  (" + sFileSettings + "): " + e.Message);
            }
            finally
            {
                xdDocument = null;
            }

            return bResult;
        }

        public bool Save()
        {
            //by default we assume ther's no need for creation position x,y,w,h
            return Save(false);
        }

        public bool Delete()
        {
            bool bResult = false;

            // With no file to delete, or an empty path, Delete reports success.
            if (!Exists())
                return !bResult;

            try
            {
                // Any failure to delete returns false without logging.
                File.Delete(sFileSettings);
                bResult = true;
            }
            catch
            {
                bResult = false;
            }

            return bResult;
        }


        /// <summary>
        /// Writes the list to the per-caller history file, replacing it. Returns false for an empty
        /// path, a null list or a failed write.
        /// </summary>
        public bool SaveHistory(List<RESTOperation> cache)
        {
            bool bResult = false;

            if (String.IsNullOrEmpty(sFileHistory))
                return bResult;

            if (cache == null)
                return bResult;

            XmlDocument xdDocument = null;
            try
            {
                xdDocument = new XmlDocument();
                XmlNode xnNode = null;
                XmlDeclaration xmldecl = xdDocument.CreateXmlDeclaration("1.0", "utf-8", null);
                xdDocument.AppendChild(xmldecl);
                xnNode = xdDocument.CreateElement("History");

                //save operations cache
                for(int i=0; i<cache.Count; i++)
                {
                    RESTOperation rop = cache[i];
                    // Null entries and entries without an operation or URL are dropped, so saving
                    // and reloading a list can shorten it.
                    if (rop == null || rop.IsNullOrEmpty())
                        continue;

                    XmlElement xeElement = xdDocument.CreateElement("RESTOperation");

                    xeElement.AppendChild(LibXML.GetXMLNode(ref xdDocument, "Operation", rop.Operation.Operation));
                    // Method and Format are written as numbers, which LoadHistory casts back to
                    // their enums.
                    xeElement.AppendChild(LibXML.GetXMLNode(ref xdDocument, "Method", Convert.ToInt16(rop.Operation.Method).ToString()));
                    xeElement.AppendChild(LibXML.GetXMLNode(ref xdDocument, "Format", Convert.ToInt16(rop.Operation.Format).ToString()));
                    xeElement.AppendChild(LibXML.GetXMLNode(ref xdDocument, "OriginalUriPath", rop.Operation.OriginalUriPath));


                    XmlElement xeElementInner = xdDocument.CreateElement("Parameters");
                    if (rop.Operation.Parameters != null)
                    {
                        foreach (KeyValuePair<string, string> kvp in rop.Operation.Parameters)
                        {
                            // Each pair becomes two sibling elements, key then value, and
                            // LoadHistory rebuilds pairs by stepping two children at a time. An
                            // empty key is skipped together with its value, so the alternation
                            // holds.
                            if (String.IsNullOrEmpty(kvp.Key))
                                continue;

                            xeElementInner.AppendChild(LibXML.GetXMLNode(ref xdDocument, "key", kvp.Key)); //key
                            xeElementInner.AppendChild(LibXML.GetXMLNode(ref xdDocument, "value", kvp.Value)); //value
                        }
                    }
                    xeElement.AppendChild(xeElementInner);

                    xeElement.AppendChild(LibXML.GetXMLNode(ref xdDocument, "AbsoluteUriPath", rop.AbsoluteUrl));

                    xeElementInner = xdDocument.CreateElement("AdditionalParameters");
                    if (rop.AdditionalParameters != null)
                    {
                        foreach (KeyValuePair<string, string> kvp in rop.AdditionalParameters)
                        {
                            if (String.IsNullOrEmpty(kvp.Key))
                                continue;

                            xeElementInner.AppendChild(LibXML.GetXMLNode(ref xdDocument, "key", kvp.Key)); //key
                            xeElementInner.AppendChild(LibXML.GetXMLNode(ref xdDocument, "value", kvp.Value)); //value
                        }
                    }

                    xeElement.AppendChild(xeElementInner);

                    xnNode.AppendChild(xeElement);

                    rop = null;
                }

                xdDocument.AppendChild(xnNode);
                // An empty list still writes a History root with no entries, which LoadHistory
                // turns into an empty list.
                xdDocument.Save(sFileHistory);

                bResult = true;
            }
            catch (Exception e)
            {
                LoggerFactory.Instance.AddLog(ENUM_LogType.ERROR, "Failed to save history  (" + sFileHistory + "): " + e.Message);
            }
            finally
            {
                xdDocument = null;
            }

            return bResult;
        }

        public List<RESTOperation> LoadHistory()
        {
            // Returns null for an empty history path, for a file that is missing or fails to
            // parse, or for a document without a History root. Returns an empty list when History
            // has no RESTOperation elements.
            List<RESTOperation> cache = null;

            if (String.IsNullOrEmpty(sFileHistory))
                return cache;

            XmlDocument xdDocument = new XmlDocument();
            xdDocument.XmlResolver = null;
            try
            {
                XmlNode xnNode = null;
                XmlNodeList xmlList;
                XmlElement xmlElem;
                xdDocument.Load(sFileHistory);

                xmlElem = (XmlElement)xdDocument.GetElementsByTagName("History").Item(0);
                if (xmlElem == null)
                    return cache;

                xmlList = xmlElem.GetElementsByTagName("RESTOperation");
                cache = new List<RESTOperation>();
                if (xmlList != null && xmlList.Count > 0)
                {
                    foreach (XmlElement xneCache in xmlList)
                    {
                        // Elements missing from an entry leave the new contract's own values, so
                        // an entry with no Method keeps whatever OperationDataContract starts
                        // with.
                        OperationDataContract op = new OperationDataContract();

                        xnNode = xneCache.GetElementsByTagName("Operation").Item(0);
                        if (xnNode != null)
                            op.Operation = xnNode.InnerText;

                        xnNode = xneCache.GetElementsByTagName("Method").Item(0);
                        if (xnNode != null)
                        {
                            if (VBLikeFunction.IsNumeric(xnNode.InnerText))
                                op.Method = (HttpMethod)Convert.ToInt32(xnNode.InnerText);
                        }

                        xnNode = xneCache.GetElementsByTagName("Format").Item(0);
                        if (xnNode != null)
                        {
                            if (VBLikeFunction.IsNumeric(xnNode.InnerText))
                                op.Format = (HttpFormat)Convert.ToInt32(xnNode.InnerText);
                        }

                        xnNode = xneCache.GetElementsByTagName("OriginalUriPath").Item(0);
                        if (xnNode != null)
                            op.OriginalUriPath = xnNode.InnerText;

                        XmlNodeList xmlInnerList = xneCache.GetElementsByTagName("Parameters");

                        if (xmlInnerList != null && xmlInnerList.Count > 0)
                        {
                            XmlElement xmlToTreat = (XmlElement)xmlInnerList.Item(0);
                            if (xmlToTreat != null && xmlToTreat.ChildNodes != null && xmlToTreat.ChildNodes.Count > 0)
                            {
                                // Children are taken in pairs. With key id, value 5, key q, value
                                // x, the loop runs at i = 0 and i = 2 and adds id=5 and q=x. A
                                // pair whose key text is empty is skipped.
                                for (int i = 0; i < xmlToTreat.ChildNodes.Count; i += 2)
                                {
                                    xnNode = xmlToTreat.ChildNodes[i];
                                    if (xnNode == null || String.IsNullOrEmpty(xnNode.InnerText))
                                        continue;

                                    string sKey = xnNode.InnerText;

                                    xnNode = xmlToTreat.ChildNodes[i + 1];
                                    if (xnNode == null)
                                        continue;

                                    string sValue = xnNode.InnerText;

                                    op.Parameters.Add(sKey, sValue);
                                }
                            }
                        }

                        // A missing AbsoluteUriPath leaves an empty URL. The entry is still added,
                        // and IsNullOrEmpty reports it as empty.
                        string absUrl = String.Empty;
                        xnNode = xneCache.GetElementsByTagName("AbsoluteUriPath").Item(0);
                        if (xnNode != null)
                            absUrl = xnNode.InnerText;

                        Dictionary<string, string> diAdditionals = new Dictionary<string, string>();
                        xmlInnerList = xneCache.GetElementsByTagName("AdditionalParameters");

                        if (xmlInnerList != null && xmlInnerList.Count > 0)
                        {
                            XmlElement xmlToTreat = (XmlElement)xmlInnerList.Item(0);
                            if (xmlToTreat != null && xmlToTreat.ChildNodes != null && xmlToTreat.ChildNodes.Count > 0)
                            {
                                for (int i = 0; i < xmlToTreat.ChildNodes.Count; i += 2)
                                {
                                    xnNode = xmlToTreat.ChildNodes[i];
                                    if (xnNode == null || String.IsNullOrEmpty(xnNode.InnerText))
                                        continue;

                                    string sKey = xnNode.InnerText;

                                    xnNode = xmlToTreat.ChildNodes[i + 1];
                                    if (xnNode == null)
                                        continue;

                                    string sValue = xnNode.InnerText;

                                    // A repeated key makes Dictionary.Add throw. The catch below
                                    // logs it, and the method returns the entries finished before
                                    // this one.
                                    diAdditionals.Add(sKey, sValue);
                                }
                            }
                        }

                        // Entries are appended in document order, which is the order SaveHistory
                        // wrote them.
                        cache.Add(new RESTOperation(op, absUrl, diAdditionals));

                        op = null;
                        diAdditionals = null;
                    }
                }

                xmlList = null;
            }
            catch (Exception e)
            {
                // After a failure the list keeps the entries completed so far, or stays null if
                // the failure came before the list was created.
                LoggerFactory.Instance.AddLog(ENUM_LogType.ERROR, "Failed to load history  (" + sFileHistory + "): " + e.Message);
            }
            finally
            {
                xdDocument = null;
            }

            return cache;
        }
    }
}
