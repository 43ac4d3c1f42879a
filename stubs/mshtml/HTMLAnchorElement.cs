// Stand-in for mshtml.HTMLAnchorElement of the Microsoft HTML Object Library (COM, Internet Explorer's DOM):
// the anchor of an HTML document, with the members the suite reads.
namespace mshtml
{
    public interface HTMLAnchorElement
    {
        string href { get; set; }
        string target { get; set; }
    }
}
