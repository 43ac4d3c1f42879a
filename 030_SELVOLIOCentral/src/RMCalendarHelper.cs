/*
 * Reads exported calendar XML files, which are one appointment export per user and one shared
 * deadline export under the data path, and turns their nodes into reference lists or appointment
 * and deadline info objects. Each search method first clears the inherited progress and cancel
 * state, loads the file and normalizes its inputs. It then walks every node, reports progress
 * after each one and stops when a cancel is seen. The synchronous methods do the work, and the
 * Async variants run the same method on the thread pool through Task.Run. File names come from the
 * path helpers near the end, and the single-node readers are shared by the bulk readers and the
 * TEST searches.
 */
using SELVOLIO.SA.Core;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Threading.Tasks;
using System.Xml;
using static SELVOLIO.SA.Core.Util;
using static SELVOLIO.SA.Core.XmlHelper;

namespace SELVOLIO.Central
{
    /// <summary>
    /// Holds only static members; the progress and cancel state that the searches use comes from
    /// RMHelperBase.
    /// </summary>
    public class RMCalendarHelper : RMHelperBase
    {
        #region Funktionen: Benutzerinformationen

        /// <summary>
        /// Erstellt eine Objektinstanz vom Typ RMCalendarInfo anhand gegebener Benutzerdaten.
        /// </summary>
        public static RMCalendarInfo CreateCalendarInfo(RMUserShortInfo userInfo)
        {
            // Stays null when no user is given, so GetCalendarInfo and GetCalendarInfos pass a
            // null user straight through as a null entry or result.
            RMCalendarInfo p = null;
            if (userInfo != null)
            {
                // The user's Number fills two constructor arguments; Name, UserGuid and OnlineID
                // fill the rest.
                p = new RMCalendarInfo(userInfo.Number, userInfo.Name, userInfo.Number, userInfo.UserGuid, userInfo.OnlineID);
            }
            return p;
        }

        #endregion

        #region Aktentermine: Mit Ressource verknüpfte Aktennummern (Referenzen) aller Termine in einem bestimmten Zeitraumn finden

        /// <summary>
        /// Findet die Aktennummern aller Aktentermine, die an bestimmen Datum stattfinden
        /// </summary>
        public static async Task<List<RMReferenceShortInfo>> FindAppointmentReferencesAsync(RMCalendarInfo calendarInfo, string poolShortcut, DateTime startDate, DateTime endDate)
        {
            // Runs the synchronous search on a thread pool thread so a caller can await it while
            // progress is reported; the result, including a null from an early cancel, is passed
            // through unchanged.
            return await Task.Run(() => FindAppointmentReferences(calendarInfo, poolShortcut, startDate, endDate));
        }

        /// <summary>
        /// Findet die Aktennummern aller Aktentermine, die an bestimmen Datum stattfinden
        /// </summary>
        public static List<RMReferenceShortInfo> FindAppointmentReferences(RMCalendarInfo calendarInfo, string poolShortcut, DateTime startDate, DateTime endDate)
        {
            // Only the RMO number of the calendar is used; a null calendarInfo throws
            // NullReferenceException here, before any file access.
            return FindAppointmentReferences(calendarInfo.RMUserRMONumber, poolShortcut, startDate, endDate);
        }

        /// <summary>
        /// Findet die Aktennummern aller Aktentermine, die an bestimmen Datum stattfinden
        /// </summary>
        public static async Task<List<RMReferenceShortInfo>> FindAppointmentReferencesAsync(string rmUserRMONumber, string poolShortcut, DateTime startDate, DateTime endDate)
        {
            // String-keyed form of the async wrapper; cancel and progress still go through the
            // shared base state.
            return await Task.Run(() => FindAppointmentReferences(rmUserRMONumber, poolShortcut, startDate, endDate));
        }

