namespace galvolin.business.FileSystemWatcher
{
    /// <summary>
    /// File system watcher on every platform: the framework's watcher (under Mono its own back end).
    /// </summary>
    public class FileSystemWatcherAllPlatforms : System.IO.FileSystemWatcher
    {
        public FileSystemWatcherAllPlatforms(bool bEnableRaisingEvents)
        {
            EnableRaisingEvents = bEnableRaisingEvents;
        }
    }
}
