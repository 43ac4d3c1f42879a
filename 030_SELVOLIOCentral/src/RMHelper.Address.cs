using SELVOLIO.SA.Core;
using galvolin.stm;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace SELVOLIO.Central
{
    /// <summary>
    /// Static helpers around address records of the AdressenClass store. Readers return "" or an
    /// empty list instead of null when a record fails Check, so callers can concatenate results
    /// without null tests.
    /// </summary>
    public class RMAddressHelper
    {
        /// <summary>
        /// Checks if a given RM-Address is valid (by testing absolute effort!)
        /// </summary>
        /// <param name="rmAddress"></param>
        /// <returns></returns>
        public static bool Check(galvolin.stm.Adresse rmAddress)
        {
            // A record counts as valid only if it exists and carries a non-empty Nr.
            // GetAddressInternal uses the same test, so any record it returns always passes this
            // check.
            bool isValid = (rmAddress != null && !string.IsNullOrEmpty(rmAddress.Nr));

            return isValid;
        }

        /// <summary>
        /// Check if a RM-Address with a given number exists
        /// </summary>
        /// <param name="rmAddressNumber"></param>
        /// <returns></returns>
        public static bool ExistAddress(int rmAddressNumber)
        {
            bool exist = false;

            // Any exception from the store is logged and reported as false, so "not found" and
            // "lookup failed" look the same to the caller.
            try
            {
                AdressenClass adrClass = new AdressenClass();
                exist = adrClass.ExistiertAdresse(rmAddressNumber);
            }
            catch (Exception ex)
            {
                Util.WriteLog("RMHelper.ExistAddress: ERROR - " + ex.Message);
            }
            return exist;
        }

        /// <summary>
        /// Retrieve a given RM-Address (either form current or main pool)
        /// </summary>
        /// <param name="rmAddressNumber"></param>
        /// <returns></returns>
        public static Adresse GetAddress(int rmAddressNumber, bool writeLog)
        {
            // Passing false leaves the pool path untouched, so the lookup runs against whatever
            // pool AdressenClass uses by default. The empty shortcut is then never read.
            return GetAddressInternal(rmAddressNumber, false, "", writeLog);
        }

        /// <summary>
        /// Retrieve a given RM-Address (either form current or main pool)
        /// </summary>
        /// <param name="rmAddressNumber"></param>
        /// <param name="mainPool"></param>
        /// <returns></returns>
        public static Adresse GetAddress(int rmAddressNumber, bool mainPool, bool writeLog)
        {
            return GetAddressInternal(rmAddressNumber, mainPool, "", writeLog);
        }

        /// <summary>
        /// Retrieve a given RM-Address from pool with the given shortcut
        /// </summary>
        /// <param name="rmAddressNumber"></param>
        /// <param name="poolShortcut"></param>
        /// <returns></returns>
        public static Adresse GetAddress(int rmAddressNumber, string poolShortcut, bool writeLog)
        {
            // A shortcut always forces the pool switch. Which pool an empty shortcut selects
            // depends on RMHelper.GetPoolPath.
            return GetAddressInternal(rmAddressNumber, true, poolShortcut, writeLog);
        }

        /// <summary>
        /// Retrieve a given RM-Address (either form current or main pool)
        /// </summary>
        /// <param name="rmAddressNumber"></param>
        /// <param name="forcePool"></param>
        /// <returns></returns>
        private static Adresse GetAddressInternal(int rmAddressNumber, bool forcePool, string poolShortcut, bool writeLog)
        {
            // Stays null on every failure path: record missing, empty Nr, or exception. Callers
            // must always test the result for null.
            Adresse rmAdress = null;
            try
            {
                if (writeLog) Util.WriteLog("RMHelper.GetAddress: Create objects");
                Adresse adr = new Adresse();
                AdressenClass adrClass = new AdressenClass();
                if (forcePool)
                {
                    // The data path has to be set before ExistiertAdresse and GetAdresse are
                    // called; setting it afterwards would run both calls against the default pool.
                    adrClass.AdressDLL_NeuerDatenPath = RMHelper.GetPoolPath(poolShortcut);
                    if (writeLog) Util.WriteLog("RMHelper.GetAddress: Force PoolPpath: " + adrClass.AdressDLL_NeuerDatenPath);
                }
                // The existence test comes before the fetch, so a missing number returns null
                // without calling GetAdresse. This early return skips the "Finished" log line.
                if (!adrClass.ExistiertAdresse(rmAddressNumber))
                {
                    if (writeLog) Util.WriteLog("RMHelper.GetAddress: Address #" + rmAddressNumber + " not found");
                    return null;
                }

                if (writeLog) Util.WriteLog("RMHelper.GetAddress: Get Address #" + rmAddressNumber + "...");
                // The store takes the number as a string and fills the record through ref. The
                // null and Nr test below is kept because the fetch can leave the record unfilled
                // without throwing.
                adrClass.GetAdresse(rmAddressNumber.ToString(), ref adr);
                if (adr != null && !string.IsNullOrEmpty(adr.Nr))
                {
                    rmAdress = adr;
                    if (writeLog) Util.WriteLog("RMHelper.GetAddress: Get Address...OK");
                }
                else
                {
                    if (writeLog) Util.WriteLog("RMHelper.GetAddress: Get Address...FAILED (without error)");
                }
            }
            catch (Exception ex)
            {
                // Exceptions are always logged, even when writeLog is false, and the method then
                // returns null.
                Util.WriteLog("RMHelper.GetAddress: ERROR - " + ex.Message);
            }

            if (writeLog) Util.WriteLog("RMHelper.GetAddress: Finished");

            return rmAdress;
        }



        /// <summary>
        /// Retrieves addresses of type Official
        /// </summary>
        /// <returns></returns>
        public static List<Adresse> GetAddresses_Officials()
        {
            // Starts as an empty list, so a failing query still produces an empty List rather than
            // null.
            IList<Adresse> addrList = new List<Adresse>();
            try
            {
                AdressenClass adrClass = new AdressenClass();
                addrList = adrClass.GetAdressen(AdressTyp.OF);
            }
            catch (Exception ex)
            {
                Util.WriteLog("RMHelper.GetAddresses_Officials: ERROR - " + ex.Message);
            }
            // ToList copies the store's IList into a new List, so callers may change the result
            // freely.
            return addrList.ToList<Adresse>();
        }

        public static string GetBlödeDoppelteRMMailAdresseWarumAuchImmer(string value)
        {
            string result = "";
            if (!string.IsNullOrEmpty(value))
            {
                string[] mails = value.Split(";".ToCharArray(), StringSplitOptions.RemoveEmptyEntries);
                result = (mails != null && mails.Length > 0) ? mails[0] : "";
            }
            return result;
        }

        /// <summary>
        /// Returns the reencryption password of a RM address record.
        /// </summary>
        /// <param name="rmAddress"></param>
        /// <returns></returns>
        public static string GetClientpostPassword(Adresse rmAddress)
        {
            string encPW = "";

            if (Check(rmAddress))
            {
                // The stored value is returned exactly as held in the record, with no decoding. If
                // the property is missing or is not a string, the result is "".
                encPW = rmAddress.GetProperty("sGMAPasswort") as string ?? "";
            }
            return encPW as string;
        }

        /// <summary>
        /// Return printable full name of a given RM address.
        /// </summary>
        /// <param name="rmAddress"></param>
        /// <param name="defaultText"></param>
        /// <returns></returns>
        public static string GetDisplayText(Adresse rmAddress, string defaultText, bool includeEMailAddress, bool useGoEMailAddress)
        {
            string display = "";
            string email = "";

            if (Check(rmAddress))
            {
                // A null name shows as "<LEER>". The trailing Trim also cleans names that have
                // padding.
                display = rmAddress.Nach_Vorname ?? "<LEER>";

                if (includeEMailAddress)
                {
                    email = GetEMailAddress(rmAddress, useGoEMailAddress);
                    if (!string.IsNullOrEmpty(email))
                    {
                        display += string.Format(" ({0})", email);
                    }
                }
            }
            else
            {
                // defaultText is returned as given, apart from the final Trim. A null defaultText
                // would make that Trim throw.
                display = defaultText;
            }

            return display.Trim();
        }

        /// <summary>
        /// Returns the (normal) EMail address of a RM address record.
        /// </summary>
        /// <param name="rmAddress"></param>
        /// <returns></returns>
        [Obsolete("Liefert nur die erste E-Mail aus der RM-Adresse. Für alle gespeicherten E-Mail Adressen, die Methode GetEMailAddresses(...) verwenden.")]
        public static string GetEMailAddress(Adresse rmAddress)
        {
            return GetEMailAddress(rmAddress, false);
        }

        /// <summary>
        /// Returns the (normal or "Go" app) EMail address of a RM address record.
        /// </summary>
        /// <param name="rmAddress"></param>
        /// <param name="useGoEMailAddress"></param>
        /// <returns></returns>
        [Obsolete("Liefert nur die erste E-Mail aus der RM-Adresse. Für alle gespeicherten E-Mail Adressen, die Methode GetEMailAddresses(...) verwenden.")]
        public static string GetEMailAddress(Adresse rmAddress, bool useGoEMailAddress)
        {
            // Empty rather than null when the record is invalid, so GetDisplayText can test it
            // with IsNullOrEmpty.
            string email = "";

            if (Check(rmAddress))
            {
                if (useGoEMailAddress)
                {
                    email = rmAddress.GetProperty("sGoAppEMail") as string ?? "";
                }
                else
                {
                    // The normal field may hold several addresses, and only the first is returned;
                    // GetEMailAddresses returns them all.
                    email = RMAddressHelper.GetBlödeDoppelteRMMailAdresseWarumAuchImmer(rmAddress.MAIL);
                }
            }

            return email;
        }

        /// <summary>
        /// Returns all EMail(s) addresses of an RM address record.
        /// </summary>
        /// <param name="rmAddress"></param>
        /// <returns></returns>
        public static List<string> GetEMailAddresses(Adresse rmAddress)
        {
            return GetEMailAddresses(rmAddress, false);
        }

        /// <summary>
        /// Returns all EMail(s) addresses or an RM address record, multiple addresses are separated by a semicolor.
        /// </summary>
        /// <param name="rmAddress"></param>
        /// <param name="useGoEMailAddress"></param>
        /// <returns></returns>
        public static List<string> GetEMailAddresses(Adresse rmAddress, bool useGoEMailAddress)
        {
            // Never null. An invalid record, or an empty or blank mail field, yields an empty
            // list.
            List<string> results = new List<string>();
            string email = "";

            if (Check(rmAddress))
            {
                // The Go field is treated as one address and is never split, even if it contains
                // semicolons.
                if (useGoEMailAddress)
                {
                    email = rmAddress.GetProperty("sGoAppEMail") as string ?? "";
                    if (!string.IsNullOrEmpty(email))
                    {
                        results.Add(email);
                    }
                }
                else if (!string.IsNullOrWhiteSpace(rmAddress.MAIL))
                {
                    results = rmAddress.MAIL.Trim().Split(";".ToCharArray(), StringSplitOptions.RemoveEmptyEntries).ToList<string>();
                }
            }

            return results;
        }

        /// <summary>
        /// Returns OMA EMail address of RM-AKTEIHolding if available.
        /// </summary>
        /// <param name="rmAddress"></param>
        /// <returns></returns>
        public static string GetOMAAddress(Adresse rmAddress)
        {
            string email = "";

            if (Check(rmAddress))
            {
                email = rmAddress.GetProperty("sAppAkteEMailAdresse") as string ?? "";
            }

            return email;
        }

        /// <summary>
        /// Returns encryption password of the OMA account to a given Address
        /// </summary>
        /// <param name="rmAddress"></param>
        /// <returns></returns>
        public static string GetOMAEncryptionPW(Adresse rmAddress)
        {
            string encPW = "";

            if (Check(rmAddress))
            {
                encPW = rmAddress.GetProperty("sAppAktePasswort") as string ?? "";
            }

            return encPW as string;
        }

        /// <summary>
        /// Gets the salutation form RM's Anredecode for frequently used entries.
        /// </summary>
        /// <param name="salutationKey"></param>
        /// <returns></returns>
        public static string GetSalutation(int salutationKey)
        {
            // Codes follow the Anredecode field. Code 9 and any unknown code give an empty
            // salutation.
            switch (salutationKey)
            {
                case 1: return "Herrn";
                case 2: return "Frau";
                case 3: return "Notar";
                // Reads the FirmaNicht switch from 32druck.ini on every call. When the switch is
                // set, company records get no "Firma" prefix.
                case 4: return RMHelper.GetRMINIValue("Allgemein", "FirmaNicht", false, "32druck.ini") ? "" : "Firma";
                case 5: return "Rechtsanwalt";
                case 6: return "Anwaltskanzlei";
                case 7: return "Rechtsanwältin";
                case 8: return "Eheleute";
                case 10: return "Notarin";
                default: return "";
            }
        }

        /// <summary>
        /// Checks if the given BaFin in member of EVS
        /// </summary>
        /// <param name="baFin"></param>
        /// <returns></returns>
        public static bool IsEVSMember(string baFin)
        {
            bool result = false;

            // Null or empty input returns false. Any non-empty input throws, so callers must be
            // ready for NotImplementedException.
            if (!string.IsNullOrEmpty(baFin))
            {
                throw new NotImplementedException("Funktion auskommentiert.");
            }

            return result;
        }

        /// <summary>
        /// Parses the given ERV number out of the given address note (special GK implementierung)
        /// </summary>
        /// <param name="addressNote"></param>
        /// <returns></returns>
        public static string ParseFor_BaFin(string addressNote)
        {
            string result = "";
            string search = "BaFin";

            if (!string.IsNullOrEmpty(addressNote) && addressNote.Contains(search))
            {
                // Only the first occurrence of "BaFin" is used, and the match is case-sensitive.
                int startIndex = addressNote.IndexOf(search) + search.Length;
                // Search for the start of the following number and end of the that number
                while (startIndex < addressNote.Length && !Char.IsDigit(addressNote[startIndex]))
                    startIndex++;
                // Takes the first run of digits after the keyword. Example: "BaFin-Nr.: 123456 x"
                // gives "123456". If no digit follows, the result is "".
                int endIndex = startIndex;
                while (endIndex < addressNote.Length && Char.IsDigit(addressNote[endIndex]))
                    endIndex++;

                if (endIndex > startIndex)
                    result = addressNote.Substring(startIndex, endIndex - startIndex).Trim();
            }

            return result;
        }

        /// <summary>
        /// Parses the given ERV number out of the given address note (special GK implementierung)
        /// </summary>
        /// <param name="addressNote"></param>
        /// <returns></returns>
        public static string ParseFor_ERVNumber(string addressNote, out string type)
        {
            // Both parsers always run, but a Govello or safe ID takes precedence over a GBK ID.
            // Type stays "" when neither is found.
            type = "";
            string result = "";

            string gbkid = RMAddressHelper.ParseFor_ERVNumber_GBKID(addressNote);
            string egvp = RMAddressHelper.ParseFor_ERVNumber_GovelloOrSafeID(addressNote);

            if (!string.IsNullOrEmpty(egvp))
            {
                result = egvp;
                type = "EGVP";
            }
            else if (!string.IsNullOrEmpty(gbkid))
            {
                result = gbkid;
                type = "GBK";
            }
            return result;
        }


        /// <summary>
        /// Parses the given ERV number out of the given address note (special GK implementierung)
        /// </summary>
        /// <param name="addressNote"></param>
        /// <returns></returns>
        public static string ParseFor_ERVNumber_GKZ(string addressNote)
        {
            string sKeyWord = "Gerichtskennzahl:";
            if (!string.IsNullOrEmpty(addressNote) && addressNote.IndexOf(sKeyWord, StringComparison.InvariantCultureIgnoreCase) != -1)
            {
                // Uses the last occurrence of the keyword and its whole rest of the note, then
                // cuts at the first separator.
                string gkz = addressNote.Substring(addressNote.LastIndexOf(sKeyWord, StringComparison.InvariantCultureIgnoreCase) + sKeyWord.Length).Trim();

                // Each cut keeps the text before the first space, comma, semicolon or line break.
                // Example: "Gerichtskennzahl: A12, Zimmer 3" gives "A12". Because the string was
                // trimmed first, a value that starts on the next line becomes "".
                if (gkz.Contains(" ")) { gkz = gkz.Substring(0, (gkz.IndexOf(" "))).Trim(); }
                if (gkz.Contains(",")) { gkz = gkz.Substring(0, (gkz.IndexOf(","))).Trim(); }
                if (gkz.Contains(";")) { gkz = gkz.Substring(0, (gkz.IndexOf(";"))).Trim(); }
                if (gkz.Contains("\r\n")) { gkz = gkz.Substring(0, (gkz.IndexOf("\r\n"))).Trim(); }
                if (gkz.Contains("\n")) { gkz = gkz.Substring(0, (gkz.IndexOf("\n"))).Trim(); }
                if (gkz.Contains("\r")) { gkz = gkz.Substring(0, (gkz.IndexOf("\r"))).Trim(); }

                return gkz;
            }
            return "";
        }


        /// <summary>
        /// Parses the given GovelloID out of the given address note (special GK implementierung)
        /// </summary>
        /// <param name="addressNote"></param>
        /// <returns></returns>
        public static string ParseFor_ERVNumber_GBKID(string addressNote)
        {
            try
            {
                // The trailing space is part of the keyword, so "GBK_ID:" does not match. The
                // matching ignores case.
                string sKeyWord = "GBK_ID ";
                if (!string.IsNullOrEmpty(addressNote) && addressNote.IndexOf(sKeyWord, StringComparison.InvariantCultureIgnoreCase) != -1)
                {
                    string gbkid = addressNote.Substring(addressNote.LastIndexOf(sKeyWord, StringComparison.InvariantCultureIgnoreCase) + sKeyWord.Length).Trim();

                    if (gbkid.Contains(" ")) { gbkid = gbkid.Substring(0, (gbkid.IndexOf(" "))).Trim(); }
                    if (gbkid.Contains(",")) { gbkid = gbkid.Substring(0, (gbkid.IndexOf(","))).Trim(); }
                    if (gbkid.Contains(";")) { gbkid = gbkid.Substring(0, (gbkid.IndexOf(";"))).Trim(); }
                    if (gbkid.Contains("\r\n")) { gbkid = gbkid.Substring(0, (gbkid.IndexOf("\r\n"))).Trim(); }
                    if (gbkid.Contains("\n")) { gbkid = gbkid.Substring(0, (gbkid.IndexOf("\n"))).Trim(); }
                    if (gbkid.Contains("\r")) { gbkid = gbkid.Substring(0, (gbkid.IndexOf("\r"))).Trim(); }

                    return gbkid;
                }
            }
            catch
            {
            }

            return "";
        }

        /// <summary>
        /// Parses the given GovelloIDs out of the given address note (special GK implementierung)
        /// </summary>
        /// <param name="addressNote"></param>
        /// <returns></returns>
        public static string ParseFor_ERVNumber_GovelloOrSafeID(string addressNote)
        {
            string sKeyWordGovello = "govello_ID ";
            // A safe ID wins over a Govello ID when a note contains both.
            string sKeyWordSafe = "safe_ID ";           // safe-XXX
            string eGVP = "";
            bool bIsSafebackChannel = false; //safe-

            if (!string.IsNullOrEmpty(addressNote))
            {
                if (addressNote.IndexOf(sKeyWordSafe, StringComparison.InvariantCultureIgnoreCase) != -1)
                {//zuerst Safeback
                    eGVP = addressNote.Substring(addressNote.LastIndexOf(sKeyWordSafe, StringComparison.InvariantCultureIgnoreCase) + sKeyWordSafe.Length).Trim();
                    bIsSafebackChannel = true;
                }
                else if (addressNote.IndexOf(sKeyWordGovello, StringComparison.InvariantCultureIgnoreCase) != -1)
                {// wenn nicht, dann "normal" Govello
                    eGVP = addressNote.Substring(addressNote.LastIndexOf(sKeyWordGovello, StringComparison.InvariantCultureIgnoreCase) + sKeyWordGovello.Length).Trim();
                }

                //Bereinigen
                if (eGVP.Contains(" ")) { eGVP = eGVP.Substring(0, (eGVP.IndexOf(" "))).Trim(); }
                if (eGVP.Contains(",")) { eGVP = eGVP.Substring(0, (eGVP.IndexOf(","))).Trim(); }
                if (eGVP.Contains(";")) { eGVP = eGVP.Substring(0, (eGVP.IndexOf(";"))).Trim(); }
                if (eGVP.Contains("\r\n")) { eGVP = eGVP.Substring(0, (eGVP.IndexOf("\r\n"))).Trim(); }
                if (eGVP.Contains("\n")) { eGVP = eGVP.Substring(0, (eGVP.IndexOf("\n"))).Trim(); }
                if (eGVP.Contains("\r")) { eGVP = eGVP.Substring(0, (eGVP.IndexOf("\r"))).Trim(); }

                if (string.IsNullOrEmpty(eGVP))
                    return "";
                else
                    return (bIsSafebackChannel) ? "safe-" + eGVP : "govello-" + eGVP;

            }
            else
                return "";
        }
    }

    /// <summary>
    /// Plain data holder. Every string defaults to "" and every number to 0, so unset fields are
    /// never null.
    /// </summary>
    public class RMAddressShortInfo
    {
        public string City { get; set; } = "";

        public string ClientpostPassword { get; set; } = "";

        public string DisplayText { get; set; } = "";

        public string EMail { get; set; } = "";

        public string FirstName { get; set; } = "";

        public string LastName { get; set; } = "";

        public string Name { get; set; } = "";

        public int RMAddressNumber { get; set; } = 0;

        public int RMCEncryption { get; set; } = 0;

        public string RMCPassword { get; set; } = "";

        public string Street { get; set; } = "";

        public string ZipCode { get; set; } = "";

        public string ZipCodeCity { get; set; } = "";
    }
}
