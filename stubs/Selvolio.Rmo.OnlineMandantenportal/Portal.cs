// Stand-in for the online client portal's client library (Selvolio.Rmo.OnlineMandantenportal): the portal is a web
// service; here a client's documents are stored as files under Root\<customer> instead of being uploaded.
using System;
using System.IO;

namespace Selvolio.Rmo.OnlineMandantenportal.Interface.Data
{
    /// <summary>A document for a client's portal account: id, case, file name and content (base64).</summary>
    public class Document
    {
        public string Id { get; set; }
        public string Aktennummer { get; set; }
        public string Dateiname { get; set; }
        public string Base64Data { get; set; }
        /// <summary>The document this one is an attachment of; empty for a main document.</summary>
        public string ParentId { get; set; }
        public string Bemerkung { get; set; }
        /// <summary>The file name of the document this one is an attachment of.</summary>
        public string ParentDocumentName { get; set; }

        public Document(string id, string aktennummer, string dateiname, string base64Data)
            : this(id, aktennummer, dateiname, base64Data, string.Empty, string.Empty)
        {
        }

        public Document(string id, string aktennummer, string dateiname, string base64Data, string parentId, string bemerkung)
        {
            Id = id;
            Aktennummer = aktennummer;
            Dateiname = dateiname;
            Base64Data = base64Data;
            ParentId = parentId;
            Bemerkung = bemerkung;
        }
    }
}

namespace Selvolio.Rmo.OnlineMandantenportal.Interface.Data.Enum
{
    /// <summary>
    /// How a participant takes deliveries; "elektronisch" is the address's delivery flag for the
    /// electronic client file (galvolin.stm AdressenClass.RAADRZUSTELLUNG_E_MANDATENAKTE).
    /// </summary>
    public enum enZustellungsart
    {
        keine = 0,
        elektronisch = 16384
    }
}

namespace Selvolio.Rmo.OnlineMandantenportal.Client
{
    using Selvolio.Rmo.OnlineMandantenportal.Interface.Data;

    /// <summary>Client of the online client portal.</summary>
    public class RmoOnlineMandantenportalClient
    {
        /// <summary>Where the stand-in keeps the clients' documents; by default a folder in the temp directory.</summary>
        public static string Root { get; set; } = Path.Combine(Path.GetTempPath(), "Selvolio.Rmo.OnlineMandantenportal");

        /// <summary>Adds a document to the account of the client with the given address number; returns the stored path.</summary>
        public string AddCustomerClientDocument(string customerId, Document document)
        {
            string folder = Path.Combine(Root, customerId, document.Aktennummer ?? string.Empty);
            Directory.CreateDirectory(folder);
            string path = Path.Combine(folder, document.Id + "_" + document.Dateiname);
            File.WriteAllBytes(path, Convert.FromBase64String(document.Base64Data));
            return path;
        }
    }
}