        /// <summary>
        /// Findet die Aktennummern aller Aktentermine, die an bestimmen Datum stattfinden
        /// </summary>
        public static List<RMReferenceShortInfo> FindAppointmentReferences(string rmUserRMONumber, string poolShortcut, DateTime startDate, DateTime endDate)
        {
            // Returned empty rather than null when the export file does not exist or loading
            // throws before any match.
            List<RMReferenceShortInfo> refList = new List<RMReferenceShortInfo>();
            XmlDocument xmlDoc = null;
            DateTime dtBegin = DateTime.MinValue;
            DateTime dtEnd = DateTime.MinValue;
            string poolKey = "";
            string referenceNumber = "";
            string reference = "";
            bool foundPool = false;
            bool found = false;

            // Each user has a separate export file named after the RMO number,
            // Kalexport-<number>.xml in the Kalender2\exp folder.
            string appointmentFile = GetExportedAppointmentsXMLFile(rmUserRMONumber);

            ResetProgress();
            // Clearing the cancel flag here discards any cancel requested before this call, so a
            // cancel only takes effect while the search is running.
            ResetCancel();
            if (File.Exists(appointmentFile))
            {
                try
                {
                    Debug.WriteLine("FindAppointmentReferences (load data)...");
                    RMHelperBase.FireProgress(0, 0, 0, "Daten laden...", true);
                    // The whole file is read and parsed at once; an I/O or parse exception goes to
                    // the outer catch, and the empty list is returned.
                    xmlDoc = CreateXMLDocument_FromString(File.ReadAllText(appointmentFile));

                    #region Get App Data from Xml Dom

                    // Widens the range to whole days. The start becomes midnight of its day and
                    // the end becomes 23:59:59 of its day, so an end of 09:15 on day D turns into
                    // D 23:59:59 and the whole last day is included.
                    startDate = startDate.Date;
                    endDate = endDate.Date.AddDays(1).AddSeconds(-1);
                    // PoolKey values from the file are passed through the same normalization
                    // below, so both sides of the comparison have the same form.
                    poolShortcut = RMHelper.NormalizePoolShortcut(poolShortcut);

                    // A cancel at this point returns null instead of a list, so callers must
                    // handle both null and an empty list.
                    if (OperationCanceled)
                    {
                        return null;
                    }

                    if (xmlDoc != null)
                    {
                        // Each Appointment element under the Appointments root is one calendar
                        // entry.
                        XmlNodeList aNodeList = GetChildNodeList(xmlDoc.DocumentElement, "/Appointments/Appointment");

                        // max fixes the total for progress reporting, and iPos counts the
                        // processed nodes.
                        int max = aNodeList.Count;
                        int iPos = 0;

                        RMHelperBase.FireProgress(0, 0, 0, "", true);
                        if (OperationCanceled)
                        {
                            return null;
                        }

                        // Sets the progress range to the node count so the reports in the loop run
                        // from 0 up to max.
                        ResetProgress(0, aNodeList.Count);

                        Debug.WriteLine("FindAppointmentReferences (search appointments)...");

                        foreach (XmlNode node in aNodeList)
                        {
                            try
                            {
                                referenceNumber = XmlHelper.GetChildNodeValue(node, "Aktennummer");
                                poolKey = RMHelper.NormalizePoolShortcut(XmlHelper.GetChildNodeValue(node, "PoolKey"));
                                foundPool = poolKey.Equals(poolShortcut, StringComparison.OrdinalIgnoreCase);

                                // Entries from other pools or without a reference number are
                                // skipped before any date is parsed, so their date fields are
                                // never checked.
                                if (foundPool && !string.IsNullOrEmpty(referenceNumber))
                                {
                                    // Times are dropped from both ends, so only calendar days are
                                    // compared against the widened range.
                                    dtBegin = DateTime.Parse(XmlHelper.GetChildNodeValue(node, "StartDateTime"));
                                    dtBegin = dtBegin.Date;

                                    dtEnd = DateTime.Parse(XmlHelper.GetChildNodeValue(node, "EndDateTime"));
                                    dtEnd = dtEnd.Date;

                                    // An appointment matches if it starts inside the range, ends
                                    // inside it, or spans the whole range. For a range from day 3
                                    // to day 5, an entry from day 1 to day 7 fails the first two
                                    // tests and passes the third, while one from day 1 to day 2
                                    // fails all three.
                                    found = ((dtBegin >= startDate && dtBegin <= endDate)
                                      || (dtEnd >= startDate && dtEnd <= endDate)
                                      || (dtBegin <= startDate && dtEnd >= endDate));

                                    if (found)
                                    {
                                        // Each reference number is added only once, using a
                                        // case-sensitive comparison, and the short description of
                                        // the first matching appointment is kept.
                                        bool inList = refList.Exists(n => n.Reference.Number == referenceNumber);
                                        if (!inList)
                                        {
                                            reference = XmlHelper.GetChildNodeValue(node, "Aktenkurzbezeichnung");

                                            // Stores the normalized search pool, not the PoolKey
                                            // read from the node.
                                            refList.Add(new RMReferenceShortInfo(poolShortcut, referenceNumber, reference));
                                        }
                                    }
                                }
                            }
                            catch (Exception ex)
                            {
                                // A bad date or missing value skips only this node, and the loop
                                // continues with the next one.
                                Util.WriteLog("ERROR (get appointment data): " + ex.ToString());
                            }
                            finally
                            {
                                // Placed in finally so progress advances for every node, including
                                // failed and skipped ones.
                                RMHelperBase.FireProgress(0, max, ++iPos);
                            }

                            // A cancel inside the loop breaks out and returns the references found
                            // so far, unlike the null returned by the checks before the loop.
                            if (OperationCanceled)
                            {
                                break;
                            }
                        }
                    }
                    #endregion
                }
                catch (Exception ex)
                {
                    Debug.WriteLine("FindAppointmentReferences (ERROR)..." + ex.Message);
                    // Errors from reading or parsing the file end up here and are only logged; the
                    // method still returns the list.
                    Util.WriteLog("ERROR (get appointment data): " + ex.ToString());
                }
            }

            return refList;
        }

        #endregion

        #region Fristen: Mit Ressource verknüpfte Aktennummern (Referenzen) aller Fristen in einem bestimmten Zeitraum bzw. die bis zu einem Datum fällig werden

