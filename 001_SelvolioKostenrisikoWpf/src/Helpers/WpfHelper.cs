namespace Selvolio.Kostenrisiko.Wpf.Helpers
{
    using System;
    using System.Windows;
    using System.Windows.Media;

    public static class WpfHelper
    {
        /// <summary>
        /// The first element of type T below root in the visual tree (depth first) that fits the predicate,
        /// or null.
        /// </summary>
        public static T GetElementByPredicate<T>(DependencyObject root, Func<T, bool> predicate) where T : DependencyObject
        {
            for (int i = 0; i < VisualTreeHelper.GetChildrenCount(root); i++)
            {
                var child = VisualTreeHelper.GetChild(root, i);
                if (child is T element && predicate(element))
                {
                    return element;
                }

                var found = GetElementByPredicate(child, predicate);
                if (found != null)
                {
                    return found;
                }
            }

            return null;
        }
    }
}
