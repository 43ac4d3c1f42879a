/*
 * Folder node in an editable document-folder tree, backed by the DMSDocumentFolder in Self. Nodes
 * link to their parent and hold an observable list of children. Renaming a child folder is checked
 * against its siblings and, if accepted, written to the backing folder. Expanding a node also
 * expands all its ancestors, and GetHierarchy gives the path from the root down.
 */
namespace Selvolio.EAkte.Shared.Views.Model {
    using System;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.Linq;
    using GalaSoft.MvvmLight;
    using galvolin.bu.dms.Data;

    public class Folder :
        ViewModelBase,
        ITreeViewItemModel {
        private string _name;
        private bool _isSelected;
        private bool _isNew;

        private bool _isExpanded = true;

        private bool _allowEdit = true;

        /// <summary>
        /// Name is assigned while Parent is still null, so the first name skips the sibling check
        /// and the write to Self. The node is not added to parent.Children; the caller must do
        /// that.
        /// </summary>
        public Folder(string name, string id, DMSDocumentFolder self, Folder parent = null) {
            this.Name = name;
            this.Parent = parent;
            this.Self = self;
            this.Id = id;

            if (this.Children != null) {
                foreach (Folder child in this.Children) {
                    child.Parent = this;
                }
            } else {
                this.Children = new ObservableCollection<Folder>();
            }
        }

        public string Name {
            get => this._name;
            set {
                string currentName = this._name;
                this._name = value;
                // A rename is checked and persisted only when the folder has a parent, already had
                // a name and the name really changes; a root folder's rename stays local.
                if(this.Parent != null && currentName != null && currentName != value) {
                    // Sibling names are compared case-sensitively, and the folder itself is
                    // excluded by Id. A clash restores the old name and returns without raising
                    // PropertyChanged. A sibling with a null Name or Id makes this check throw.
                    if(this.Parent.Children.Where(e => e.Name.Equals(value) && !e.Id.Equals(this.Id)).ToList().Count > 0) {
                        this._name = currentName;
                        return;
                    }
                    this.Self.Name = value;
                    this.Self.Update();
                }

                this.RaisePropertyChanged(() => this.Name);
            }
        }

        public string Id { get; set; }

        public DMSDocumentFolder Self { get; set; }

        public Folder Parent { get; set; }

        public ObservableCollection<Folder> Children { get; private set; }

        public string SelectedValuePath {
            get { return this.Name; }
        }

        public string DisplayValuePath {
            get { return this.Name; }
        }

        public bool IsExpanded {
            get => this._isExpanded;
            set {
                this._isExpanded = value;
                this.RaisePropertyChanged(() => this.IsExpanded);

                // Expansion recurses upward: setting C true under B under A sets B, then A, each
                // raising a notification; collapsing leaves ancestors untouched.
                if(this._isExpanded && this.Parent != null) {
                    this.Parent.IsExpanded = true;
                }
            }
        }

        public bool IsSelected {
            get => this._isSelected;
            set {
                this._isSelected = value;
                this.RaisePropertyChanged(() => this.IsSelected);
            }
        }

        public bool IsNew {
            get => this._isNew;
            set {
                this._isNew = value;
                this.RaisePropertyChanged(() => this.IsNew);
            }
        }

        /// <summary>
        /// Starts true and raises no change notification.
        /// </summary>
        public bool AllowEdit {
            get => this._allowEdit;
            set => this._allowEdit = value;
        }

        public IEnumerable<ITreeViewItemModel> GetHierarchy() => this.GetAscendingHierarchy().Reverse();

        public IEnumerable<ITreeViewItemModel> GetChildren() => this.Children;

        private IEnumerable<Folder> GetAscendingHierarchy() {
            var vm = this;

            yield return vm;

            while(vm.Parent != null) {
                yield return vm.Parent;

                vm = vm.Parent;
            }
        }
    }

}
