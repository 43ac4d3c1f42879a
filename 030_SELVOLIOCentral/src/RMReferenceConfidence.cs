using System;
using System.Collections.Generic;

namespace SELVOLIO.Central
{
    /// <summary>
    /// 7.6.2015: Vertrauensstellung im Zusammenhang mit R&M anzeigen
    /// </summary>
    public class RMReferenceConfidence
    {
        /// <summary>
        /// Cache of confidence lookups, keyed by CreateKey. It also holds null entries for files
        /// that have no confidence arrangement, so such files are looked up only once until
        /// ClearBuffer runs.
        /// </summary>
        private static Dictionary<string, RMReferenceConfidenceShortInfo> _bufferedReferenceConfidenceShortInfo = null;
        private static string _currentDatPath = "";
        private static string _currentPoolShortcut = "";

        /// <summary>
        /// The dat path and the current pool shortcut are read once, on first use of the class.
        /// Every overload that omits them keeps using these values for the rest of the process.
        /// </summary>
        static RMReferenceConfidence()
        {
            _bufferedReferenceConfidenceShortInfo = new Dictionary<string, RMReferenceConfidenceShortInfo>();
            _currentDatPath = RMHelper.GetDatPath();
            _currentPoolShortcut = RMHelper.GetRMCurrentPoolShortcut();
        }

        /// <summary>
        /// 16.9.2015: Puffer der Informationen zur Vertrauensstellung leeren
        /// </summary>
        public static void ClearBuffer()
        {
            // Only the cache is emptied. The dat path and pool shortcut captured by the static
            // constructor stay as they were.
            if (_bufferedReferenceConfidenceShortInfo != null)
            {
                _bufferedReferenceConfidenceShortInfo.Clear();
            }
        }

        /// <summary>
        /// Uses the dat path captured at start-up. Pass a dat path explicitly to look in another
        /// data store.
        /// </summary>
        public static RMReferenceConfidenceShortInfo GetBufferedReferenceConfidenceShortInfo(string poolShortcut, string referenceNumber)
        {
            return GetBufferedReferenceConfidenceShortInfo(_currentDatPath, poolShortcut, referenceNumber);
        }

        /// <summary>
        /// 8.6.2015: Informationen zur Vertrauensstellung anhand der Aktennummer anfordern bzw. im Puffer verwalten 
        /// </summary>
        /// <param name="poolShortcut"></param>
        /// <param name="referenceNumber"></param>
        /// <returns></returns>
        public static RMReferenceConfidenceShortInfo GetBufferedReferenceConfidenceShortInfo(string datPath, string poolShortcut, string referenceNumber)
        {
            // With a null or empty reference number, nothing is cached and null is returned.
            RMReferenceConfidenceShortInfo result = null;
            // The key is built before the reference number is checked. It is used only inside the
            // check, so an empty number never reaches the cache.
            string referenceConfidenceKey = RMReferenceConfidenceShortInfo.CreateKey(datPath, poolShortcut, referenceNumber);

            if (!string.IsNullOrEmpty(referenceNumber))
            {
                // Checking first keeps Add below from throwing on a duplicate key. A null stored
                // earlier is returned as a hit, so the store is not asked again.
                if (_bufferedReferenceConfidenceShortInfo.ContainsKey(referenceConfidenceKey))
                {
                    result = _bufferedReferenceConfidenceShortInfo[referenceConfidenceKey];
                }
                else
                {
                    // noch nicht gepuffert => Informationen anfordern und die Datenstruktur für ReferenceConfidenceShortInfo füllen
                    result = GetReferenceConfidenceShortInfo(datPath, poolShortcut, referenceNumber);
                    // A null result is cached as well. A confidence arrangement added later for
                    // this file is seen only after ClearBuffer.
                    _bufferedReferenceConfidenceShortInfo.Add(referenceConfidenceKey, result);
                }
            }


            return result;
        }

        /// <summary>
        /// Uncached lookup with the start-up dat path. Each call queries the store again.
        /// </summary>
        public static RMReferenceConfidenceShortInfo GetReferenceConfidenceShortInfo(string poolShortcut, string referenceNumber)
        {
            return GetReferenceConfidenceShortInfo(_currentDatPath, poolShortcut, referenceNumber);
        }

