/*
 * Finds the nearest logical ancestor of type T or a subclass by following FrameworkElement.Parent
 * upward, without consulting the visual tree.
 */
using System.Windows;

namespace Selvolio.Shared.View.Extensions
{
	public static class FrameworkElementExtension
	{
		public static T GetParent <T>(this FrameworkElement element)
			where T : FrameworkElement
		{
			// The search stops with null when there is no parent or the parent is not a
			// FrameworkElement.
			var parent = element.Parent as FrameworkElement;

			if (parent == null)
				return default(T);

			if (parent.GetType().Equals(typeof(T)) || parent.GetType().IsSubclassOf(typeof(T)))
				return (T)parent;

			return parent.GetParent<T>();
		}
	}
}
