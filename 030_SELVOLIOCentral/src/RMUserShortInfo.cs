using System;
using System.Collections.Generic;

namespace SELVOLIO.Central
{
    /// <summary>
    /// Kurzinformationen über einen Sachbearbeiter
    /// </summary>
    public class RMUserShortInfo
    {
        [Flags]
        public enum RMUserShortInfoFlags : uint
        {
            None            = 0,
            GoEnabled       = 1,
            MobilAPEnabled  = 2,
            EDeskAppEnabled = 4,
            OMAAppEnabled   = 8,
            AppAkteEnabled  = 16
        }

        /// <summary>
        /// Eindeutige GUID
        /// </summary>
        public Guid UserGuid { get; set; } = Guid.Empty;


        /// <summary>
        /// Adressnummer
        /// </summary>
        public int AddressNumber { get; set; } = 0;


        /// <summary>
        /// Safe-ID des Benutzers (für beA BRAK)
        /// </summary>
        public string BEASafeID { get; set; } = "";


        /// <summary>
        /// Benutzer im beA System BRAK (kann abweichen von Name/FirstName/LastName)
        /// </summary>
        public string BEAUserName { get; set; } = "";


        /// <summary>
        /// Kürzel
        /// </summary>
        public string ShortCut { get; set; } = "";


        /// <summary>
        /// Vorname
        /// </summary>
        public string FirstName { get; set; } = "";


        /// <summary>
        /// Nachname
        /// </summary>
        public string LastName { get; set; } = "";


        /// <summary>
        /// Vorname Nachname
        /// </summary>
        public string Name { get; set; } = "";


        /// <summary>
        /// E-Mail-Adresse
        /// </summary>
        public string EMail { get; set; } = "";

        /// <summary>
        /// De-Mail-Adresse
        /// </summary>
        [Obsolete("Wird nicht mehr verwendet. Stattdessen DeSyncAddress verwenden", true)]
        public string EMail_DeSync { get; set; } = "";


        /// <summary>
        /// OMA-Adresse
        /// </summary>
        [Obsolete("Wird nicht mehr verwendet. Stattdessen DeSyncAddress verwenden")]
        public string OMAAddress { get; set; } = "";

        /// <summary>
        /// Entschlüsselunspasswort für Nachrichten an die OMA-Adresse
        /// </summary>
        [Obsolete("Wird nicht mehr verwendet. Stattdessen DeSyncEncryptionPW verwenden")]
        public string OMAEncryptionPW { get; set; } = "";

        /// <summary>
        /// Synchronisationsadresse (De-Mail / OMA)
        /// </summary>
        public string DeSyncAddress { get; set; } = "";

        /// <summary>
        /// Entschlüsselunspasswort für Nachrichten an die Synchronisationsadresse
        /// </summary>
        public string DeSyncEncryptionPW { get; set; } = "";

        /// <summary>
        /// Anwaltssuche.de-ID
        /// </summary>
        public string EName { get; set; } = "";


        /// <summary>
        /// RM-Benutzernummer
        /// </summary>
        public int Number { get; set; } = 0;


        /// <summary>
        /// Password (zumeist unbesetzt)
        /// </summary>
        public string Password { get; set; } = "";


        /// <summary>
        /// Speicherpfad
        /// </summary>
        public string Path { get; set; } = "";


        /// <summary>
        /// Bilddatei
        /// </summary>
        public string PictureFile { get; set; } = "";


        /// <summary>
        /// Online-ID für Click2Go (eindeutige Benutzerkennung)
        /// </summary>
        public string OnlineID { get; set; } = "";

        /// <summary>
        /// Obsolete without error=true, so existing callers still compile, only with a warning.
        /// </summary>
        [Obsolete("Eigenschaft wird wohl nicht mehr verwendet")]
        public string RAOnlineID { get; set; } = "";


        /// <summary>
        /// OPC_101PCP-Dokument  (Base64-String)
        /// </summary>
        public string OPC101PCP { get; set; } = "";

        /// <summary>
        /// Sachbearbeiter-Kürzel
        /// </summary>
        public List<string> SBShortcuts { get; set; } = new List<string>();

        /// <summary>
        /// Freischaltungs-Flags des Benutzers
        /// </summary>
        public RMUserShortInfoFlags Flags { get; set; } = RMUserShortInfoFlags.None;


        /// <summary>
        /// Alle freigeschalteten mobilen Geräte des Benutzers
        /// </summary>
        public List<RMRMODeviceInfo> RMODeviceInfos { get; set; } = new List<RMRMODeviceInfo>();


        /// <summary>
        /// Wert wird von den Online-Produkten-Anwendungen evaluiert
        /// </summary>
        public bool IsGoAllowed()
        {
            // The MobilAP flag also counts as the Go flag.
            bool userEnabled = IsMobilAPEnabled() || (Flags & RMUserShortInfoFlags.GoEnabled) == RMUserShortInfoFlags.GoEnabled;
            bool deviceEnabled = false;

            // Benutzer ist auf jeden Fall solange NICHT FREIGESCHALTET, bis ein mobiles Gerät vom Systemverwalter freigeschalten wurde
            if (userEnabled && RMODeviceInfos != null && RMODeviceInfos.Count > 0)
            {
                foreach (RMRMODeviceInfo deviceInfo in RMODeviceInfos)
                {
                    if (deviceInfo.AdminEnabled)
                    {
                        deviceEnabled = true;
                        break;
                    }
                }
            }

            // Sowohl der Benutzer als auch mindestens ein mobiles Gerät muss freigeschalten sein
            return userEnabled && deviceEnabled;
        }


        /// <summary>
        /// Wert wird von der Mobilen AP-Anwendungen evaluiert
        /// </summary>
        public bool IsMobilAPEnabled()
        {
            return (Flags & RMUserShortInfoFlags.MobilAPEnabled) == RMUserShortInfoFlags.MobilAPEnabled;
        }


        /// <summary>
        /// Wert wird von der E-Desk-Anwendungen evaluiert
        /// </summary>
        public bool IsEDeskAppEnabled()
        {
            return (Flags & RMUserShortInfoFlags.EDeskAppEnabled) == RMUserShortInfoFlags.EDeskAppEnabled;
        }


        /// <summary>
        /// Wert wird von der App-Akte-Anwendung evaluiert
        /// </summary>
        public bool IsAppAkteEnabled()
        {
            return (Flags & RMUserShortInfoFlags.AppAkteEnabled) == RMUserShortInfoFlags.AppAkteEnabled;
        }


        /// <summary>
        /// Display-Informationen
        /// </summary>
        public override string ToString()
        {
            // Example: "(12) Max Muster".
            return string.Format("({0}) {1}", Number, Name);
        }
    }
}
