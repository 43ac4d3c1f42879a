/*
 * Base for a background worker whose doWork runs on a thread pool thread through delegate
 * BeginInvoke, with a completion callback that resets the running state. The creating thread's
 * AsyncOperation carries messages outward to OnPostMessage, and a second AsyncOperation, created
 * by beginWorking on the worker thread, carries messages inward to OnInCommingPostMessage. The
 * worker counts as running only between beginWorking and the end of doWork, and stopping is
 * cooperative through the ShouldStop flag.
 */
using System;
using System.ComponentModel;
using System.Threading;
using talrevik.central.trace.utility;

namespace talrevik.business.epostfach.core.Framework
{
    public abstract class CTaskWorkerBase
    {
        private Thread _theThread;
        private bool _bRunning;
        private bool _bShouldStop;

        protected CTaskWorkerBase()
        {
            TheAsyncCallback = asyncCallbackProc;
            // Captures the constructing thread's SynchronizationContext, so OnPostMessage handlers
            // run wherever this object was created.
            TheAsyncOperation = AsyncOperationManager.CreateOperation(null);
            TheStartProc = doWork;
        }

        #region events outgoing

        public delegate void TEventOnMsg(CTaskWorkerBase tw, TTaskWorkerBaseEventArgs args);
        private delegate void TStartProc();
        public virtual event TEventOnMsg OnStart;
        public virtual event TEventOnMsg OnStop;
        public virtual event TEventOnMsg OnInternalStop;
        public virtual event TEventOnMsg OnPostMessage;
        #endregion

        #region event types

        public class TTaskWorkerBaseEventArgs : EventArgs
        {
            public TTaskWorkerBaseEventArgs()
            {
            }
        }

        #endregion

        public abstract string TaskName { get; set; }
        protected abstract void doWork();
        public bool IsRunning => _bRunning;
        public bool ShouldStop => _bShouldStop;
        public int TheManagedThreadID => _theManagedThreadID;

        public bool startWorking()
        {
            // A worker that is already started, or still stopping, reports success without
            // starting again.
            if (IsRunning || (TheManagedThreadID != -1) || ShouldStop)
                return true;

            CEPFFrameWork.getInstance().logInfo(this, "trying to start {0}", TaskName);
            // True means only that the asynchronous call was queued; IsRunning stays false until
            // doWork calls beginWorking.
            TheAsyncResult = TheStartProc.BeginInvoke(TheAsyncCallback, TheAsyncOperation);
            return TheAsyncResult != null;
        }

        public void stopWorking()
        {
            if (!IsRunning)
                return;

            CEPFFrameWork.getInstance().logInfo(this, "trying to stop {0}", TaskName);
            // Only sets the flag; doWork has to check ShouldStop and return, after which the
            // callback clears the state.
            _bShouldStop = true;
        }

        public void postMessage(TTaskWorkerBaseEventArgs args)
        {
            if (!IsRunning)
                return;

            // Direction follows the caller: from the worker thread the message goes outward to
            // OnPostMessage, from any other thread inward to OnInCommingPostMessage.
            if (Thread.CurrentThread.ManagedThreadId == TheManagedThreadID)
            {
                TheAsyncOperation.Post(e => messagePoster(e as TTaskWorkerBaseEventArgs), args);
            }
            else
            {
                TheOwnAsyncOperation.Post(e => inComingMessagePoster(e as TTaskWorkerBaseEventArgs), args);
            }
        }

        #region incoming

        protected virtual event TEventOnMsg OnInCommingPostMessage;
        protected void beginWorking(TTaskWorkerBaseEventArgs args)
        {
            if (IsRunning)
                return;

            Thread.Sleep(1);
            // Created on the worker thread, it uses that thread's current SynchronizationContext;
            // with none installed, the default context queues posts to the thread pool.
            TheOwnAsyncOperation = AsyncOperationManager.CreateOperation(null);
            TheOwnSyncProc = ownSyncProc;

            _bRunning = true;
            _theThread = Thread.CurrentThread;
            // Recorded so postMessage can tell whether it is being called from the worker.
            _theManagedThreadID = _theThread.ManagedThreadId;

            // Invoked without a null check, so OnStart needs a subscriber.
            OnStart(this, args);
        }

        protected void endWorking(bool bInternal, TTaskWorkerBaseEventArgs args)
        {
            if (!IsRunning)
                return;

            CEPFFrameWork.getInstance().logInfo(this, "{0} is about to stop...", TaskName);

            // Raises OnInternalStop or OnStop, again without a null check; it only notifies and
            // does not clear IsRunning.
            if (bInternal)
            {
                OnInternalStop(this, args);
            }
            else
            {
                OnStop(this, args);
            }
        }

        public void postInternalMessage(TTaskWorkerBaseEventArgs args)
        {
            if (!IsRunning)
                return;

            TheOwnAsyncOperation.Post(e => inComingMessagePoster(e as TTaskWorkerBaseEventArgs), args);
        }

        public void postExternalMessage(TTaskWorkerBaseEventArgs args)
        {
            if (!IsRunning)
                return;

            TheAsyncOperation.Post(e => messagePoster(e as TTaskWorkerBaseEventArgs), args);
        }

        /// <summary>
        /// Runs when doWork returns and resets all state, which lets startWorking start the worker
        /// again.
        /// </summary>
        private void asyncCallbackProc(IAsyncResult result)
        {
            CEPFFrameWork.getInstance().logInfo(this, "{0} has been stopped now!", TaskName);
            _bRunning = false;
            _bShouldStop = false;
            _theManagedThreadID = -1;
            _theThread = null;
        }

        private void messagePoster(object args)
        {
            if (OnPostMessage != null)
                OnPostMessage(this, args as TTaskWorkerBaseEventArgs);
        }

        private void inComingMessagePoster(object args)
        {
            if (OnInCommingPostMessage != null)
                OnInCommingPostMessage(this, args as TTaskWorkerBaseEventArgs);
        }

        private delegate void TOwnSyncProc(TTaskWorkerBaseEventArgs args);

        private void ownSyncProc(TTaskWorkerBaseEventArgs args)
        {
            if (OnInCommingPostMessage != null)
                OnInCommingPostMessage(this, args);
        }
        #endregion

        #region member variables

        private TStartProc TheStartProc { get; set; }
        private AsyncCallback TheAsyncCallback { get; set; }
        private IAsyncResult TheAsyncResult { get; set; }
        private AsyncOperation TheAsyncOperation { get; set; }
        private AsyncOperation TheOwnAsyncOperation { get; set; }
        private TOwnSyncProc TheOwnSyncProc { get; set; }
        private int _theManagedThreadID = -1;

        #endregion

    }
}
