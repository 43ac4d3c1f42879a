/*
 * Builds, reads, edits, loads and saves XmlDocument trees through static helpers that take a
 * parent node plus a child name, optionally narrowed by one attribute name/value pair. Lookups go
 * through GetChildNode, which turns the name (and attribute) into an XPath expression, and can
 * append a missing child through AppendChildNode and CreateXMLNode when asked to create. The value
 * getters and SetChildNodeValue sit on top of GetChildNode, and typed getters pass the text on to
 * Util converters. Most readers catch exceptions and fall back to null or the empty string, while
 * the creators and SaveXMLDocument throw ArgumentNullException on missing required arguments.
 */
using System;
using System.IO;
using System.Linq;
using System.Xml;
using System.Xml.Serialization;

namespace SELVOLIO.SA.Core
{
    public static class XmlHelper
    {

        /// <summary>
        /// Creates a new xml node and appends it to parent node.
        /// </summary>
        /// <param name="xmlDocument"></param>
        /// <param name="parentNode"></param>
        /// <param name="childNodeName"></param>
        /// <param name="childNodeValue"></param>
        public static XmlNode AppendChildNode(XmlDocument xmlDocument, XmlNode parentNode,
            string childNodeName, string childNodeValue)
        {
            // Empty attribute name means the five-argument overload adds no attribute.
            return AppendChildNode(xmlDocument, parentNode, childNodeName, childNodeValue, "", "");
        } // AppendChildNode


        public static XmlNode AppendChildNode(XmlDocument xmlDocument, XmlNode parentNode,
            string childNodeName, string childNodeValue, string attributeName, string attributeValue)
        {
            // The three required arguments are checked before anything is created, so a failed
            // call leaves the document unchanged.
            if (xmlDocument == null) throw new ArgumentNullException("xmlDocument");
            if (parentNode == null) throw new ArgumentNullException("parentNode");
            if (string.IsNullOrEmpty(childNodeName)) throw new ArgumentNullException("childNodeName");

            XmlAttribute attribute = null;
            XmlNode childNode = CreateXMLNode(xmlDocument, childNodeName, childNodeValue);
            if (childNode != null)
            {
                // The attribute is added only when a name is given; attributeValue is stored as
                // passed.
                if (!string.IsNullOrEmpty(attributeName))
                {
                    attribute = xmlDocument.CreateAttribute(attributeName);
                    attribute.Value = attributeValue;
                    childNode.Attributes.Append(attribute);
                }
                // The child is attached only after its attribute is set, so the parent never holds
                // a half-built node.
                parentNode.AppendChild(childNode);
            }
            return childNode;
        } // AppendChildNode


        /// <summary>
        /// Creates an XmlNamespaceManager using the XmlDocument's default namespace
        /// </summary>
        /// <param name="xmlDocument"></param>
        /// <param name="namespaceShortcut">The namespace shortcut.</param>
        /// <returns></returns>
        public static XmlNamespaceManager CreateNamespaceManagerIfNamespacePresent(XmlDocument xmlDocument,
            string namespaceShortcut)
        {
            // Stays null when the document is null or its root carries no xmlns attribute, so
            // callers can pass the result straight to the nsmgr overloads, which treat null as "no
            // namespace".
            XmlNamespaceManager nsmgr = null;

            if (xmlDocument != null)
            {
                // Reads only the root's literal xmlns attribute, so a namespace declared only on
                // deeper elements is not picked up.
                string documentNamespace = GetNodeNamespace(xmlDocument.DocumentElement);
                if (!string.IsNullOrEmpty(documentNamespace))
                {
                    nsmgr = new XmlNamespaceManager(xmlDocument.NameTable);
                    // Binding the default namespace to a prefix is what lets XPath reach those
                    // elements, because an unprefixed XPath name matches only elements in no
                    // namespace; queries must then be written as prefix:name.
                    nsmgr.AddNamespace(namespaceShortcut, documentNamespace);
                }
            }
            return nsmgr;
        } // CreateNamespaceManagerIfNamespacePresent()


        /// <summary>
        /// Creates a blank Xml Document.
        /// </summary>
        /// <returns></returns>
        public static XmlDocument CreateXMLDocument()
        {
            XmlDocument xmlDocument = new XmlDocument();
            return xmlDocument;
        } // CreateXMLDocument()


