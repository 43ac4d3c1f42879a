namespace Selvolio.Common.Settings.IO
{
    /// <summary>
    /// Provides patterns to extract a section, key or value from a entry of an .ini file.
    /// </summary>
    internal static class Patterns
    {

        /// <summary>
        /// A key cannot start with whitespace or "=" and runs up to the first "=".
        /// </summary>
        public const string InifileKeyPattern = "[^\\s=][^=]*";

        public static readonly string InifileKeyPatternSingle = "^" + InifileKeyPattern + "$";

        public const string InifileValuePattern = "([^\\s]?.*[^\\s]*)";

        public const string SectionNamePattern = "\\[(?<name>[^]]+)\\]";

        public static readonly string EntryPattern = "(?<key>" + InifileKeyPattern + ")\\s*=(?<value>" + InifileValuePattern + ")\\s*";

        /// <summary>
        /// A whole line is either a bracketed section or a key=value entry; the named groups
        /// section, entry, key, value and name hold the parts.
        /// </summary>
        public static readonly string IniParsePattern = "^((?<section>" + SectionNamePattern + ")|(?<entry>" + EntryPattern + "))$";

    }
}
