/*
 * Shares one static progress channel and one cancellation flag among all classes derived from
 * RMHelperBase. Helpers report progress through FireProgress, which raises the static Progress
 * event unless events are suspended. They poll OperationCanceled, which callers set through
 * CancelCurrentOperation. Because all state is static, every helper running at the same time sees
 * the same flag and the same counters.
 */
using System;
using SELVOLIO.SA.Core;
using System.Windows;
using galvolin.common.contracts;

namespace SELVOLIO.Central
{
    public abstract class RMHelperBase
    {
        public static event EventHandler<RMHelperProgressEventArgs> Progress;

        protected static int _progressMin = 0;
        protected static int _progressMax = 0;
        protected static int _progressValue = 0;
        /// <summary>
        /// Volatile so that a cancel or suspend set on one thread, such as the UI thread, is seen
        /// by a worker thread that polls it.
        /// </summary>
        protected static volatile bool _operationCanceled = false;
        protected static volatile bool _suspendProgressEvents = false;

        protected static void FireProgress(int min, int max, int value, string text = "", bool visible = true, int sleep = 0)
        {
            // While suspended, reports are dropped rather than queued, so progress reported in
            // that window is never delivered after ResumeProgressEvents.
            if (_suspendProgressEvents)
            {
                return;
            }

            // The sender is null because the event is static and there is no instance to pass.
            EventHelper.FireEvent(Progress, null, new RMHelperProgressEventArgs(min, max, value, text, visible, sleep));
        }

        public static bool OperationCanceled => _operationCanceled;

        public static bool ProgressEventsSuspended
        {
            get
            {
                return _suspendProgressEvents;
            }
            set
            {
                _suspendProgressEvents = value;
            }
        }

        public static void CancelCurrentOperation()
        {
            _operationCanceled = true;
        }

        public static void SuspendProgressEvents()
        {
            _suspendProgressEvents = true;
        }

        public static void ResumeProgressEvents()
        {
            _suspendProgressEvents = false;
        }

        /// <summary>
        /// After CancelCurrentOperation the flag stays true until a derived helper calls this.
        /// </summary>
        protected static void ResetCancel()
        {
            _operationCanceled = false;
        }

        protected static void ResetProgress()
        {
            _progressMin = 0;
            _progressMax = 0;
            _progressValue = 0;
        }

        protected static void ResetProgress(int min, int max, int value = 0)
        {
            _progressMin = min;
            _progressMax = max;
            _progressValue = value;
        }
    }

    public class RMHelperProgressEventArgs : EventArgs
    {
        public int Min = 0;
        public int Max = 0;
        public int Value = 0;
        public string Text = "";
        public bool Visible = false;
        public int Sleep = 0;

        public RMHelperProgressEventArgs(int min, int max, int value, string text, bool visible, int sleep)
        {
            Min = min;
            Max = max;
            Value = value;
            Text = text;
            Visible = visible;
            Sleep = sleep;
        }
    }
}
