/*
 * Tree node for participants that tree code can walk through ITreeViewItemModel. Each node keeps a
 * back-link to its parent and a list of children. GetHierarchy follows the parent links to give
 * the path from the root down to the node. The selection, expansion and focus flags notify bound
 * views.
 */
namespace Selvolio.EAkte.Shared.Views.Model {
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Linq;

    public class BeteiligteTreeItem :
        ITreeViewItemModel,
        INotifyPropertyChanged {
        private bool isSelected;
        private bool focusable;

        /// <summary>
        /// New nodes start expanded.
        /// </summary>
        private bool isExpanded = true;

        public BeteiligteTreeItem() => this.Children = new List<BeteiligteTreeItem>();

        /// <summary>
        /// Passing a parent only sets the back-link; the node is not added to parent.Children, so
        /// the caller must add it there to keep both directions consistent.
        /// </summary>
        public BeteiligteTreeItem(string id, string name, BeteiligteTreeItem parent = null)
            : this() {
            this.Name = name;
            this.Parent = parent;
            this.Id = id;

            if (this.Children != null) {
                foreach (BeteiligteTreeItem child in this.Children) {
                    child.Parent = this;
                }
            } else {
                this.Children = new List<BeteiligteTreeItem>();
            }
        }

        public string Name { get; set; }

        public string Id { get; set; }
        public string Zusatz { get; set; }

        public BeteiligteTreeItem Parent { get; set; }

        public IList<BeteiligteTreeItem> Children { get; private set; }

        public string SelectedValuePath => this.Name;

        public string DisplayValuePath => this.Name;

        /// <summary>
        /// Like IsSelected and Focusable, this raises PropertyChanged on every set, even when the
        /// value does not change.
        /// </summary>
        public bool IsExpanded {
            get => this.isExpanded;
            set {
                this.isExpanded = value;
                this.RaisePropertyChanged(nameof(this.IsExpanded));
            }
        }

        public bool IsSelected {
            get => this.isSelected;
            set {
                this.isSelected = value;
                this.RaisePropertyChanged(nameof(this.IsSelected));
            }
        }

        public bool Focusable {
            get => this.focusable;
            set {
                this.focusable = value;
                this.RaisePropertyChanged(nameof(this.Focusable));
            }
        }

        /// <summary>
        /// Reverse buffers the upward walk, so for root R, child A and grandchild B,
        /// B.GetHierarchy() yields R, A, B.
        /// </summary>
        public IEnumerable<ITreeViewItemModel> GetHierarchy() => this.GetAscendingHierarchy().Reverse();

        public IEnumerable<ITreeViewItemModel> GetChildren() => this.Children;

        private IEnumerable<BeteiligteTreeItem> GetAscendingHierarchy() {
            var vm = this;

            yield return vm;

            // Parent links must not form a cycle, or this loop never ends.
            while (vm.Parent != null) {
                yield return vm.Parent;

                vm = vm.Parent;
            }
        }

        public event PropertyChangedEventHandler PropertyChanged;

        protected virtual void RaisePropertyChanged(string propertyName) {
            PropertyChangedEventHandler handler = this.PropertyChanged;

            handler?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }
    }
}