        /// <summary>
        /// Liefert alle Aktennummern, die zu einem bestimmten Datum fällig werden
        /// </summary>
        public static async Task<List<RMReferenceShortInfo>> FindDeadlineReferencesAsync(RMSBShortInfo sbInfo, string poolShortcut, DateTime startDate, DateTime endDate)
        {
            // Thread-pool wrapper around the synchronous deadline search; the result is passed
            // through unchanged.
            return await Task.Run(() => FindDeadlineReferences(sbInfo, poolShortcut, startDate, endDate));
        }

        /// <summary>
        /// Liefert alle Aktennummern, die zu einem bestimmten Datum fällig werden
        /// </summary>
        public static List<RMReferenceShortInfo> FindDeadlineReferences(RMSBShortInfo sbInfo, string poolShortcut, DateTime startDate, DateTime endDate)
        {
            // Only the SB shortcut of sbInfo is used; a null sbInfo throws NullReferenceException
            // before any work starts.
            return FindDeadlineReferences(sbInfo.ShortCut, poolShortcut, startDate, endDate);
        }

        /// <summary>
        /// Liefert alle Aktennummern, die zu einem bestimmten Datum fällig werden
        /// </summary>
        public static async Task<List<RMReferenceShortInfo>> FindDeadlineReferencesAsync(string sbShortCut, string poolShortcut, DateTime startDate, DateTime endDate)
        {
            return await Task.Run(() => FindDeadlineReferences(sbShortCut, poolShortcut, startDate, endDate));
        }

        /// <summary>
        /// Liefert alle Aktennummern, die zu einem bestimmten Datum fällig werden
        /// </summary>
        public static List<RMReferenceShortInfo> FindDeadlineReferences(string sbShortCut, string poolShortcut, DateTime startDate, DateTime endDate)
        {
            // Returned empty when the deadline file is missing or cannot be read.
            List<RMReferenceShortInfo> refList = new List<RMReferenceShortInfo>();
            XmlDocument xmlDoc = null;
            DateTime dtBegin = DateTime.MinValue;
            DateTime dtEnd = DateTime.MinValue;
            string referenceNumber = "";
            string reference = "";
            string sb = "";
            bool fitsSB = false;
            bool fitsDate = false;

            // All users share one deadline export, which is located by file pattern; the SB filter
            // is applied per node below.
            string deadlineFile = GetExportedDeadlineXMLFile();

            ResetProgress();
            ResetCancel();
            if (File.Exists(deadlineFile))
            {
                try
                {
                    xmlDoc = CreateXMLDocument_FromString(File.ReadAllText(deadlineFile));

                    #region Get Deadline Data from Xml Dom

                    startDate = startDate.Date;
                    // Uses the same whole-day widening as the appointment search, so the end is
                    // 23:59:59 of the last day.
                    endDate = endDate.Date.AddDays(1).AddSeconds(-1);
                    // "<Alle>" becomes an empty string, which makes fitsSB true for every entry,
                    // so deadlines of all handlers are returned.
                    sbShortCut = NormalizeSBShortcut(sbShortCut);

                    if (OperationCanceled)
                    {
                        return null;
                    }

                    if (xmlDoc != null)
                    {
                        // Each Frist element under FristenDokument/Fristen is one deadline.
                        XmlNodeList aNodeList = GetChildNodeList(xmlDoc.DocumentElement, "/FristenDokument/Fristen/Frist");

                        int max = aNodeList.Count;
                        int iPos = 0;

                        RMHelperBase.FireProgress(0, 0, 0, "", true);
                        if (OperationCanceled)
                        {
                            return null;
                        }

                        ResetProgress(0, aNodeList.Count);

                        foreach (XmlNode node in aNodeList)
                        {
                            try
                            {
                                #region Zeitraum

                                // Every field is read before any filtering. An entry with an
                                // unparsable Fristbeginn or Fristablauf is therefore caught and
                                // skipped even if its SB would not have matched.
                                dtBegin = DateTime.Parse(XmlHelper.GetChildNodeValue(node, "Fristbeginn"));
                                dtEnd = DateTime.Parse(XmlHelper.GetChildNodeValue(node, "Fristablauf"));
                                referenceNumber = XmlHelper.GetChildNodeValue(node, "Aktennummer");
                                reference = XmlHelper.GetChildNodeValue(node, "Aktenkurzbezeichnung");
                                sb = XmlHelper.GetChildNodeValue(node, "SB");

                                // An empty SB shortcut matches every entry; otherwise the node's
                                // SB must equal it, ignoring case.
                                fitsSB = (string.IsNullOrEmpty(sbShortCut)) || (sb.Equals(sbShortCut, StringComparison.OrdinalIgnoreCase));
                                // Only the expiry decides. A deadline that began before the range
                                // but expires inside it matches, and one that expires after the
                                // widened end does not.
                                fitsDate = (dtEnd >= startDate && dtEnd <= endDate);

                                // Entries without a reference number are never added, even when SB
                                // and date fit.
                                if (fitsSB && fitsDate && !string.IsNullOrEmpty(referenceNumber))
                                {
                                    // Each reference number is added once, and the short
                                    // description of the first matching deadline is kept.
                                    if (!refList.Exists(n => n.Reference.Number == referenceNumber))
                                    {
                                        // The poolShortcut is stored on the result as the caller
                                        // passed it; the deadline nodes themselves are not
                                        // filtered by pool here.
                                        refList.Add(new RMReferenceShortInfo(poolShortcut, referenceNumber, reference));
                                    }
                                }

                                #endregion
                            }
                            catch (Exception ex)
                            {
                                Util.WriteLog("ERROR (get deadline data): " + ex.ToString());
                            }
                            finally
                            {
                                // In finally so the progress count covers failed nodes too.
                                RMHelperBase.FireProgress(0, max, ++iPos);
                            }

                            if (OperationCanceled)
                            {
                                // Breaking out returns the references collected so far rather than
                                // null.
                                break;
                            }
                        }
                    }

                    #endregion
                }
                catch (Exception ex)
                {
                    Util.WriteLog("ERROR (get deadline data): " + ex.ToString());
                }
            }

            return refList;
        }
        #endregion

