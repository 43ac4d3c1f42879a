namespace SELVOLIO.SA.Core
{
    /// <summary>
    /// A file task that is saved and executed later (UnfinishedFileTasks_TEST).
    /// </summary>
    public interface IUnfinishedFileTask
    {
        string ID { get; }

        /// <summary>
        /// Runs the task; true when it is done and can be removed.
        /// </summary>
        bool Execute();
    }
}
