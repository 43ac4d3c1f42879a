// Stand-in for the Infragistics WPF data presenter's events (Infragistics.Windows.DataPresenter.Events):
// own code, written from what the callers use.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;

namespace Infragistics.Windows.DataPresenter.Events
{
    /// <summary>Records are about to be deleted; a handler may cancel it or turn off the prompt.</summary>
    public class RecordsDeletingEventArgs : EventArgs
    {
        public RecordsDeletingEventArgs(IList<DataRecord> records)
        {
            Records = new ReadOnlyCollection<DataRecord>(records);
        }

        public ReadOnlyCollection<DataRecord> Records { get; }
        public bool Cancel { get; set; }
        public bool DisplayPromptMessage { get; set; } = true;
    }

    /// <summary>The selected records or cells of a grid changed.</summary>
    public class SelectedItemsChangedEventArgs : EventArgs { }

    /// <summary>The records of a grid were sorted by a field.</summary>
    public class SortedEventArgs : EventArgs
    {
        public SortedEventArgs(Field field)
        {
            Field = field;
        }

        public Field Field { get; }
    }

    /// <summary>A cell is about to be edited; a handler may cancel it.</summary>
    public class EditModeStartingEventArgs : EventArgs
    {
        public EditModeStartingEventArgs(Cell cell)
        {
            Cell = cell;
        }

        public Cell Cell { get; }
        public bool Cancel { get; set; }
        public object Source { get; set; }
    }
}
