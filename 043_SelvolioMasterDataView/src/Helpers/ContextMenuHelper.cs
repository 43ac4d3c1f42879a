/*
 * Binds a ContextMenu's IsOpen to this helper's IsContextMenuOpen property. It raises Closed
 * through the dispatcher whenever that property goes from true to false. Setup runs in the
 * constructor, so the binding exists as soon as the helper does.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Threading;

namespace Selvolio.MasterData.View.Helpers
{
    public class ContextMenuHelper
    {
        private ContextMenu contextMenu;
        private Dispatcher dispatcher;
        private bool isContextMenuOpen;

        public ContextMenuHelper(ContextMenu contextMenu, Dispatcher dispatcher)
        {
            this.contextMenu = contextMenu;
            this.dispatcher = dispatcher;
            this.Setup();
        }

        public bool IsContextMenuOpen
        {
            set
            {
                var isOpenOldValue = this.isContextMenuOpen;
                this.isContextMenuOpen = value;
                // Only the open-to-closed transition raises Closed. BeginInvoke queues the call,
                // so handlers run after the property change has finished rather than inside the
                // setter.
                if (isOpenOldValue && !value)
                    this.dispatcher.BeginInvoke(new Action(() =>
                    {
                        this.Closed?.Invoke(this, EventArgs.Empty);
                    }));
            }
            get { return this.isContextMenuOpen; }
        }

        private void Setup()
        {
            var b = new Binding();
            b.Source = this;
            b.Path = new PropertyPath(nameof(IsContextMenuOpen));
            BindingOperations.SetBinding(this.contextMenu, ContextMenu.IsOpenProperty, b);
        }

        public EventHandler Closed;
    }
}
