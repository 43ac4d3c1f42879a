// Stand-in for the online client portal's client (a vendor server that cannot be had here).
// No portal is set up: AddCustomerClientDocument sends nothing and answers null, which the
// callers count as "not sent".
namespace Selvolio.Rmo.OnlineMandantenportal.Interface.Data
{
    /// <summary>A document for a client's portal account: its id, case number, name and content (Base64).</summary>
    public class Document
    {
        public Document(string id, string caseNumber, string name, string base64Content)
        {
            Id = id;
            CaseNumber = caseNumber;
            Name = name;
            Content = base64Content;
        }

        public string Id { get; set; }
        public string CaseNumber { get; set; }
        public string Name { get; set; }
        public string Content { get; set; }
        public string ParentId { get; set; }
        public string ParentDocumentName { get; set; }
    }
}

namespace Selvolio.Rmo.OnlineMandantenportal.Client
{
    public class RmoOnlineMandantenportalClient
    {
        public Interface.Data.Document AddCustomerClientDocument(string addressNumber, Interface.Data.Document document)
        {
            return null;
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