        /// <summary>
        /// Creates an XML document and appends a single root node.
        /// </summary>
        /// <param name="rootNodeName"></param>
        /// <returns></returns>
        public static XmlDocument CreateXMLDocument(string rootNodeName)
        {
            if (string.IsNullOrEmpty(rootNodeName)) throw new ArgumentNullException("rootNodeName");

            XmlDocument xmlDocument = new XmlDocument();
            // The only element in the new document is the root, ready for AppendChildNode calls.
            XmlElement   node = (XmlElement) xmlDocument.AppendChild((System.Xml.XmlNode)xmlDocument.CreateElement(rootNodeName));

            return xmlDocument;
        } // CreateXMLDocument()


        public static XmlDocument CreateXMLDocument_FromString(string xmlText)
        {
            XmlDocument xmlDocument = new XmlDocument();
            try
            {
                // A parse error is caught and not reported, so the returned document is not
                // guaranteed to hold content and callers should check it.
                xmlDocument.LoadXml(xmlText);
            }
            catch { }
            return xmlDocument;
        }// CreateXMLDocument_FromString()


        /// <summary>
        /// Create a new XmlNode with the specified name.
        /// </summary>
        /// <param name="xmlDocument"></param>
        /// <param name="nodeName"></param>
        /// <param name="innerText"></param>
        /// <returns></returns>
        public static XmlNode CreateXMLNode(XmlDocument xmlDocument, string nodeName, string innerText)
        {
            if (xmlDocument == null) throw new ArgumentNullException("xmlDocument");
            if (string.IsNullOrEmpty(nodeName)) throw new ArgumentNullException("nodeName");

            // The element is created in no namespace, even when the document's root declares a
            // default one.
            XmlNode xmlNode = xmlDocument.CreateElement(nodeName);
            xmlNode.InnerText = innerText;
            return xmlNode;
        }// CreateXMLNode()


        /// <summary>
        /// Gets the specified child of the specified XmlNode.
        /// </summary>
        /// <param name="parentNode"></param>
        /// <param name="childNodeName"></param>
        /// <param name="create"></param>
        /// <returns></returns>
        public static XmlNode GetChildNode(XmlNode parentNode, string childNodeName, bool create)
        {
            return GetChildNode(parentNode, childNodeName, "", "", create);
        }// GetChildNode()

        public static XmlNode GetChildNode(XmlNode parentNode, string childNodeName,
            string attributeName, string attributeValue, bool create)
        {
            XmlNode childNode = null;
            try
            {
                if (!string.IsNullOrEmpty(attributeName))
                {
                    // Builds an XPath of the form name[@attr="value"]; for example "item", "id",
                    // "7" gives item[@id="7"], matching the first item child whose id is 7.
                    childNode = parentNode.SelectSingleNode(string.Format("{0}[@{1}=\"{2}\"]",
                        childNodeName, attributeName, attributeValue));
                }
                else
                {
                    // childNodeName is used as XPath, so it may be a path, but the create step
                    // below uses it as an element name and only works for a plain name.
                    childNode = parentNode.SelectSingleNode(childNodeName);
                }
                if (create && childNode == null)
                {
                    // The created node gets the same name and attribute pair used in the query, so
                    // a second call with the same arguments finds it instead of adding a
                    // duplicate.
                    childNode = AppendChildNode(parentNode.OwnerDocument, parentNode,
                        childNodeName, "", attributeName, attributeValue);
                }
            }
            catch
            {
            }
            // Any exception, for example a null parent or bad XPath, leaves the result null.
            return childNode;
        }// GetChildNode()