        /// <summary>
        /// 7.6.2015: Informationen zur Vertrauensstellung anhand der Aktennummer anfordern
        /// </summary>
        /// <param name="poolShortcut"></param>
        /// <param name="referenceNumber"></param>
        /// <returns>ggf. Informationen zur Vertrauensstellung der Akte</returns>
        public static RMReferenceConfidenceShortInfo GetReferenceConfidenceShortInfo(string datPath, string poolShortcut, string referenceNumber)
        {
            // Returns null when the reference number is empty or no confidence arrangement exists.
            // The only exception is the test case below.
            RMReferenceConfidenceShortInfo shortInfo = null;
            SELVOLIO.Vertrauensstellungen.Datenhaltung.VertrauensstellungenFunktionen cVr = null;
            SELVOLIO.Vertrauensstellungen.Datenhaltung.Vertrauensstellung rmVr = null;

            // Test hook. Only reference number "1/10", and only while the flag file exists, gets
            // fabricated data when the store has no real arrangement for it.
            bool testData110 = referenceNumber == "1/10" && System.IO.File.Exists(@"C:\RA\ebReferenceConfidenceTest110.flg");

            if (!string.IsNullOrEmpty(referenceNumber))
            {
                cVr = new SELVOLIO.Vertrauensstellungen.Datenhaltung.VertrauensstellungenFunktionen();
                // The lookup is pointed at the pool resolved from dat path and shortcut. Without
                // this, it would not search the pool being asked about.
                cVr.AlternativerPoolPath = RMHelper.GetPoolPath(datPath, poolShortcut);
                rmVr = cVr.VertrauensstellungErmitteln(referenceNumber);

                // The cast to object forces a plain reference comparison, so any == operator
                // defined on the arrangement type is bypassed.
                if ((object)rmVr != null)
                {
                    // für die Akte steckt eine Vertrauensstellung dahinter
                    shortInfo = new RMReferenceConfidenceShortInfo(rmVr.Bezeichnung, datPath, poolShortcut, referenceNumber);

                    // An arrangement without user entries still yields a non-null info with an
                    // empty list. Every user is then denied, because ContainsUserRight finds no
                    // entry.
                    if (rmVr.BenutzerBerechtigungen != null && rmVr.BenutzerBerechtigungen.Count > 0)
                    {
                        foreach (SELVOLIO.Vertrauensstellungen.Datenhaltung.Benutzerberechtigungen rmBenutzerRights in rmVr.BenutzerBerechtigungen)
                        {
                            // Each entry's protection objects are folded into one flags value. For
                            // example, Akte plus Dokumente becomes ReferenceData | Documents.
                            shortInfo.UsersRights.Add(new RMReferenceConfidenceUserRights(rmBenutzerRights.BenutzerNummer, Convert(rmBenutzerRights.SchutzObjekte)));
                        }
                    }

                }
                else if (testData110)
                {
                    // Fabricated arrangement: user 1 may see file data only, and user 2 may see
                    // file data and documents. All other users are denied.
                    shortInfo = new RMReferenceConfidenceShortInfo("TEST FÜR VERTRAUENSSTELLUNG", datPath, poolShortcut, referenceNumber);
                    shortInfo.UsersRights.Add(new RMReferenceConfidenceUserRights(1, Convert(new List<SELVOLIO.Vertrauensstellungen.Datenhaltung.SchutzObjekt>() { SELVOLIO.Vertrauensstellungen.Datenhaltung.SchutzObjekt.Akte })));
                    shortInfo.UsersRights.Add(new RMReferenceConfidenceUserRights(2, Convert(new List<SELVOLIO.Vertrauensstellungen.Datenhaltung.SchutzObjekt>() { SELVOLIO.Vertrauensstellungen.Datenhaltung.SchutzObjekt.Akte, SELVOLIO.Vertrauensstellungen.Datenhaltung.SchutzObjekt.Dokumente })));
                }
            }

            return shortInfo;
        }

        /// <summary>
        /// 10.6.2015: Prüfung, ob die Akte von Vertrauensstellung betroffen ist und der aktuelle Benutzer nicht zugriffsberechtigt ist
        /// </summary>
        /// <param name="referenceShortInfo"></param>
        /// <param name="requiredRights">erforderliche Rechte für den Zugriff. Bsp.: RMReferenceConfidenceUserRight.ReferenceData | RMReferenceConfidenceUserRight.Documents</param>
        /// <param name="showMessage">ggf. Meldung anzeigen, falls der Zugriff nicht berechtigt ist</param>
        /// <param name="messageTitle">ggf. Titel der Meldung anzeigen, falls der Zugriff nicht berechtigt ist</param>
        /// <returns>true, wenn die Akte von Vertrauensstellung betroffen ist und der aktuelle Benutzer nicht zugriffsberechtigt ist</returns>
        public static bool IsProtectedReference(RMReferenceShortInfo referenceShortInfo, RMReferenceConfidenceUserRight requiredRights, bool showMessage, string messageTitle)
        {
            bool result = false;

            // A null short info or a missing Reference counts as not protected. No lookup is made
            // and no message is shown.
            if (referenceShortInfo != (RMReferenceShortInfo)null && referenceShortInfo.Reference != null)
            {
                result = IsProtectedReferenceInternal(referenceShortInfo.PoolShortcut, referenceShortInfo.Reference.Number, requiredRights, showMessage, messageTitle);
            }

            return result;
        }

        /// <summary>
        /// 10.6.2015: Prüfung, ob die Akte von Vertrauensstellung betroffen ist und der aktuelle Benutzer nicht zugriffsberechtigt ist
        /// </summary>
        /// <param name="rmReference"></param>
        /// <param name="requiredRights">erforderliche Rechte für den Zugriff. Bsp.: RMReferenceConfidenceUserRight.ReferenceData | RMReferenceConfidenceUserRight.Documents</param>
        /// <param name="showMessage">ggf. Meldung anzeigen, falls der Zugriff nicht berechtigt ist</param>
        /// <param name="messageTitle">ggf. Titel der Meldung anzeigen, falls der Zugriff nicht berechtigt ist</param>
        /// <returns>true, wenn die Akte von Vertrauensstellung betroffen ist und der aktuelle Benutzer nicht zugriffsberechtigt ist</returns>
        /// <remarks>Damit kann der R&M-Code sehr stark vereinfacht werden. Anstelle der Meldung kann auch eine Variable mit der Angabe des tatsächlichen Rechtes für den Benutzer übergeben werden...</remarks>
        public static bool IsProtectedReference(galvolin.stm.clsAkte rmReference, RMReferenceConfidenceUserRight requiredRights, bool showMessage, string messageTitle)
        {
            bool result = false;

            // If the check fails, false is returned, so the file is treated as not protected. The
            // current pool shortcut is used, not one taken from the file object.
            if (RMReferenceHelper.Check(rmReference))
            {
                result = IsProtectedReferenceInternal(_currentPoolShortcut, rmReference.sAktennummer, requiredRights, showMessage, messageTitle);
            }

            return result;
        }

