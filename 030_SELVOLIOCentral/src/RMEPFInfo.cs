namespace SELVOLIO.Central
{
    /// <summary>
    /// EPF data structure
    /// </summary>
    public class RMEPFInfo 
    {
        public string SubDirName { get; set; }
        public string Description { get; set; }
        /// <summary>
        /// der jeweilige Uncompressed-Unterordner des Vorlagen-Ordners, muss über den Sub-Ordner angesprungen werden
        /// (wg ggf benötigter Sub-Unterordner)
        /// </summary>
        public string Path { get; set; }

        public RMEPFInfo(string subDirName, string description, string path)
        {
            SubDirName = subDirName;
            // Falls back to the folder name when the description is null or empty, so Description
            // always has a value if subDirName does.
            Description = (!string.IsNullOrEmpty(description)) ? description : subDirName; // we use the subdirname if no description exists
            Path = path;
        }
    }
}
