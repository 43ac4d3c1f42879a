// Stand-in for the selection interfaces of Infragistics.Shared and Infragistics.Win (Infragistics WinForms, not served
// here): own code, written from the callers.
using System.Windows.Forms;
using Infragistics.Shared;

namespace Infragistics.Shared
{
    /// <summary>Something a user can select in a control: a grid row or cell.</summary>
    public interface ISelectableItem { }
}

namespace Infragistics.Win
{
    public class MouseMessageInfo
    {
        public MouseMessageInfo(MouseEventArgs e) { Button = e.Button; X = e.X; Y = e.Y; }
        public MouseButtons Button { get; }
        public int X { get; }
        public int Y { get; }
    }

    /// <summary>The control that owns the selection.</summary>
    public interface ISelectionManager
    {
        void SelectItem(ISelectableItem item, bool clearExisting);
    }

    public interface ISelectionStrategy
    {
        bool OnMouseDown(ISelectableItem item, ref MouseMessageInfo msginfo);
    }

    public interface ISelectionStrategyFilter
    {
        ISelectionStrategy GetSelectionStrategy(ISelectableItem item);
    }

    /// <summary>Plain click selection: the clicked item becomes the only selected one.</summary>
    public class SelectionStrategyExtended : ISelectionStrategy
    {
        public SelectionStrategyExtended(ISelectionManager manager) { SelectionManager = manager; }
        public ISelectionManager SelectionManager { get; }

        public virtual bool OnMouseDown(ISelectableItem item, ref MouseMessageInfo msginfo)
        {
            if (item == null) return false;
            SelectionManager.SelectItem(item, true);
            return true;
        }
    }
}