        /// <summary>
        /// 10.6.2015: Prüfung, ob die Akte von Vertrauensstellung betroffen ist und der aktuelle Benutzer nicht zugriffsberechtigt ist
        /// </summary>
        /// <param name="poolShortcut"></param>
        /// <param name="referenceNumber"></param>
        /// <param name="requiredRights">erforderliche Rechte für den Zugriff. Bsp.: RMReferenceConfidenceUserRight.ReferenceData | RMReferenceConfidenceUserRight.Documents</param>
        /// <param name="showMessage">ggf. Meldung anzeigen, falls der Zugriff nicht berechtigt ist</param>
        /// <param name="messageTitle">ggf. Titel der Meldung anzeigen, falls der Zugriff nicht berechtigt ist</param>
        /// <returns>true, wenn die Akte von Vertrauensstellung betroffen ist und der aktuelle Benutzer nicht zugriffsberechtigt ist</returns>
        /// <remarks>Damit kann der R&M-Code sehr stark vereinfacht werden. Anstelle der Meldung kann auch eine Variable mit der Angabe des tatsächlichen Rechtes für den Benutzer übergeben werden...</remarks>
        public static bool IsProtectedReference(string poolShortcut, string referenceNumber, RMReferenceConfidenceUserRight requiredRights, bool showMessage, string messageTitle)
        {
            // Checks the current user against the start-up dat path. It may show a message box.
            return IsProtectedReferenceInternal(poolShortcut, referenceNumber, requiredRights, showMessage, messageTitle);
        }

        /// <summary>
        /// Shared path for the overloads that show a message. The check always uses the current
        /// user number and the start-up dat path.
        /// </summary>
        private static bool IsProtectedReferenceInternal(string poolShortcut, string referenceNumber, RMReferenceConfidenceUserRight requiredRights, bool showMessage, string messageTitle)
        {
            bool result = false;
            string message = "";

            result = IsProtectedReferenceInternal(_currentDatPath, poolShortcut, referenceNumber, RMHelper.GetRMCurrentUserNumber(), requiredRights, out message);

            // The message is shown only when access is denied and the caller asked for it. The
            // non-short-circuit & gives the same result here, because both operands are plain
            // bools.
            if (showMessage & result)
            {
                RMHelper.ShowRMMessage(message, messageTitle);
            }

            return result;
        }

