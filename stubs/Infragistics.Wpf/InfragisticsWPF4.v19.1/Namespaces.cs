// Stand-in for the Infragistics WPF controls: the callers import these namespaces but use nothing of
// them, and a data grid of Infragistics.Controls.Grids that they only derive from.
namespace Infragistics.Collections { internal static class NamespaceMarker { } }
namespace Infragistics.Windows.Helpers { internal static class NamespaceMarker { } }
namespace Infragistics.Windows.Controls.Events { internal static class NamespaceMarker { } }
namespace Infragistics.Windows.Editors.Events { public class EditModeEndedEventArgs : System.Windows.RoutedEventArgs { } }
namespace Infragistics.Controls.Menus.Primitives { internal static class NamespaceMarker { } }
namespace Infragistics.Controls.Grids { public class XamGrid : System.Windows.Controls.DataGrid { } }