        public static XmlNode GetChildNode(XmlNode parentNode, string childNodeName,
            string attributeName, string attributeValue, bool create, XmlNamespaceManager nsmgr)
        {
            XmlNode childNode = null;
            try
            {
                // With a manager, the XPath may use the prefix registered by
                // CreateNamespaceManagerIfNamespacePresent; without one, the same lookups run
                // namespace-free.
                if (nsmgr != null)
                {
                    if (!string.IsNullOrEmpty(attributeName))
                    {
                        childNode = parentNode.SelectSingleNode(string.Format("{0}[@{1}=\"{2}\"]",
                            childNodeName, attributeName, attributeValue), nsmgr);
                    }
                    else
                    {
                        childNode = parentNode.SelectSingleNode(childNodeName, nsmgr);
                    }
                }
                else
                {
                    if (!string.IsNullOrEmpty(attributeName))
                    {
                        childNode = parentNode.SelectSingleNode(string.Format("{0}[@{1}=\"{2}\"]",
                            childNodeName, attributeName, attributeValue));
                    }
                    else
                    {
                        childNode = parentNode.SelectSingleNode(childNodeName);
                    }
                }

                // The created element is in no namespace, so a later prefixed lookup through nsmgr
                // does not match it.
                if (create && childNode == null)
                {
                    childNode = AppendChildNode(parentNode.OwnerDocument, parentNode,
                        childNodeName, "", attributeName, attributeValue);
                }
            }
            catch
            {
            }
            return childNode;
        }// GetChildNode()


        public static XmlNodeList GetChildNodeList(XmlNode parentNode, string xpath)
        {
            return GetChildNodeList(parentNode, xpath, null);
        }// GetChildNodeList()

        public static XmlNodeList GetChildNodeList(XmlNode parentNode, string xpath, XmlNamespaceManager nsmgr)
        {
            XmlNodeList nodeList = null;
            try
            {
                // Exceptions from a null parent or invalid XPath are swallowed and the method
                // returns null, so callers must check for null as well as for an empty list.
                nodeList = parentNode.SelectNodes(xpath, nsmgr);
            }
            catch
            {
            }

            return nodeList;
        }// GetChildNodeList()


        /// <summary>
        /// Gets the string value of the specified XML node.
        /// </summary>
        /// <param name="parentNode"></param>
        /// <param name="childNodeName"></param>
        /// <returns></returns>
        public static string GetChildNodeValue(XmlNode parentNode, string childNodeName)
        {
            return GetChildNodeValue(parentNode, childNodeName, "", "", null);
        } // GetChildNodeValue()

        public static string GetChildNodeValue(XmlNode parentNode, string childNodeName, XmlNamespaceManager nsmgr)
        {
            return GetChildNodeValue(parentNode, childNodeName, "", "", nsmgr);
        } // GetChildNodeValue()

        public static string GetChildNodeValue(XmlNode parentNode, string childNodeName,
            string attributeName, string attributeValue)
        {
            return GetChildNodeValue(parentNode, childNodeName, attributeName, attributeValue, null);
        } // GetChildNodeValue()

        public static string GetChildNodeValue(XmlNode parentNode, string childNodeName,
            string attributeName, string attributeValue, XmlNamespaceManager nsmgr)
        {
            // A missing node and a failed lookup both yield the empty string, so callers cannot
            // tell them apart from an empty element.
            string nodeValue = "";

            try
            {
                XmlNode childNode = GetChildNode(parentNode, childNodeName, attributeName, attributeValue, false, nsmgr);
                // InnerText joins the text of all descendants, so a child with nested elements
                // returns their combined text.
                nodeValue = childNode != null ? childNode.InnerText : "";
            }
            catch
            {
            }
            return nodeValue;

        } // GetChildNodeValue()


        public static bool GetChildNodeValue(XmlNode parentNode, string childNodeName, bool defaultValue)
        {
            // A missing node reaches Util.ToBoolean as the empty string, together with
            // defaultValue.
            return Util.ToBoolean(GetChildNodeValue(parentNode, childNodeName), defaultValue);
        } // GetChildNodeValue()


        public static bool GetChildNodeValue(XmlNode parentNode, string childNodeName, bool defaultValue,
            XmlNamespaceManager nsmgr)
        {
            return Util.ToBoolean(GetChildNodeValue(parentNode, childNodeName, nsmgr), defaultValue);
        } // GetChildNodeValue()


        public static DateTime GetChildNodeValue(XmlNode parentNode, string childNodeName, DateTime defaultValue)
        {
            // A missing node reaches Util.ToDateTime as the empty string, together with
            // defaultValue.
            return Util.ToDateTime(GetChildNodeValue(parentNode, childNodeName), defaultValue);
        } // GetChildNodeValue()


        public static DateTime GetChildNodeValue(XmlNode parentNode, string childNodeName, DateTime defaultValue,
            XmlNamespaceManager nsmgr)
        {
            return Util.ToDateTime(GetChildNodeValue(parentNode, childNodeName, nsmgr), defaultValue);
        } // GetChildNodeValue()


