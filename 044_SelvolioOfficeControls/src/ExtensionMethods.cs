using System;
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
    }
}
