// Stand-in for the Infragistics WPF data tree (Infragistics.Controls.Menus): own code, written from
// what the callers use. A TreeView whose items are nodes made over ItemsSource; a node's children
// are the items of its data's first collection property.
using System;
using System.Collections;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;

namespace Infragistics.Controls.Menus
{
    public enum TreeSelectionType { None, Single, Multiple }

    public class TreeSelectionSettings
    {
        /// <summary>
        /// NodeSelection is stored but never read here, so the tree keeps WPF's single selection
        /// even when Multiple is set, where the Infragistics tree selects several nodes.
        /// </summary>
        public TreeSelectionType NodeSelection { get; set; } = TreeSelectionType.Single;
    }

    /// <summary>How the nodes of data of one type are shown.</summary>
    public class NodeLayout
    {
        public string Key { get; set; }
        public string TargetTypeName { get; set; }
        public string DisplayMemberPath { get; set; }
    }

    public class NodeLayoutCollection : ObservableCollection<NodeLayout> { }

    /// <summary>A node of the tree over one data item.</summary>
    public class XamDataTreeNode : INotifyPropertyChanged
    {
        private readonly XamDataTree _tree;
        private ObservableCollection<XamDataTreeNode> _nodes;
        private bool _isExpanded;
        private bool _isSelected;

        internal XamDataTreeNode(XamDataTree tree, object data)
        {
            _tree = tree;
            Data = data;
        }

        public object Data { get; }

        /// <summary>The data's display member, as the node layout of its type names it.</summary>
        public string Text
        {
            get
            {
                var layout = _tree.GlobalNodeLayouts.FirstOrDefault(l => l.TargetTypeName == Data?.GetType().Name);
                if (layout?.DisplayMemberPath == null || Data == null) return Data?.ToString();
                return TypeDescriptor.GetProperties(Data)[layout.DisplayMemberPath]?.GetValue(Data)?.ToString();
            }
        }

        public bool HasChildren => Nodes.Count > 0;

        public bool IsActive
        {
            get { return _tree.ActiveNode == this; }
            set { if (value) _tree.ActiveNode = this; else if (_tree.ActiveNode == this) _tree.ActiveNode = null; }
        }

        public bool IsSelected
        {
            get { return _isSelected; }
            set { _isSelected = value; PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(nameof(IsSelected))); }
        }

        public bool IsExpanded
        {
            get { return _isExpanded; }
            set { _isExpanded = value; PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(nameof(IsExpanded))); }
        }

        /// <summary>The child nodes, over the items of the data's first collection property.</summary>
        public ObservableCollection<XamDataTreeNode> Nodes
        {
            get
            {
                if (_nodes == null)
                {
                    // The children are read once from the first property of the data that holds a
                    // collection other than a string, and then kept. The Infragistics tree finds
                    // child collections by the Key of the node layouts and follows later changes
                    // to them; here, adds or removes in that collection after the first read give
                    // no new nodes.
                    var children = Data == null ? null : TypeDescriptor.GetProperties(Data).Cast<PropertyDescriptor>()
                        .Where(p => typeof(IEnumerable).IsAssignableFrom(p.PropertyType) && p.PropertyType != typeof(string))
                        .Select(p => p.GetValue(Data) as IEnumerable).FirstOrDefault(v => v != null);
                    _nodes = new ObservableCollection<XamDataTreeNode>(
                        children == null ? Enumerable.Empty<XamDataTreeNode>() : children.Cast<object>().Select(d => new XamDataTreeNode(_tree, d)));
                }
                return _nodes;
            }
        }

        public event PropertyChangedEventHandler PropertyChanged;
    }

    /// <summary>The element that shows a node.</summary>
    public class XamDataTreeNodeControl : TreeViewItem
    {
        public XamDataTreeNode Node => DataContext as XamDataTreeNode;

        protected override DependencyObject GetContainerForItemOverride() => new XamDataTreeNodeControl();

        protected override bool IsItemItsOwnContainerOverride(object item) => item is XamDataTreeNodeControl;
    }

    /// <summary>Selection of a tree changed.</summary>
    public class NodeSelectionEventArgs : EventArgs { }

    public class XamDataTree : TreeView
    {
        public static new readonly DependencyProperty ItemsSourceProperty = DependencyProperty.Register(
            nameof(ItemsSource), typeof(IEnumerable), typeof(XamDataTree),
            new PropertyMetadata(null, (d, e) => ((XamDataTree)d).MakeNodes()));

        public XamDataTree()
        {
            var template = new HierarchicalDataTemplate { ItemsSource = new Binding(nameof(XamDataTreeNode.Nodes)) };
            var text = new FrameworkElementFactory(typeof(TextBlock));
            text.SetBinding(TextBlock.TextProperty, new Binding(nameof(XamDataTreeNode.Text)));
            template.VisualTree = text;
            ItemTemplate = template;
            var style = new Style(typeof(XamDataTreeNodeControl));
            style.Setters.Add(new Setter(TreeViewItem.IsSelectedProperty, new Binding(nameof(XamDataTreeNode.IsSelected)) { Mode = BindingMode.TwoWay }));
            style.Setters.Add(new Setter(TreeViewItem.IsExpandedProperty, new Binding(nameof(XamDataTreeNode.IsExpanded)) { Mode = BindingMode.TwoWay }));
            ItemContainerStyle = style;
            base.ItemsSource = Nodes;
        }

        public new IEnumerable ItemsSource
        {
            get { return (IEnumerable)GetValue(ItemsSourceProperty); }
            set { SetValue(ItemsSourceProperty, value); }
        }

        /// <summary>The top nodes, one per item of ItemsSource.</summary>
        public ObservableCollection<XamDataTreeNode> Nodes { get; } = new ObservableCollection<XamDataTreeNode>();

        /// <summary>The node that has the focus of the tree.</summary>
        public XamDataTreeNode ActiveNode { get; set; }

        public TreeSelectionSettings SelectionSettings { get; } = new TreeSelectionSettings();

        public NodeLayoutCollection GlobalNodeLayouts { get; } = new NodeLayoutCollection();

        /// <summary>Brings the node's element into view, when the node is shown.</summary>
        public void ScrollNodeIntoView(XamDataTreeNode node)
        {
            (FindContainer(this, node) as FrameworkElement)?.BringIntoView();
        }

        protected override DependencyObject GetContainerForItemOverride() => new XamDataTreeNodeControl();

        protected override bool IsItemItsOwnContainerOverride(object item) => item is XamDataTreeNodeControl;

        private static DependencyObject FindContainer(ItemsControl parent, XamDataTreeNode node)
        {
            var container = parent.ItemContainerGenerator.ContainerFromItem(node);
            if (container != null) return container;
            foreach (var item in parent.Items)
            {
                if (parent.ItemContainerGenerator.ContainerFromItem(item) is ItemsControl child)
                {
                    container = FindContainer(child, node);
                    if (container != null) return container;
                }
            }
            return null;
        }

        private void MakeNodes()
        {
            Nodes.Clear();
            if (ItemsSource == null) return;
            // Nodes are made only when ItemsSource is assigned. The Infragistics tree follows adds
            // and removes in the collection, but here a change to a collection already set makes
            // no nodes.
            foreach (var data in ItemsSource) Nodes.Add(new XamDataTreeNode(this, data));
        }
    }
}
