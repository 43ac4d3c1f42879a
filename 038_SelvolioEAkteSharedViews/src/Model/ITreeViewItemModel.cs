/*
 * Describes a hierarchical view-model node that reports property changes, holds expansion and
 * selection state, and lists its children or hierarchy.
 */
using System.Collections.Generic;
using System.ComponentModel;

namespace Selvolio.EAkte.Shared.Views.Model
{
    public interface ITreeViewItemModel : INotifyPropertyChanged
    {
        string SelectedValuePath { get; }
        string DisplayValuePath { get; }
        bool IsExpanded { get; set; }
        bool IsSelected { get; set; }
        IEnumerable<ITreeViewItemModel> GetHierarchy();
        IEnumerable<ITreeViewItemModel> GetChildren();
    }
}
