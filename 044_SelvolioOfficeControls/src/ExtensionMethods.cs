using System;
using System.Linq;
using System.Windows;
using System.Windows.Threading;

namespace Selvolio.Office.Controls
{
    public static class ExtensionMethods
    {
        public static void Refresh(this UIElement uiElement)
        {
            // Queuing an empty delegate at Render priority blocks until pending layout and render
            // work has run, so the element redraws at once.
            uiElement.Dispatcher.Invoke(DispatcherPriority.Render, EmptyDelegate);
        }

        private static readonly Action EmptyDelegate = delegate() { };

        /// <summary>The text in capitals when upperCase is set, else unchanged (placeholder codes of the capitalised form).</summary>
        public static string ToUpper(this string text, bool upperCase)
        {
            return upperCase ? text.ToUpper() : text;
        }

        /// <summary>The text with a capital first letter when upperCase is set, else unchanged ("der" -> "Der").</summary>
        public static string ToUpperFirstCase(this string text, bool upperCase)
        {
            return upperCase && text.Length > 0 ? char.ToUpper(text[0]) + text.Substring(1) : text;
        }

        /// <summary>True for a whole number of digits only (e.g. a number of days); false for empty or other text.</summary>
        public static bool IsNumeric(this string text)
        {
            return !string.IsNullOrEmpty(text) && text.All(char.IsDigit);
        }
    }
}
