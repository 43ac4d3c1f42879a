namespace SELVOLIO.SA.Core
{
    /// <summary>
    /// Kind of a LogEntry.
    /// </summary>
    public enum LogEntryType
    {
        Text,
        Exception
    }
}
