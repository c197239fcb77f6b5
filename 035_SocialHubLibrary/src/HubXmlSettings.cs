/*
 * Converts a hub, held through Value as IHub, to and from an XML element with Sources, Targets and
 * Crosses sections. Each source and target is written and read by the settings object that
 * XmlSettingsFactory supplies for it. Every cross goes through one shared CrossXmlSettings that is
 * given the hub's Sources and Targets lists. Set reads sources and targets first, then crosses.
 * Unlike CrossXmlSettings, every source and target element here is instantiated anew from its Type
 * and Assembly attributes.
 */
using System;

using TelneRel;
using TelneRel.Log;
using TelneRel.Functions.XML;

using System.Xml;


namespace SocialHubLibrary {
	public class HubXmlSettings : IXmlSettings {
		private IHub						_hub;
		//	Methods
		public object Value {
			get {
				return _hub;
			}
			set {
				_hub = value as IHub;
			}
		}
		public XmlElement Get(
					XmlDocument						xmlDoc,
					string							sName) {
			XmlElement xmlNode = null;
			xmlNode = xmlDoc.CreateElement(sName);

			// Get writes nothing below the root unless the hub and all three of its collections
			// are non-null.
			if (_hub == null)
				return xmlNode;
			if (_hub.Sources == null)
				return xmlNode;
			if (_hub.Targets == null)
				return xmlNode;
			if (_hub.Crosses == null)
				return xmlNode;

			XmlElement xmlSources = xmlDoc.CreateElement("Sources");
			foreach (ISource src in _hub.Sources) {
				IXmlSettings srcXml =
					XmlSettingsFactory.GetSourceSettings(src);
				if (srcXml != null)
					xmlSources.AppendChild(srcXml.Get(xmlDoc, "Source"));
				srcXml = null;
			}
			xmlNode.AppendChild(xmlSources);

			XmlElement xmlTargets = xmlDoc.CreateElement("Targets");
			foreach (ITarget trg in _hub.Targets) {
				IXmlSettings trgXml =
					XmlSettingsFactory.GetTargetSettings(trg);
				if (trgXml != null)
					xmlTargets.AppendChild(trgXml.Get(xmlDoc, "Target"));
				trgXml = null;
			}
			xmlNode.AppendChild(xmlTargets);

			XmlElement xmlCrosses = xmlDoc.CreateElement("Crosses");
			if (_hub.Crosses != null) {
				// One instance serves every cross: Value is reassigned on each pass, and null
				// crosses are skipped.
				CrossXmlSettings crossXml = new CrossXmlSettings();
				crossXml.Sources = _hub.Sources;
				crossXml.Targets = _hub.Targets;
				foreach (Cross cr in _hub.Crosses) {
					if (cr == null)
						continue;
					crossXml.Value = cr;
					xmlCrosses.AppendChild(crossXml.Get(xmlDoc, "Cross"));
				}
				crossXml = null;
			}
			xmlNode.AppendChild(xmlCrosses);

			return xmlNode;
		}
		public bool Set(
					XmlElement						xmlElem) {
			if (xmlElem == null)
				return false;

			// Set requires all three collections to exist. It adds to them through AddSource,
			// AddTarget and AddCross without clearing them first.
			if (_hub == null)
				return false;
			if (_hub.Sources == null)
				return false;
			if (_hub.Targets == null)
				return false;
			if (_hub.Crosses == null)
				return false;
			
			XmlNode xNode;
			XmlNodeList srcs = xmlElem.GetElementsByTagName("Sources");
			if ((srcs != null) && srcs.Count > 0) {
				// Only the first Sources element is read. Each child must be an element carrying
				// Type and Assembly attributes.
				xNode = srcs[0];
				for (int i = 0; i < xNode.ChildNodes.Count; i++) {
					XmlNode xNodeChild = xNode.ChildNodes[i];
					if (xNodeChild == null)
						continue;

					string sType = xNodeChild.Attributes["Type"].InnerText;
					string sAssembly = xNodeChild.Attributes["Assembly"].InnerText;
					// Children whose type cannot be created are skipped. A source with no matching
					// settings object is still added, holding only its constructed state.
					ISource src = CreateSource(sType, sAssembly);
					if (src == null)
						continue;
					IXmlSettings srcXml =
						XmlSettingsFactory.GetSourceSettings(src);
					if (srcXml != null)
						srcXml.Set((XmlElement)xNodeChild);
					srcXml = null;
					_hub.AddSource(src);
				}
			}

			XmlNodeList trgs = xmlElem.GetElementsByTagName("Targets");
			if ((trgs != null) && trgs.Count > 0) {
				xNode = trgs[0];
				for (int i = 0; i < xNode.ChildNodes.Count; i++) {
					XmlNode xNodeChild = xNode.ChildNodes[i];
					if (xNodeChild == null)
						continue;

					string sType = xNodeChild.Attributes["Type"].InnerText;
					string sAssembly = xNodeChild.Attributes["Assembly"].InnerText;
					ITarget trg = CreateTarget(sType, sAssembly);
					if (trg == null)
						continue;
					IXmlSettings trgXml =
						XmlSettingsFactory.GetTargetSettings(trg);
					if (trgXml != null)
						trgXml.Set((XmlElement)xNodeChild);
					trgXml = null;
					_hub.AddTarget(trg);
				}
			}

			// Crosses are read last, after the AddSource and AddTarget calls above. They resolve
			// their source and targets against _hub.Sources and _hub.Targets as those lists stand
			// now.
			XmlNodeList cros = xmlElem.GetElementsByTagName("Crosses");
			if ((cros != null) && cros.Count > 0) {
				xNode = cros[0];
				CrossXmlSettings crosXml = new CrossXmlSettings();
				crosXml.Sources = _hub.Sources;
				crosXml.Targets = _hub.Targets;
				for (int i = 0; i < xNode.ChildNodes.Count; i++) {
					XmlNode xNodeChild = xNode.ChildNodes[i];

					// A fresh Cross is made for each child. One that Set rejects, or that lacks a
					// source or a targets list, is not added.
					Cross cr = new Cross();
					crosXml.Value = cr;
					if (crosXml.Set((XmlElement)xNodeChild) == false)
						continue;

					cr = crosXml.Value as Cross;
					if ((cr == null) || (cr.Source == null) || (cr.Targets == null))
						continue;

					_hub.AddCross(cr);
				}
				crosXml = null;
			}
			srcs = null;

			return true;
		}
		private ITarget CreateTarget(
					string					sType,
					string					sAssembly) {
			ITarget								trg = null;

			if (string.IsNullOrEmpty(sType))
				return trg;
			if (string.IsNullOrEmpty(sAssembly))
				return trg;

			// Any load or construction failure, or a type that is not ITarget, yields null.
			try {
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
				// Any load or construction failure, or a type that is not ISource, yields null.
				src = System.Activator.CreateInstance(
					sAssembly, sType).Unwrap() as ISource;
			} catch {
				src = null;
			}
			return src;
		}
	}
}