        public static string GetNodeNamespace(XmlNode node)
        {
            string ns = "";
            // Checking Attributes first avoids the lookup on nodes without attributes, such as
            // text nodes.
            if (node != null && node.Attributes != null && node.Attributes.Count > 0)
            {
                try
                {
                    // The indexer returns null when there is no xmlns attribute, so .Value throws
                    // and the catch leaves the empty string.
                    ns = node.Attributes["xmlns"].Value ?? "";
                }
                catch { }
            }
            return ns;
        } // GetNodeNamespace


        public static string GetNodeValue(XmlNode node)
        {
            string nodeValue = "";

            try
            {
                // Returns the concatenated descendant text, or the empty string for a null node.
                nodeValue = node != null ? node.InnerText : "";
            }
            catch
            {
            }

            return nodeValue;
        } // GetNodeValue()


        public static void SetChildNodeValue(XmlNode parentNode, string childNodeName, string value, bool create)
        {
            SetChildNodeValue(parentNode, childNodeName, "", "", value, create);
        } // SetChildNodeValue

        public static void SetChildNodeValue(XmlNode parentNode, string childNodeName,
            string attributeName, string attributeValue, string value, bool create)
        {
            try
            {
                // Uses the namespace-free lookup, so in a document with a default namespace an
                // existing child may not be found and, with create true, a second no-namespace
                // child is appended.
                XmlNode childNode = GetChildNode(parentNode, childNodeName,
                    attributeName, attributeValue, create);
                // When the child is absent and create is false, the call does nothing and reports
                // nothing.
                if (childNode != null)
                    childNode.InnerText = value;
            }
            catch
            {
            }
        } // SetChildNodeValue


        public static XmlDocument LoadXMLDocument(string file, bool create, string rootNodeName)
        {
            XmlDocument xmlDocument = new XmlDocument();
            // A zero-length file counts as missing, so an empty file is replaced by a fresh
            // document with rootNodeName when create is true.
            if (!System.IO.File.Exists(file) || Util.GetFileSize(file) == 0)
            {
                if (create)
                {
                    xmlDocument = CreateXMLDocument(rootNodeName);
                }
                else
                {
                    // With create false, a missing or empty file raises InvalidOperationException;
                    // parse errors from an existing file also propagate.
                    throw new InvalidOperationException("LoadXMLDocument");
                }
            }
            else
            {
                XmlReaderSettings settings = new XmlReaderSettings();
                settings.ConformanceLevel = ConformanceLevel.Document;
                settings.CloseInput = true;

                using (XmlTextReader reader = new XmlTextReader(file))
                {
                    // Turning off normalization keeps attribute whitespace as written and skips
                    // the character-range check on content.
                    reader.Normalization = false;
                    // With no resolver, the reader does not fetch external resources such as DTDs
                    // or external entities.
                    reader.XmlResolver = null;
                    xmlDocument.Load(reader);
                }
            }

            return xmlDocument;
        } // LoadXMLDocument()


        public static bool SaveXMLDocument(XmlDocument xmlDocument, string file, bool overwrite)
        {
            if (xmlDocument == null) throw new ArgumentNullException("xmlDocument");
            if (string.IsNullOrEmpty(file)) throw new ArgumentNullException("file");
            // Returns false without touching the file when it exists and overwrite is false; true
            // means the document was written.
            if (!overwrite && System.IO.File.Exists(file)) return false;

            XmlWriterSettings settings = new XmlWriterSettings();
            // Characters not allowed in XML make the write throw rather than produce a file that
            // cannot be read back.
            settings.CheckCharacters = true;
            settings.CloseOutput = true;
            settings.ConformanceLevel = ConformanceLevel.Document;
            // Writes UTF-8 with four-space indentation; with Encoding.UTF8 the file starts with a
            // byte-order mark.
            settings.Encoding = System.Text.Encoding.UTF8;
            settings.Indent = true;
            settings.IndentChars = "    ";

            using (XmlWriter writer = XmlWriter.Create(file, settings))
            {
                // Write errors are not caught and propagate to the caller.
                xmlDocument.Save(writer);
                writer.Close();
            }

            return true;
        } // SaveXMLDocument()


    } // class XmlHelper
}
