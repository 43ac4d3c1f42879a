using System.IO.Abstractions;

namespace Selvolio.Common.Settings.IO
{
    /// <summary>
    /// The file system that the settings' file work goes through (File, Path, Directory).
    /// </summary>
    public static class AbstractFileSystem
    {
        public static IFileSystem FileSystem { get; set; } = new FileSystem();
    }
}
