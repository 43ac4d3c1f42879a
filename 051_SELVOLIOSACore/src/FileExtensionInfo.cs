namespace SELVOLIO.SA.Core
{
    /// <summary>
    /// A file extension with its description (Util's list of restricted extensions).
    /// </summary>
    public class FileExtensionInfo
    {
        public FileExtensionInfo(string extension, string description)
        {
            this.Extension = extension;
            this.Description = description;
        }

        public string Extension { get; private set; }

        public string Description { get; private set; }
    }
}
