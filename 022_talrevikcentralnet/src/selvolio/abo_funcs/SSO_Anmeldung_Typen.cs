namespace talrevik.central.net.selvolio.abo_funcs
{
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.3761.0")]
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace = "http://www.online-service.example")]
    public enum SsoAktionen
    {

        /// <remarks/>
        LesenNurManuellGespeichert,

        /// <remarks/>
        LesenErstManuellGespeichertDannAutomatischeRegistrierung,
    }

    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.3761.0")]
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace = "http://www.online-service.example")]
    public enum SsoAnbieter
    {

        /// <remarks/>
        BeckOnline,

        /// <remarks/>
        Jurion,
    }
}
