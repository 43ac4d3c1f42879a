using System;
using System.Collections;
using System.Windows;
using System.Windows.Controls;

namespace Selvolio.Shared.View.Controls
{
    /// <summary>
    /// There is a known bug with WPF when trying to bind TreeView.SelectedItem, i.e. two way binding does not work.
    /// Using this control resolves this issue. Its very similar to MultiSelectTreeView although the binding works 
    /// with a single item and not many.
    /// Usage is the same a normal TreeView EXCEPT that the style needs to be set. Explicitly initialize the style like follows 
    /// <Style TargetType="{x:Type cnt:RaTreeViewSelectable}" BasedOn="{StaticResource {x:Type TreeView}}">
    ///    <Setter Property="SelectedItem" Value="{Binding SelectedOutputSource, Mode=TwoWay}" />
    ///    <Setter Property="ExpandAllItemsOnItemSourceChanged" Value="true" />
    /// </Style>
    /// </summary>
    public class RaTreeViewSelectable : TreeView
    {
        #region SelectedItem property

        /// <summary>
        /// The SelectedItem property is registered here rather than in a field initializer, because
        /// its metadata points to the static change callback. It hides TreeView.SelectedItem, which
        /// is read-only and cannot be bound.
        /// </summary>
        static RaTreeViewSelectable()
        {
            // BindsTwoWayByDefault lets a plain binding push the user's selection back to the
            // source without setting Mode=TwoWay.
            SelectedItemProperty = DependencyProperty.Register("SelectedItem", typeof(object), typeof(RaTreeViewSelectable),
                new FrameworkPropertyMetadata(null,
                    FrameworkPropertyMetadataOptions.BindsTwoWayByDefault,
                    new PropertyChangedCallback(SelectedItemProperty_Changed)));
            // This keeps the stock TreeView style as the default. The control therefore needs no
            // theme style of its own, but styles that target this type must be based on TreeView
            // explicitly.
            DefaultStyleKeyProperty.OverrideMetadata(typeof(RaTreeViewSelectable),
                new FrameworkPropertyMetadata(typeof(TreeView)));
        }
        public RaTreeViewSelectable()
        {
            // This mirrors the TreeView's own selection into the bindable property. The change
            // callback then searches for the node and selects it again, which has no further
            // effect because it is already selected.
            this.SelectedItemChanged += new RoutedPropertyChangedEventHandler<object>(RaTreeViewSelectable_SelectedItemChanged);
        }

        public static readonly DependencyProperty ExpandAllItemsOnItemSourceChangedProperty = DependencyProperty.Register("ExpandAllItemsOnItemSourceChanged", typeof(bool), typeof(RaTreeViewSelectable), new PropertyMetadata(false));
        public bool ExpandAllItemsOnItemSourceChanged
        {
            get { return (bool)GetValue(ExpandAllItemsOnItemSourceChangedProperty); }
            set { SetValue(ExpandAllItemsOnItemSourceChangedProperty, value); }
        }


        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();
            if (this.ExpandAllItemsOnItemSourceChanged == true)
            {
                // This is deferred through the dispatcher because item containers do not exist yet
                // when the template is applied. Called directly, ContainerFromItem would return
                // null for every item and nothing would expand.
                this.Dispatcher.BeginInvoke(new System.Action(() => { this.ExpandItemNodes(null); }));
            }
        }
        protected override void OnItemsSourceChanged(IEnumerable oldValue, IEnumerable newValue)
        {
            base.OnItemsSourceChanged(oldValue, newValue);
            if (this.ExpandAllItemsOnItemSourceChanged == true)
            {
                // This runs right after the source is swapped, so containers for the new items may
                // not be generated yet. Only nodes that already have containers get expanded.
                this.ExpandItemNodes(null);
            }
        }
        protected void RaTreeViewSelectable_SelectedItemChanged(object sender, RoutedPropertyChangedEventArgs<object> e)
        {
            this.SelectedItem = e.NewValue;
        }

