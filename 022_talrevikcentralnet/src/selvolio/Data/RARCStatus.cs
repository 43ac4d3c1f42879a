namespace talrevik.central.net.selvolio.Data
{
    /// <summary>
    /// Dient zur Rückgabe des Authentifizierungsstatus und zeigt auf welche Funktionen diesr RA-Nutzer zugriff hat
    /// </summary>
    public class RARCStatus
    {
        /// <summary>
        /// NotAvailable is 0, so every State property reads NotAvailable until it is assigned.
        /// </summary>
        public enum eAccessRights
        {
            NotAvailable = 0,
            Allowed = 1,
            NotAllowed = 2
        }

        public string RaeNummer { get; set; }
        public string RaePw { get; set; }
        public string KdNr { get; set; }
        
        public string ErrorMessage { get; set; }
        public eMitgliedStatus UserState { get; set; }
        public eAccessRights StateCEG { get; set; }
        public eAccessRights StateSMS { get; set; }
        public eAccessRights StateAdrChk { get; set; }
        public eAccessRights StateUmzugsDB { get; set; }
        public eAccessRights StateEMA { get; set; }
        public eAccessRights StateEEMA { get; set; }

        public enum eMitgliedStatus
        {
            /// <summary>
            /// Nicht untersucht
            /// </summary>
            Unknown = -1,
            /// <summary>
            /// Members after Ok take the implicit values 1, 2, 3 and so on. Inserting or reordering
            /// one renumbers every later member.
            /// </summary>
            Ok = 0,
            /// <summary>
            /// Es fehlen die Zugangsinformationen
            /// </summary>
            MissingAccessData,
            /// <summary>
            /// Fehlerhafte Zugangsdaten, falsche RAE Nummer und/oder falsches RAE Password
            /// </summary>
            BadAccessData,
            /// <summary>
            /// Die Lizenz des Produkts ist gesperrt
            /// </summary>
            LicenseeBlocked,
            /// <summary>
            /// Das Mitglied wurde gesperrt
            /// </summary>
            MemberBlocked,
            ReservedForErrorReporting, 
            /// <summary>
            /// Mitglied ist kein Notar, kein Inkasso Unternehmen!
            /// Für SmS, CeG und den AddressChecker wird ein gültiger RA-SoftwardAbo benötigt.
            /// </summary>
            ContractTypeIsRechercheCenter
        }

        /// <summary>
        /// Konstruktor
        /// </summary>
        public RARCStatus(string raeNummer, string raePw)
        {
            RaeNummer = raeNummer;
            RaePw = raePw;
            // Set explicitly because the enum's default value 0 is Ok. Without this line, a new
            // status would read as authenticated before any check has run.
            UserState = eMitgliedStatus.Unknown;
        }
    }
}
