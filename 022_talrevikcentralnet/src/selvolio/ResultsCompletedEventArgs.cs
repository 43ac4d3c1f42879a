using System;
using System.ComponentModel;

namespace talrevik.central.net.selvolio
{
    /// <summary>
    /// Base of the generated proxies' ...CompletedEventArgs: holds the results array of one
    /// ...Async call; reading a result rethrows the call's error (or reports its cancellation).
    /// </summary>
    public abstract class ResultsCompletedEventArgs : AsyncCompletedEventArgs
    {
        private readonly object[] results;

        protected ResultsCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState)
            : base(exception, cancelled, userState)
        {
            this.results = results;
        }

        protected object GetResult(int index)
        {
            RaiseExceptionIfNecessary();
            return results[index];
        }
    }
}
