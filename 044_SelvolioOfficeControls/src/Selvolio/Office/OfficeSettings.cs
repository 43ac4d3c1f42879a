/*
 * Holds the mail lookup method and two numbered parameters for the current user. The constructor
 * derives a per-user RAWORD.INI and a shared GLOBAL.INI under the pool's benutzer folder, then
 * reads at once. FindMailMethod is taken from the global file first and from the local file only
 * if the global key is missing. WriteGlobal and WriteLocal each store the value in one file and
 * clear the key in the other, so only one source holds it. Parameters 283 and 644 are read with
 * get_RADat and saved separately with WriteParameter.
 */
using galvolin.common.ramain;
using System.IO;

namespace Selvolio.Office
{
    public class OfficeSettings
    {
        public string GlobalIniFile { get; set; }
        public string LocalIniFile { get; set; }

        public string RABenutzernummer { get; set; }
        public int FindMailMethod { get; set; }

        public string Parameter_283 { get; set; }
        public string Parameter_644 { get; set; }

        //Falls beim Einlesen der PostausgangsOption dieser aus der globalen INI Datei gelesen wurde
        public bool IsFindMailMethodGlobal { get; set; }

        public OfficeSettings()
        {
            LocalIniFile = Path.Combine(RARuntime.Instance.RAPlatz.sPoolPath, "benutzer", RARuntime.Instance.RABenutzer.lNummer.ToString(), "RAWORD.INI");
            GlobalIniFile = Path.Combine(RARuntime.Instance.RAPlatz.sPoolPath, "benutzer", "GLOBAL.INI");

            RABenutzernummer = RARuntime.Instance.RABenutzer.lNummer.ToString();
            Read();
        }

        public void Read()
        {
            // -1 marks a missing key, so a global entry that actually stores -1 is also treated as
            // missing.
            FindMailMethod = RARuntime.Instance.RAGetProfileInteger("Outlook-Schnittstelle", "FindMailMethod", -1, GlobalIniFile);
            if (FindMailMethod == -1)
            {
                FindMailMethod = RARuntime.Instance.RAGetProfileInteger("EMail", "FindMailMethod", -1, LocalIniFile);
            }
            else
            {
                // The flag is set only when the global file supplied the value.
                IsFindMailMethodGlobal = true;
            }
            //Wenn auch der INI Eintrag im LocalIni fehlt den Default auf 2=Outlook setzen
            if(FindMailMethod == -1)
            {
                // For example, with the key absent from both files, the lookups give -1 and -1,
                // then this sets 2, and IsFindMailMethodGlobal stays false.
                FindMailMethod = 2;
            }


            Parameter_283 = RARuntime.Instance.get_RADat(283);
            Parameter_644 = RARuntime.Instance.get_RADat(644);
        }

        public void WriteGlobal()
        {
            RARuntime.Instance.RAPutProfileInteger("Outlook-Schnittstelle", "FindMailMethod", FindMailMethod, GlobalIniFile);
            RARuntime.Instance.RAPutProfile("EMail", "FindMailMethod", null, LocalIniFile); //Eventuelchen lokalen INI Eintrag löschen
        }

        /// <summary>
        /// Clearing the global key is needed because Read checks the global file first; a leftover
        /// global value would hide the local one.
        /// </summary>
        public void WriteLocal()
        {
            RARuntime.Instance.RAPutProfileInteger("EMail", "FindMailMethod", FindMailMethod, LocalIniFile);
            RARuntime.Instance.RAPutProfile("Outlook-Schnittstelle", "FindMailMethod", null, GlobalIniFile); //Eventuellen globale Eintrag löschen
        }

        /// <summary>
        /// Saves only the two numbered parameters and leaves both INI files untouched.
        /// </summary>
        public void WriteParameter()
        {
            RARuntime.Instance.RAWriteDatDollarEx(283, Parameter_283);
            RARuntime.Instance.RAWriteDatDollarEx(644, Parameter_644);
        }
    }
}
