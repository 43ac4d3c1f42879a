// Stand-in for Infragistics' DataPresenterCommands: own code, written from what the callers use.
using System.Windows.Input;

namespace Infragistics.Windows.DataPresenter
{
    /// <summary>The commands that DataPresenterBase.ExecuteCommand carries out.</summary>
    public static class DataPresenterCommands
    {
        /// <summary>
        /// Only seven of the many commands in Infragistics' DataPresenterCommands are declared
        /// here.
        /// </summary>
        public static readonly RoutedCommand RecordNext = new RoutedCommand(nameof(RecordNext), typeof(DataPresenterCommands));
        public static readonly RoutedCommand RecordLastOverall = new RoutedCommand(nameof(RecordLastOverall), typeof(DataPresenterCommands));
        public static readonly RoutedCommand CellFirstInRecord = new RoutedCommand(nameof(CellFirstInRecord), typeof(DataPresenterCommands));
        public static readonly RoutedCommand CellNextByTab = new RoutedCommand(nameof(CellNextByTab), typeof(DataPresenterCommands));
        public static readonly RoutedCommand StartEditMode = new RoutedCommand(nameof(StartEditMode), typeof(DataPresenterCommands));
        public static readonly RoutedCommand EndEditModeAndAcceptChanges = new RoutedCommand(nameof(EndEditModeAndAcceptChanges), typeof(DataPresenterCommands));
        public static readonly RoutedCommand DeleteSelectedDataRecords = new RoutedCommand(nameof(DeleteSelectedDataRecords), typeof(DataPresenterCommands));
    }
}
