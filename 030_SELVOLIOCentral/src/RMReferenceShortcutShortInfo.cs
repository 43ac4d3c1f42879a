/*
 * Pairs a file shortcut with its short description.
 */
using System;

namespace SELVOLIO.Central
{
    /// <summary>
    /// Kurzinformationen über eine einzelne Aktennummer
    /// </summary>
    [Serializable()]
    public class RMReferenceShortcutShortInfo
    {
        public RMReferenceShortcutShortInfo()
            : this("", "")         
        {   
        }


        /// <summary>
        /// Aktenkürzel
        /// </summary>
        public string Shortcut { get; set; } = "";


        /// <summary>
        /// Aktenkurzbezeichnung
        /// </summary>
        public string Description { get; set; } = "";


        public RMReferenceShortcutShortInfo(string shortcut, string description)
            :base()
        {
            Shortcut = shortcut;
            Description = description;
        }


        public override string ToString()
        {
            return ToString(false, "");
        }


        public string ToString(bool includeDescription, string separator)
        {
            // Without the description the result is the shortcut alone, and a null shortcut gives
            // "". Otherwise shortcut, separator and description are joined, e.g. "AB", " - " and
            // "Miete" give "AB - Miete".
            return (!includeDescription) ? (Shortcut ?? "") : (Shortcut + separator + Description);
        }

    }    
}
