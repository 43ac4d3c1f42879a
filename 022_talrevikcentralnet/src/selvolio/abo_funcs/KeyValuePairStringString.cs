using System;
using System.Xml.Serialization;
using System.CodeDom.Compiler;

namespace talrevik.central.net.selvolio.abo_funcs
{
    /// <summary>
    /// One named parameter of IstProduktAbonniertPlus (data contract of the service).
    /// </summary>
    [GeneratedCodeAttribute("System.Xml", "4.8.3761.0")]
    [SerializableAttribute()]
    [XmlTypeAttribute(Namespace="http://www.selvolio-online.de")]
    public class KeyValuePairStringString
    {
        /// <remarks/>
        [XmlElementAttribute(Order=0)]
        public string Key { get; set; }

        /// <remarks/>
        [XmlElementAttribute(Order=1)]
        public string Value { get; set; }
    }
}
