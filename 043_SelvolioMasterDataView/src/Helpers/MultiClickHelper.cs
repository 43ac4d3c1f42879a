/*
 * Tells single clicks from double clicks for any event-args type. A first click waits
 * DoubleClickTimeout (400 ms by default). If a second click arrives in that time, the wait is
 * cancelled and DoubleClick is raised with the first click's time. Otherwise SingleClick is raised
 * when the wait ends. When CanExecDoubleClick returns false, every click raises SingleClick at
 * once.
 */
using System;
using System.Threading;
using System.Threading.Tasks;

namespace Selvolio.MasterData.View.Helpers
{
    internal class MultiClickHelper<TEventArgs>
    {
        public TimeSpan DoubleClickTimeout = TimeSpan.FromMilliseconds(400);
        public EventHandler<ClickEventArgs<TEventArgs>> SingleClick;
        public EventHandler<ClickEventArgs<TEventArgs>> DoubleClick;
        public Func<bool> CanExecDoubleClick;

        private int numClicks;
        // per timer
        private CancellationTokenSource cts;
        private DateTime lastClickWithWaitTime;

        public async void OnClick(object sender, TEventArgs args)
        {
            try
            {
                ++numClicks;
                if (CanExecDoubleClick != null && !CanExecDoubleClick())
                {
                    // Cancelling any pending wait makes that waiter return without raising its own
                    // SingleClick.
                    cts?.Cancel();
                    SingleClick?.Invoke(sender, new ClickEventArgs<TEventArgs>(args, DateTime.Now));
                }
                else if (numClicks > 1)
                {
                    cts?.Cancel();
                    DoubleClick?.Invoke(sender, new ClickEventArgs<TEventArgs>(args, lastClickWithWaitTime));
                }
                else
                {
                    lastClickWithWaitTime = DateTime.Now;
                    cts = new CancellationTokenSource();
                    try
                    {
                        // Example: a click at t=0 waits here; a click at t=200 ms sets numClicks
                        // to 2, raises DoubleClick and cancels this wait.
                        await Task.Delay(DoubleClickTimeout, cts.Token);
                    }
                    catch (TaskCanceledException)
                    {
                        return;
                    }

                    SingleClick?.Invoke(sender, new ClickEventArgs<TEventArgs>(args, lastClickWithWaitTime));
                }
            }
            finally
            {
                // The second click's finally resets numClicks right away, so a third click starts
                // a new wait; the cancelled first call resets it again when it returns.
                numClicks = 0;
            }
        }
    }

    /// <summary>
    /// Carries the original event args and the time of the first click of the gesture.
    /// </summary>
    public class ClickEventArgs<TOriginalEventArgs> : EventArgs
    {
        public TOriginalEventArgs OriginalEvent;
        public DateTime FirstClickTime;

        public ClickEventArgs(TOriginalEventArgs originalEvent, DateTime firstClickTime)
        {
            this.OriginalEvent = originalEvent;
            this.FirstClickTime = firstClickTime;
        }
    }
}
