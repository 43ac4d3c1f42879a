using System.Collections.Generic;
using System.IO;
using System.Linq;
using galvolin.common.ramain;
using galvolin.tvp;

namespace Selvolio.Office.Controls
{
    /// <summary>
    /// What the dialogs need of the word-processing side (010 galvolin.tvp) and the runtime: letterheads, the last case
    /// number, the text folder, and whether the document code system and the main program are there.
    /// </summary>
    public static class ControlHelper
    {
        /// <summary>The RTF letterheads: number (key) and the text shown.</summary>
        public static Dictionary<string, string> GetBkList()
        {
            using (clsBKsWW briefkoepfe = new clsBKsWW("Selvolio.Office.Controls"))
                return briefkoepfe.LoadBriefkopfNummer().ToDictionary(x => x.BKNr.ToString(), x => x.Anzeige);
        }

        /// <summary>The HTML letterheads (for mails): number (key) and the text shown.</summary>
        public static Dictionary<string, string> GetBkHtmlList()
        {
            using (clsBKsWW briefkoepfe = new clsBKsWW("Selvolio.Office.Controls"))
                return briefkoepfe.LoadBriefkopfNummerHTML().ToDictionary(x => x.BKNr.ToString(), x => x.Anzeige);
        }

        public static string GetLetzteAktennummer()
        {
            return RARuntime.Instance.RALetzte_Aktennummer_holen();
        }

        /// <summary>The text folder (parameter 236); a relative one lies in the pool.</summary>
        public static string GetTextverzeichnisRA()
        {
            string verzeichnis = RARuntime.Instance.get_RADat(236).Trim();
            return Path.IsPathRooted(verzeichnis) ? verzeichnis : Path.Combine(RARuntime.Instance.RAPlatz.sPoolPath, verzeichnis);
        }

        public static bool IsDokumentenkennsystemAktiv()
        {
            return Helper.IsDokumentenkennsystemAktiv();
        }

        /// <summary>True while the suite's main menu runs.</summary>
        public static bool IsMainApplicationStarted()
        {
            return Helper.HauptmenueGestartet();
        }

        public static void ShowHtmlMessage(string message, string title)
        {
            Helper.ZeigeRAMsgBox(message, true, title);
        }
    }
}
