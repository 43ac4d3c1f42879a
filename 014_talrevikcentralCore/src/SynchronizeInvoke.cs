/*
 * Provides an ISynchronizeInvoke that runs queued delegates on one dedicated STA worker thread, so
 * code can have a marshalling target without a window. Invoke and BeginInvoke add a DelegateInfo
 * to a shared queue. The worker polls the queue, runs each entry through EventHelper.FireEvent
 * under a lock on this object, stores the result and sets Handled. Callers wait for Handled by
 * polling, not through a wait handle. Dispose only sets a flag that stops the worker loop and
 * rejects new calls.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Threading;

namespace talrevik.central.Core
{
    /// <summary>
    /// Enables a WinForms application to synchronize method calls by using the
    /// same thread of execution. This task is usually performed by an 
    /// ISynchronizeInvoke-implementing object, such as a System.Windows.Forms.Control
    /// object.
    /// </summary>
    public class SynchronizeInvoke : ISynchronizeInvoke, IDisposable
    {
        #region Members

        private System.Threading.Thread _synchronizeThread;
        /// <summary>
        /// Shared between callers, which enqueue, and the worker, which is the only thread that
        /// dequeues; both do so under lock(this).
        /// </summary>
        private Queue<DelegateInfo> _delegateQueue;

        private bool _disposed = false;

        #endregion

        #region Constructor

        public SynchronizeInvoke()
            : this("")
        {
        }

        public SynchronizeInvoke(string threadName)
        {
            _delegateQueue = new Queue<DelegateInfo>();

            StartSynchronizeThread(threadName);
        }

        ~SynchronizeInvoke()
        {
            Dispose(false);
        }

        #endregion

        #region Functions

        private void StartSynchronizeThread(string threadName)
        {
            _synchronizeThread = new Thread(SynchronizeThread);
            _synchronizeThread.Name = (String.IsNullOrEmpty(threadName)) ? "SynchronizeInvokeThread" : threadName;
            // Runs the worker in a single-threaded COM apartment; this must be set before Start.
            _synchronizeThread.SetApartmentState(ApartmentState.STA);
            _synchronizeThread.Start();
        }

        private void SynchronizeThread()
        {
            do
            {
                // Checking Count outside the lock is enough because this thread is the only
                // consumer, so a non-empty queue cannot become empty before Dequeue. An empty
                // queue is checked again every 10 ms.
                if (_delegateQueue.Count == 0)
                {
                    Thread.Sleep(10);
                }
                else
                {
                    lock (this)
                    {
                        DelegateInfo delegateInfo = _delegateQueue.Dequeue();

                        try
                        {
                            // FireEvent may marshal once more if the delegate's target is a
                            // different ISynchronizeInvoke that needs it.
                            delegateInfo.Result = EventHelper.FireEvent(delegateInfo.Method, delegateInfo.Arguments);
                            delegateInfo.Handled = true;
                        }
                        catch (ThreadAbortException )
                        {
                            // Handled is set even on abort or interruption, so a waiting caller is
                            // released before the worker exits.
                            delegateInfo.Handled = true;
                            // Abort Thread
                            break;
                        }
                        catch (ThreadInterruptedException )
                        {
                            delegateInfo.Handled = true;
                            // Abort Thread
                            break;
                        }
                    }
                }
            } while (!_disposed);
        }

        public virtual void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Stops the worker after its current pass. Entries still queued are not run, and their
        /// Handled stays false.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (!_disposed)
            {
                _disposed = true;
            }
        }
        #endregion

        #region ISynchronizeInvoke Members

        /// <summary>
        /// Returns at once; the async result reports completion through Handled, which EndInvoke
        /// polls.
        /// </summary>
        public IAsyncResult BeginInvoke(Delegate method, params object[] args)
        {
            return new SynchronizeInvokeAsyncResult(SynchronizeInvokeEnque(method, args), _synchronizeThread.ManagedThreadId);
        }

        public object EndInvoke(IAsyncResult result)
        {
            SynchronizeInvokeAsyncResult asyncResult = result as SynchronizeInvokeAsyncResult;

            while (!asyncResult.DelegateInfo.Handled)
                Thread.Sleep(5);

            return asyncResult.DelegateInfo.Result;
        }

        /// <summary>
        /// Blocks the caller, polling every 5 ms, until the worker sets Handled. It must be called
        /// from another thread, because on the worker itself nothing would dequeue the entry while
        /// this waits.
        /// </summary>
        public object Invoke(Delegate method, params object[] args)
        {
            DelegateInfo delegateInfo = SynchronizeInvokeEnque(method, args);

            while (!delegateInfo.Handled)
                Thread.Sleep(5);

            return delegateInfo.Result;
        }

        /// <summary>
        /// False only on the worker thread, so code already running there calls delegates directly.
        /// </summary>
        public bool InvokeRequired
        {
            get { return (Thread.CurrentThread.ManagedThreadId != _synchronizeThread.ManagedThreadId); }
        }
        #endregion

        #region Private Functions

        /// <summary>
        /// Rejects calls after Dispose, and null delegates, before anything is queued.
        /// </summary>
        private DelegateInfo SynchronizeInvokeEnque(Delegate method, params object[] args)
        {
            if (_disposed)
                throw new ObjectDisposedException("SynchronizeInvoke");

            if (method == null)
                throw new ArgumentNullException("method");

            DelegateInfo delegateInfo = new DelegateInfo(method, args);

            lock (this)
            {
                _delegateQueue.Enqueue(delegateInfo);
            }

            return delegateInfo;
        }
        #endregion

        #region Private Classes

        private class DelegateInfo
        {
            public Delegate Method { get; set; }
            public object[] Arguments { get; set; }
            public bool Handled { get; set; }
            public object Result { get; set; }

            public DelegateInfo(Delegate method, object[] arguments)
            {
                Method = method;
                Arguments = arguments;
                Handled = false;
                Result = null;
            }
        }

        /// <summary>
        /// Exposes the queued entry. IsCompleted follows Handled, and CompletedSynchronously is
        /// true only when read on the worker thread.
        /// </summary>
        private class SynchronizeInvokeAsyncResult : IAsyncResult
        {
            public DelegateInfo DelegateInfo { get; private set; }
            private int _threadId;

            public SynchronizeInvokeAsyncResult(DelegateInfo delegateInfo, int executingThreadId)
            {
                _threadId = executingThreadId;
                DelegateInfo = delegateInfo;
                new ManualResetEvent(false);
            }

            public object AsyncState
            {
                get { return DelegateInfo; }
            }

            public System.Threading.WaitHandle AsyncWaitHandle { get; private set; }

            public bool CompletedSynchronously
            {
                get { return Thread.CurrentThread.ManagedThreadId == _threadId; }
            }

            public bool IsCompleted
            {
                get { return DelegateInfo.Handled; }
            }
        }
        #endregion
    }
}
