/*
 * Wraps an XmlDocument and a context node, and reads and writes typed values stored as element
 * text under that node. Constructors build a default document, parse a string, load a file, or
 * share an existing document with another context node. getXMLTag uses that sharing to hand out a
 * wrapper scoped to a found node. Every getter and setter finds its node through
 * mySelectSingleNode, which uses XPath or, when TagIgnoreCase is set, a case-insensitive name
 * match.
 */
using System;
using System.Linq;
using System.IO;
using System.IO.Compression;
using System.Xml;
using System.Windows;

namespace talrevik.business.epostfach.core.Framework.Helper
{
	public class CXMLTag : IDisposable
	{
		private XmlDocument _xmlDoc;
		private XmlNode _contextNode;

		#region Constructors
		public CXMLTag()
		{
			TagIgnoreCase = false;
			_xmlDoc = new XmlDocument();
			// The default root element `file` becomes the context node, so new values are appended
			// directly under it.
			_xmlDoc.LoadXml("<?xml version=\"1.0\" encoding=\"iso-8859-1\"?><file type=\"CXMLTag\"></file>");
			_contextNode = _xmlDoc.DocumentElement;
		}

		public CXMLTag(string sInitXML)
		{
			TagIgnoreCase = false;
			// Null or empty input gets the same default document as the parameterless constructor.
			if (String.IsNullOrEmpty(sInitXML))
				sInitXML = "<?xml version=\"1.0\" encoding=\"iso-8859-1\"?><file type=\"CXMLTag\"></file>";

			_xmlDoc = new XmlDocument();
			_xmlDoc.LoadXml(sInitXML);
			_contextNode = _xmlDoc.DocumentElement;
		}

		public CXMLTag(string sXmlFile, bool bFile)
		{
			TagIgnoreCase = false;
			_xmlDoc = new XmlDocument();
			loadXMLFile(sXmlFile);
			_contextNode = _xmlDoc.DocumentElement;
		}

		/// <summary>
		/// The document is shared, not copied, so writes through either wrapper show up in both.
		/// </summary>
		public CXMLTag(XmlDocument xmlDoc, XmlNode context)
		{
			TagIgnoreCase = false;
			_xmlDoc = xmlDoc;
			_contextNode = context;
		}
		#endregion

		public XmlDocument TheXMLDoc { get { return _xmlDoc; } }
		public XmlNode TheContextNode { get { return _contextNode; } }

		public bool TagIgnoreCase { get; set; }

		/// <summary>
		/// After Dispose, _xmlDoc is null; the exception is swallowed and an empty string is
		/// returned.
		/// </summary>
		public string getXMLString()
		{
			string xml = "";
			try
			{
				xml = _xmlDoc.OuterXml;
			}
			catch (Exception) { }
			return xml;
		}

		/// <summary>
		/// Wrappers handed out earlier by getXMLTag keep pointing into the previous document.
		/// </summary>
		public void setXMLFromString(string sXml)
		{
			_xmlDoc = new XmlDocument();
			_xmlDoc.LoadXml(sXml);
			_contextNode = _xmlDoc.DocumentElement;
		}

		public CXMLTag getXMLTag(string xPath)
		{
			CXMLTag tag = null;
			XmlNode node = mySelectSingleNode(xPath);
			if (node != null)
				tag = new CXMLTag(_xmlDoc, node);
			return tag;
		}

		public XmlNode getXMLTagNode(string sTag)
		{
			return mySelectSingleNode(sTag);
		}

		public void saveToFile(string sXmlFile)
		{
			_xmlDoc.Save(sXmlFile);
		}

		public void loadFromFile(string sXmlFile)
		{
			this.Dispose();
			_xmlDoc = new XmlDocument();
			loadXMLFile(sXmlFile);
			_contextNode = _xmlDoc.DocumentElement;
		}

		#region Set and Get string value
		/// <summary>
		/// Empty element text also yields the default, e.g. &lt;a&gt;&lt;/a&gt; returns sDefault.
		/// </summary>
		public string getValue(string sTag, string sDefault)
		{
			string sValue = getValueIntern(sTag, sDefault);
			if (String.IsNullOrEmpty(sValue))
				sValue = sDefault;
			return sValue;
		}

