/*
 * Finds, caches and summarizes case files (clsAkte and adrAkte objects). It parses file numbers
 * out of free text with a regular expression. It reads single files through one shared
 * clsAktenroutinen instance and lists many files through disposable AdrInAkte instances. Single
 * reads go through GetReference. The GetBuffered... methods wrap that read in two static
 * dictionaries keyed by "number@poolpath", so the description, SB, client and short-info helpers
 * reuse one loaded object per pool. Each GetShortInfos* list method resets the base class's
 * progress and cancel state, loads files, reports progress per file and stops early once
 * OperationCanceled is true. The ...Async variants run the same method on the thread pool.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using System.IO;
using System.Threading.Tasks;
using galvolin.stm;
using galvolin.common.contracts;
using SELVOLIO.SA.Core;

namespace SELVOLIO.Central
{
    /// <summary>
    /// All members are static, so the reader object, both caches and the default data path are
    /// process-wide state shared by every caller. Progress and cancel handling come from
    /// RMHelperBase.
    /// </summary>
    public class RMReferenceHelper : RMHelperBase
    {
        #region private
        // Private Variablen
        private static clsAktenroutinen _rmReferenceRoutines = null;
        /// <summary>
        /// Loaded case files keyed as "referenceNumber@poolPath". Only successful reads are added,
        /// and no code here removes entries, so a cached object lives for the rest of the process.
        /// </summary>
        private static Dictionary<string, clsAkte> _bufferedReferences = null;
        /// <summary>
        /// Short-info objects keyed the same way as _bufferedReferences. They are filled by
        /// GetBufferedReferenceShortInfo.
        /// </summary>
        private static Dictionary<string, RMReferenceShortInfo> _bufferedReferenceShortInfos = null;
        /// <summary>
        /// The data path read once when the type is first used. Overloads without a datPath
        /// argument fall back to it, except the GetShortInfos* family, which call
        /// RMHelper.GetDatPath() on each call.
        /// </summary>
        private static string _rmDatPath = "";
        #endregion

        /// <summary>
        /// Runs once before the first static member is used, so the reader, both caches and the
        /// default path exist before any lookup.
        /// </summary>
        static RMReferenceHelper()
        {
            _rmReferenceRoutines = new clsAktenroutinen();
            _bufferedReferences = new Dictionary<string, clsAkte>();
            _bufferedReferenceShortInfos = new Dictionary<string, RMReferenceShortInfo>();
            _rmDatPath = RMHelper.GetDatPath();
        }

        /// <summary>
        /// Used by GetReference to decide whether a read result counts as a file. A non-empty
        /// sAktennummer is enough. The trust-relationship branch accepts a file that has no number
        /// but carries a non-empty no-permission text, and GetReference then fills in the requested
        /// number. A null reference yields false.
        /// </summary>
        public static bool Check(clsAkte reference)
        {
            bool exist = false;
            if (reference != null)
            {
                if (!string.IsNullOrEmpty(reference.sAktennummer))
                {
                    exist = true;
                }
                else if (reference.Vertrauensstellung != null && reference.Vertrauensstellung.Vorhanden && !string.IsNullOrEmpty(reference.Vertrauensstellung.BerechtigungenAktuellerBenutzer.TextVorschlagKeineBerechtigungAktendaten))
                {
                    // Die Akte existiert in der Sache nicht, aber es gibt eine Vertrauensstellung wo der Datenzugriff verboten ist.
                    // Damit kann die Akte verfolgt und im Erfassungsbogen zugeordnet werden.
                    exist = true;
                }
            }
            return exist;
        }

        /// <summary>
        /// An adrAkte counts as present only when it is non-null and its Akte number is non-empty.
        /// </summary>
        public static bool Check(adrAkte reference)
        {
            return reference != null && !string.IsNullOrEmpty(reference.Akte);
        }

        /// <summary>
        /// Prüft ob eine gültige Aktennummer im Parameter value enthalten ist.
        /// </summary>
        /// <param name="value">Zu durchsuchender Wert</param>
        /// <returns>Ergebnis der Prüfung</returns>
        [Obsolete()]
        public static bool ContainsRMReferenceNumber(string value)
        {
            // Discards the parsed number and keeps only the yes/no answer of the overload below.
            string referenceNumber = "";
            return ContainsRMReferenceNumber(value, out referenceNumber);
        }
        [Obsolete()]
        public static bool ContainsRMReferenceNumber(string value, out string referenceNumber)
        {
            // Fixes the legacy behaviour: only "/" is accepted as separator and the separator must
            // be present, so "146/18" matches but "14618" does not.
            string prefix, suffix, separator;
            RMReferenceNumber reference = null;
            referenceNumber = "";
            if (ContainsRMReferenceNumber(value, "/", true, out reference, out prefix, out suffix, out separator))
            {
                referenceNumber = reference.Number;
                return true;
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// Convenience overload that drops prefix, suffix and separator and returns only the parsed
        /// number.
        /// </summary>
        public static bool ContainsRMReferenceNumber(string value, string allowedSeparators, bool separarorRequired, out RMReferenceNumber referenceNumber)
        {
            string prefix, suffix, separator;
            return ContainsRMReferenceNumber(value, allowedSeparators, separarorRequired, out referenceNumber, out prefix, out suffix, out separator);
        }
        /// <summary>
        /// Same as above but also hands back the text that follows the number.
        /// </summary>
        public static bool ContainsRMReferenceNumber(string value, string allowedSeparators, bool separarorRequired, out RMReferenceNumber referenceNumber, out string suffix)
        {
            string prefix, separator;
            return ContainsRMReferenceNumber(value, allowedSeparators, separarorRequired, out referenceNumber, out prefix, out suffix, out separator);
        }
        /// <summary>
        /// Prüft ob eine gültige Aktennummer im Parameter value enthalten ist.
        /// </summary>
        /// <param name="value">Zu durchsuchender Wert.</param>
        /// <param name="allowedSeparators">Liste der erlaubten Trennsymbole innerhalb der Aktenummer.</param>
        /// <param name="separarorRequired">Gibt an, ob ein Trenner zwischen den einzelnen Bestandteilen der Aktennummer zwingend erforderlich ist.</param>
        /// <param name="referenceNumber">Ermittelte Aktennummer.</param>
        /// <param name="prefix">Vor der Aktennummer stehenden Text.</param>
        /// <param name="suffix">Hinter der Aktennummer stehenden Text.</param>
        /// <param name="separator">Für die Aktennummer genutztes Trennsymbol.</param>
        /// <returns>Ergebnis der Prüfung.</returns>
        public static bool ContainsRMReferenceNumber(string value, string allowedSeparators, bool separarorRequired, out RMReferenceNumber referenceNumber, out string prefix, out string suffix, out string separator)
        {
            // Stays null unless a match is found, so callers that ignore the return value still
            // see no number.
            referenceNumber = null;
            // An empty or null separator list falls back to "/", the separator the rest of the
            // code normalizes to.
            if (string.IsNullOrEmpty(allowedSeparators)) allowedSeparators = "/";
            // Inside a character class an unescaped "-" between two characters forms a range.
            // Regex.Escape leaves "-" alone, so any "-" is removed and appended once as "\-" at
            // the end. For example, "-/" becomes the class "[/\-]".
            string allowedSeparatorsRegex = allowedSeparators.Contains("-") ? Regex.Escape(allowedSeparators.Replace("-", "")) + "\\-" : Regex.Escape(allowedSeparators);
            // When the separator is optional, the "?" quantifier on the group lets digits follow
            // each other directly. The length check below then rejects runs that are too short.
            string requiredOrNot = separarorRequired ? "" : "?";
            string separatorGrp = "(?<separator>[" + allowedSeparatorsRegex + "])" + requiredOrNot;
            // The number is 1 to 5 serial digits, a separator, 1 to 4 year digits, and optionally
            // "-" plus 1 to 3 subreference digits. For example, "146/18-1" gives serial 146,
            // separator "/", year 18 and subreference 1.
            string referenceGrp = "(?<reference>(?<serial>\\d{1,5})" + separatorGrp + "(?<year>\\d{1,4})(-(?<subreference>\\d{1,3}))?)";
            // The prefix must end in a space, so a number glued to preceding letters is not found.
            // Trace "Akte 146/18-1 Test": the greedy prefix backtracks to "Akte ", reference is
            // "146/18-1" and suffix is " Test". After trimming, prefix is "Akte" and suffix is
            // "Test".
            string rm = "^(?<prefix>.* )?" + referenceGrp + "(?<suffix>.*)?$";
            Match m = Regex.Match(value, rm, RegexOptions.IgnoreCase);
            // The reference must be longer than two characters after trimming. The shortest
            // accepted form is one digit, separator, one digit, such as "1/2". With an optional
            // separator, a bare "12" is rejected.
            bool valid = m.Success && !string.IsNullOrEmpty(m.Groups["reference"].Value) && m.Groups["reference"].Value.Trim().Length > 2;
            // Prefix, suffix and separator are all trimmed and are set to "" when there is no
            // match, so the out values are never null.
            string number = valid ? m.Groups["reference"].Value.Trim() : "";
            prefix = valid ? m.Groups["prefix"].Value.Trim() : "";
            suffix = valid ? m.Groups["suffix"].Value.Trim() : "";
            separator = valid ? m.Groups["separator"].Value.Trim() : "";
            if (valid)
            {
                // The stored number always uses "/" as its separator. Only numbers matched with
                // another separator are rewritten.
                if (!string.IsNullOrEmpty(separator) && separator != "/")
                {
                    // The check looks only at the second-to-last character, so it applies when the
                    // subreference has one digit. Example: "0146-18-1" becomes "0146/18/1" after
                    // Replace, and the second-to-last slash is then set back to "-", giving
                    // "0146/18-1".
                    if (separator == "-" && number.Length > 1 && number[number.Length - 2] == '-')
                    {
                        // Der "-" Charakter ist fast immer auch der "Unterakten Trenner" (z. B. bei 5/2018-1)
                        // Wenn der letzte "-" (im Beispiel 0146/18-1) aber von der Regular Expression als "/" erkannt wird, soll das "/" als Trenner interpretert werden und der "-" erhalten bleiben.
                        number = number.Replace(separator, "/");
                        StringBuilder sb = new StringBuilder(number);
                        sb[number.Length - 2] = '-';
                        number = sb.ToString();
                    }
                    else
                    {
                        // Any other separator is replaced everywhere. For example, "0146.18"
                        // matched with "." becomes "0146/18".
                        number = number.Replace(separator, "/");
                    }
                }
                // The normalized string is handed to RMReferenceNumber. Success also requires that
                // object to report a non-empty Number.
                referenceNumber = new RMReferenceNumber(number);
            }
            return valid && referenceNumber != null && !string.IsNullOrEmpty(referenceNumber.Number);
        }

        /// <summary>
        /// True only for a number ending in "/50" whose running number resolves to a non-empty user
        /// name through RMHelper.GetRMUserName. Any exception while parsing or resolving is
        /// swallowed and yields false.
        /// </summary>
        public static bool Exist50ReferenceRMUser(string referenceNumber)
        {
            bool exist = false;
            try
            {
                if (Is50Reference(referenceNumber))
                {
                    // The flags passed here are (false, false), while GetRMUserNameFrom50Reference
                    // uses (true, false) for the same kind of number.
                    clsAktennummer rmReferenceNumber = new clsAktennummer(referenceNumber, false, false);
                    exist = !string.IsNullOrEmpty(RMHelper.GetRMUserName(rmReferenceNumber.LaufendeNummer));
                }
            }
            catch
            {
            }
            return exist;
        }

        #region GetAdrInAkte

        /// <summary>
        /// ACHTUNG: Beim AdrInAkte muss anschließend auch ein "using" folgen.
        /// </summary>
        /// <param name="poolShortcut"></param>
        /// <returns></returns>
        public static AdrInAkte GetAdrInAkte(string poolShortcut)
        {
            // With a pool shortcut, the shortcut itself goes to the AdrInAkte constructor. Without
            // one, the default data path captured at type initialization is used. The caller owns
            // the returned object and must dispose it.
            return !string.IsNullOrEmpty(poolShortcut) ? new AdrInAkte(poolShortcut) : new AdrInAkte(false, _rmDatPath);
        }

        /// <summary>
        /// ACHTUNG: Beim AdrInAkte muss anschließend auch ein "using" folgen.
        /// </summary>
        /// <param name="datPath"></param>
        /// <param name="poolShortcut"></param>
        /// <returns></returns>
        public static AdrInAkte GetAdrInAkte(string datPath, string poolShortcut)
        {
            // Unlike the one-argument overload, this resolves the shortcut to a pool path first,
            // so both pool-path based calls and default reads go through the same constructor.
            string poolPFad = RMHelper.GetPoolPath(datPath, poolShortcut);
            return new AdrInAkte(false, poolPFad);
        }
        #endregion

        #region Buffer		

        #region Reference

        /// <summary>
        /// Returns the cached or freshly read file, or null when it cannot be read; uses the
        /// default data path.
        /// </summary>
        public static clsAkte GetBufferedReference(string poolShortcut, string referenceNumber)
        {
            clsAkte reference = null;
            return GetBufferedReference(_rmDatPath, poolShortcut, referenceNumber, out reference) ? reference : null;
        }

        /// <summary>
        /// Same as above with an explicit data path; the bool result is folded into a null check.
        /// </summary>
        public static clsAkte GetBufferedReference(string datPath, string poolShortcut, string referenceNumber)
        {
            clsAkte reference = null;
            return GetBufferedReference(datPath, poolShortcut, referenceNumber, out reference) ? reference : null;
        }

        /// <summary>
        /// Bool form on the default data path; reference is null whenever false is returned.
        /// </summary>
        public static bool GetBufferedReference(string poolShortcut, string referenceNumber, out clsAkte reference)
        {
            return GetBufferedReference(_rmDatPath, poolShortcut, referenceNumber, out reference);
        }

        /// <summary>
        /// Lazily fills _bufferedReferences. A hit returns the cached object without rereading. A
        /// miss calls GetReference and caches only a non-null result, so a file that cannot be read
        /// is read again on every call. Exceptions inside the lookup are swallowed and reported as
        /// false.
        /// </summary>
        public static bool GetBufferedReference(string datPath, string poolShortcut, string referenceNumber, out clsAkte reference)
        {
            bool result = false;
            // The key combines the number with the resolved pool path, so the same number in two
            // pools gives two entries. It is built before the try block, so an exception from
            // GetPoolPath reaches the caller.
            string key = $"{referenceNumber}@{RMHelper.GetPoolPath(datPath, poolShortcut)}";
            reference = null;
            try
            {
                if (!string.IsNullOrEmpty(referenceNumber))
                {
                    // Two separate checks let the miss path store the fresh object and then fall
                    // through to the shared read below.
                    if (!_bufferedReferences.ContainsKey(key))
                    {
                        clsAkte tmpReference = GetReference(datPath, poolShortcut, referenceNumber);
                        if (tmpReference != null)
                        {
                            _bufferedReferences.Add(key, tmpReference);
                        }
                    }
                    // Still absent here means GetReference returned null, and the method answers
                    // false.
                    if (_bufferedReferences.ContainsKey(key))
                    {
                        reference = _bufferedReferences[key];
                        result = true;
                    }
                }
            }
            catch
            {
            }
            return result;
        }

        #endregion

        #region ReferenceShortInfo

        /// <summary>
        /// Null when the file cannot be read; otherwise the cached short info, built from the
        /// default data path.
        /// </summary>
        public static RMReferenceShortInfo GetBufferedReferenceShortInfo(string poolShortcut, string referenceNumber)
        {
            RMReferenceShortInfo referenceShortInfo = null;
            return GetBufferedReferenceShortInfo(_rmDatPath, poolShortcut, referenceNumber, out referenceShortInfo) ? referenceShortInfo : null;
        }

        /// <summary>
        /// Same as above with an explicit data path.
        /// </summary>
        public static RMReferenceShortInfo GetBufferedReferenceShortInfo(string datPath, string poolShortcut, string referenceNumber)
        {
            RMReferenceShortInfo referenceShortInfo = null;
            return GetBufferedReferenceShortInfo(datPath, poolShortcut, referenceNumber, out referenceShortInfo) ? referenceShortInfo : null;
        }

        /// <summary>
        /// Bool form on the default data path.
        /// </summary>
        public static bool GetBufferedReferenceShortInfo(string poolShortcut, string referenceNumber, out RMReferenceShortInfo referenceShortInfo)
        {
            return GetBufferedReferenceShortInfo(_rmDatPath, poolShortcut, referenceNumber, out referenceShortInfo);
        }

        /// <summary>
        /// Caches short infos the same way GetBufferedReference caches files. A miss builds the
        /// info through GetReferenceShortInfo, which itself goes through GetBufferedReference, so a
        /// miss fills both caches. A null result is not cached. Exceptions are swallowed and yield
        /// false.
        /// </summary>
        public static bool GetBufferedReferenceShortInfo(string datPath, string poolShortcut, string referenceNumber, out RMReferenceShortInfo referenceShortInfo)
        {
            bool result = false;
            // Same "number@poolPath" key format as _bufferedReferences, and also built outside the
            // try block.
            string key = referenceNumber + "@" + RMHelper.GetPoolPath(datPath, poolShortcut);
            referenceShortInfo = null;
            try
            {
                if (!string.IsNullOrEmpty(referenceNumber))
                {
                    // On a miss the result and the out value are set directly, because the else
                    // branch handles only cache hits.
                    if (!_bufferedReferenceShortInfos.ContainsKey(key))
                    {
                        RMReferenceShortInfo tmpReferenceShortInfo = GetReferenceShortInfo(datPath, poolShortcut, referenceNumber);
                        if (tmpReferenceShortInfo != null)
                        {
                            _bufferedReferenceShortInfos.Add(key, tmpReferenceShortInfo);
                            referenceShortInfo = tmpReferenceShortInfo;
                            result = true;
                        }
                    }
                    else
                    {
                        referenceShortInfo = _bufferedReferenceShortInfos[key];
                        result = true;
                    }
                }
            }
            catch
            {
            }
            return result;
        }

        #endregion

        #endregion

        #region GetReferenceLongDescription
        /// <summary>
        /// Returns "" when the method below fails, which happens only for an empty number or an
        /// exception.
        /// </summary>
        public static string GetBufferedLongDescription(string poolShortcut, string referenceNumber)
        {
            string referenceLongDescription = "";
            return GetBufferedLongDescription(_rmDatPath, poolShortcut, referenceNumber, out referenceLongDescription) ? referenceLongDescription : "";
        }

        /// <summary>
        /// Bool form on the default data path.
        /// </summary>
        public static bool GetBufferedLongDescription(string poolShortcut, string referenceNumber, out string referenceLongDescription)
        {
            return GetBufferedLongDescription(_rmDatPath, poolShortcut, referenceNumber, out referenceLongDescription);
        }

        /// <summary>
        /// Returns true for any non-empty number, even when no file exists. In that case a
        /// placeholder is returned: "&lt;Benutzerakte&gt;" for numbers ending in "/50", otherwise
        /// "&lt;Akte nicht angelegt&gt;". An existing file with an empty long description also gets
        /// a placeholder.
        /// </summary>
        public static bool GetBufferedLongDescription(string datPath, string poolShortcut, string referenceNumber, out string referenceLongDescription)
        {
            bool result = false;
            string tmpLongDescription = "";
            referenceLongDescription = "";
            try
            {
                if (!string.IsNullOrEmpty(referenceNumber))
                {
                    // GetReferenceLongDescription returns the "" default for a missing file, so an
                    // unread file and an empty description both reach the fallback.
                    tmpLongDescription = GetReferenceLongDescription(GetBufferedReference(datPath, poolShortcut, referenceNumber), "");
                    if (!string.IsNullOrEmpty(tmpLongDescription))
                    {
                        referenceLongDescription = tmpLongDescription;
                    }
                    else
                    {
                        // Is50Reference is a plain "/50" suffix test, so "12/50" gets the
                        // user-file placeholder and "12/500" does not.
                        if (Is50Reference(referenceNumber))
                        {
                            referenceLongDescription = "<Benutzerakte>";
                        }
                        else
                        {
                            referenceLongDescription = "<Akte nicht angelegt>";
                        }
                    }
                    result = true;
                }
            }
            catch
            {
            }
            return result;
        }
        #endregion

        #region GetReferenceShortDescription
        /// <summary>
        /// Returns "" when the method below fails, which happens only for an empty number or an
        /// exception.
        /// </summary>
        public static string GetBufferedShortDescription(string poolShortcut, string referenceNumber)
        {
            string referenceShortDescription = "";
            return GetBufferedShortDescription(_rmDatPath, poolShortcut, referenceNumber, out referenceShortDescription) ? referenceShortDescription : "";
        }

        /// <summary>
        /// Bool form on the default data path.
        /// </summary>
        public static bool GetBufferedShortDescription(string poolShortcut, string referenceNumber, out string referenceShortDescription)
        {
            return GetBufferedShortDescription(_rmDatPath, poolShortcut, referenceNumber, out referenceShortDescription);
        }

        /// <summary>
        /// Mirrors GetBufferedLongDescription but uses the short description, including its
        /// setting-dependent choice of field. A missing file or an empty description leads to the
        /// same two placeholders, and any non-empty number returns true.
        /// </summary>
        public static bool GetBufferedShortDescription(string datPath, string poolShortcut, string referenceNumber, out string referenceShortDescription)
        {
            bool result = false;
            string tmpShortDescription = "";
            referenceShortDescription = "";
            try
            {
                if (!string.IsNullOrEmpty(referenceNumber))
                {
                    tmpShortDescription = GetReferenceShortDescription(GetBufferedReference(datPath, poolShortcut, referenceNumber), "");
                    if (!string.IsNullOrEmpty(tmpShortDescription))
                    {
                        referenceShortDescription = tmpShortDescription;
                    }
                    else
                    {
                        if (Is50Reference(referenceNumber))
                        {
                            referenceShortDescription = "<Benutzerakte>";
                        }
                        else
                        {
                            referenceShortDescription = "<Akte nicht angelegt>";
                        }
                    }
                    result = true;
                }
            }
            catch
            {
            }
            return result;
        }
        #endregion

        #region GetReference
        /// <summary>
        /// Bitte die Überladung GetReference(string datPath, string poolShortcut, string referenceNumber) verwenden
        /// </summary>
        /// <param name="referenceNumber"></param>
        /// <param name="poolShortcut"></param>
        /// <returns></returns>
        [Obsolete("Bitte die Überladung GetReference(string datPath, string poolShortcut, string referenceNumber) verwenden", true)]
        public static clsAkte GetReference(string referenceNumber, string poolShortcut)
        {
            // Forwards to the three-path overload with the default data path. Note that this
            // overload takes the number before the shortcut.
            return GetReference(_rmDatPath, poolShortcut, referenceNumber);
        }
        /// <summary>
        /// Liest eine Akte
        /// </summary>
        /// <param name="poolShortcut"></param>
        /// <param name="referenceNumber"></param>
        /// <param name="includeParticipants">legt fest, ob Beteiligte gelesen werden, dies ist der häufigste Fall, sollte hier explizit mitgegeben werden</param>
        /// <returns></returns>
        public static clsAkte GetReference(string poolShortcut, string referenceNumber, bool includeParticipants)
        {
            // Default data path variant that keeps the caller's choice of participant loading.
            return GetReference(_rmDatPath, poolShortcut, referenceNumber, includeParticipants);
        }

        public static clsAkte GetReference(string datPath, string poolShortcut, string referenceNumber)
        {
            // Reads with participants included, and is the path the buffered lookups use.
            return GetReference(datPath, poolShortcut, referenceNumber, true);           
        }

        /// <summary>
        /// Liest eine Akte
        /// </summary>
        /// <param name="datPath"></param>
        /// <param name="poolShortcut"></param>
        /// <param name="referenceNumber"></param>
        /// <param name="includeParticipants">legt fest, ob Beteiligte gelesen werden, dies ist der häufigste Fall, sollte hier explizit mitgegeben werden</param>
        /// <returns></returns>
        public static clsAkte GetReference(string datPath, string poolShortcut, string referenceNumber, bool includeParticipants)
        {
            // Stays null for failed or rejected reads, so callers only see a value that passed
            // Check.
            clsAkte result = null;
            clsAkte tmpReference = null;
            try
            {
                
                // The pool is set on the shared static reader for this call only. The finally
                // block always resets it to "", so a later read is not aimed at this pool.
                _rmReferenceRoutines.sAlternativerPool = RMHelper.GetPoolPath(datPath, poolShortcut);
                // The two read modes differ only in the first flag combined with
                // lese_personencodes. The enum values are ORed as ints and cast back to
                // raEnumlleseart.
                if (includeParticipants)
                {
                    // jetzt über Param steuerbar.
                    tmpReference = _rmReferenceRoutines.getakte_net(referenceNumber, (clsAktenroutinen.raEnumlleseart)((int)clsAktenroutinen.raEnumlleseart.lese_beteso | (int)clsAktenroutinen.raEnumlleseart.lese_personencodes), false);
                }
                else
                {
                    // Und bei 'false' beteiligteso weglassen.
                    tmpReference = _rmReferenceRoutines.getakte_net(referenceNumber, (clsAktenroutinen.raEnumlleseart)((int)clsAktenroutinen.raEnumlleseart.lese_fuellverfolgte | (int)clsAktenroutinen.raEnumlleseart.lese_personencodes), false);
                }
                // Check also accepts a file with no number when a trust relationship forbids data
                // access. Such an object is kept rather than dropped.
                if (Check(tmpReference))
                {
                    // Gives a file accepted only through the trust-relationship rule the number it
                    // was requested under, so later key and display code sees a number.
                    if (string.IsNullOrEmpty(tmpReference.sAktennummer))
                    {
                        tmpReference.sAktennummer = referenceNumber;
                    }
                    result = tmpReference;
                }
            }
            catch (Exception ex)
            {
                // Errors are logged with the full exception text and null is returned instead of
                // propagating.
                Util.WriteLog(string.Format("ERROR (RMReferenceHelper.GetReference): {0}", ex));
            }
            finally
            {
                _rmReferenceRoutines.sAlternativerPool = "";
            }
            return result;
        }
        #endregion

        #region GetClientAddressNumbers

        /// <summary>
        /// Client addresses of a file read through the default data path and the buffer.
        /// </summary>
        public static List<int> GetClientAddressNumbers(string poolShortcut, string referenceNumber)
        {
            return GetClientAddressNumbers(_rmDatPath, poolShortcut, referenceNumber);
        }

        /// <summary>
        /// Uses the pool and number stored in the short info but always the default data path, not
        /// the path the info was originally built with.
        /// </summary>
        public static List<int> GetClientAddressNumbers(RMReferenceShortInfo reference)
        {
            return GetClientAddressNumbers(GetBufferedReference(_rmDatPath, reference.PoolShortcut, reference.Reference.Number));
        }

        public static List<int> GetClientAddressNumbers(string datPath, string poolShortcut, string referenceNumber)
        {
            return GetClientAddressNumbers(GetBufferedReference(datPath, poolShortcut, referenceNumber));
        }

        /// <summary>
        /// Collects lAdressnummer of every participant whose role is raBeteiligtenartMandant, in
        /// collection order. Duplicates are kept. A null file, a null participant collection or one
        /// with no clients gives an empty list, never null.
        /// </summary>
        public static List<int> GetClientAddressNumbers(clsAkte rmReference)
        {
            List<int> list = new List<int>();
            if (rmReference != null && rmReference.colAktenbeteiligte != null && rmReference.colAktenbeteiligte.Count > 0)
            {
                foreach (clsAktenbeteiligter participant in rmReference.colAktenbeteiligte)
                {
                    if (participant != null && participant.lBeteiligtenArt == RABeteiligtenArt.raBeteiligtenartMandant)
                    {
                        list.Add(participant.lAdressnummer);
                    }
                }
            }
            return list;
        }
        #endregion

        #region GetReferenceShortInfo

        /// <summary>
        /// Builds a fresh short info from the buffered file, combining short description, long
        /// description and SB list. Returns null when the file cannot be read. The number is stored
        /// as passed, not as held by the file.
        /// </summary>
        public static RMReferenceShortInfo GetReferenceShortInfo(string datPath, string poolShortcut, string referenceNumber)
        {
            RMReferenceShortInfo referenceShortInfo = null;
            clsAkte reference = GetBufferedReference(datPath, poolShortcut, referenceNumber);
            if (reference != null)
            {
                referenceShortInfo = new RMReferenceShortInfo(poolShortcut, referenceNumber, GetReferenceShortDescription(reference, ""), GetReferenceLongDescription(reference, ""), GetReferenceSBs(reference));
            }
            return referenceShortInfo;
        }
        #endregion

        #region GetReferenceLongDescription
        /// <summary>
        /// Long description via the buffer on the default data path.
        /// </summary>
        public static string GetReferenceLongDescription(string poolShortcut, string referenceNumber, string defaultText)
        {
            return GetReferenceLongDescription(GetBufferedReference(_rmDatPath, poolShortcut, referenceNumber), defaultText);
        }

        /// <summary>
        /// Same as above with an explicit data path.
        /// </summary>
        public static string GetReferenceLongDescription(string datPath, string poolShortcut, string referenceNumber, string defaultText)
        {
            return GetReferenceLongDescription(GetBufferedReference(datPath, poolShortcut, referenceNumber), defaultText);
        }

        public static string GetReferenceLongDescription(clsAkte reference, string defaultText)
        {
            // defaultText is used only for a missing file. An existing file with a null
            // description gives "".
            return reference == null ? defaultText : (reference.sAktenlangbezeichnung ?? "");
        }
        #endregion

        #region GetReferenceReferatString

        /// <summary>
        /// Referat text via the buffer on the default data path.
        /// </summary>
        public static string GetReferenceReferatString(string poolShortcut, string referenceNumber, string defaultText)
        {
            return GetReferenceReferatString(GetBufferedReference(poolShortcut, referenceNumber), defaultText);
        }

        public static string GetReferenceReferatString(clsAkte reference, string defaultText)
        {
            // A missing file or a Referat of 0 yields defaultText.
            string result = defaultText;
            if (reference != null && reference.lReferat != 0)
            {
                string tmp = reference.lReferat.ToString();
                // One-digit values are left-padded with "0": 5 becomes "05", and 12 stays "12".
                result = tmp.Length == 1 ? "0" + tmp : tmp;
            }
            return result;
        }
        #endregion

        #region GetReferenceSB

        /// <summary>
        /// Bitte 'GetReferenceSBs' verwenden, da einer Akte mehrere SBs zugeordnet sein können
        /// </summary>
        /// <param name="poolShortcut"></param>
        /// <param name="referenceNumber"></param>
        /// <returns></returns>
        [Obsolete("Bitte 'GetReferenceSBs' verwenden, da einer Akte mehrere SBs zugeordnet sein können", true)]
        public static string GetReferenceSB(string poolShortcut, string referenceNumber)
        {
            // Forwards to the clsAkte overload through the buffer; the attribute makes every call
            // a compile error.
            return GetReferenceSB(GetBufferedReference(poolShortcut, referenceNumber));
        }

        /// <summary>
        /// Bitte 'GetReferenceSBs' verwenden, da einer Akte mehrere SBs zugeordnet sein können
        /// </summary>
        /// <param name="reference"></param>
        /// <returns></returns>
        [Obsolete("Bitte 'GetReferenceSBs' verwenden, da einer Akte mehrere SBs zugeordnet sein können", true)]
        public static string GetReferenceSB(clsAkte reference)
        {
            // Returns only the single trimmed sAktensachbearbeiter, or "" for a missing file or
            // empty value.
            return reference == null ? "" : (!string.IsNullOrEmpty(reference.sAktensachbearbeiter) ? reference.sAktensachbearbeiter.Trim() : "");
        }
        #endregion

        #region GetReferenceSBs

        /// <summary>
        /// SB list of a file read through the buffer; an unreadable file gives an empty list.
        /// </summary>
        public static List<string> GetReferenceSBs(string datPath, string poolShortcut, string referenceNumber)
        {
            return GetReferenceSBs(GetBufferedReference(datPath, poolShortcut, referenceNumber));
        }

        /// <summary>
        /// Prefers the colSBsZurAkte collection. Only when that collection is null or empty does it
        /// fall back to the single sAktensachbearbeiter field, trimmed. A null file gives an empty
        /// list.
        /// </summary>
        public static List<string> GetReferenceSBs(clsAkte reference)
        {
            List<string> sbList = new List<string>();
            if (reference != null)
            {
                if (reference.colSBsZurAkte == null || reference.colSBsZurAkte.Count == 0)
                {
                    if (!string.IsNullOrEmpty(reference.sAktensachbearbeiter))
                    {
                        sbList.Add(reference.sAktensachbearbeiter.Trim());
                    }
                }
                else
                {
                    // Sorts the file's own collection in place with the ranking comparer. The new
                    // order stays on the object, including cached instances in
                    // _bufferedReferences.
                    reference.colSBsZurAkte.Sort(new clsSBsZurAkteRangfolgeComparer(false));
                    // Entries are copied untrimmed, and a null name becomes "", so the list has
                    // one entry per collection item.
                    sbList.AddRange(reference.colSBsZurAkte.Select(n => n.sAktensachbearbeiter == null ? "" : n.sAktensachbearbeiter));
                }
            }
            return sbList;
        }

        /// <summary>
        /// An adrAkte carries one SB value, so the list has at most one trimmed entry.
        /// </summary>
        public static List<string> GetReferenceSBs(adrAkte adrReference)
        {
            List<string> sbList = new List<string>();
            if (adrReference != null && !string.IsNullOrEmpty(adrReference.SB))
            {
                sbList.Add(adrReference.SB.Trim());
            }
            return sbList;
        }
        #endregion

        #region GetReferenceSBName

        /// <summary>
        /// Bitte 'GetReferenceSBs' verwenden, da einer Akte mehrere SBs zugeordnet sein können
        /// </summary>
        /// <param name="poolShortcut"></param>
        /// <param name="referenceNumber"></param>
        /// <returns></returns>
        [Obsolete("Da einer Akte mehrere SBs zugeordnet sein können, funktioniert diese Funktion bisher nur bei Dateibasierter Datenhaltung (nicht bei SQL)", true)]
        public static string GetReferenceSBName(string poolShortcut, string referenceNumber)
        {
            // Forwards to the clsAkte overload through the buffer; the attribute makes every call
            // a compile error.
            return GetReferenceSBName(GetBufferedReference(poolShortcut, referenceNumber));
        }

        /// <summary>
        /// Bitte 'GetReferenceSBs' verwenden, da einer Akte mehrere SBs zugeordnet sein können
        /// </summary>
        /// <param name="reference"></param>
        /// <returns></returns>
        [Obsolete("Da einer Akte mehrere SBs zugeordnet sein können, funktioniert diese Funktion bisher nur bei Dateibasierter Datenhaltung (nicht bei SQL)", true)]
        public static string GetReferenceSBName(clsAkte reference)
        {
            // Returns the trimmed sAktensachbearbeiterBezeichnung, or "" for a missing file or
            // empty value.
            return reference == null ? "" : (!string.IsNullOrEmpty(reference.sAktensachbearbeiterBezeichnung) ? reference.sAktensachbearbeiterBezeichnung.Trim() : "");
        }
        #endregion

        #region GetReferenceShortCut

        /// <summary>
        /// Shortcut via the buffer on the default data path.
        /// </summary>
        public static string GetReferenceShortCut(string poolShortcut, string referenceNumber, string defaultText)
        {
            return GetReferenceShortCut(GetBufferedReference(poolShortcut, referenceNumber), defaultText);
        }

        public static string GetReferenceShortCut(clsAkte reference, string defaultText)
        {
            // Unlike the other getters, a missing file returns "" and defaultText is used only for
            // an existing file with an empty sAktenkennzeichen.
            return reference != null ? (string.IsNullOrEmpty(reference.sAktenkennzeichen) ? defaultText : reference.sAktenkennzeichen) : "";
        }

        #endregion

        #region GetReferenceShortcutShortInfos

        /// <summary>
        /// Lists every defined file shortcut with its description, read fresh on each call without
        /// caching.
        /// </summary>
        public static List<RMReferenceShortcutShortInfo> GetReferenceShortcutShortInfos()
        {
            List<RMReferenceShortcutShortInfo> result = new List<RMReferenceShortcutShortInfo>();
            galvolin.stm.Akten.ColAktenkennzeichen kurzzeichen = new galvolin.stm.Akten.ColAktenkennzeichen(true);
            if (kurzzeichen != null)
            {
                foreach (galvolin.stm.Akten.ClsAktenkennzeichen k in kurzzeichen)
                {
                    // Entries without a Kennzeichen are skipped, so every returned item has a
                    // non-empty shortcut.
                    if (!string.IsNullOrEmpty(k.Kennzeichen))
                    {
                        result.Add(new RMReferenceShortcutShortInfo(k.Kennzeichen, k.Bezeichnung));
                    }
                }
            }
            return result;
        }
        #endregion

        #region GetReferenceShortDescription

        /// <summary>
        /// Short description via the buffer on the default data path.
        /// </summary>
        public static string GetReferenceShortDescription(string poolShortcut, string referenceNumber, string defaultText)
        {
            return GetReferenceShortDescription(GetBufferedReference(_rmDatPath, poolShortcut, referenceNumber), defaultText);
        }

        /// <summary>
        /// Same as above with an explicit data path.
        /// </summary>
        public static string GetReferenceShortDescription(string datPath, string poolShortcut, string referenceNumber, string defaultText)
        {
            return GetReferenceShortDescription(GetBufferedReference(datPath, poolShortcut, referenceNumber), defaultText);
        }

        public static string GetReferenceShortDescription(clsAkte reference, string defaultText)
        {
            // The setting is read on every call, even when reference is null. If it contains "C",
            // sAktenkurzbezeichnung_1 is returned instead of sAktenkurzbezeichnung.
            bool exchangeWiedervorlagenKurzBezeichnung = RMHelper.GetRMDatDollar(693).Contains("C");
            if (reference != null)
            {
                // A null field becomes "", so an existing file never yields defaultText here.
                return (!exchangeWiedervorlagenKurzBezeichnung ? (reference.sAktenkurzbezeichnung ?? "") : (reference.sAktenkurzbezeichnung_1 ?? ""));
            }
            else
            {
                return defaultText;
            }
        }
        #endregion

        #region GetRMUserNameFrom50Reference

        /// <summary>
        /// Same as below with no prefix.
        /// </summary>
        public static string GetRMUserNameFrom50Reference(string referenceNumber)
        {
            return GetRMUserNameFrom50Reference(referenceNumber, "");
        }

        /// <summary>
        /// Resolves the user name behind a number ending in "/50" and prepends prefix. Any other
        /// number, a running number of 0 or less, or any exception yields "".
        /// </summary>
        public static string GetRMUserNameFrom50Reference(string referenceNumber, string prefix)
        {
            string result = "";
            try
            {
                if (Is50Reference(referenceNumber))
                {
                    // The flags here are (true, false), which differ from the (false, false) used
                    // in Exist50ReferenceRMUser.
                    clsAktennummer rmReferenceNumber = new clsAktennummer(referenceNumber, true, false);
                    // Running numbers of 0 or less are not looked up, so no name and no prefix are
                    // produced.
                    if (rmReferenceNumber.LaufendeNummer > 0)
                    {
                        result = string.Format("{0}{1}", prefix, RMHelper.GetRMUserName(rmReferenceNumber.LaufendeNummer));
                    }
                }
            }
            catch
            {
            }
            return result;
        }
        #endregion

        #region GetShortInfo(s)

        /// <summary>
        /// Thread-pool wrapper. The data path is read when the task runs, not when it is started.
        /// </summary>
        public static async Task<List<RMReferenceShortInfo>> GetShortInfosAsync(string poolShortcut, RMReferenceStatus status)
        {
            return await Task.Run(() =>
            {
                return GetShortInfos(RMHelper.GetDatPath(), poolShortcut, status);
            });
        }

        /// <summary>
        /// Reads the data path fresh on each call instead of using _rmDatPath.
        /// </summary>
        public static List<RMReferenceShortInfo> GetShortInfos(string poolShortcut, RMReferenceStatus status)
        {
            return GetShortInfos(RMHelper.GetDatPath(), poolShortcut, status);
        }

        /// <summary>
        /// Thread-pool wrapper for the number-list overload.
        /// </summary>
        public static async Task<List<RMReferenceShortInfo>> GetShortInfosAsync(string poolShortcut, IEnumerable<string> referenceNumbers)
        {
            return await Task.Run(() => 
            {
                return GetShortInfos(RMHelper.GetDatPath(), poolShortcut, referenceNumbers);
            });
        }

        /// <summary>
        /// Reads the data path fresh on each call.
        /// </summary>
        public static List<RMReferenceShortInfo> GetShortInfos(string poolShortcut, IEnumerable<string> referenceNumbers)
        {
            return GetShortInfos(RMHelper.GetDatPath(), poolShortcut, referenceNumbers);
        }

        /// <summary>
        /// Thread-pool wrapper for the client-address overload.
        /// </summary>
        public static async Task<List<RMReferenceShortInfo>> GetShortInfos_ByClientAddressNumberAsync(string poolShortcut, int clientAddressNumber)
        {
            return await Task.Run(() => 
            {
                return GetShortInfos_ByClientAddressNumber(RMHelper.GetDatPath(), poolShortcut, clientAddressNumber);
            });
        }

        /// <summary>
        /// Reads the data path fresh on each call.
        /// </summary>
        public static List<RMReferenceShortInfo> GetShortInfos_ByClientAddressNumber(string poolShortcut, int clientAddressNumber)
        {
            return GetShortInfos_ByClientAddressNumber(RMHelper.GetDatPath(), poolShortcut, clientAddressNumber);
        }

        /// <summary>
        /// Thread-pool wrapper for the Referat overload.
        /// </summary>
        public static async Task<List<RMReferenceShortInfo>> GetShortInfos_ByReferatAsync(string poolShortcut, string referatNumber)
        {
            return await Task.Run(() => 
            {
                return GetShortInfos_ByReferat(RMHelper.GetDatPath(), poolShortcut, referatNumber);
            });
        }

        /// <summary>
        /// Reads the data path fresh on each call.
        /// </summary>
        public static List<RMReferenceShortInfo> GetShortInfos_ByReferat(string poolShortcut, string referatNumber)
        {
            return GetShortInfos_ByReferat(RMHelper.GetDatPath(), poolShortcut, referatNumber);
        }

        /// <summary>
        /// Thread-pool wrapper for the single-SB overload.
        /// </summary>
        public static async Task<List<RMReferenceShortInfo>> GetShortInfos_BySBAsync(string poolShortcut, string sbShortcut)
        {
            return await Task.Run(() => 
            {
                return GetShortInfos_BySB(RMHelper.GetDatPath(), poolShortcut, sbShortcut);
            });
        }

        /// <summary>
        /// Reads the data path fresh on each call.
        /// </summary>
        public static List<RMReferenceShortInfo> GetShortInfos_BySB(string poolShortcut, string sbShortcut)
        {
            return GetShortInfos_BySB(RMHelper.GetDatPath(), poolShortcut, sbShortcut);
        }

        /// <summary>
        /// Thread-pool wrapper for the year overload.
        /// </summary>
        public static async Task<List<RMReferenceShortInfo>> GetShortInfos_ByAgeGroupAsync(string poolShortcut, int year)
        {
            return await Task.Run(() => 
            {
                return GetShortInfos_ByAgeGroup(RMHelper.GetDatPath(), poolShortcut, year);
            });
        }

        /// <summary>
        /// Reads the data path fresh on each call.
        /// </summary>
        public static List<RMReferenceShortInfo> GetShortInfos_ByAgeGroup(string poolShortcut, int year)
        {
            return GetShortInfos_ByAgeGroup(RMHelper.GetDatPath(), poolShortcut, year);
        }

        /// <summary>
        /// Thread-pool wrapper with an explicit data path.
        /// </summary>
        public static async Task<List<RMReferenceShortInfo>> GetShortInfosAsync(string datPath, string poolShortcut, RMReferenceStatus status)
        {
            return await Task.Run(() => 
            {
                return GetShortInfos(datPath, poolShortcut, status);
            });
        }

        /// <summary>
        /// Lists files by status through a disposable AdrInAkte. Returns null if canceled during
        /// loading. Returns the files gathered so far if canceled while building. This overload has
        /// no catch of its own, so reader exceptions reach the caller.
        /// </summary>
        public static List<RMReferenceShortInfo> GetShortInfos(string datPath, string poolShortcut, RMReferenceStatus status)
        {
            // Es wird ein poolShortcut benötigt, der tatsächlich in RAK verfügbar ist, sonst wird ein Runtime Error gecatcht.
            // Mögliche POOLSHORTCUTS finden sich in RAK in DAT\Fremdpools.dat. 

            List<RMReferenceShortInfo> referenceShortInfoList = new List<RMReferenceShortInfo>();

            long result;
            // Progress and cancel state are static in the base class. They are reset first so an
            // earlier run's cancel does not stop this one.
            RMHelperBase.ResetProgress();
            RMHelperBase.ResetCancel();
            RMHelperBase.FireProgress(0, 0, 0, "Akten laden...", true);
            // The using block disposes the reader on every exit, including the early null return.
            using (AdrInAkte rmRoutines = GetAdrInAkte(datPath, poolShortcut))
            {
                switch (status)
                {
                    case RMReferenceStatus.Discarded:
                        // Discarded maps to the raw status value -1 cast to eAktenstatus. Any
                        // status other than Discarded and Both falls through to Opened.
                        result = rmRoutines.Get_Akten((AdrInAkte.eAktenstatus)(-1), true);
                        break;
                    case RMReferenceStatus.Both:
                        result = rmRoutines.Get_Akten(AdrInAkte.eAktenstatus.Both, true);
                        break;
                    default:
                        result = rmRoutines.Get_Akten(AdrInAkte.eAktenstatus.Opened, true);
                        break;
                }
                RMHelperBase.FireProgress(0, 0, 0, "");
                // A cancel during loading returns null, which callers must tell apart from an
                // empty list meaning no files.
                if (RMHelperBase.OperationCanceled)
                {
                    return null;
                }
                if (rmRoutines.colAkten != null && rmRoutines.colAkten.Count > 0)
                {
                    // The range is reset to the file count; each iteration then pre-increments
                    // _progressValue, so the last report equals the count.
                    RMHelperBase.ResetProgress(0, rmRoutines.colAkten.Count, 0);
                    foreach (adrAkte reference in rmRoutines.colAkten)
                    {
                        // Null fields from the reader become "", and the SB list comes from the
                        // adrAkte overload with at most one entry.
                        referenceShortInfoList.Add(new RMReferenceShortInfo(poolShortcut, reference.Akte ?? "", reference.Aktenkurzbezeichnung ?? "", reference.Aktenlangbezeichnung ?? "", GetReferenceSBs(reference)));
                        RMHelperBase.FireProgress(0, _progressMax, ++_progressValue);
                        if (RMHelperBase.OperationCanceled)
                        {
                            break;
                        }
                    }
                }
            }
            return referenceShortInfoList;
        }

        public static async Task<List<RMReferenceShortInfo>> GetShortInfosAsync(string datPath, string poolShortcut, IEnumerable<string> referenceNumbers)
        {
            return await Task.Run(() => 
            {
                return GetShortInfos(datPath, poolShortcut, referenceNumbers);
            });
        }

        /// <summary>
        /// Builds short infos for the given numbers through GetBufferedReference. Numbers that
        /// cannot be read are skipped silently but still advance the progress. A null sequence
        /// gives an empty list. A cancel stops the loop and keeps what was gathered.
        /// </summary>
        public static List<RMReferenceShortInfo> GetShortInfos(string datPath, string poolShortcut, IEnumerable<string> referenceNumbers)
        {
            List<RMReferenceShortInfo> referenceShortInfoList = new List<RMReferenceShortInfo>();
            IEnumerable<string> referenceNumberList = null;
            clsAkte reference = null;
            RMHelperBase.ResetProgress();
            RMHelperBase.ResetCancel();
            if (referenceNumbers != null)
            {
                // Duplicates are removed with exact string equality, so "1/18" and "01/18" are
                // both read. The result is enumerated twice, once for the count and once for the
                // loop.
                referenceNumberList = referenceNumbers.Distinct();
                RMHelperBase.ResetProgress(0, referenceNumberList.Count(), 0);
                // The cancel flag was reset just above, so this returns null only if a cancel
                // arrives in between.
                if (RMHelperBase.OperationCanceled)
                {
                    return null;
                }
                foreach (string referenceNumber in referenceNumberList)
                {
                    if (GetBufferedReference(datPath, poolShortcut, referenceNumber, out reference))
                    {
                        // The number is stored as passed in, not as held by the file.
                        referenceShortInfoList.Add(new RMReferenceShortInfo(poolShortcut, referenceNumber, reference.sAktenkurzbezeichnung ?? "", reference.sAktenlangbezeichnung ?? "", GetReferenceSBs(reference)));
                    }
                    RMHelperBase.FireProgress(0, _progressMax, ++_progressValue);
                    if (RMHelperBase.OperationCanceled)
                    {
                        break;
                    }
                }
            }
            return referenceShortInfoList;
        }

        public static async Task<List<RMReferenceShortInfo>> GetShortInfos_ByClientAddressNumberAsync(string datPath, string poolShortcut, int clientAddressNumber)
        {
            return await Task.Run(() => 
            {
                return GetShortInfos_ByClientAddressNumber(datPath, poolShortcut, clientAddressNumber);
            });
        }

        /// <summary>
        /// Lists opened files in which the given address is a client. A number of 0 or less, or a
        /// pool path that does not exist on disk, gives an empty list. Exceptions are logged and
        /// the partial list is returned.
        /// </summary>
        public static List<RMReferenceShortInfo> GetShortInfos_ByClientAddressNumber(string datPath, string poolShortcut, int clientAddressNumber)
        {
            List<RMReferenceShortInfo> referenceShortInfoList = new List<RMReferenceShortInfo>();
            string poolPFad;
            RMHelperBase.ResetProgress();
            RMHelperBase.ResetCancel();
            try
            {
                poolPFad = RMHelper.GetPoolPath(datPath, poolShortcut);
                if (clientAddressNumber > 0 && Directory.Exists(poolPFad))
                {
                    using (AdrInAkte rmRoutines = GetAdrInAkte(datPath, poolShortcut))
                    {
                        RMHelperBase.FireProgress(0, 0, 0, "Akten laden...", true);
                        // Filtering by client and by open status happens in the reader, so every
                        // returned file is kept without further checks.
                        rmRoutines.Get_Akten(clientAddressNumber, AdrInAkte.Beteiligtenposition.Mandant, AdrInAkte.eAktenstatus.Opened);
                        RMHelperBase.FireProgress(0, 0, 0, "");
                        if (RMHelperBase.OperationCanceled)
                        {
                            // A cancel during loading returns null, as in the other list methods.
                            return null;
                        }
                        if (rmRoutines.colAkten != null && rmRoutines.colAkten.Count > 0)
                        {
                            RMHelperBase.ResetProgress(0, rmRoutines.colAkten.Count, 0);
                            foreach (adrAkte reference in rmRoutines.colAkten)
                            {
                                referenceShortInfoList.Add(new RMReferenceShortInfo(poolShortcut, reference.Akte ?? "", reference.Aktenkurzbezeichnung ?? "", reference.Aktenlangbezeichnung ?? "", GetReferenceSBs(reference)));
                                RMHelperBase.FireProgress(0, _progressMax, ++_progressValue);
                                if (RMHelperBase.OperationCanceled)
                                {
                                    break;
                                }
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Util.WriteLog(ex.ToString());
            }
            return referenceShortInfoList;
        }

        public static async Task<List<RMReferenceShortInfo>> GetShortInfos_ByReferatAsync(string datPath, string poolShortcut, string referatNumber)
        {
            return await Task.Run(() => 
            {
                return GetShortInfos_ByReferat(datPath, poolShortcut, referatNumber);
            });
        }

        /// <summary>
        /// Loads all opened files of the pool, then keeps those whose Referat equals referatNumber
        /// ignoring case. An empty referatNumber gives an empty list. Exceptions are logged and the
        /// partial list is returned.
        /// </summary>
        public static List<RMReferenceShortInfo> GetShortInfos_ByReferat(string datPath, string poolShortcut, string referatNumber)
        {
            List<RMReferenceShortInfo> referenceShortInfoList = new List<RMReferenceShortInfo>();
            RMHelperBase.ResetProgress();
            RMHelperBase.ResetCancel();
            try
            {
                if (!string.IsNullOrEmpty(referatNumber))
                {
                    using (AdrInAkte rmRoutines = GetAdrInAkte(datPath, poolShortcut))
                    {
                        RMHelperBase.FireProgress(0, 0, 0, "Akten laden...", true);
                        rmRoutines.Get_Akten(AdrInAkte.eAktenstatus.Opened, true);
                        RMHelperBase.FireProgress(0, 0, 0, "");
                        if (RMHelperBase.OperationCanceled)
                        {
                            return null;
                        }
                        if (rmRoutines.colAkten != null && rmRoutines.colAkten.Count > 0)
                        {
                            RMHelperBase.ResetProgress(0, rmRoutines.colAkten.Count, 0);
                            foreach (adrAkte reference in rmRoutines.colAkten)
                            {
                                // Matching is on the raw string, so "5" does not match a stored
                                // "05" even though GetReferenceReferatString pads values.
                                if (reference.Referat.Equals(referatNumber, StringComparison.OrdinalIgnoreCase))
                                {
                                    referenceShortInfoList.Add(new RMReferenceShortInfo(poolShortcut, reference.Akte ?? "", reference.Aktenkurzbezeichnung ?? "", reference.Aktenlangbezeichnung ?? "", GetReferenceSBs(reference)));
                                }
                                RMHelperBase.FireProgress(0, _progressMax, ++_progressValue);
                                if (RMHelperBase.OperationCanceled)
                                {
                                    break;
                                }
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Util.WriteLog(ex.ToString());
            }
            return referenceShortInfoList;
        }

        public static async Task<List<RMReferenceShortInfo>> GetShortInfos_BySBAsync(string datPath, string poolShortcut, string sbShortcut)
        {
            return await Task.Run(() => 
            {
                return GetShortInfos_BySB(datPath, poolShortcut, sbShortcut);
            });
        }

        /// <summary>
        /// Loads all opened files of the pool, then keeps those whose SB equals sbShortcut exactly.
        /// An empty sbShortcut gives an empty list. Exceptions are logged and the partial list is
        /// returned.
        /// </summary>
        public static List<RMReferenceShortInfo> GetShortInfos_BySB(string datPath, string poolShortcut, string sbShortcut)
        {
            List<RMReferenceShortInfo> referenceShortInfoList = new List<RMReferenceShortInfo>();
            RMHelperBase.ResetProgress();
            RMHelperBase.ResetCancel();
            try
            {
                if (!string.IsNullOrEmpty(sbShortcut))
                {
                    using (AdrInAkte rmRoutines = GetAdrInAkte(datPath, poolShortcut))
                    {
                        RMHelperBase.FireProgress(0, 0, 0, "Akten laden...", true);
                        rmRoutines.Get_Akten(AdrInAkte.eAktenstatus.Opened, true);
                        RMHelperBase.FireProgress(0, 0, 0, "");
                        if (RMHelperBase.OperationCanceled)
                        {
                            return null;
                        }
                        if (rmRoutines.colAkten != null && rmRoutines.colAkten.Count > 0)
                        {
                            RMHelperBase.ResetProgress(0, rmRoutines.colAkten.Count, 0);
                            foreach (adrAkte reference in rmRoutines.colAkten)
                            {
                                // Plain == is case-sensitive and untrimmed, unlike the trimmed SB
                                // used in the result's SB list.
                                if (reference.SB == sbShortcut)
                                {
                                    referenceShortInfoList.Add(new RMReferenceShortInfo(poolShortcut, reference.Akte ?? "", reference.Aktenkurzbezeichnung ?? "", reference.Aktenlangbezeichnung ?? "", GetReferenceSBs(reference)));
                                }
                                RMHelperBase.FireProgress(0, _progressMax, ++_progressValue);
                                if (RMHelperBase.OperationCanceled)
                                {
                                    break;
                                }
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Util.WriteLog(ex.ToString());
            }
            return referenceShortInfoList;
        }

        /// <summary>
        /// Thread-pool wrapper for the multi-SB overload.
        /// </summary>
        public static async Task<List<RMReferenceShortInfo>> GetShortInfos_BySB_TESTAsync(string datPath, string poolShortcut, List<string> sbShortcuts)
        {
            return await Task.Run(() => 
            {
                return GetShortInfos_BySB_TEST(datPath, poolShortcut, sbShortcuts);
            });
        }

        /// <summary>
        /// Same as GetShortInfos_BySB but accepts several SB values. A null or empty list gives an
        /// empty result.
        /// </summary>
        public static List<RMReferenceShortInfo> GetShortInfos_BySB_TEST(string datPath, string poolShortcut, List<string> sbShortcuts)
        {
            List<RMReferenceShortInfo> referenceShortInfoList = new List<RMReferenceShortInfo>();
            RMHelperBase.ResetProgress();
            RMHelperBase.ResetCancel();
            try
            {
                if (sbShortcuts != null && sbShortcuts.Count > 0)
                {
                    using (AdrInAkte rmRoutines = GetAdrInAkte(datPath, poolShortcut))
                    {
                        RMHelperBase.FireProgress(0, 0, 0, "Akten laden...", true);
                        rmRoutines.Get_Akten(AdrInAkte.eAktenstatus.Opened, true);
                        RMHelperBase.FireProgress(0, 0, 0, "");
                        if (RMHelperBase.OperationCanceled)
                        {
                            return null;
                        }
                        if (rmRoutines.colAkten != null && rmRoutines.colAkten.Count > 0)
                        {
                            RMHelperBase.ResetProgress(0, rmRoutines.colAkten.Count, 0);
                            foreach (adrAkte reference in rmRoutines.colAkten)
                            {
                                // List.Contains uses default string equality, so matching is
                                // case-sensitive and untrimmed, as in the single-SB variant.
                                if (sbShortcuts.Contains(reference.SB))
                                {
                                    referenceShortInfoList.Add(new RMReferenceShortInfo(poolShortcut, reference.Akte ?? "", reference.Aktenkurzbezeichnung ?? "", reference.Aktenlangbezeichnung ?? "", GetReferenceSBs(reference)));
                                }
                                RMHelperBase.FireProgress(0, _progressMax, ++_progressValue);
                                if (RMHelperBase.OperationCanceled)
                                {
                                    break;
                                }
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Util.WriteLog(ex.ToString());
            }
            return referenceShortInfoList;
        }

        public static async Task<List<RMReferenceShortInfo>> GetShortInfos_ByAgeGroupAsync(string datPath, string poolShortcut, int year)
        {
            return await Task.Run(() => 
            {
                return GetShortInfos_ByAgeGroup(datPath, poolShortcut, year);
            });
        }

        /// <summary>
        /// Keeps opened files whose number contains the year in either its four-digit or two-digit
        /// form after a slash. A year of 0 or less gives an empty list. Exceptions are logged and
        /// the partial list is returned.
        /// </summary>
        public static List<RMReferenceShortInfo> GetShortInfos_ByAgeGroup(string datPath, string poolShortcut, int year)
        {
            List<RMReferenceShortInfo> referenceShortInfoList = new List<RMReferenceShortInfo>();
            // A dummy number "1/<year>" is parsed only to let RMReferenceNumber derive both year
            // forms, so the matching follows its Year and Year2Digit rules.
            RMReferenceNumber referenceRoutine = new RMReferenceNumber( string.Format("1/{0}", year));
            string year4 = string.Format("/{0}", referenceRoutine.Year);
            string year2 = "/" + referenceRoutine.Year2Digit;
            RMHelperBase.ResetProgress();
            RMHelperBase.ResetCancel();
            try
            {
                if (year > 0)
                {
                    using (AdrInAkte rmRoutines = GetAdrInAkte(datPath, poolShortcut))
                    {
                        RMHelperBase.FireProgress(0, 0, 0, "Akten laden...", true);
                        rmRoutines.Get_Akten(AdrInAkte.eAktenstatus.Opened, true);
                        RMHelperBase.FireProgress(0, 0, 0, "");
                        if (RMHelperBase.OperationCanceled)
                        {
                            return null;
                        }
                        if (rmRoutines.colAkten != null && rmRoutines.colAkten.Count > 0)
                        {
                            RMHelperBase.ResetProgress(0, rmRoutines.colAkten.Count, 0);
                            foreach (adrAkte reference in rmRoutines.colAkten)
                            {
                                // This is a substring test anywhere in the number, so a two-digit
                                // form such as "/18" is also found in longer numbers containing
                                // it.
                                if (reference.Akte.Contains(year2) || reference.Akte.Contains(year4))
                                {
                                    referenceShortInfoList.Add(new RMReferenceShortInfo(poolShortcut, reference.Akte ?? "", reference.Aktenkurzbezeichnung ?? "", reference.Aktenlangbezeichnung ?? "", GetReferenceSBs(reference)));
                                }
                                RMHelperBase.FireProgress(0, _progressMax, ++_progressValue);
                                if (RMHelperBase.OperationCanceled)
                                {
                                    break;
                                }
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Util.WriteLog(ex.ToString());
            }
            return referenceShortInfoList;
        }
        #endregion

        #region Is50Reference

        /// <summary>
        /// A null or empty number is false. Only the exact suffix counts: "12/50" is true, while
        /// "12/500" and "12/50-1" are false.
        /// </summary>
        public static bool Is50Reference(string referenceNumber)
        {
            return !string.IsNullOrEmpty(referenceNumber) && referenceNumber.EndsWith("/50");
        }
        #endregion

        #region IsSQLServerForReferenceUsed

        /// <summary>
        /// True when the runtime reports at least the rmAnwaltsaktenMitSQL conversion level; the
        /// check is delegated entirely to RMHelper.RMRuntime.
        /// </summary>
        public static bool IsSQLServerForReferencesUsed()
        {
            return RMHelper.RMRuntime.RAbWelcherKonvertierungsStand(Konvertierungsstand.rmAnwaltsaktenMitSQL);
        }
        #endregion
    }
}
