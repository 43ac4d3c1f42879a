/*
 * Holds one node of a tree of named items, with icons, a margin, check and expand flags, and child
 * nodes. The constructors chain down to the parameterless one, so every node starts with an empty
 * child list and a hidden icon.
 */
using System.Collections;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Media;


namespace Selvolio.MasterData.View.Controls
{
    public class Party
    {
        public DrawingImage CollapsedIcon { get; set; }
        public DrawingImage ExpandIcon { get; set; }
        public DrawingImage Icon { get; set; }
        public Visibility IconVisibility { get; set; }
        public string Margin { get; set; }
        public string Name { get; set; }
        public bool IsChecked { get; set; }
        public bool IsExpanded { get; set; } 
        /// <summary>
        /// Only the constructor assigns this list, so callers add children to it rather than
        /// replacing it.
        /// </summary>
        public IList<Party> Children { get; private set; }


        public Party()
        {
            this.Children = new List<Party>();
            IconVisibility = Visibility.Collapsed;
        }

        public Party(DrawingImage icon)
            : this()
        {
            this.Icon = icon;
            // A null icon keeps the icon hidden. Setting Icon later does not update
            // IconVisibility.
            IconVisibility = icon == null ? Visibility.Collapsed : Visibility.Visible;
        }

        public Party(DrawingImage icon, string name) 
            : this(icon)
        {
            this.Name = name;
        }

    }
}
