/*
 * Activates the shortcut bindings built by RaShortcuts when the behavior attaches, depending on
 * Scope. They go either to class input bindings shared by every Window or to the input bindings of
 * the associated element only.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Input;
using System.Windows.Interactivity;
using Microsoft.Win32;
using Selvolio.Central.Winapi;

namespace Selvolio.Shared.View
{
    public class RaShortcutBehavior : Behavior<UIElement>
    {
        public enum UsageScope
        {
            AllWindows,
            CurrentElement
        }

        /// <summary>
        /// Per-instance flag: it stops a repeated OnAttached of this behavior from registering the
        /// class bindings twice, but it does not stop another instance from registering them.
        /// </summary>
        private bool registeredForAll;
        public UsageScope Scope { get; set; } = UsageScope.AllWindows;

        protected override void OnAttached()
        {
            base.OnAttached();

            switch (Scope)
            {
                case UsageScope.AllWindows:
                    if (!registeredForAll)
                    {
                        foreach (var binding in RaShortcuts.Instance.ShortcutBindings)
                        {
                            CommandManager.RegisterClassInputBinding(typeof(Window), binding);
                        }
                        registeredForAll = true;
                    }
                    break;
                case UsageScope.CurrentElement:
                    // Scope is read only here, so it has to be set before the behavior is
                    // attached.
                    AssociatedObject.InputBindings.AddRange(RaShortcuts.Instance.ShortcutBindings);
                    break;
                default: 
                    throw new ArgumentNullException("unknown scope");
            }
        }
    }
}
