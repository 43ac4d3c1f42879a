/*
 * Walks up and down the WPF visual and logical trees to find ancestors or descendants by type, and
 * flattens descendant trees into lazy sequences. Ancestor lookups recurse one parent at a time and
 * match the exact type or a subclass. Descendant lookups are depth-first in pre-order.
 */
using System;
using System.Linq;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Media;

namespace Selvolio.Shared.View.Extensions
{
    /// <summary>
    /// Ancestor search tries the visual tree first and falls back to the logical tree only when the
    /// visual search finds nothing. The starting object itself is never tested, only its parents.
    /// </summary>
    [Obsolete ("Use FrameworkElementExtension instead")]
	public static class DependencyObjectExtension
	{
		public static T GetParent <T>(this DependencyObject dependencyObject) where T : DependencyObject
		{
			// We must check both LogicalTreeHelper AND VisualTreeHelper to find the correct parent
			var parent = dependencyObject.GetParentByVisualTreeHelper <T>();
			if (parent == null)
			{
				parent = dependencyObject.GetParentByLogicalTreeHelper <T>();
			}
			return parent;
		}

		private static T GetParentByVisualTreeHelper <T>(this DependencyObject dependencyObject) where T : DependencyObject
		{
			if (dependencyObject == null)
			{
				return null;
			}

			var parent = VisualTreeHelper.GetParent(dependencyObject);

			if (parent == null)
			{
				return null;
			}

			// Matches the exact type or a derived class. A type that only implements T as an
			// interface does not match.
			if (parent.GetType().Equals(typeof (T)) || parent.GetType().IsSubclassOf(typeof (T)))
			{
				return (T) parent;
			}

			return parent.GetParentByVisualTreeHelper <T>();
		}

		private static T GetParentByLogicalTreeHelper <T>(this DependencyObject dependencyObject) where T : DependencyObject
		{
			if (dependencyObject == null)
			{
				return null;
			}

			var parent = LogicalTreeHelper.GetParent(dependencyObject);

			if (parent == null)
			{
				return null;
			}

			if (parent.GetType().Equals(typeof (T)) || parent.GetType().IsSubclassOf(typeof (T)))
			{
				return (T) parent;
			}

			return parent.GetParentByLogicalTreeHelper <T>();
		}

		public static T FindVisualChild<T>(this DependencyObject obj) where T : DependencyObject
		{
			// Depth-first: a child is tested before its own descendants, and the first match in
			// that order is returned. The result is null when there is no match.
			for (int i = 0; i < VisualTreeHelper.GetChildrenCount(obj); i++)
			{
				DependencyObject child = VisualTreeHelper.GetChild(obj, i);
				if (child != null && child is T)
				{
					return (T) child;
				}

				var childItem = FindVisualChild <T>(child);
				if (childItem != null)
				{
					return childItem;
				}
			}
			return null;
		}

		public static IEnumerable<T> SelectAllRecursively<T>(this IEnumerable<T> items, Func<T, IEnumerable<T>> func)
		{
			// Lazy pre-order flattening: each item is yielded, followed by all of its descendants
			// from func. A null sequence is treated as empty.
			return (items ?? Enumerable.Empty<T>()).SelectMany(o => new[] {o}.Concat(func(o).SelectAllRecursively(func)));
		}

		public static IEnumerable<DependencyObject> FindChildren(this DependencyObject obj)
		{
			return Enumerable.Range(0, VisualTreeHelper.GetChildrenCount(obj)).Select(i => VisualTreeHelper.GetChild(obj, i));
		}

		public static IEnumerable<DependencyObject> FindAllChildren(this DependencyObject obj)
		{
			// Every visual descendant of obj, not obj itself, in pre-order.
			return FindChildren(obj).SelectAllRecursively(o => FindChildren(o));
		}

		public static List<T> GetLogicalChildCollection<T>(this DependencyObject parent) where T : DependencyObject
		{
			List<T> logicalCollection = new List<T>();
			GetLogicalChildCollection(parent, logicalCollection);
			return logicalCollection;
		}

		private static void GetLogicalChildCollection<T>(DependencyObject parent, List<T> logicalCollection) where T : DependencyObject
		{
			System.Collections.IEnumerable children = LogicalTreeHelper.GetChildren(parent);
			// Non-DependencyObject logical children, such as plain strings, are skipped. Children
			// that do not match T are still searched.
			foreach (object child in children)
			{
				if (child is DependencyObject)
				{
					DependencyObject depChild = child as DependencyObject;
					if (child is T)
					{
						logicalCollection.Add(child as T);
					}

					GetLogicalChildCollection(depChild, logicalCollection);
				}
			}
		}
	}
}
