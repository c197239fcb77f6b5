/*
 * Converts a Cross, held through Value, to and from an XML element. Get writes Guid, IsAutomatic
 * as 0 or 1, the source through the settings object that XmlSettingsFactory supplies, and a
 * CrossTargets list. Set reads the same shape back into the cross already assigned to Value. When
 * reading, each source or target element is matched by its Guid attribute against the Sources and
 * Targets lists, which must be assigned before Set. A new instance is made from the element's Type
 * and Assembly attributes only when that Guid is empty or the list is null or empty.
 */
using System;

using TelneRel;
using TelneRel.Log;
using TelneRel.Functions.XML;

using System.Xml;
using System.Collections.Generic;

using System.Linq;

namespace SocialHubLibrary {
	public class CrossXmlSettings : IXmlSettings {
		private Cross						_cross;
		//	Accessors
		public List<ISource>				Sources { get; set; }
		public List<ITarget>				Targets { get; set; }

		//	Methods
		public object Value {
			get {
				return _cross;
			}
			set {
				// A value that is not a Cross leaves _cross null, so Get returns a bare element
				// and Set returns false.
				_cross = value as Cross;
			}
		}
		public XmlElement Get(
					XmlDocument						xmlDoc,
					string							sName) {
			XmlElement xmlNode = null;
			xmlNode = xmlDoc.CreateElement(sName);

			// A cross without a source or a targets list is written as an empty element named
			// sName.
			if (_cross == null)
				return xmlNode;
			if (_cross.Source == null)
				return xmlNode;
			if (_cross.Targets == null)
				return xmlNode;

			if (_cross.Guid != null)
				xmlNode.AppendChild(LibXML.GetXMLNode(
					ref xmlDoc, "Guid", _cross.Guid.Value));

			// Convert.ToInt32 turns the flag into 1 or 0, the form Set reads back.
			xmlNode.AppendChild(LibXML.GetXMLNode(
				ref xmlDoc, "IsAutomatic", Convert.ToInt32(_cross.IsAutomatic).ToString()));

			IXmlSettings isXml = XmlSettingsFactory.GetSourceSettings(_cross.Source);
			if (isXml != null)
				xmlNode.AppendChild(isXml.Get(xmlDoc, "CrossSource"));
			isXml = null;

			// Null targets, and targets the factory has no settings for, are left out of
			// CrossTargets.
			XmlElement xmlTargets = xmlDoc.CreateElement("CrossTargets");
			foreach (ITarget tg in _cross.Targets) {
				if (tg == null)
					continue;
				IXmlSettings trgXml =
					XmlSettingsFactory.GetTargetSettings(tg);
				if (trgXml != null)
					xmlTargets.AppendChild(trgXml.Get(xmlDoc, "CrossTarget"));
				trgXml = null;
			}
			xmlNode.AppendChild(xmlTargets);

			return xmlNode;
		}
		public bool Set(
					XmlElement						xmlElem) {
			if (xmlElem == null)
				return false;

			if (_cross == null)
				return false;

			// GetElementsByTagName searches the whole subtree, so Item(0) takes the first
			// descendant named Guid in document order.
			XmlNode xNode = xmlElem.GetElementsByTagName("Guid").Item(0);
			if (xNode != null)
				_cross.Guid = new NWGuid(xNode.InnerText);

			xNode = xmlElem.GetElementsByTagName("IsAutomatic").Item(0);
			// Any nonzero integer counts as true: "2" gives true, "0" gives false.
			if (xNode != null)
				if (TelneRel.VBLikeFunction.VBLikeFunction.IsNumeric(xNode.InnerText))
					_cross.IsAutomatic = Convert.ToBoolean(Convert.ToInt32(xNode.InnerText));

			xNode = xmlElem.GetElementsByTagName("CrossSource").Item(0);
			// Returning false here still leaves Guid and IsAutomatic applied to the cross.
			if (xNode == null)
				return false;

			// Read the source
			_cross.Source = GetSource(xNode);
			if (_cross.Source == null)
				return false;

			// Targets are replaced rather than merged. Children that resolve to null are dropped,
			// so Set still returns true with an empty list.
			_cross.Targets = new List<ITarget>();
			XmlNodeList targs = xmlElem.GetElementsByTagName("CrossTargets");
			if ((targs != null) && targs.Count > 0) {
				xNode = targs[0];
				for (int i = 0; i < xNode.ChildNodes.Count; i++) {
					XmlNode xNodeChild = xNode.ChildNodes[i];
					if (xNodeChild == null)
						continue;

					ITarget trg = GetTarget(xNodeChild);
					if (trg == null)
						continue;
					_cross.Targets.Add(trg);
				}
			}
			return true;
		}
		private ISource GetSource(
					 XmlNode				bufNode) {
			ISource								source = null;

			if (bufNode == null)
				return source;

			// Expects Type, Assembly and Guid attributes on the element.
			string sType = bufNode.Attributes["Type"].InnerText;
			string sAssembly = bufNode.Attributes["Assembly"].InnerText;
			string guid = bufNode.Attributes["Guid"].InnerText;
			// With a non-empty guid and a non-empty list, only a lookup happens: no match returns
			// null and nothing is created. ToUpper makes the guid match case-insensitive, so "ab"
			// matches "AB".
			if (!string.IsNullOrEmpty(guid) && (Sources != null) && Sources.Any()) {
				// Find by guid
				foreach (ISource st in Sources) {
					if ((st == null) || (st.Guid == null))
						continue;
					if (string.Compare(st.Guid.Value.ToUpper(), guid.ToUpper()) != 0)
						continue;

					source = st;
					break;
				}
			} else {
				// Create new
				source = CreateSource(sType, sAssembly);
			}

			return source;
		}
		private ITarget GetTarget(
					 XmlNode				bufNode) {
			ITarget								target = null;

			if (bufNode == null)
				return target;

			string sType = bufNode.Attributes["Type"].InnerText;
			string sAssembly = bufNode.Attributes["Assembly"].InnerText;
			string guid = bufNode.Attributes["Guid"].InnerText;
			// Same rule as GetSource, applied to Targets.
			if (!string.IsNullOrEmpty(guid) && (Targets != null) && Targets.Any()) {
				// Find by guid
				foreach (ITarget trg in Targets) {
					if ((trg == null) || (trg.Guid == null))
						continue;
					if (string.Compare(trg.Guid.Value.ToUpper(), guid.ToUpper()) != 0)
						continue;

					target = trg;
					break;
				}
			} else {
				// Create new
				target = CreateTarget(sType, sAssembly);
			}

			return target;
		}
		private ITarget CreateTarget(
					string					sType,
					string					sAssembly) {
			ITarget								trg = null;

			if (string.IsNullOrEmpty(sType))
				return trg;
			if (string.IsNullOrEmpty(sAssembly))
				return trg;

			try {
				// Activator.CreateInstance loads the named assembly and type; any failure, or a
				// type that is not ITarget, yields null.
				trg = System.Activator.CreateInstance(
					sAssembly, sType).Unwrap() as ITarget;
			} catch {
				trg = null;
			}
			return trg;
		}
		private ISource CreateSource(
					string					sType,
					string					sAssembly) {
			ISource								src = null;

			if (string.IsNullOrEmpty(sType))
				return src;
			if (string.IsNullOrEmpty(sAssembly))
				return src;

			try {
				// Same as CreateTarget, for ISource.
				src = System.Activator.CreateInstance(
					sAssembly, sType).Unwrap() as ISource;
			} catch {
				src = null;
			}
			return src;
		}
	}
}