        /// <summary>
        /// Expand all nodes outwards.
        /// </summary>
        /// <param name="parentNode">Parent node to search from. Pass null for entire tree</param>
        public void ExpandItemNodes(TreeViewItem parentNode)
        {
            // Items without a generated container are skipped along with their whole subtree. A
            // collapsed branch can therefore stay unexpanded until layout creates its containers.
            TreeViewItem node = null;
            foreach (Object item in (parentNode == null ? this.Items : parentNode.Items))
            {
                // This looks up containers in each node's own ItemContainerGenerator. The tree's
                // generator knows only the top-level items, so deeper nodes are not found through
                // it.
                node = this.ItemContainerGenerator.ContainerFromItem(item) as TreeViewItem;
                if (node != null)
                {
                    node.IsExpanded = true;
                    ExpandItemNodes(node);
                }
            }
        }


        /// <summary>
        /// Find node representing item
        /// </summary>
        /// <param name="item">Item to find</param>
        /// <returns>Node representing item</returns>
        public TreeViewItem FindItemNode(Object item)
        {
            TreeViewItem node = null;
            foreach (Object top in this.Items)
            {
                node = this.ItemContainerGenerator.ContainerFromItem(top) as TreeViewItem;
                if (node != null)
                {
                    // Items are matched by reference, or by operator ==, since they are typed as
                    // object, and not by Equals. An equal but distinct instance is never found.
                    if (top == item)
                        break;

                    node = FindItemNodeInChildren(node, item);

                    if (node != null)
                        break;
                }
            }

            return node;
        }

        /// <summary>
        /// Search within nodes children to find node representing item
        /// </summary>
        /// <param name="parent">Parent node</param>
        /// <param name="item">Item to find</param>
        /// <returns>Node representing item</returns>
        protected TreeViewItem FindItemNodeInChildren(TreeViewItem parent, Object item)
        {
            // A null parent means no container exists at this level. The result is null and the
            // recursion stops.
            TreeViewItem node = null;
            if (parent == null)
                return node;

            //if parent node is collapsed then it has no children so need to expand it out and re search through the nodes then
            bool wasExpanded = parent.IsExpanded;
            if (wasExpanded == false)
            {
                parent.IsExpanded = true;
                // UpdateLayout forces container generation right after expanding. Without it,
                // ContainerFromItem would still return null for the children of a node that was
                // just expanded.
                parent.UpdateLayout();
            }

            foreach (Object subItem in parent.Items)
            {
                node = parent.ItemContainerGenerator.ContainerFromItem(subItem) as TreeViewItem;
                if (subItem == item && node != null)
                    break;

                // This recurses whether or not the container is null. A null child simply ends
                // that branch through the guard above.
                node = FindItemNodeInChildren(node, item);
                if (node != null)
                    break;
            }

            //if not found need to set expansion back to its original state
            if (node == null && parent.IsExpanded != wasExpanded)
                parent.IsExpanded = wasExpanded;

            //if found need to expand all parent nodes so node can be seen
            if (node != null)
                parent.IsExpanded = true;

            // A successful search leaves every ancestor expanded so the found node is visible. A
            // failed search restores each node's original expansion state.
            return node;
        }

        /// <summary>
        /// SelectedItem DependencyProperty
        /// </summary>
        public static readonly DependencyProperty SelectedItemProperty;
        public object SelectedItem
        {
            get { return GetValue(SelectedItemProperty); }
            set { SetValue(SelectedItemProperty, value); }
        }

        /// <summary>
        /// SelectedItem Changed Callback
        /// Find corresponding item in Items list and select it
        /// </summary>
        /// <param name="dependencyObject">Tree view</param>
        /// <param name="e">EventArgs</param>
        private static void SelectedItemProperty_Changed(DependencyObject dependencyObject, DependencyPropertyChangedEventArgs e)
        {
            RaTreeViewSelectable treeView = dependencyObject as RaTreeViewSelectable;
            // Setting SelectedItem to null never clears the tree's visual selection. It only skips
            // the search.
            if (treeView != null && treeView.SelectedItem != null)
            {
                TreeViewItem node = treeView.FindItemNode(treeView.SelectedItem);
                if (node != null)
                    node.IsSelected = true;
            }
        }
        #endregion SelectedItem property
    }
}
