/*
 * Provides a ComboBox that lists the folder tree of one file, identified by the Pool and Akte
 * properties. It fills two bindable collections: a nested tree under one synthetic root and a flat
 * list of every node. A change to Pool or Akte reloads both collections, and so does the Loaded
 * event, because loading is skipped until the control is loaded. Typed text is matched against the
 * display text of ItemsSource entries when the user presses Enter or Tab or the control loses
 * focus. Edits that stop matching the selected item clear the selection and undo the typing.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Windows;
using System.Windows.Controls;
using System.Reflection;
using System.Windows.Input;
using System.Windows.Controls.Primitives;

using Selvolio.EAkte.Shared.Views.Model;
using galvolin.bu.dms.Data;

namespace Selvolio.EAkte.Shared.Views.Controls
{
    public class UnterordnerRaComboTree : ComboBox
    {
        /// <summary>
        /// Set just before the control itself causes a text change, so that the TextChanged handler
        /// lets exactly one following change pass without checking it.
        /// </summary>
        protected bool _isChangingSelectedItem = false;
        /// <summary>
        /// Template text box whose Undo is queued when typed text no longer matches the selected
        /// item.
        /// </summary>
        protected TextBox _part_EditableTextBox;

        #region Dependency Properties

        /// <summary>
        /// Read in OnGotFocus; with the default false, focusing the control leaves the drop-down
        /// closed.
        /// </summary>
        public static readonly DependencyProperty DropDownOnGotFocusProperty =
          DependencyProperty.Register("DropDownOnGotFocus", typeof(bool), typeof(UnterordnerRaComboTree), new PropertyMetadata(false));

        /// <summary>
        /// Gets or sets if the drop-down should open when the control gets the focus.
        /// </summary>
        public bool DropDownOnGotFocus
        {
            get { return (bool)GetValue(DropDownOnGotFocusProperty); }
            set { SetValue(DropDownOnGotFocusProperty, value); }
        }

        public static readonly DependencyProperty TreeViewExpandAllItemsOnItemSourceChangedProperty =
          DependencyProperty.Register("TreeViewExpandAllItemsOnItemSourceChanged", typeof(bool), typeof(UnterordnerRaComboTree), new PropertyMetadata(false));

        /// <summary>
        /// Gets or sets if the treeviews items should be expanded when the treeview's source changes.
        /// </summary>
        public bool TreeViewExpandAllItemsOnItemSourceChanged
        {
            get { return (bool)GetValue(TreeViewExpandAllItemsOnItemSourceChangedProperty); }
            set { SetValue(TreeViewExpandAllItemsOnItemSourceChangedProperty, value); }
        }

        public static readonly DependencyProperty TreeViewItemSourceProperty =
          DependencyProperty.Register("TreeViewItemSource", typeof(IEnumerable), typeof(UnterordnerRaComboTree), new PropertyMetadata(null));

        /// <summary>
        /// Gets or sets the items source collection for the treeview.
        /// </summary>
        public IEnumerable TreeViewItemSource
        {
            get { return (IEnumerable)GetValue(TreeViewItemSourceProperty); }
            set { SetValue(TreeViewItemSourceProperty, value); }
        }

        public static readonly DependencyProperty TreeViewItemTemplateProperty =
            DependencyProperty.Register("TreeViewItemTemplate", typeof(DataTemplate), typeof(UnterordnerRaComboTree), new PropertyMetadata(null));

        /// <summary>
        /// Gets or sets the template used in the treeview.
        /// </summary>
        public DataTemplate TreeViewItemTemplate
        {
            get { return (DataTemplate)GetValue(TreeViewItemTemplateProperty); }
            set { SetValue(TreeViewItemTemplateProperty, value); }
        }

        #endregion

        /// <summary>
        /// Makes WPF look up the default style keyed by this type instead of the ComboBox style.
        /// </summary>
        static UnterordnerRaComboTree()
        {
            DefaultStyleKeyProperty.OverrideMetadata(typeof(UnterordnerRaComboTree), new FrameworkPropertyMetadata(typeof(UnterordnerRaComboTree)));
        }

        /// <summary>
        /// Loading is deferred to Loaded because UpdateUnterordnerList returns early while IsLoaded
        /// is false, so a Pool or Akte set in markup is applied on the first load.
        /// </summary>
        public UnterordnerRaComboTree()
        {
            Loaded += new RoutedEventHandler(UnterordnerRaComboTree_Loaded);
        }

        private void UnterordnerRaComboTree_Loaded(object sender, RoutedEventArgs e)
        {
            UpdateUnterordnerList(false);
        }


        #region unterordner

        /// <summary>
        /// Defaults to an empty string, and each change reloads the folder tree through
        /// OnAkteChanged.
        /// </summary>
        public static readonly DependencyProperty AkteProperty =
          DependencyProperty.Register("Akte", typeof(string), typeof(UnterordnerRaComboTree),
          new PropertyMetadata("", new PropertyChangedCallback(OnAktePropertyChanged)));

        public string Akte
        {
            get { return (string)GetValue(AkteProperty); }
            set
            {
                SetValue(AkteProperty, value);
            }
        }

        private static void OnAktePropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((UnterordnerRaComboTree)d).OnAkteChanged();
        }

        private void OnAkteChanged()
        {
            UpdateUnterordnerList();
        }

        #endregion


        #region pool

        /// <summary>
        /// Defaults to an empty string, and each change reloads the folder tree. Setting both Pool
        /// and Akte after loading runs two reloads, one per change.
        /// </summary>
        public static readonly DependencyProperty PoolProperty =
          DependencyProperty.Register("Pool", typeof(string), typeof(UnterordnerRaComboTree),
          new PropertyMetadata("", new PropertyChangedCallback(OnPoolPropertyChanged)));

        public string Pool
        {
            get { return (string)GetValue(PoolProperty); }
            set
            {
                SetValue(PoolProperty, value);
            }
        }

        private static void OnPoolPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((UnterordnerRaComboTree)d).OnPoolChanged();
        }

        private void OnPoolChanged()
        {
            UpdateUnterordnerList();
        }

        #endregion

        #region UnterordnerTreeItems

        /// <summary>
        /// Nested view: holds the synthetic root node, and every other folder is reached through
        /// Children.
        /// </summary>
        public static readonly DependencyProperty UnterordnerTreeItemsProperty =
          DependencyProperty.Register("UnterordnerTreeItems", typeof(ObservableCollection<Folder>), typeof(UnterordnerRaComboTree),
          new PropertyMetadata(null));

        public ObservableCollection<Folder> UnterordnerTreeItems
        {
            get { return (ObservableCollection<Folder>)GetValue(UnterordnerTreeItemsProperty); }
            set
            {
                SetValue(UnterordnerTreeItemsProperty, value);
            }
        }

        /// <summary>
        /// Flat view of the same Folder objects in depth-first order, with each parent listed
        /// before its descendants.
        /// </summary>
        public static readonly DependencyProperty UnterordnerSelectableProperty =
          DependencyProperty.Register("UnterordnerSelectable", typeof(ObservableCollection<Folder>), typeof(UnterordnerRaComboTree),
            new PropertyMetadata(null));

        public ObservableCollection<Folder> UnterordnerSelectable
        {
            get { return (ObservableCollection<Folder>)GetValue(UnterordnerSelectableProperty); }
            set
            {
                SetValue(UnterordnerSelectableProperty, value);
            }
        }

        #endregion

        /// <summary>
        /// Pool and Akte of the last load, compared in UpdateUnterordnerList so an unchanged pair
        /// is not queried again. Both start empty, so loading with Pool and Akte still at their
        /// defaults queries nothing.
        /// </summary>
        string _lastUoAkte = string.Empty;
        string _lastUoPool = string.Empty;




        /// <summary>
        /// Rekursive Funktion zum bilden der Unterordner Helferfunktion
        /// </summary>
        /// <param name="currNode"></param>
        /// <param name="parent"></param>
        private void fillUnterordner(Folder currNode, Folder parent)
        {
            // A null child list marks a leaf: the node is collapsed and the recursion stops there.
            var children = currNode.Self.GetChildren();
            if (children == null)
            {
                currNode.IsExpanded = false;
                return;
            }

            foreach (var child in children)
            {
                // Each child goes into both collections, and then the recursion descends into it
                // before the next sibling, which builds the depth-first order of the flat list.
                Folder newChild = new Folder(child.Name, child.ID, child, parent);
                UnterordnerSelectable.Add(newChild);
                currNode.Children.Add(newChild);
                fillUnterordner(newChild, newChild);
            }
        }

        /// <summary>
        /// aktualisiert die Liste der Unterordner
        /// hole alle Unterordner zu Pool Akte
        /// </summary>
        public void UpdateUnterordnerList(bool forAllItems = false)
        {
            try
            {
                if (!IsLoaded)
                {
                    return;
                }

                // Creates the collections on first use so the Clear and Add calls below never run
                // on null.
                if (UnterordnerSelectable == null || UnterordnerTreeItems == null)
                {
                    UnterordnerSelectable = new ObservableCollection<Folder>();
                    UnterordnerTreeItems = new ObservableCollection<Folder>();
                }

                if (_lastUoAkte == Akte && _lastUoPool == Pool)
                {
                    return;
                }

                _lastUoAkte = Akte;
                _lastUoPool = Pool;

                // Clears both collections in place, so bindings to the existing collections see
                // the removals.
                UnterordnerSelectable.Clear();
                UnterordnerTreeItems.Clear();

                // Builds a synthetic root with ID "0" named after Akte. It is not part of the
                // fetched list and carries the real folders as children.
                DMSDocumentFolder root = new DMSDocumentFolder("0");
                root.Name = Akte;
                Folder parentFolder = new Folder(root.Name, root.ID, root, null);

                var list = DMSDocumentFolder.GetFolders(new Aktennummer(Pool, Akte));

                // With no folders, both collections are replaced by new empty ones, so not even
                // the root is shown.
                if (list == null || list.Count == 0)
                {
                    UnterordnerSelectable = new ObservableCollection<Folder>();
                    UnterordnerTreeItems = new ObservableCollection<Folder>();
                    return;
                }

                UnterordnerSelectable.Add(parentFolder);
                UnterordnerTreeItems.Add(parentFolder);

                // Example: two fetched folders A and B, where A has child A1, give a flat list of
                // root, A, A1, B.
                foreach (DMSDocumentFolder folder in list)
                {
                    Folder rootFolder = new Folder(folder.Name, folder.ID, folder, parentFolder);
                    UnterordnerSelectable.Add(rootFolder);
                    parentFolder.Children.Add(rootFolder);
                    fillUnterordner(rootFolder, rootFolder);
                }
                ObservableCollection<Folder> items = UnterordnerSelectable;
                ObservableCollection<Folder> items2 = UnterordnerTreeItems;
                UnterordnerSelectable = items;
                UnterordnerTreeItems = items2;
            }
            catch (Exception)
            {

            }
        }



        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();
            // featch the text box
            if (_part_EditableTextBox != null)
            {
                _part_EditableTextBox = this.GetTemplateChild("PART_EditableTextBox") as TextBox;
                this.AddHandler(TextBoxBase.TextChangedEvent, new TextChangedEventHandler(_part_EditableTextBox_TextChanged));
                this.AddHandler(UIElement.LostFocusEvent, new RoutedEventHandler(_part_EditableTextBox_LostFocus));
            }
        }

        /// <summary>
        /// Opens the drop-down after the normal focus handling when DropDownOnGotFocus is true.
        /// </summary>
        protected override void OnGotFocus(RoutedEventArgs e)
        {

            base.OnGotFocus(e);
            if (DropDownOnGotFocus)
            {
                IsDropDownOpen = true;
            }
        }

        protected override void OnLostFocus(RoutedEventArgs e)
        {
            base.OnLostFocus(e);
            // Accepts typed text on leaving only when nothing is selected, by selecting the first
            // item whose display text matches.
            if (SelectedItem == null)
            {
                TrySelectItem(Text);
            }
        }

        protected override void OnMouseDoubleClick(MouseButtonEventArgs e)
        {
            base.OnMouseDoubleClick(e);
            // A double click closes an open drop-down and leaves a closed one closed.
            if (IsDropDownOpen)
            {
                IsDropDownOpen = false;
            }
        }

        protected override void OnPreviewKeyDown(KeyEventArgs e)
        {
            base.OnPreviewKeyDown(e);

            // Enter, Return and Tab commit the typed text by selecting a matching item, and the
            // key still goes on to normal handling.
            if (e.Key == Key.Enter || e.Key == Key.Return || e.Key == Key.Tab)
            {
                TrySelectItem(Text);
            }
            else if ((e.Key == Key.Space || e.Key == Key.Down || e.Key == Key.Up) && IsDropDownOpen == false)
            {
                IsDropDownOpen = true;
                e.Handled = true;
            }

        }

        /// <summary>
        /// Gets the text for an item by reading the property named by DisplayMemberPath through
        /// reflection. A name that matches no public property falls back to ToString, and a
        /// property that is not a string yields null.
        /// </summary>
        protected string GetItemDisplayText(object item)
        {
            string text = null;
            if (item == null)
                return text;

            PropertyInfo info = item.GetType().GetProperty(DisplayMemberPath);
            if (info != null)
            {
                text = info.GetValue(item, null) as string;
            }
            else
            {
                text = item.ToString();
            }
            return text;
        }



        protected void TrySelectItem(string itemText)
        {
            if (itemText == null || ItemsSource == null)
            {
                return;
            }

            object item = null;
            // Compares ordinally and case-sensitively, and the first match wins when several items
            // share the same display text.
            foreach (object obj in ItemsSource)
            {
                if (itemText.Equals(GetItemDisplayText(obj)))
                {
                    item = obj;
                    break;
                }
            }

            if (item != null)
            {
                // Sets SelectedItem through the dependency property. When nothing matches, the
                // current selection stays as it is.
                SetValue(Selector.SelectedItemProperty, item);
            }
        }

        protected void _part_EditableTextBox_TextChanged(object sender, TextChangedEventArgs e)
        {
            //when SelectedItem change, Text change. Do nothing in this case.
            if (_isChangingSelectedItem)
            {
                _isChangingSelectedItem = false;
            }
            else
            {
                //All item are Selected
                if (SelectedItem != null)
                {
                    string itemDisplayText = GetItemDisplayText(SelectedItem);
                    // Example: the selected item shows "Post" and the user types until Text reads
                    // "Posts". The texts differ, so the selection is cleared and the typing is
                    // undone, both queued on the dispatcher to run after this text change has
                    // finished.
                    if (itemDisplayText != null && !Text.Equals(itemDisplayText))
                    {
                        _isChangingSelectedItem = true;
                        Dispatcher.BeginInvoke(new Action(() => { SelectedItem = null; }));
                        //revert the inputing text to last text                        
                        Dispatcher.BeginInvoke(new Action(() => { _part_EditableTextBox.Undo(); }));
                    }
                }
            }
        }


        private void _part_EditableTextBox_LostFocus(object sender, RoutedEventArgs e)
        {
            TrySelectItem(Text);
        }

    }
}
