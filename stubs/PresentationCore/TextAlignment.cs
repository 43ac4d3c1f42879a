// Stand-in for WPF's PresentationCore under Mono (which has none): System.Windows.TextAlignment, own code.
using System.Reflection;

[assembly: AssemblyVersion("4.0.0.0")]

namespace System.Windows
{
    /// <summary>Horizontal alignment of text.</summary>
    public enum TextAlignment
    {
        Left,
        Right,
        Center,
        Justify
    }
}
