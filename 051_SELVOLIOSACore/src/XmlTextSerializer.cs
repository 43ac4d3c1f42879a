/*
 * Wraps XmlSerializer so that reading from a stream goes through an XmlTextReader with
 * normalization off and no XML resolver. Each constructor passes its arguments unchanged to the
 * matching base constructor, so type mappings, overrides and namespaces work as in XmlSerializer,
 * and only stream deserialization differs.
 */
using System;
using System.IO;
using System.Xml;
using System.Xml.Serialization;

namespace SELVOLIO.SA.Core
{
    public class XmlTextSerializer : XmlSerializer
    {
        // Methods
        public XmlTextSerializer(Type type) : base(type)
        {
        }

        public XmlTextSerializer(XmlTypeMapping xmlTypeMapping) : base(xmlTypeMapping)
        {
        }

        public XmlTextSerializer(Type type, string defaultNamespace) : base(type, defaultNamespace)
        {
        }

        public XmlTextSerializer(Type type, Type[] extraTypes) : base(type, extraTypes)
        {
        }

        public XmlTextSerializer(Type type, XmlAttributeOverrides overrides) : base(type, overrides)
        {
        }

        public XmlTextSerializer(Type type, XmlRootAttribute root) : base(type, root)
        {
        }

        public XmlTextSerializer(Type type, XmlAttributeOverrides overrides, Type[] extraTypes, 
            XmlRootAttribute root, string defaultNamespace)
            : base(type, overrides, extraTypes, root, defaultNamespace)
        {
        }

        public XmlTextSerializer(Type type, XmlAttributeOverrides overrides, Type[] extraTypes, 
            XmlRootAttribute root, string defaultNamespace, string location)
            : base(type, overrides, extraTypes, root, defaultNamespace, location)
        {
        }


        /// <summary>
        /// Declared without override, so it hides the base method: it runs only when called through
        /// an XmlTextSerializer reference, while a call through an XmlSerializer reference uses the
        /// base reader.
        /// </summary>
        public object Deserialize(Stream stream)
        {
            object o = null;
            using (XmlTextReader xmlRdr = new XmlTextReader(stream))
            {
                // Normalization off keeps attribute whitespace unchanged; a null resolver stops
                // the reader from fetching external resources.
                xmlRdr.Normalization = false;
                xmlRdr.XmlResolver = null;
                o = base.Deserialize(xmlRdr);
            }
            return o;
        }
    }
}