        /// <summary>
        /// 12.5.2015: Prüfung, ob die Akte von Vertrauensstellung betroffen ist und der aktuelle Benutzer zugriffsberechtigt ist
        /// </summary>
        /// <param name="referenceShortInfo">Informationen zur Akte</param>
        /// <param name="requiredRights">erforderliche Rechte für den Zugriff. Bsp.: RMReferenceConfidenceUserRight.ReferenceData | RMReferenceConfidenceUserRight.Documents</param>
        /// <returns>true, wenn der Zugriff verwehrt ist.</returns>
        public static bool IsProtectedReference(RMReferenceShortInfo referenceShortInfo, RMReferenceConfidenceUserRight requiredRights)
        {
            string referenceProtectedMessage = "";

            // Returns false for a null short info or a missing Reference, so the caller treats the
            // file as accessible.
            if (referenceShortInfo != (RMReferenceShortInfo)null && referenceShortInfo.Reference != null)
            {
                return IsProtectedReferenceInternal(_currentDatPath, referenceShortInfo.PoolShortcut, referenceShortInfo.Reference.Number,
                    RMHelper.GetRMCurrentUserNumber(), requiredRights, out referenceProtectedMessage);
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// 12.5.2015: Prüfung, ob die Akte von Vertrauensstellung betroffen ist und der aktuelle Benutzer zugriffsberechtigt ist
        /// </summary>
        /// <param name="referenceShortInfo"></param>
        /// <param name="requiredRights">erforderliche Rechte für den Zugriff. Bsp.: RMReferenceConfidenceUserRight.ReferenceData | RMReferenceConfidenceUserRight.Documents</param>
        /// <param name="referenceProtectedMessage">falls der Zugriff nicht berechtigt ist, wird eine Meldung zurückgegeben</param>
        /// <returns>true, wenn der Zugriff verwehrt ist.</returns>
        public static bool IsProtectedReference(RMReferenceShortInfo referenceShortInfo, RMReferenceConfidenceUserRight requiredRights, out string referenceProtectedMessage)
        {
            referenceProtectedMessage = "";

            if (referenceShortInfo != (RMReferenceShortInfo)null && referenceShortInfo.Reference != null)
            {
                return IsProtectedReferenceInternal(_currentDatPath, referenceShortInfo.PoolShortcut, referenceShortInfo.Reference.Number,
                    RMHelper.GetRMCurrentUserNumber(), requiredRights, out referenceProtectedMessage);
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// 24.6.2015: Prüfung, ob die Akte von Vertrauensstellung betroffen ist und der aktuelle Benutzer zugriffsberechtigt ist
        /// </summary>
        /// <param name="referenceShortInfo">Informationen zur Akte</param>
        /// <param name="requiredRights">erforderliche Rechte für den Zugriff. Bsp.: RMReferenceConfidenceUserRight.ReferenceData | RMReferenceConfidenceUserRight.Documents</param>
        /// <returns>true, wenn der Zugriff verwehrt ist.</returns>
        public static bool IsProtectedReference(RMReferenceShortInfo referenceShortInfo, int userNumber, RMReferenceConfidenceUserRight requiredRights)
        {
            string referenceProtectedMessage = "";

            if (referenceShortInfo != (RMReferenceShortInfo)null && referenceShortInfo.Reference != null)
            {
                return IsProtectedReferenceInternal(_currentDatPath, referenceShortInfo.PoolShortcut, referenceShortInfo.Reference.Number,
                    userNumber, requiredRights, out referenceProtectedMessage);
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// 24.6.2015: Prüfung, ob die Akte von Vertrauensstellung betroffen ist und der angegebene Benutzer zugriffsberechtigt ist
        /// </summary>
        /// <param name="referenceShortInfo"></param>
        /// <param name="requiredRights">erforderliche Rechte für den Zugriff. Bsp.: RMReferenceConfidenceUserRight.ReferenceData | RMReferenceConfidenceUserRight.Documents</param>
        /// <param name="referenceProtectedMessage">falls der Zugriff nicht berechtigt ist, wird eine Meldung zurückgegeben</param>
        /// <returns>true, wenn der Zugriff verwehrt ist.</returns>
        public static bool IsProtectedReference(RMReferenceShortInfo referenceShortInfo, int userNumber, RMReferenceConfidenceUserRight requiredRights, out string referenceProtectedMessage)
        {
            referenceProtectedMessage = "";

            if (referenceShortInfo != (RMReferenceShortInfo)null && referenceShortInfo.Reference != null)
            {
                return IsProtectedReferenceInternal(_currentDatPath, referenceShortInfo.PoolShortcut, referenceShortInfo.Reference.Number,
                    userNumber, requiredRights, out referenceProtectedMessage);
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// 12.5.2015: Prüfung, ob die Akte von Vertrauensstellung betroffen ist und der aktuelle Benutzer zugriffsberechtigt ist
        /// </summary>
        /// <param name="referenceNumber"></param>
        /// <param name="requiredRights">erforderliche Rechte für den Zugriff. Bsp.: RMReferenceConfidenceUserRight.ReferenceData | RMReferenceConfidenceUserRight.Documents</param>
        /// <returns>true, wenn der Zugriff verwehrt ist.</returns>
        public static bool IsProtectedReference(string referenceNumber, RMReferenceConfidenceUserRight requiredRights)
        {
            string referenceProtectedMessage = "";

            // Uses both the dat path and the pool shortcut captured at start-up.
            return IsProtectedReferenceInternal(_currentDatPath, _currentPoolShortcut, referenceNumber,
                RMHelper.GetRMCurrentUserNumber(), requiredRights, out referenceProtectedMessage);
        }

        /// <summary>
        /// 12.5.2015: Prüfung, ob die Akte von Vertrauensstellung betroffen ist und der aktuelle Benutzer zugriffsberechtigt ist
        /// </summary>
        /// <param name="referenceNumber"></param>
        /// <param name="requiredRights">erforderliche Rechte für den Zugriff. Bsp.: RMReferenceConfidenceUserRight.ReferenceData | RMReferenceConfidenceUserRight.Documents</param>
        /// <param name="referenceProtectedMessage">falls der Zugriff nicht berechtigt ist, wird eine Meldung zurückgegeben</param>
        /// <returns>true, wenn der Zugriff verwehrt ist.</returns>
        public static bool IsProtectedReference(string referenceNumber, RMReferenceConfidenceUserRight requiredRights, out string referenceProtectedMessage)
        {
            return IsProtectedReferenceInternal(_currentDatPath, _currentPoolShortcut, referenceNumber, RMHelper.GetRMCurrentUserNumber(), requiredRights, out referenceProtectedMessage);
        }

        /// <summary>
        /// 12.5.2015: Prüfung, ob die Akte von Vertrauensstellung betroffen ist und der aktuelle Benutzer zugriffsberechtigt ist
        /// </summary>
        /// <param name="referenceNumber"></param>
        /// <param name="requiredRights">erforderliche Rechte für den Zugriff. Bsp.: RMReferenceConfidenceUserRight.ReferenceData | RMReferenceConfidenceUserRight.Documents</param>
        /// <returns>true, wenn der Zugriff verwehrt ist.</returns>
        public static bool IsProtectedReference(string referenceNumber, int userNumber, RMReferenceConfidenceUserRight requiredRights)
        {
            string referenceProtectedMessage = "";

            return IsProtectedReferenceInternal(_currentDatPath, _currentPoolShortcut, referenceNumber, userNumber, requiredRights, out referenceProtectedMessage);
        }

        /// <summary>
        /// 12.5.2015: Prüfung, ob die Akte von Vertrauensstellung betroffen ist und der aktuelle Benutzer zugriffsberechtigt ist
        /// </summary>
        /// <param name="referenceNumber"></param>
        /// <param name="requiredRights">erforderliche Rechte für den Zugriff. Bsp.: RMReferenceConfidenceUserRight.ReferenceData | RMReferenceConfidenceUserRight.Documents</param>
        /// <param name="referenceProtectedMessage">falls der Zugriff nicht berechtigt ist, wird eine Meldung zurückgegeben</param>
        /// <returns>true, wenn der Zugriff verwehrt ist.</returns>
        public static bool IsProtectedReference(string referenceNumber, int userNumber, RMReferenceConfidenceUserRight requiredRights, out string referenceProtectedMessage)
        {
            return IsProtectedReferenceInternal(_currentDatPath, _currentPoolShortcut, referenceNumber, userNumber, requiredRights, out referenceProtectedMessage);
        }

        /// <summary>
        /// 12.5.2015: Prüfung, ob die Akte von Vertrauensstellung betroffen ist und der aktuelle Benutzer zugriffsberechtigt ist
        /// </summary>
        /// <param name="poolShortcut"></param>
        /// <param name="referenceNumber"></param>
        /// <param name="requiredRights">erforderliche Rechte für den Zugriff. Bsp.: RMReferenceConfidenceUserRight.ReferenceData | RMReferenceConfidenceUserRight.Documents</param>
        /// <returns>true, wenn der Zugriff verwehrt ist.</returns>
        public static bool IsProtectedReference(string poolShortcut, string referenceNumber, RMReferenceConfidenceUserRight requiredRights)
        {
            string referenceProtectedMessage = "";

            return IsProtectedReferenceInternal(_currentDatPath, poolShortcut, referenceNumber,
                RMHelper.GetRMCurrentUserNumber(), requiredRights, out referenceProtectedMessage);
        }

        /// <summary>
        /// 12.5.2015: Prüfung, ob die Akte von Vertrauensstellung betroffen ist und der aktuelle Benutzer zugriffsberechtigt ist
        /// </summary>
        /// <param name="poolShortcut"></param>
        /// <param name="referenceNumber"></param>
        /// <param name="requiredRights">erforderliche Rechte für den Zugriff. Bsp.: RMReferenceConfidenceUserRight.ReferenceData | RMReferenceConfidenceUserRight.Documents</param>
        /// <param name="referenceProtectedMessage">falls der Zugriff nicht berechtigt ist, wird eine Meldung zurückgegeben</param>
        /// <returns>true, wenn der Zugriff verwehrt ist.</returns>
        public static bool IsProtectedReference(string poolShortcut, string referenceNumber, RMReferenceConfidenceUserRight requiredRights, out string referenceProtectedMessage)
        {
            return IsProtectedReferenceInternal(_currentDatPath, poolShortcut, referenceNumber,
                RMHelper.GetRMCurrentUserNumber(), requiredRights, out referenceProtectedMessage);
        }

        /// <summary>
        /// 24.6.2015: Prüfung, ob die Akte von Vertrauensstellung betroffen ist und der angegebene Benutzer zugriffsberechtigt ist
        /// </summary>
        /// <param name="poolShortcut"></param>
        /// <param name="referenceNumber"></param>
        /// <param name="requiredRights">erforderliche Rechte für den Zugriff. Bsp.: RMReferenceConfidenceUserRight.ReferenceData | RMReferenceConfidenceUserRight.Documents</param>
        /// <returns>true, wenn der Zugriff verwehrt ist.</returns>
        public static bool IsProtectedReference(string poolShortcut, string referenceNumber, int userNumber, RMReferenceConfidenceUserRight requiredRights)
        {
            string referenceProtectedMessage = "";

            return IsProtectedReferenceInternal(_currentDatPath, poolShortcut, referenceNumber,
                userNumber, requiredRights, out referenceProtectedMessage);
        }

        /// <summary>
        /// 24.6.2015: Prüfung, ob die Akte von Vertrauensstellung betroffen ist und der angegebene Benutzer zugriffsberechtigt ist
        /// </summary>
        /// <param name="poolShortcut"></param>
        /// <param name="referenceNumber"></param>
        /// <param name="requiredRights">erforderliche Rechte für den Zugriff. Bsp.: RMReferenceConfidenceUserRight.ReferenceData | RMReferenceConfidenceUserRight.Documents</param>
        /// <param name="referenceProtectedMessage">falls der Zugriff nicht berechtigt ist, wird eine Meldung zurückgegeben</param>
        /// <returns>true, wenn der Zugriff verwehrt ist.</returns>
        public static bool IsProtectedReference(string poolShortcut, string referenceNumber, int userNumber, RMReferenceConfidenceUserRight requiredRights, out string referenceProtectedMessage)
        {
            return IsProtectedReferenceInternal(_currentDatPath, poolShortcut, referenceNumber,
                userNumber, requiredRights, out referenceProtectedMessage);
        }
        
        /// <summary>
        /// 6.7.2015: Prüfung, ob die Akte von Vertrauensstellung betroffen ist und der aktuelle Benutzer zugriffsberechtigt ist
        /// </summary>
        /// <param name="datPath"></param>
        /// <param name="poolShortcut"></param>
        /// <param name="referenceNumber"></param>
        /// <param name="requiredRights">erforderliche Rechte für den Zugriff. Bsp.: RMReferenceConfidenceUserRight.ReferenceData | RMReferenceConfidenceUserRight.Documents</param>
        /// <returns>true, wenn der Zugriff verwehrt ist.</returns>
        public static bool IsProtectedReference(string datPath, string poolShortcut, string referenceNumber, RMReferenceConfidenceUserRight requiredRights)
        {
            string referenceProtectedMessage = "";

            return IsProtectedReferenceInternal(datPath, poolShortcut, referenceNumber,
                RMHelper.GetRMCurrentUserNumber(), requiredRights, out referenceProtectedMessage);
        }

        /// <summary>
        /// 6.7.2015: Prüfung, ob die Akte von Vertrauensstellung betroffen ist und der aktuelle Benutzer zugriffsberechtigt ist
        /// </summary>
        /// <param name="datPath"></param>
        /// <param name="poolShortcut"></param>
        /// <param name="referenceNumber"></param>
        /// <param name="requiredRights">erforderliche Rechte für den Zugriff. Bsp.: RMReferenceConfidenceUserRight.ReferenceData | RMReferenceConfidenceUserRight.Documents</param>
        /// <param name="referenceProtectedMessage">falls der Zugriff nicht berechtigt ist, wird eine Meldung zurückgegeben</param>
        /// <returns>true, wenn der Zugriff verwehrt ist.</returns>
        public static bool IsProtectedReference(string datPath, string poolShortcut, string referenceNumber, RMReferenceConfidenceUserRight requiredRights, out string referenceProtectedMessage)
        {
            return IsProtectedReferenceInternal(datPath, poolShortcut, referenceNumber,
                RMHelper.GetRMCurrentUserNumber(), requiredRights, out referenceProtectedMessage);
        }

        /// <summary>
        /// 6.7.2015: Prüfung, ob die Akte von Vertrauensstellung betroffen ist und der angegebene Benutzer zugriffsberechtigt ist
        /// </summary>
        /// <param name="datPath"></param>
        /// <param name="poolShortcut"></param>
        /// <param name="referenceNumber"></param>
        /// <param name="requiredRights">erforderliche Rechte für den Zugriff. Bsp.: RMReferenceConfidenceUserRight.ReferenceData | RMReferenceConfidenceUserRight.Documents</param>
        /// <returns>true, wenn der Zugriff verwehrt ist.</returns>
        public static bool IsProtectedReference(string datPath, string poolShortcut, string referenceNumber, int userNumber, RMReferenceConfidenceUserRight requiredRights)
        {
            string referenceProtectedMessage = "";

            return IsProtectedReferenceInternal(datPath, poolShortcut, referenceNumber,
                userNumber, requiredRights, out referenceProtectedMessage);
        }

        /// <summary>
        /// 6.7.2015: Prüfung, ob die Akte von Vertrauensstellung betroffen ist und der angegebene Benutzer zugriffsberechtigt ist
        /// </summary>
        /// <param name="datPath"></param>
        /// <param name="poolShortcut"></param>
        /// <param name="referenceNumber"></param>
        /// <param name="requiredRights">erforderliche Rechte für den Zugriff. Bsp.: RMReferenceConfidenceUserRight.ReferenceData | RMReferenceConfidenceUserRight.Documents</param>
        /// <param name="referenceProtectedMessage">falls der Zugriff nicht berechtigt ist, wird eine Meldung zurückgegeben</param>
        /// <returns>true, wenn der Zugriff verwehrt ist.</returns>
        public static bool IsProtectedReference(string datPath, string poolShortcut, string referenceNumber, int userNumber, RMReferenceConfidenceUserRight requiredRights, out string referenceProtectedMessage)
        {
            return IsProtectedReferenceInternal(datPath, poolShortcut, referenceNumber,
                userNumber, requiredRights, out referenceProtectedMessage);
        }

        /// <summary>
        /// Central check. It returns true (denied) only when the file has a confidence arrangement
        /// and the user lacks at least one required flag. Files without an arrangement are always
        /// allowed, and their message stays empty.
        /// </summary>
        private static bool IsProtectedReferenceInternal(string datPath, string poolShortcut, string referenceNumber, int userNumber, RMReferenceConfidenceUserRight requiredRights, out string referenceProtectedMessage)
        {
            bool result = false;
            RMReferenceConfidenceShortInfo info = null;

            referenceProtectedMessage = "";
            // Goes through the cache. Repeated checks for the same file and pool do not hit the
            // store again until ClearBuffer.
            info = GetBufferedReferenceConfidenceShortInfo(datPath, poolShortcut, referenceNumber);
            if (info != null)
            {
                // The text is built whenever an arrangement exists, even when access turns out to
                // be allowed. Callers must look at the return value, not at whether the message is
                // empty.
                referenceProtectedMessage = info.CreateConfidenceInfoText(userNumber);
                // A user with no entry in the arrangement is denied for any required rights,
                // including None.
                result = !info.ContainsUserRight(userNumber, requiredRights);
            }
            else
            {
                result = false;
            }


            return result;
        }

        /// <summary>
        /// Maps protection objects to flags by OR. Unknown values are ignored, duplicates have no
        /// effect, and a null or empty list yields None.
        /// </summary>
        private static RMReferenceConfidenceUserRight Convert(List<SELVOLIO.Vertrauensstellungen.Datenhaltung.SchutzObjekt> rmProtectionObjects)
        {
            RMReferenceConfidenceUserRight result = RMReferenceConfidenceUserRight.None;

            if (rmProtectionObjects != null)
            {
                foreach (SELVOLIO.Vertrauensstellungen.Datenhaltung.SchutzObjekt protectionObject in rmProtectionObjects)
                {
                    switch (protectionObject)
                    {
                        case SELVOLIO.Vertrauensstellungen.Datenhaltung.SchutzObjekt.Akte:
                            result |= RMReferenceConfidenceUserRight.ReferenceData;
                            break;
                        case SELVOLIO.Vertrauensstellungen.Datenhaltung.SchutzObjekt.Dokumente:
                            result |= RMReferenceConfidenceUserRight.Documents;
                            break;
                    }
                }
            }

            return result;
        }

    }


    /// <summary>
    /// 7.6.2015: Informationen rund um die Vertrauensstellung der Datenhaltung
    /// </summary>
    public class RMReferenceConfidenceShortInfo
    {
        private string _name = "";
        private string _datPath = "";
        private string _poolShortcut = "";
        private string _referenceNumber = "";
        /// <summary>
        /// Never null after construction or after the setter runs, because both replace null with
        /// an empty list.
        /// </summary>
        private List<RMReferenceConfidenceUserRights> _usersRights = null; // Info, welcher Benutzer welche Zugriffsrechte auf Akten und Dokumente hat

        public RMReferenceConfidenceShortInfo() : this("", "", "", "", null)
        {

        }

        public RMReferenceConfidenceShortInfo(string name, string datPath, string poolShortcut, string referenceNumber) : this(name, datPath, poolShortcut, referenceNumber, null)
        {

        }

        public RMReferenceConfidenceShortInfo(string name, string datPath, string poolShortcut, string referenceNumber, List<RMReferenceConfidenceUserRights> usersRights)
        {
            _name = name;
            _datPath = datPath;
            _poolShortcut = poolShortcut;
            _referenceNumber = referenceNumber;
            // A passed-in list is kept as the same instance, so changes the caller makes later
            // show up here.
            _usersRights = usersRights ?? new List<RMReferenceConfidenceUserRights>();
        }

        /// <summary>
        /// 7.6.2015: ggf. Name der fuer die Vertrauensstellung verantwortlichen Person
        /// </summary>
        public string Name
        {
            get { return _name; }
            set { _name = value; }
        }

        /// <summary>
        /// 7.6.2015: Pfad zur Datenhaltung.dat
        /// </summary>
        public string DatPath
        {
            get { return _datPath; }
            set { _datPath = value; }
        }

        /// <summary>
        /// 7.6.2015: Datenpool
        /// </summary>
        public string PoolShortcut
        {
            get { return _poolShortcut; }
            set { _poolShortcut = value; }
        }

        /// <summary>
        /// 7.6.2015: Aktennummer
        /// </summary>
        public string ReferenceNumber
        {
            get { return _referenceNumber; }
            set { _referenceNumber = value; }
        }

        /// <summary>
        /// Info, welcher Benutzer welche Zugriffsrechte auf Akten und Dokumente hat
        /// </summary>
        public List<RMReferenceConfidenceUserRights> UsersRights
        {
            get { return _usersRights; }
            // Assigning null stores an empty list, so readers never see null.
            set { _usersRights = value ?? new List<RMReferenceConfidenceUserRights>(); }
        }

        /// <summary>
        /// Returns the first entry with the given user number. Later duplicates are ignored, and
        /// null means the user has no entry.
        /// </summary>
        public RMReferenceConfidenceUserRights GetUserRights(int userNumber)
        {
            RMReferenceConfidenceUserRights result = null;

            if (_usersRights != null && _usersRights.Count > 0)
            {
                foreach (RMReferenceConfidenceUserRights item in _usersRights)
                {
                    if (item.UserNumber == userNumber)
                    {
                        result = item;
                        break;
                    }
                }
            }

            return result;
        }

        /// <summary>
        /// False when the user has no entry. Otherwise every flag in right must be present, as
        /// checked by ContainsRight.
        /// </summary>
        public bool ContainsUserRight(int userNumber, RMReferenceConfidenceUserRight right)
        {
            bool result = false;
            RMReferenceConfidenceUserRights userRights = GetUserRights(userNumber);

            if (userRights != null)
            {
                result = userRights.ContainsRight(right);
            }

            return result;
        }

        /// <summary>
        /// The second sentence depends only on the Documents flag, not on the rights the caller
        /// required. A user who has Documents but lacks ReferenceData still reads "Der Zugriff ist
        /// erlaubt."
        /// </summary>
        public string CreateConfidenceInfoText(int userNumber)
        {
            string result = "";
            // The pool is named only when a shortcut is set. For example, shortcut "B" gives "
            // (Datenpool B)".
            string referenceAdditionalInfo = (!string.IsNullOrEmpty(_poolShortcut) ? " (Datenpool " + _poolShortcut + ")" : "");
            string usersText = "";
            string text1 = "";
            RMReferenceConfidenceUserRights userRights = GetUserRights(userNumber);

            result = "Für die Akte " + _referenceNumber + referenceAdditionalInfo + " liegt eine Vertrauensstellung vor. \r\n";

            // A user with an entry gets a rights sentence. A user without one gets the list of
            // users who have an entry.
            if (userRights != null)
            {
                if (!userRights.ContainsRight(RMReferenceConfidenceUserRight.Documents))
                {
                    result += "Der Zugriff ist nur mit der Berechtigung für Dokumente und Druckdaten möglich.";
                }
                else
                {
                    result += "Der Zugriff ist erlaubt.";
                }
            }
            else
            {
                usersText = GetTrustedUsersText();
                // The parentheses are left out when no users are listed, so the sentence still
                // reads cleanly.
                text1 = (!string.IsNullOrEmpty(usersText) ? "(" + usersText + ") " : "");
                result += "Der Zugriff ist nur für den berechtigten Personenkreis " + text1 + "möglich.";
            }


            return result;
        }

        /// <summary>
        /// 9.6.2015: Index-Eintrag für die Abspeicherung im Puffer
        /// </summary>
        /// <returns></returns>
        public string CreateKey()
        {
            return CreateKey(this);
        }

        /// <summary>
        /// 9.6.2015: Index-Eintrag für die Abspeicherung im Puffer
        /// </summary>
        /// <param name="info"></param>
        /// <returns></returns>
        public static string CreateKey(RMReferenceConfidenceShortInfo info)
        {
            // A null info yields an empty key, which does not match any key built from real
            // values.
            return (info != null ? CreateKey(info.DatPath, info.PoolShortcut, info.ReferenceNumber) : "");
        }

        /// <summary>
        /// 8.6.2015: Index-Eintrag für die Abspeicherung im Puffer
        /// </summary>
        /// <param name="datPath"></param>
        /// <param name="poolShortcut"></param>
        /// <param name="referenceNumber"></param>
        /// <returns></returns>
        public static string CreateKey(string datPath, string poolShortcut, string referenceNumber)
        {
            // The key combines the reference number with the resolved pool path, for example
            // "12/15@" followed by that path. Different dat path and shortcut pairs that resolve
            // to the same pool share one cache entry.
            return referenceNumber + "@" + RMHelper.GetPoolPath(datPath, poolShortcut);
        }

        /// <summary>
        /// 9.6.2015: Benutzer, die berechtigt sind. Bsp.: Benutzer 1, Benutzer 2, Benutzer 5
        /// </summary>
        /// <returns></returns>
        public string GetTrustedUsersText()
        {
            // Every user with an entry is listed, including entries whose rights are None. The
            // list is empty when there are no users.
            string result = "";

            if (_usersRights != null && _usersRights.Count > 0)
            {
                foreach (RMReferenceConfidenceUserRights info in _usersRights)
                {
                    result += string.Format("Benutzer {0}, ", info.UserNumber);
                }

                // Removes the trailing ", " left by the loop. For example, "Benutzer 1, Benutzer
                // 2, " becomes "Benutzer 1, Benutzer 2".
                result = result.TrimEnd(new char[] { ',', ' ' });
            }

            return result;
        }
    }


    /// <summary>
    /// 7.6.2015: Info, welcher Benutzer welche Zugriffsrechte auf Akten und Dokumente hat
    /// </summary>
    public class RMReferenceConfidenceUserRights
    {
        public RMReferenceConfidenceUserRights() : this(0, RMReferenceConfidenceUserRight.None)
        {

        }

        public RMReferenceConfidenceUserRights(int userNumber) : this(userNumber, RMReferenceConfidenceUserRight.None)
        {

        }

        private int _userNumber = 0;
        private RMReferenceConfidenceUserRight _rights = RMReferenceConfidenceUserRight.None;

        public RMReferenceConfidenceUserRights(int userNumber, RMReferenceConfidenceUserRight rights)
        {
            _userNumber = userNumber;
            _rights = rights;
        }

        /// <summary>
        /// 7.6.2015: 1-basierende Benutzernummer
        /// </summary>
        public int UserNumber
        {
            get { return _userNumber; }
            set { _userNumber = value; }
        }

        /// <summary>
        /// 7.6.2015: Zugriffsrechte des Benutzers
        /// </summary>
        public RMReferenceConfidenceUserRight Rights
        {
            get { return _rights; }
            set { _rights = value; }
        }

        /// <summary>
        /// 7.6.2015: prüft ob das übergebene Recht vorhanden ist
        /// </summary>
        /// <param name="value">RMReferenceConfidenceUserRight</param>
        /// <returns></returns>
        public bool ContainsRight(RMReferenceConfidenceUserRight value)
        {
            // All requested flags must be set. Rights ReferenceData checked against ReferenceData
            // | Documents gives false, and checking None always gives true.
            return (_rights & value) == value;
        }
    }
}
