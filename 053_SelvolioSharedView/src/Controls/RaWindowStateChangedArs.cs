/*
 * Event data carrying the new WindowState, which is set once in the constructor and read-only
 * outside.
 */
using System;
using System.Windows;

namespace Selvolio.Shared.View.Controls
{
    public class RaWindowStateChangedArs : EventArgs
    {
        public WindowState NewWindowState { get; private set; }

        public RaWindowStateChangedArs(WindowState windowState)
        {
            NewWindowState = windowState;
        }
    }
}
