// Selvolio.beA.Export (stand-in for the beA client library, see the project file): fixed lists of the beA dialogs.
using System.Collections.Generic;

namespace Selvolio.beA.Export
{
    public static class Global
    {
        /// <summary>The priorities a beA message to a court or authority can carry: key (sent) and text (shown).</summary>
        public static Dictionary<string, string> PriorityList { get; } = new Dictionary<string, string>
        {
            { "eilt", "Eilt" }
        };
    }
}
