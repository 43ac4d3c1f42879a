/*
 * Shows a tree of placeholders and hands the selected one out as text in angle brackets. A double
 * click raises MouseDoubleClickPH, and dragging starts a drag-and-drop. Selection changes keep
 * selectedPH current for the double click. The left-button-down handler records startPoint, and
 * the mouse-move handler compares against it to decide when a drag begins.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Interop;
using System.Windows.Media;
using Selvolio.Office.Controls.Classes;

namespace Selvolio.Office.Controls
{
    /// <summary>
    /// Callback signature for MouseDoubleClickPH; it receives the formatted placeholder, for
    /// example "&lt;Akte&gt;".
    /// </summary>
    public delegate void Notify(string placeholder);
    /// <summary>
    /// Interaktionslogik für StammdatenplatzhalterDialog.xaml
    /// </summary>
    public partial class StammdatenplatzhalterDialog
    {
        public event Notify MouseDoubleClickPH;
        public IntPtr OwnerHwnd;
        /// <summary>
        /// Formatted text of the current selection, or empty when the selected node is not a
        /// Platzhalter.
        /// </summary>
        private string selectedPH;

        public StammdatenplatzhalterDialog(IntPtr window)
        {
            WindowInteropHelper helper = new WindowInteropHelper(this);
            helper.Owner = window;
            OwnerHwnd = window;

            DataContext = new ViewModels.StammdatenplatzhalterViewModel(); 
            InitializeComponent();
            
        }
        protected virtual void OnMouseDoubleClickPH(string placeholder)
        {
            MouseDoubleClickPH?.Invoke(placeholder);
        }

        private void TreeView_MouseDoubleClick(object sender, MouseButtonEventArgs e)
        {
            // A double click on a group node or on empty space raises nothing, because selectedPH
            // is then empty.
            if(!String.IsNullOrEmpty(selectedPH))
            {
                 OnMouseDoubleClickPH(selectedPH);
            }
           
        }

        private void tvPlatzhalter_SelectedItemChanged(object sender, RoutedPropertyChangedEventArgs<object> e)
        {
            TreeView tree = (TreeView)sender;
            // The exact type is compared, so only Platzhalter nodes count, not other tree levels.
            if(tree.SelectedItem.GetType() == typeof(ViewModels.Platzhalter))
            {
                string phBez = (tree.SelectedItem as ViewModels.Platzhalter).Name;
                // Keeps the part of Name before the first tab and wraps it in angle brackets. For
                // example, "Akte\tBeschreibung" becomes "<Akte>".
                selectedPH = "<" + phBez.Substring(0, phBez.IndexOf("\t")) + ">";
            }
            else
            {
                selectedPH = String.Empty;
            }
            
        }
        /// <summary>
        /// Mouse position at the last left-button press, set by the PreviewMouseLeftButtonDown
        /// handler and read by the MouseMove handler.
        /// </summary>
        Point startPoint;
        private void tvPlatzhalter_MouseMove(object sender, MouseEventArgs e)
        {
            if(e.LeftButton == MouseButtonState.Pressed) {
                Point mousePos = e.GetPosition(null);

                Vector diff = startPoint - mousePos;

                // A drag starts only after the mouse moves beyond the system drag threshold on
                // either axis, so plain clicks stay clicks.
                if(Math.Abs(diff.X) > SystemParameters.MinimumHorizontalDragDistance ||
                Math.Abs(diff.Y) > SystemParameters.MinimumVerticalDragDistance)
                {
                    TreeView treeView = sender as TreeView;
                    // Walks up from the element under the mouse; a move outside any tree item
                    // aborts the drag.
                    TreeViewItem treeViewItem = FindAnchestor<TreeViewItem>((DependencyObject)e.OriginalSource);
             
                    if (treeView == null || treeViewItem == null)
                        return;
                   
                    // The drag carries the tree's selected item, built the same way as in the
                    // selection handler.
                    ViewModels.Platzhalter platzhalter = treeView.SelectedItem as ViewModels.Platzhalter;
                    if (platzhalter == null)
                        return;

                    string phBez = platzhalter.Name;
                    string selectedPH = "<" + phBez.Substring(0, phBez.IndexOf("\t")) + ">";

                    // The placeholder text is the drag data. DoDragDrop returns only when the drop
                    // ends.
                    DragDrop.DoDragDrop(treeViewItem, selectedPH , DragDropEffects.Move);
                    
                }
            }
        }
        private void tvPlatzhalter_PreviewMouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            startPoint = e.GetPosition(null);
        }
        /// <summary>
        /// Climbs the visual tree from current, returning the first element of type T, which may be
        /// current itself, or null once the root is passed without a match.
        /// </summary>
        private static T FindAnchestor<T>(DependencyObject current)
        where T : DependencyObject
        {
            do
            {
                if (current is T)
                {
                    return (T)current;
                }
                current = VisualTreeHelper.GetParent(current);
            }
            while (current != null);
            return null;
        }
    }
}