		public void setValue(string sTag, string sValue)
		{
			setValueIntern(sTag, sValue, "string");
		}
		#endregion

		#region Set and Get long value
		public long getValue(string sTag, long lDefault)
		{
			string sValue = getValueIntern(sTag, lDefault.ToString());
			long lValue = lDefault;
			// TryParse writes 0 into lValue when parsing fails, so text such as "abc" returns 0
			// rather than lDefault.
			if (!String.IsNullOrEmpty(sValue))
				Int64.TryParse(sValue, out lValue);
			return lValue;
		}

		public void setValue(string sTag, long lValue)
		{
			setValueIntern(sTag, lValue.ToString(), "long");
		}
		#endregion

		#region Set and Get bool value
		public bool getValue(string sTag, bool bDefault)
		{
			string sValue = getValueIntern(sTag, bDefault.ToString());
			bool bValue = bDefault;
			if (!String.IsNullOrEmpty(sValue))
				Boolean.TryParse(sValue, out bValue);
			return bValue;
		}

		public void setValue(string sTag, bool bValue)
		{
			setValueIntern(sTag, bValue.ToString(), "boolean");
		}
		#endregion

		#region Set and Get int value
		public int getValue(string sTag, int iDefault)
		{
			string sValue = getValueIntern(sTag, iDefault.ToString());
			int iValue = iDefault;
			if (!String.IsNullOrEmpty(sValue))
				Int32.TryParse(sValue, out iValue);
			return iValue;
		}

		public void setValue(string sTag, int iValue)
		{
			setValueIntern(sTag, iValue.ToString(), "int");
		}
		#endregion

		#region Set and Get double value
		public double getValue(string sTag, double dDefault)
		{
			// ToString and TryParse both use the current culture, so the decimal separator written
			// and read depends on it.
			string sValue = getValueIntern(sTag, dDefault.ToString());
			double dValue = dDefault;
			if (!String.IsNullOrEmpty(sValue))
				Double.TryParse(sValue, out dValue);
			return dValue;
		}

		public void setValue(string sTag, double dValue)
		{
			setValueIntern(sTag, dValue.ToString(), "double");
		}
		#endregion

		#region Protected methods
		protected string getValueIntern(string sTag, string sDefault)
		{
			XmlNode n = mySelectSingleNode(sTag);
			string sValue = sDefault;
			if (n != null)
				sValue = n.InnerText;
			return sValue;
		}

		protected void setValueIntern(string sTag, string sValue, string sType)
		{
			// A missing node is created as a direct child of the context node, and its type
			// attribute is set only then; an existing node keeps its attribute.
			XmlNode n = mySelectSingleNode(sTag);
			if (n == null)
			{ // create node
				XmlNode newNode = _xmlDoc.CreateNode(XmlNodeType.Element, sTag, "");
				XmlAttribute att = _xmlDoc.CreateAttribute("type");
				att.InnerText = sType;
				newNode.Attributes.Append(att);
				_contextNode.AppendChild(newNode);
				n = newNode;
			}
			n.InnerText = sValue;
		}

		protected void loadXMLFile(string sFile)
		{
			var content = File.ReadAllText(sFile);
			_xmlDoc.Load(sFile);
		}

		protected XmlNode mySelectSingleNode(string sNodeName)
		{
			// This branch treats sNodeName as an XPath relative to the context node.
			if (!TagIgnoreCase)
				return _contextNode.SelectSingleNode(sNodeName);

			// The ignore-case branch matches only the context node itself or its direct children
			// by name, with no XPath. For example, with context `Config`, the name "config"
			// returns the context node.
			string sLower = sNodeName.ToLower();
			if (_contextNode.Name.ToLower() == sLower)
				return _contextNode;
			foreach (var node in _contextNode.ChildNodes)
			{
				if ((node as XmlNode).Name.ToLower() == sLower)
					return node as XmlNode;
			}
			return null;
		}
		#endregion

		#region IDisposable Member

		public void Dispose()
		{
			// Only references are cleared, so later calls that reach the context node throw a
			// NullReferenceException.
			_xmlDoc = null;
			_contextNode = null;
		}

		#endregion
	}
}
