/*
 * Builds lists of mailbox entries from fixed special entries and the user list. Both builders read
 * RABenutzerListe, keep only users with a non-empty BenutzerPfad and turn each into an
 * EpkBenutzer. If anything throws, they return null instead of a partial list, so callers must
 * handle null.
 */
using galvolin.common.ramain;
using System;
using System.Collections.ObjectModel;
using System.Linq;

namespace Selvolio.EAkte.Shared.Views.Model
{
    public class clsPostkorbBenutzer
    {
        #region Konstanten

        public const string EPF_EKORB_EGAL = "-4711";
        public const string EPF_EKORB_LEER = "-1";
        public const string EPF_EKORB_AKTENSB = "-2";
        public const string EPF_EKORB_ZENTRAL = "0";

        public const string EPF_AKTEN_SB_NAME = "Akten-SB Postkorb";
        public const string EPF_ZENTRALER_EKORB_NAME = "Zentraler Postkorb";

        public const string EPF_EPK_BEZEICHNUNG_LANG = "Postkorb";

        #endregion

        #region Methoden

        public static ObservableCollection<EpkBenutzer> GetPostkorbBenutzer(bool mitAktenSB = true, string sKeineAutomWeiterLeitung = "keine aut. Weiterleitung")
        {
            ObservableCollection<EpkBenutzer> result = new ObservableCollection<EpkBenutzer>();
            try
            {
                // Fixed entries come first in this order: no-forwarding under EPF_EKORB_EGAL, the
                // central mailbox under "0", and then Akten-SB only when mitAktenSB is true.
                result.Add(new EpkBenutzer(EPF_EKORB_EGAL, sKeineAutomWeiterLeitung, sKeineAutomWeiterLeitung));
                result.Add(new EpkBenutzer("0", EPF_ZENTRALER_EKORB_NAME, EPF_ZENTRALER_EKORB_NAME));
                if (mitAktenSB)
                {
                    result.Add(new EpkBenutzer(EPF_EKORB_AKTENSB, EPF_AKTEN_SB_NAME,EPF_AKTEN_SB_NAME));
                }
                // The ID is the plain user number, and the Text is that number padded to three
                // digits, a tab and SName. User 7 gets ID "7" and Text "007", tab, name; user 1234
                // keeps "1234".
                new RABenutzerListe(true).Where(b => !string.IsNullOrEmpty(b.BenutzerPfad)).ToList().ForEach(b => result.Add(new EpkBenutzer(b.Benutzernummer.ToString(), b.Benutzernummer.ToString("000") + "\t" + b.SName,b.SName)));
            }
            catch (Exception)
            {
                result = null;
            }
            return result;
        }
        /// <summary>
        /// Gives the same user entries without the fixed ones, typed as object.
        /// </summary>
        public static object GetPostkorbBenutzerOnlyBenutzer(bool mitAktenSB = true, string sKeineAutomWeiterLeitung = "keine aut. Weiterleitung")
        {
            ObservableCollection<EpkBenutzer> result = new ObservableCollection<EpkBenutzer>();
            try
            {
                new RABenutzerListe(true).Where(b => !string.IsNullOrEmpty(b.BenutzerPfad)).ToList().ForEach(b => result.Add(new EpkBenutzer(b.Benutzernummer.ToString(), b.Benutzernummer.ToString("000") + "\t" + b.SName,b.SName)));
            }
            catch (Exception)
            {
                result = null;
            }
            return result;
        }

        #endregion


    }
}
