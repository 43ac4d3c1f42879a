/*
 * Helpers that raise a multicast delegate one handler at a time, skipping Windows Forms controls
 * that have no window handle or are already disposed. The overloads differ in where each handler
 * runs. It can run on the handler target's own thread when that target implements
 * ISynchronizeInvoke and needs marshalling, or through an explicitly given synchronizing object,
 * or be queued without waiting. The parameter array is passed on as given, so its count and types
 * must match the delegate's signature.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace talrevik.central.Core
{
    [Obsolete("moved to Selvolio.Central.dll")]
    public static class EventHelper
    {
        /// <summary>
        /// Returns the result of the last handler that ran, or null when the delegate is null or
        /// every handler was skipped. An exception from a handler stops the loop and reaches the
        /// caller.
        /// </summary>
        public static object FireEvent(Delegate eventDelegate, params object[] eventParameter)
        {
            object result = null;

            if (eventDelegate != null)
            {
                foreach (Delegate handler in eventDelegate.GetInvocationList())
                {
                    ISynchronizeInvoke syncronizeInvoke = handler.Target as ISynchronizeInvoke;
                    Control control = handler.Target as Control;

                    if (control != null && (!control.IsHandleCreated || control.IsDisposed))
                        continue; // Don't try to invoke a control that is disposed or does not have a handle.

                    if (syncronizeInvoke != null && syncronizeInvoke.InvokeRequired)
                        result = syncronizeInvoke.Invoke(handler, eventParameter);
                    else
                        result = handler.DynamicInvoke(eventParameter);
                }
            }

            return result;
        }

        /// <summary>
        /// The given synchronizingObject takes precedence: when it needs marshalling, every handler
        /// runs through it, even one whose own target is an ISynchronizeInvoke. The handler's
        /// target is used only when synchronizingObject is null or already on the right thread.
        /// </summary>
        public static object FireEvent(ISynchronizeInvoke synchronizingObject, Delegate eventDelegate, params object[] eventParameter)
        {
            object result = null;

            if (eventDelegate != null)
            {
                foreach (Delegate handler in eventDelegate.GetInvocationList())
                {
                    ISynchronizeInvoke syncronizeInvoke = handler.Target as ISynchronizeInvoke;
                    Control control = handler.Target as Control;

                    if (control != null && (!control.IsHandleCreated || control.IsDisposed))
                        continue; // Don't try to invoke a control that is disposed or does not have a handle.

                    if (synchronizingObject != null && synchronizingObject.InvokeRequired)
                        result = synchronizingObject.Invoke(handler, eventParameter);
                    else if (syncronizeInvoke != null && syncronizeInvoke.InvokeRequired)
                        result = syncronizeInvoke.Invoke(handler, eventParameter);
                    else
                        result = handler.DynamicInvoke(eventParameter);
                }
            }

            return result;
        }

        /// <summary>
        /// Handlers that need marshalling are queued with BeginInvoke and their results are never
        /// collected. Handlers that need none still run synchronously on the calling thread before
        /// this returns.
        /// </summary>
        public static void FireEventAsync(ISynchronizeInvoke synchronizingObject, Delegate eventDelegate, params object[] eventParameter)
        {
            if (eventDelegate != null)
            {
                foreach (Delegate handler in eventDelegate.GetInvocationList())
                {
                    ISynchronizeInvoke syncronizeInvoke = handler.Target as ISynchronizeInvoke;
                    Control control = handler.Target as Control;

                    if (control != null && (!control.IsHandleCreated || control.IsDisposed))
                        continue; // Don't try to invoke a control that is disposed or does not have a handle.

                    if (synchronizingObject != null && synchronizingObject.InvokeRequired)
                        synchronizingObject.BeginInvoke(handler, eventParameter);
                    else if (syncronizeInvoke != null && syncronizeInvoke.InvokeRequired)
                        syncronizeInvoke.BeginInvoke(handler, eventParameter);
                    else
                        handler.DynamicInvoke(eventParameter);
                }
            }
        }

        public static void FireAndForgetEvent(Delegate eventDelegate, params object[] eventParameter)
        {
            if (eventDelegate == null)
                return;

            foreach (Delegate handler in eventDelegate.GetInvocationList())
            {
                ISynchronizeInvoke syncronizeInvoke = handler.Target as ISynchronizeInvoke;
                Control control = handler.Target as Control;

                if (control != null && (!control.IsHandleCreated || control.IsDisposed))
                    continue; // Don't try to invoke a control that is disposed or does not have a handle.

                // Unlike the other overloads, any ISynchronizeInvoke target is queued with
                // BeginInvoke even when InvokeRequired is false, so such handlers always run
                // later.
                if (syncronizeInvoke != null)
                    syncronizeInvoke.BeginInvoke(handler, eventParameter);
                else
                    handler.DynamicInvoke(eventParameter);
            }
        }
    }
}
