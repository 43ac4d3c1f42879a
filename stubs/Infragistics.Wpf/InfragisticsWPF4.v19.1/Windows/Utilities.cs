// Stand-in for Infragistics.Windows.Utilities: own code, written from what the callers use. Finds
// elements above or below an element in the visual (and, upwards, logical) tree.
using System;
using System.Windows;
using System.Windows.Media;

namespace Infragistics.Windows
{
    /// <summary>Decides whether a found element is the one searched for.</summary>
    public delegate bool DependencySearchCallback<T>(T element);

    public static class Utilities
    {
        /// <summary>The first element below the parent of type T (or a derived one, with allowSubclass) that the callback accepts.</summary>
        public static T GetDescendantFromType<T>(DependencyObject parent, bool allowSubclass, DependencySearchCallback<T> callback) where T : DependencyObject
        {
            return (T)FindDescendant(parent, d => (allowSubclass ? d is T : d.GetType() == typeof(T)) && (callback == null || callback((T)d)));
        }

        /// <summary>The first element below the parent of the type (or a derived one, with allowSubclass).</summary>
        public static DependencyObject GetDescendantFromType(DependencyObject parent, Type type, bool allowSubclass)
        {
            return FindDescendant(parent, d => allowSubclass ? type.IsInstanceOfType(d) : d.GetType() == type);
        }

        /// <summary>The first element below the parent with the name.</summary>
        public static FrameworkElement GetDescendantFromName(DependencyObject parent, string name)
        {
            return (FrameworkElement)FindDescendant(parent, d => d is FrameworkElement fe && fe.Name == name);
        }

        /// <summary>The nearest element above the element of the type (or a derived one, with allowSubclass).</summary>
        public static DependencyObject GetAncestorFromType(DependencyObject element, Type type, bool allowSubclass)
        {
            return FindAncestor(element, d => allowSubclass ? type.IsInstanceOfType(d) : d.GetType() == type);
        }

        /// <summary>The nearest element above the element with the name.</summary>
        public static DependencyObject GetAncestorFromName(DependencyObject element, string name)
        {
            return FindAncestor(element, d => d is FrameworkElement fe && fe.Name == name);
        }

        private static DependencyObject FindDescendant(DependencyObject parent, Func<DependencyObject, bool> match)
        {
            if (parent == null) return null;
            if (parent is FrameworkElement fe) fe.ApplyTemplate();
            int count = parent is Visual || parent is System.Windows.Media.Media3D.Visual3D ? VisualTreeHelper.GetChildrenCount(parent) : 0;
            for (int i = 0; i < count; i++)
            {
                var child = VisualTreeHelper.GetChild(parent, i);
                if (match(child)) return child;
                var found = FindDescendant(child, match);
                if (found != null) return found;
            }
            return null;
        }

        private static DependencyObject FindAncestor(DependencyObject element, Func<DependencyObject, bool> match)
        {
            var current = element == null ? null : Parent(element);
            while (current != null)
            {
                if (match(current)) return current;
                current = Parent(current);
            }
            return null;
        }

        private static DependencyObject Parent(DependencyObject element)
        {
            if (element is Visual || element is System.Windows.Media.Media3D.Visual3D)
            {
                var parent = VisualTreeHelper.GetParent(element);
                if (parent != null) return parent;
            }
            return LogicalTreeHelper.GetParent(element);
        }
    }
}
