/*
 * Holds a pool's name, short name and path, and formats name and short name for display in lists.
 */
namespace SELVOLIO.Central
{
    public class RMPoolInfo
    {
        public string Name { get; set; }
        public string ShortName { get; set; }
        public string Path { get; set; }

        public RMPoolInfo(string name, string shortName, string path)
        {
            Name = name;
            ShortName = shortName;
            Path = path;
        }

        /// <summary>
        /// Matching names show just the short name; otherwise the result is "Short - Name", so "HP"
        /// and "Berlin" give "HP - Berlin". A name equal to "Hauptpool", ignoring case, shows only
        /// "Hauptpool". Name must be non-null when it differs from ShortName.
        /// </summary>
        public override string ToString()
        {
            if (Name != ShortName)
            {
                if (!Name.Equals("Hauptpool", System.StringComparison.OrdinalIgnoreCase))
                {
                    return ShortName + " - " + Name;
                }
                else
                {
                    return "Hauptpool";
                }
            }
            else
            {
                return ShortName;
            }
        }
    }
}