        #region Extrafunktionen um Andockfenster... zu testen ohne Umsetzung auf Interface

        /// <summary>
        /// Find all Calendar Informations for given reference in a giben timespan
        /// </summary>
        public static List<RMCalendarAppointmentInfo> TEST_FindReferenceAppointments(string rmUserRMONumber, string referenceNumber, string poolShortcut, DateTime startDate, DateTime endDate)
        {
            // Returns full appointment info objects for one reference number in one pool, instead
            // of a list of reference numbers.
            List<RMCalendarAppointmentInfo> list = new List<RMCalendarAppointmentInfo>();
            XmlNodeList xNodes = null;
            DateTime dtBegin = DateTime.MinValue;
            DateTime dtEnd = DateTime.MinValue;
            string poolKey = "";
            string referenceNum = "";
            int max = 0;
            int iPos = 0;
            bool found = false;
            bool foundPool = false;
            bool fostRefNumber = false;

            ResetProgress();
            ResetCancel();
            try
            {
                RMHelperBase.FireProgress(0, 0, 0, "Daten laden...", true);
                // Returns null for a missing or unreadable file, which leads to the empty list at
                // the end rather than to null.
                xNodes = ReadAppointmentNodes_Internal(rmUserRMONumber);

                if (OperationCanceled)
                {
                    // A cancel right after loading returns null.
                    return null;
                }

                if (xNodes != null && xNodes.Count > 0)
                {
                    startDate = startDate.Date;
                    endDate = endDate.Date.AddDays(1).AddSeconds(-1);
                    // The range and pool are normalized only when there are nodes to check.
                    poolShortcut = RMHelper.NormalizePoolShortcut(poolShortcut);
                    max = xNodes.Count;

                    ResetProgress(0, max);
                    RMHelperBase.FireProgress(0, max, 0, "", true);
                    if (OperationCanceled)
                    {
                        return null;
                    }

                    foreach (XmlNode childNode in xNodes)
                    {
                        try
                        {
                            referenceNum = XmlHelper.GetChildNodeValue(childNode, "Aktennummer");
                            poolKey = RMHelper.NormalizePoolShortcut(XmlHelper.GetChildNodeValue(childNode, "PoolKey"));
                            foundPool = poolKey.Equals(poolShortcut, StringComparison.OrdinalIgnoreCase);
                            // Reference numbers are compared ignoring case, while the duplicate
                            // check in FindAppointmentReferences is case-sensitive.
                            fostRefNumber = referenceNum.Equals(referenceNumber, StringComparison.OrdinalIgnoreCase);

                            if (foundPool && fostRefNumber)
                            {
                                dtBegin = DateTime.Parse(XmlHelper.GetChildNodeValue(childNode, "StartDateTime"));
                                dtBegin = dtBegin.Date;

                                dtEnd = DateTime.Parse(XmlHelper.GetChildNodeValue(childNode, "EndDateTime"));
                                dtEnd = dtEnd.Date;

                                // Uses the same three-way overlap test as
                                // FindAppointmentReferences, on dates without times.
                                found = ((dtBegin >= startDate && dtBegin <= endDate)
                                  || (dtEnd >= startDate && dtEnd <= endDate)
                                  || (dtBegin <= startDate && dtEnd >= endDate));

                                if (found)
                                {
                                    // Every matching appointment is added with no duplicate check,
                                    // and its IsValid flag is not checked here.
                                    list.Add(ReadCalendarAppointmentInfo(childNode));
                                }
                            }
                        }
                        catch (Exception ex)
                        {
                            Util.WriteLog("ERROR (get appointment data): " + ex.ToString());
                        }
                        finally
                        {
                            // Progress advances once per node whether or not the node matched or
                            // failed.
                            RMHelperBase.FireProgress(0, max, ++iPos);
                        }

                        if (OperationCanceled)
                        {
                            break;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Util.WriteLog("ERROR (get appointment data): " + ex.ToString());
            }

            return list;
        }

        /// <summary>
        ///  Find all Calendar Informations for given reference in a giben timespan
        /// </summary>
        public static List<RMCalendarDeadlineInfo> TEST_FindReferenceDeadlines(string sbShortCut, string referenceNumber, string poolShortcut, DateTime startDate, DateTime endDate)
        {
            // Returns full deadline info objects for one reference number, filtered by SB, pool
            // and expiry date.
            List<RMCalendarDeadlineInfo> list = new List<RMCalendarDeadlineInfo>();
            XmlNodeList xNodes = null;
            DateTime dtBegin = DateTime.MinValue;
            DateTime dtEnd = DateTime.MinValue;
            string poolKey = "";
            string referenceNum = "";
            string reference = "";
            string sb = "";
            int max = 0;
            int iPos = 0;
            bool box = false;
            bool found = false;
            bool foundPool = false;
            bool fostReference = false;

            ResetProgress();
            ResetCancel();
            try
            {
                RMHelperBase.FireProgress(0, 0, 0, "Daten laden...", true);
                // Returns null when the deadline file is missing or cannot be read, which leads to
                // an empty list.
                xNodes = ReadDeadlineNodes_Internal();

                if (OperationCanceled)
                {
                    return null;
                }

                if (xNodes != null && xNodes.Count > 0)
                {
                    startDate = startDate.Date;
                    endDate = endDate.Date.AddDays(1).AddSeconds(-1);

                    max = xNodes.Count;

                    // "<Alle>" becomes an empty string, which lets box be true for every entry.
                    sbShortCut = NormalizeSBShortcut(sbShortCut);

                    ResetProgress(0, max);
                    RMHelperBase.FireProgress(0, max, 0, "", true);
                    if (OperationCanceled)
                    {
                        return null;
                    }

                    foreach (XmlNode childNode in xNodes)
                    {
                        try
                        {
                            referenceNum = XmlHelper.GetChildNodeValue(childNode, "Aktennummer");
                            reference = XmlHelper.GetChildNodeValue(childNode, "Aktenkurzbezeichnung");
                            poolKey = RMHelper.NormalizePoolShortcut(XmlHelper.GetChildNodeValue(childNode, "PoolKey"));
                            sb = XmlHelper.GetChildNodeValue(childNode, "SB");

                            // box is true when no SB filter is set or the node's SB equals the
                            // requested one, ignoring case.
                            box = (string.IsNullOrEmpty(sbShortCut)) || (sb.Equals(sbShortCut, StringComparison.OrdinalIgnoreCase));
                            fostReference = referenceNum.Equals(referenceNumber, StringComparison.OrdinalIgnoreCase);
                            foundPool = poolKey.Equals(poolShortcut, StringComparison.OrdinalIgnoreCase);

                            if (box && foundPool && fostReference)
                            {
                                // Fristbeginn is parsed even though only Fristablauf decides the
                                // match, so an unparsable begin date still skips the entry through
                                // the catch.
                                dtBegin = DateTime.Parse(XmlHelper.GetChildNodeValue(childNode, "Fristbeginn"));
                                dtEnd = DateTime.Parse(XmlHelper.GetChildNodeValue(childNode, "Fristablauf"));

                                // The expiry keeps its time of day, and it must fall between
                                // midnight of the start day and 23:59:59 of the end day.
                                found = ((dtEnd >= startDate && dtEnd <= endDate));

                                if (found)
                                {
                                    // The full node is converted, including the computed ID; there
                                    // is no duplicate check.
                                    list.Add(ReadCalendarDeadlineInfo(childNode));
                                }
                            }
                        }
                        catch (Exception ex)
                        {
                            Util.WriteLog("ERROR (get deadline data): " + ex.ToString());
                        }
                        finally
                        {
                            RMHelperBase.FireProgress(0, max, ++iPos);
                        }

                        if (OperationCanceled)
                        {
                            // Cancelling mid-loop returns the deadlines collected so far.
                            break;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Util.WriteLog("ERROR (get deadline data): " + ex.ToString());
            }

            return list;
        }
        #endregion

        #region private und protected Funktionen

        /// <summary>
        /// Returns null when the file is missing or loading throws. The exception is logged, not
        /// rethrown, so callers cannot tell the two cases apart except from the log.
        /// </summary>
        private static XmlNodeList ReadAppointmentNodes_Internal(string rmUserRMONumber)
        {
            XmlNodeList xNodes = null;
            XmlDocument xDoc = null;
            string file = GetExportedAppointmentsXMLFile(rmUserRMONumber);

            if (File.Exists(file))
            {
                try
                {
                    xDoc = CreateXMLDocument_FromString(File.ReadAllText(file));
                    if (xDoc != null)
                    {
                        xNodes = GetChildNodeList(xDoc.DocumentElement, "/Appointments/Appointment");
                    }
                }
                catch (Exception ex)
                {
                    Util.WriteLog("ERROR (ReadAppointmentNodes_Internal): " + ex.ToString());
                }
            }

            return xNodes;
        }

        /// <summary>
        /// Same contract as the appointment loader, but the file is the shared deadline export that
        /// is located by pattern.
        /// </summary>
        private static XmlNodeList ReadDeadlineNodes_Internal()
        {
            XmlNodeList xNodes = null;
            XmlDocument xDoc = null;
            string file = GetExportedDeadlineXMLFile();

            if (File.Exists(file))
            {
                try
                {
                    xDoc = CreateXMLDocument_FromString(File.ReadAllText(file));
                    if (xDoc != null)
                    {
                        xNodes = GetChildNodeList(xDoc.DocumentElement, "/FristenDokument/Fristen/Frist");
                    }
                }
                catch (Exception ex)
                {
                    Util.WriteLog("ERROR (ReadDeadlineNodes_Internal): " + ex.ToString());
                }
            }

            return xNodes;
        }

        #endregion

        #region Funktionen: Ermitteln des Pfades der Kalenderdateien

        /// <summary>
        /// Find all Calendar Informations for all users with an online id
        /// </summary>
        public static List<RMCalendarInfo> GetCalendarInfos()
        {
            // The default leaves out users without an OnlineID.
            return GetCalendarInfos(true);
        }

        /// <summary>
        /// Find all Calendar Informations for all users
        /// </summary>
        public static List<RMCalendarInfo> GetCalendarInfos(bool userRMONumberMustBePresent)
        {
            // Stays empty when the user list is null or no user passes the filter.
            var list = new List<RMCalendarInfo>();

            List<RMUserShortInfo> userInfo = RMHelper.GetRMUserShortInfoList();
            if (userInfo != null)
            {
                foreach (RMUserShortInfo user in userInfo)
                {
                    // With the flag set, users whose OnlineID is null or empty are skipped;
                    // without it, every listed user is included.
                    if (!userRMONumberMustBePresent || (!string.IsNullOrEmpty(user.OnlineID)))
                    {
                        list.Add(CreateCalendarInfo(user));
                    }
                }
            }

            return list;
        }

        /// <summary>
        /// Find all Calendar Informations for rmnumber
        /// </summary>
        public static RMCalendarInfo GetCalendarInfo(int rmUserNumber)
        {
            // The result is null when the user lookup yields null.
            return CreateCalendarInfo(RMHelper.GetRMUserShortInfo(rmUserNumber));
        }

        /// <summary>
        /// Erstellt den Namen der XML-Datei, die die exportierten Termine enthält (z. B. dat/Kalender2/exp/Kalexport-123456.xml).
        /// </summary>
        public static string GetExportedAppointmentsXMLFile(string rmoNumber)
        {
            return GetExportedAppointmentsXMLFile(RMHelper.GetDatPath(), rmoNumber);
        }

        /// <summary>
        /// Erstellt den Namen der XML-Datei, die die exportierten Termine enthält (z. B. dat/Kalender2/exp/Kalexport-123456.xml).
        /// </summary>
        public static string GetExportedAppointmentsXMLFile(string datPath, string rmoNumber)
        {
            // For RMO number 123456 this gives a file named Kalexport-123456.xml inside the
            // appointment export folder; the number is not checked or escaped.
            return string.Format(@"{0}\Kalexport-{1}.xml", GetCalendarExportFilesPath_Appointments(datPath), rmoNumber);
        }

        /// <summary>
        /// Sucht die XML-Datei, die die exportierten Fristen enthält (Frist*-all*.xml in dat/Kalender2/xdata2/Fristen/).
        /// </summary>
        public static string GetExportedDeadlineXMLFile()
        {
            return GetExportedDeadlineXMLFile(RMHelper.GetDatPath());
        }

        /// <summary>
        /// Sucht die XML-Datei, die die exportierten Fristen enthält (Frist*-all*.xml in dat/Kalender2/xdata2/Fristen/).
        /// </summary>
        public static string GetExportedDeadlineXMLFile(string datPath)
        {
            string path = GetCalendarExportFilesPath_Deadlines(datPath);
            // Matches file names that start with Frist and contain -all, with the .xml extension.
            string root = "Frist*-all*.xml";

            string file = FileAndDirSearcher.FindFile_S(path, root, false, true);

            // Callers check File.Exists on this value before reading it.
            return file;
        }

        /// <summary>
        /// Liest alle Termine aus der gegebenen XML-Datei als Objektinstanzen vom Typ RMCalendarAppointmentInfo.
        /// </summary>
        public static List<RMCalendarAppointmentInfo> ReadCalendarAppointmentInfos(string xmlFile)
        {
            // Unlike the search methods, a missing file is reported as an exception here rather
            // than as an empty result.
            if (!File.Exists(xmlFile))
                throw new FileNotFoundException("Datei konnte nicht gefunden werden: " + xmlFile);

            var list = new List<RMCalendarAppointmentInfo>();
            RMCalendarAppointmentInfo info = null;
            // Read and parse errors are not caught here and reach the caller; only per-node
            // failures are caught in the loop.
            XmlDocument xmlDoc = CreateXMLDocument_FromString(File.ReadAllText(xmlFile));

            if (xmlDoc != null)
            {
                XmlNodeList xmlNodes = GetChildNodeList(xmlDoc.DocumentElement, "/Appointments/Appointment");

                if (xmlNodes != null && xmlNodes.Count > 0)
                {
                    foreach (XmlNode childNode in xmlNodes)
                    {
                        try
                        {
                            info = ReadCalendarAppointmentInfo(childNode);
                            // Nodes that failed to parse are not marked valid by
                            // ReadCalendarAppointmentInfo and are dropped without a log entry.
                            if (info != null && info.IsValid)
                            {
                                list.Add(info);
                            }
                        }
                        catch (Exception ex)
                        {
                            Util.WriteLog("ERROR (ReadCalendarAppointmentInfos): " + ex.Message);
                        }
                    }
                }
            }

            return list;
        }

        /// <summary>
        /// Erstellt eine Objektinstanz vom Typ RMCalendarAppointmentInfo anhand der gegebenen XmlNode-Daten.
        /// </summary>
        public static RMCalendarAppointmentInfo ReadCalendarAppointmentInfo(XmlNode appointmentNode)
        {
            // Always returns an object. Fields read before a failing field keep their values, and
            // the fields after it are not read.
            var info = new RMCalendarAppointmentInfo();
            try
            {
                info.Aktenkurzbezeichnung = GetChildNodeValue(appointmentNode, "Aktenkurzbezeichnung");
                info.Aktennummer = GetChildNodeValue(appointmentNode, "Aktennummer");
                info.Aktenzeichen = GetChildNodeValue(appointmentNode, "Aktenzeichen");
                info.Attendees = GetChildNodeValue(appointmentNode, "Attendees");
                info.BusyStatus = GetChildNodeValue(appointmentNode, "BusyStatus");
                info.Categories = GetChildNodeValue(appointmentNode, "Categories");
                // DateTime.Parse throws on a missing or malformed value, which jumps to the catch
                // and skips setting IsValid.
                info.EndDateTime = DateTime.Parse(GetChildNodeValue(appointmentNode, "EndDateTime"));
                info.Gericht = GetChildNodeValue(appointmentNode, "Gericht");
                info.ID = GetChildNodeValue(appointmentNode, "Id");
                info.IsGerichtstermin = GetChildNodeValue(appointmentNode, "IsGerichtstermin", false);
                info.IsPresenceRequired = GetChildNodeValue(appointmentNode, "IsPresenceRequired", false);
                info.Location = GetChildNodeValue(appointmentNode, "Location");
                info.Notes = GetChildNodeValue(appointmentNode, "Notes");
                info.PoolName = GetChildNodeValue(appointmentNode, "Poolname");
                // The pool shortcut here comes from Poolkuerzel and is normalized, while the
                // search methods compare the PoolKey element.
                info.PoolShortcut = RMHelper.NormalizePoolShortcut(GetChildNodeValue(appointmentNode, "Poolkuerzel"));
                info.Room = GetChildNodeValue(appointmentNode, "Room");
                info.StartDateTime = DateTime.Parse(GetChildNodeValue(appointmentNode, "StartDateTime"));
                info.Status = GetChildNodeValue(appointmentNode, "Status");
                info.Subject = GetChildNodeValue(appointmentNode, "Subject");
                info.Summary = GetChildNodeValue(appointmentNode, "Summary");

                // Set last, so it is only set to true when every field above was read without an
                // exception.
                info.IsValid = true;
            }
            catch (Exception ex)
            {
                Util.WriteLog("ERROR (ReadCalendarAppointmentInfo): " + ex.Message);
            }
            return info;
        }

        /// <summary>
        /// Liest alle Fristen aus der gegebenen XML-Datei als Objektinstanzen vom Typ RMCalendarDeadlineInfo.
        /// </summary>
        public static List<RMCalendarDeadlineInfo> ReadCalendarDeadlineInfos(string xmlFile)
        {
            // A missing file throws instead of returning an empty list.
            if (!File.Exists(xmlFile))
                throw new FileNotFoundException("Datei konnte nicht gefunden werden: " + xmlFile);

            var list = new List<RMCalendarDeadlineInfo>();
            RMCalendarDeadlineInfo info = null;
            XmlDocument xmlDoc = CreateXMLDocument_FromString(File.ReadAllText(xmlFile));

            if (xmlDoc != null)
            {
                XmlNodeList xmlNodes = GetChildNodeList(xmlDoc.DocumentElement, "/FristenDokument/Fristen/Frist");

                if (xmlNodes != null && xmlNodes.Count > 0)
                {
                    foreach (XmlNode childNode in xmlNodes)
                    {
                        try
                        {
                            info = ReadCalendarDeadlineInfo(childNode);
                            // Entries that are not valid are logged below, unlike invalid
                            // appointments, which are dropped without a log entry.
                            if (info != null && info.IsValid)
                            {
                                list.Add(info);
                            }
                            else
                            {
                                Util.WriteLog("ERROR (ReadCalendarDeadlineInfos): Ungültiger Eintrag");
                            }
                        }
                        catch (Exception ex)
                        {
                            Util.WriteLog("ERROR (ReadCalendarDeadlineInfos): " + ex.Message);
                        }
                    }
                }
            }

            return list;
        }

        /// <summary>
        /// Erstellt eine Objektinstanz vom Typ RMCalendarDeadlineInfo anhand der gegebenen XmlNode-Daten.
        /// </summary>
        public static RMCalendarDeadlineInfo ReadCalendarDeadlineInfo(XmlNode deadlineNode)
        {
            var info = new RMCalendarDeadlineInfo();
            try
            {
                info.Aktenkurzbezeichnung = GetChildNodeValue(deadlineNode, "Aktenkurzbezeichnung");
                info.Aktennummer = GetChildNodeValue(deadlineNode, "Aktennummer");
                info.Aktenzeichen = GetChildNodeValue(deadlineNode, "Aktenzeichen");
                // Dates are read through the overload that takes DateTime.MinValue as its third
                // argument rather than through DateTime.Parse.
                info.Erledigt = GetChildNodeValue(deadlineNode, "Erledigt", DateTime.MinValue);
                info.Fristablauf = GetChildNodeValue(deadlineNode, "Fristablauf", DateTime.MinValue);
                info.Fristbeginn = GetChildNodeValue(deadlineNode, "Fristbeginn", DateTime.MinValue);
                info.Fristgrund = GetChildNodeValue(deadlineNode, "Fristgrund");
                info.SB = GetChildNodeValue(deadlineNode, "SB");
                info.VonSB = GetChildNodeValue(deadlineNode, "VonSB");
                info.Bemerkung = GetChildNodeValue(deadlineNode, "Bemerkung");
                info.PoolKuerzel = GetChildNodeValue(deadlineNode, "Datenpool");

                // The eight fields are joined with no separator and hashed with CRC32 into a hex
                // ID, so deadlines with identical values in these fields get the same ID. Erledigt
                // and Bemerkung are not included, so changing them leaves the ID unchanged.
                string tmp = string.Format("{0}{1}{2}{3}{4}{5}{6}{7}", info.Fristbeginn, info.Fristablauf, info.Fristgrund, info.SB, info.VonSB, info.Aktennummer, info.Aktenzeichen, info.PoolKuerzel);
                info.ID = SELVOLIO.SA.Core.CRC32.Calculate_AsHexString(tmp);
                // Reached only when all reads and the hash complete without an exception.
                info.IsValid = true;
            }
            catch (Exception ex)
            {
                Util.WriteLog("ERROR (ReadCalendarDeadlineInfo): " + ex.Message);
            }
            return info;
        }
        #endregion

        #region private Funktionen

        /// <summary>
        /// Erstellt den Pfad, in dem die für den Kalender benötigten Dateien liegen (z. B. dat/Kalender2/exp/).
        /// </summary>
        private static string GetCalendarExportFilesPath_Appointments()
        {
            return GetCalendarExportFilesPath_Appointments(RMHelper.GetDatPath());
        }

        /// <summary>
        /// Erstellt den Pfad, in dem die für den Kalender benötigten Dateien liegen (z. B. dat/Kalender2/exp/).
        /// </summary>
        private static string GetCalendarExportFilesPath_Appointments(string datPath) //Schliessender Backslash
        {
            // The result is datPath followed by Kalender2\exp\ and ends with a backslash, because
            // the second format argument is empty.
            return string.Format(@"{0}Kalender2\exp\{1}", SELVOLIO.SA.Core.Util.AddBS(datPath), "");
        }

        /// <summary>
        /// Erstellt den Pfad, in dem die exportierten Fristen liegen (z. B. dat/Kalender2/xdata2/Fristen/).
        /// </summary>
        private static string GetCalendarExportFilesPath_Deadlines() //Schliessender Backslash
        {
            return GetCalendarExportFilesPath_Deadlines(RMHelper.GetDatPath());
        }

        /// <summary>
        /// Erstellt den Pfad, in dem die exportierten Fristen liegen (z. B. dat/Kalender2/xdata2/Fristen/).
        /// </summary>
        private static string GetCalendarExportFilesPath_Deadlines(string datPath) //Schliessender Backslash
        {
            // The result is datPath followed by Kalender2\xdata2\Fristen\ and ends with a
            // backslash.
            return string.Format(@"{0}Kalender2\xdata2\Fristen\", SELVOLIO.SA.Core.Util.AddBS(datPath), "");
        }

        private static string NormalizeSBShortcut(string sbShortcut)
        {
            // "<Alle>" in any letter case becomes an empty string, which the SB filters treat as
            // matching everything; any other value, including null, is returned unchanged.
            return string.Equals(sbShortcut, "<Alle>", StringComparison.OrdinalIgnoreCase) ? "" : sbShortcut;
        }
        #endregion
    }
}
