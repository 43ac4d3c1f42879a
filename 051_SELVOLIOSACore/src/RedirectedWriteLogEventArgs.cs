using System;

namespace SELVOLIO.SA.Core
{
    /// <summary>
    /// Carries a log text that Util.WriteLog hands to the RedirectedWriteLog event instead of the default log file.
    /// </summary>
    public class RedirectedWriteLogEventArgs : EventArgs
    {
        public RedirectedWriteLogEventArgs(string text)
        {
            this.Text = text;
        }

        public string Text { get; private set; }
    }
}
