// Stand-in for the Infragistics WPF data presenter: the callers import the namespace
// Infragistics.Windows.DataPresenter.Internal but use nothing of it.
namespace Infragistics.Windows.DataPresenter.Internal
{
    internal static class NamespaceMarker { }
}
