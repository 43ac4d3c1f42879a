/*
 * Raises a multicast delegate by walking its invocation list and calling each subscriber in turn,
 * so each call can go to that subscriber's thread. A subscriber whose target is a Control without
 * a window handle is skipped. Targets that implement ISynchronizeInvoke, or a synchronizing object
 * supplied by the caller, are reached through Invoke or BeginInvoke. The rest are called directly
 * on the calling thread through DynamicInvoke. The methods differ only in whether they wait and in
 * when they marshal.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace SELVOLIO.SA.Core
{
    /// <summary>
    /// 通知操作帮助类
    /// </summary>
    public static class EventHelper
    {
        /// <summary>
        /// 以异步方式调用所有的订阅者
        /// </summary>
        /// <param name="eventDelegate">System.Delegate类型</param>
        /// <param name="eventParameter">事件的参数数组</param>
        /// <returns>System.Delegate.DynamicInvoke返回的对象</returns>
        public static object FireAndForgetEvent(Delegate eventDelegate, params object[] eventParameter)
        {
            object returnValue = null;

            if (eventDelegate != null)
            {
                Delegate[] _delegates = eventDelegate.GetInvocationList();

                for (int i = 0; i < _delegates.Length; i++)
                {
                    // A static handler has a null Target, so both casts below fail and the handler
                    // is called directly.
                    Delegate currentDelegate = _delegates[i];
                    // Here's our sync object to sync Delegate calls
                    ISynchronizeInvoke synchronizer = currentDelegate.Target as ISynchronizeInvoke;
                    
                    Control targetControl = currentDelegate.Target as Control;
                    // Invoke and BeginInvoke need a window handle, so controls whose handle is not
                    // yet created or already destroyed are left out of this raise.
                    if (targetControl != null && !targetControl.IsHandleCreated)
                    {
                        continue;
                    }
                    if (synchronizer != null)
                    {
                        // BeginInvoke is used even on the target's own thread, so the handler runs
                        // later. The value stored is then the IAsyncResult, not the handler's
                        // result.
                        returnValue = synchronizer.BeginInvoke(currentDelegate, eventParameter);
                    }
                    else
                    {
                        // Runs synchronously despite the method's name. Exceptions surface wrapped
                        // in TargetInvocationException and stop the remaining subscribers.
                        returnValue = currentDelegate.DynamicInvoke(eventParameter);
                    }
                }
            }

            // Holds only the result of the last subscriber called.
            return returnValue;
        }

        /// <summary>
        /// 以同步方式调用每个订阅者
        /// </summary>
        /// <param name="eventDelegate">System.Delegate类型</param>
        /// <param name="eventParameter">事件的参数数组</param>
        /// <returns>System.Delegate.DynamicInvoke返回的对象</returns>
        public static object FireEvent(Delegate eventDelegate, params object[] eventParameter)
        {
            object returnValue = null;

            if (eventDelegate != null)
            {
                Delegate[] _delegates = eventDelegate.GetInvocationList();

                for (int i = 0; i < _delegates.Length; i++)
                {
                    Delegate currentDelegate = _delegates[i];
                    // Here's our sync object to sync Delegate calls
                    ISynchronizeInvoke synchronizer = currentDelegate.Target as ISynchronizeInvoke;

                    Control targetControl = currentDelegate.Target as Control;
                    if (targetControl != null && !targetControl.IsHandleCreated)
                    {
                        continue;
                    }
                    // Invoke blocks until the target's thread has run the handler and then returns
                    // its result; on that same thread it runs at once.
                    if (synchronizer != null)
                    {
                        // Here's when we call the Target of currentDelegate synchronously
                        returnValue = synchronizer.Invoke(currentDelegate, eventParameter);
                    }
                    else
                    {
                        returnValue = currentDelegate.DynamicInvoke(eventParameter);
                    }
                }
            }

            return returnValue;
        }

        /// <summary>
        /// 以同步方式调用每个订阅者
        /// </summary>
        /// <param name="synchronizingObject">System.ComponentModel.ISynchronizeInvoke对象</param>
        /// <param name="eventDelegate">System.Delegate类型</param>
        /// <param name="eventParameter">事件的参数数组</param>
        /// <returns>System.Delegate.DynamicInvoke返回的对象</returns>
        public static object FireEvent(ISynchronizeInvoke synchronizingObject, Delegate eventDelegate, params object[] eventParameter)
        {
            object returnValue = null;

            if (eventDelegate != null)
            {
                Delegate[] _delegates = eventDelegate.GetInvocationList();

                for (int i = 0; i < _delegates.Length; i++)
                {
                    Delegate currentDelegate = _delegates[i];
                    // Here's our sync object to sync Delegate calls
                    ISynchronizeInvoke synchronizer = currentDelegate.Target as ISynchronizeInvoke;

                    Control targetControl = currentDelegate.Target as Control;
                    if (targetControl != null && !targetControl.IsHandleCreated)
                    {
                        continue;
                    }
                    // The caller's synchronizing object takes precedence over the target's. Either
                    // one is used only when InvokeRequired, so a call already on the right thread
                    // goes straight to DynamicInvoke.
                    if (synchronizingObject != null && synchronizingObject.InvokeRequired)
                    {
                        // Here's when we call the Target of currentDelegate synchronously
                        returnValue = synchronizingObject.Invoke(currentDelegate, eventParameter);
                    }
                    else if (synchronizer != null && synchronizer.InvokeRequired)
                    {
                        // Here's when we call the Target of currentDelegate synchronously
                        returnValue = synchronizer.Invoke(currentDelegate, eventParameter);
                    }
                    else
                    {
                        returnValue = currentDelegate.DynamicInvoke(eventParameter);
                    }
                }
            }

            // Holds the result of the last subscriber called, whichever path it took.
            return returnValue;
        }

        /// <summary>
        /// 以异步方式调用所有的订阅者
        /// </summary>
        /// <param name="synchronizingObject">System.ComponentModel.ISynchronizeInvoke对象</param>
        /// <param name="eventDelegate">System.Delegate类型</param>
        /// <param name="eventParameter">事件的参数数组</param>
        public static void FireEventAsync(ISynchronizeInvoke synchronizingObject, Delegate eventDelegate, params object[] eventParameter)
        {
            if (eventDelegate != null)
            {
                Delegate[] _delegates = eventDelegate.GetInvocationList();

                for (int i = 0; i < _delegates.Length; i++)
                {
                    Delegate currentDelegate = _delegates[i];
                    // Here's our sync object to sync Delegate calls
                    ISynchronizeInvoke synchronizer = currentDelegate.Target as ISynchronizeInvoke;

                    Control targetControl = currentDelegate.Target as Control;
                    if (targetControl != null && !targetControl.IsHandleCreated)
                    {
                        continue;
                    }
                    // Marshalling happens only when a thread switch is needed. Otherwise the
                    // handler runs synchronously below before the next subscriber.
                    if (synchronizingObject != null && synchronizingObject.InvokeRequired)
                    {
                        // No IAsyncResult is kept, so callers cannot wait for these handlers.
                        synchronizingObject.BeginInvoke(currentDelegate, eventParameter);
                    }
                    else if (synchronizer != null && synchronizer.InvokeRequired)
                    {
                        synchronizer.BeginInvoke(currentDelegate, eventParameter);
                    }
                    else
                    {
                        // An exception here leaves the method, and subscribers later in the list
                        // are not called.
                        currentDelegate.DynamicInvoke(eventParameter);
                    }
                }
            }
        }
    }
}
