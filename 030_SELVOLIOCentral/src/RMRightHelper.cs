/*
 * Answers rights questions for a user against the pool's rechte.ini through RMHelper.RMRuntime.
 * CanViewOrEditReference looks up the case file's SBs and Referat and requires the SB right and
 * then the Referat right; for 50 references it only checks that the number starts with the user
 * number. It builds a German denial text and shows it only when asked. IsRMRight reads the Rechte
 * and RechteII values, keeping the last loaded pair in static fields shared by all callers, then
 * tests bits or reads further profile keys per right. It grants everything when SELVOLIO is not
 * installed and denies on any exception.
 */
using System;
using System.Linq;

namespace SELVOLIO.Central
{
    public class RMRightHelper
    {
        /// <summary>
        /// A one-entry cache keyed by "userNumber@iniFile"; a call for another user or pool reloads
        /// both values and replaces the entry. Only these two raw strings are kept, and the
        /// per-right profile keys below are read fresh on each call.
        /// </summary>
        static string _loadedRMRightsKey = "";
        static string _loadedRMRights = "";
        static string _loadedRMRightsII = "";

        /// <summary>
        /// True, falls der Benutzer Zugriff auf die Akte hat.
        /// </summary>
        public static bool CanViewOrEditReference(int rmUserNumber, string rmDatPath, string poolShortcut, string referenceNumber)
        {
            // Runs the same check without showing a message on denial.
            return RMRightHelper.CanViewOrEditReference(rmUserNumber, rmDatPath, poolShortcut, referenceNumber, false);
        }


        /// <summary>
        /// True, falls der Benutzer Zugriff auf die Akte hat.
        /// </summary>
        public static bool CanViewOrEditReference(int rmUserNumber, string rmDatPath, string poolShortcut, string referenceNumber, bool showNoRightsMessage)
        {
            bool result = false;
            int rmUserNumberCurrent = RMHelper.GetRMCurrentUserNumber();
            galvolin.stm.clsAkte refAkte = null;
            System.Collections.Generic.List<string> refSBs = null;
            string refSB = "";
            string resReferat = "";
            string resReferatMerk = "";
            string msg = "";
            string cyAnmelde = "";
            string extraText = "";

            // The message wording depends on whether the checked user is the one currently logged
            // in.
            cyAnmelde = (rmUserNumberCurrent == rmUserNumber) ? string.Format("Sie sind als Benutzer {0} angemeldet und verfügen nicht über die Berechtigung,", rmUserNumberCurrent)
                : string.Format("Der Benutzer {0} hat nicht das Recht,", rmUserNumber);

            if (!RMReferenceHelper.Is50Reference(referenceNumber))
            {
                // The file, its SBs and its Referat are looked up only for normal references; 50
                // references skip this.
                refAkte = RMReferenceHelper.GetReference(rmDatPath, poolShortcut, referenceNumber);
                refSBs = RMReferenceHelper.GetReferenceSBs(refAkte);
                // The SBs are joined with commas, e.g. "AB" and "CD" give "AB,CD", which IsRMRight
                // splits again into single entries.
                refSB = String.Join(",", refSBs);
                resReferat = RMReferenceHelper.GetReferenceReferatString(refAkte, "");
                resReferatMerk = resReferat;

                // The Referat right is checked only after the SB right passed, so access needs
                // both. A failed SB check builds the SB message instead.
                result = IsRMRight(rmUserNumber, rmDatPath, poolShortcut, RMRight.EWF_ViewReferenceFromSB, refSB);

                if (result)
                {
                    result = IsRMRight(rmUserNumber, rmDatPath, poolShortcut, RMRight.EWF_ViewReferenceWithReferat, resReferatMerk);
                    if (!result)
                    {
                        // The Referat string is converted to a number to look up the account
                        // description shown in the message.
                        msg = cyAnmelde + " das Referat " + resReferat
                            + " (" + RMHelper.GetRMReferatAccountDescription(SELVOLIO.SA.Core.Util.ToInt(resReferat)) + ") einzusehen oder zu bearbeiten.";
                        msg += " Das erforderliche Recht kann vom Verwalter in der Benutzerverwaltung / Rechteverwaltung und hier im Bereich E-Workflow vergeben werden.";
                    }
                }
                else
                {
                    // Chooses plural or singular wording from the number of SBs.
                    extraText = (refSBs.Count > 1) ? "der Sachbearbeiter " + refSB : "des Sachbearbeiters " + refSB;
                    msg = cyAnmelde + " die Akte '" + referenceNumber + "' "+ extraText+" einzusehen oder zu bearbeiten.";
                    msg += " Das erforderliche Recht kann vom Verwalter in der Benutzerverwaltung / Rechteverwaltung und hier im Bereich E-Workflow vergeben werden.";
                }

            }
            else
            {
                // The slash keeps prefixes apart: for user 12 a number starting "12/" passes, and
                // one starting "120/" does not.
                result = referenceNumber.StartsWith(string.Format("{0}/", rmUserNumber));
                msg = cyAnmelde + " die Benutzerakte '" + referenceNumber + "' einzusehen oder zu bearbeiten.";
            }

            // The message is shown only on denial, and only when the caller asked for it.
            if (!result && showNoRightsMessage)
            {
                RMHelper.ShowRMMessage(msg, "Hinweis");
            }

            return result;
        }
        

        /// <summary>
        /// Returns false for unknown rights and on any exception. When SELVOLIO is not installed it
        /// always returns true.
        /// </summary>
        public static bool IsRMRight(int rmUserNumber, string rmDatPath, string poolShortcut, RMRight right, string additionalParameter = "")
        {
            // Stays false for None, for rights without a case below, and for the list checks when
            // no parameter is given.
            bool result = false;
            int rechteModulIni = 0;
            string poolPath = "";
            string iniFileName = "";
            string rightsValue = "";
            string rightsIIValue = "";
            string key = "";
            int rights = 0;
            int rightsII = 0;

            // Any exception, including one from the runtime calls, is swallowed and the result
            // stays false.
            try
            {
                // Without an installation every right is granted, even None.
                if (RMHelper.IsSELVOLIOInstalled())
                {   
                    poolPath = RMHelper.GetPoolPath(rmDatPath, poolShortcut);
                    // The file name is appended directly to the pool path, with no separator
                    // added.
                    iniFileName = poolPath + "rechte.ini";

                    key = string.Format("{0}@{1}", rmUserNumber, iniFileName);
                    // On a cache miss both profile values are read and parsed, then stored
                    // together with the key, so the next call for the same user and pool skips the
                    // file reads.
                    if (_loadedRMRightsKey != key)
                    {
                        rightsValue = RMHelper.RMRuntime.RAGetProfile(rmUserNumber.ToString(), "Rechte", "", iniFileName);
                        rightsIIValue = RMHelper.RMRuntime.RAGetProfile(rmUserNumber.ToString(), "RechteII", "", iniFileName);
                        rights = RMHelper.RMRuntime.RAHVal(rightsValue);
                        rightsII = RMHelper.RMRuntime.RAHVal(rightsIIValue);

                        _loadedRMRights = rightsValue;
                        _loadedRMRightsII = rightsIIValue;
                        _loadedRMRightsKey = key;
                    }
                    else
                    {
                        // On a cache hit the cached strings are parsed again on each call.
                        rights = RMHelper.RMRuntime.RAHVal(_loadedRMRights);
                        rightsII = RMHelper.RMRuntime.RAHVal(_loadedRMRightsII);
                    }


                    switch (right)
                    {
                        case RMRight.None:
                            result = false;
                            break;

                        case RMRight.RMAdmin:
                            // Granted only when that single bit is set in Rechte.
                            result = ((rights & 268435456) == 268435456);
                            break;

                        case RMRight.ViewJournal:
                        case RMRight.ViewSentItems:
                            // The module ini is read only when this RechteII bit is set. Otherwise
                            // rechteModulIni stays 0 and the mask test below yields false.
                            if ((rightsII & 32) == 32)
                            {
                                rechteModulIni = RMHelper.RMRuntime.RAReadRechteModulIni2(
                                    galvolin.common.contracts.RARechteII.Modul,
                                    poolPath, rmUserNumber);
                            }
                            result = ((rechteModulIni & 256) == 256);
                            break;

                        case RMRight.EWF_SendExportDocuments:
                            if ((rightsII & 32) == 32)
                            {
                                rechteModulIni = RMHelper.RMRuntime.RAReadRechteModulIni2(
                                    galvolin.common.contracts.RARechteII.Modul, 
                                    poolPath, rmUserNumber);
                            }
                            // Uses the same module read as above, testing a different bit.
                            result = ((rechteModulIni & 2) == 2);
                            break;

                        case RMRight.EWF_ViewReferenceFromSB:
                            if (!string.IsNullOrEmpty(additionalParameter))
                            {
                                // The value "Alle", matched case-sensitively, grants access to
                                // every SB. Otherwise both values are uppercased and split on
                                // commas, the checked entries are trimmed, and any shared entry
                                // grants access. Example: profile "AB,CD" and parameter "cd, ef"
                                // give the checked entries "CD" and "EF", which match "CD".
                                rightsValue = RMHelper.RMRuntime.RAGetProfile(rmUserNumber.ToString(), "RAEASBAEAR", "", iniFileName);
                                if (rightsValue == "Alle")
                                {
                                    result = true;
                                }
                                else
                                {
                                    string[] sbList = rightsValue.ToUpper().Split(",".ToCharArray(), StringSplitOptions.RemoveEmptyEntries);
                                    string[] checkList = additionalParameter.ToUpper().Split(",".ToCharArray(), StringSplitOptions.RemoveEmptyEntries);
                                    var checkListItems = TrimAllEntries(checkList);
                                    result = sbList.Any(checkListItems.Contains);
                                }
                            }
                            break;

                        case RMRight.EWF_ViewReferenceWithReferat:
                            if (!string.IsNullOrEmpty(additionalParameter))
                            {
                                // Applies the same list rule as for SBs to Referat numbers, read
                                // from another profile key.
                                rightsValue = RMHelper.RMRuntime.RAGetProfile(rmUserNumber.ToString(), "RAEAREAEAR", "", iniFileName);
                                if (rightsValue == "Alle")
                                {
                                    result = true;
                                }
                                else
                                {
                                    string[] referatList = rightsValue.ToUpper().Split(",".ToCharArray(), StringSplitOptions.RemoveEmptyEntries);
                                    string[] checkList = additionalParameter.ToUpper().Split(",".ToCharArray(), StringSplitOptions.RemoveEmptyEntries);
                                    var checkListItems = TrimAllEntries(checkList);
                                    result = referatList.Any(checkListItems.Contains);
                                }
                            }
                            break;

                        case RMRight.EWF_EAExport_SendEMail:
                            if (!string.IsNullOrEmpty(additionalParameter))
                            {
                                rightsValue = RMHelper.RMRuntime.RAGetProfile(rmUserNumber.ToString(), "RAEPDFEEAR", "", iniFileName);
                                // Util.ToBoolean turns the profile value into a bool; an empty
                                // parameter skips the read and denies.
                                result = SELVOLIO.SA.Core.Util.ToBoolean(rightsValue);
                            }
                            break;

                        case RMRight.BEA_AccessOutboxFromBEAUser:
                            // Unlike the list checks above, this runs even with an empty
                            // parameter, which then denies unless the value is "Alle".
                            rightsValue = RMHelper.RMRuntime.RAGetProfile(rmUserNumber.ToString(), "RAEAPAAEAR", "", iniFileName);
                            if (rightsValue == "Alle")
                            {
                                result = true;
                            }
                            else
                            {
                                string[] rmUserList = rightsValue.ToUpper().Split(",".ToCharArray(), StringSplitOptions.RemoveEmptyEntries);
                                string[] checkList = additionalParameter.ToUpper().Split(",".ToCharArray(), StringSplitOptions.RemoveEmptyEntries);
                                var checkListItems = TrimAllEntries(checkList);

                                // A user listed in the parameter may always use their own outbox,
                                // e.g. user 7 with parameter "3, 7". Otherwise at least one
                                // allowed user from the profile must appear in the parameter.
                                if (checkListItems.Contains(rmUserNumber.ToString()))
                                {
                                    // Der aktuell angemeldete Benutzer befindet sich in der Postausgangs-Liste und darf
                                    // deshalb auf den Postausgang seines eigenen Benutzeraccounts zugreifen
                                    result = true;
                                }
                                else
                                {
                                    // Alle erlaubten Benutzern durchchecken, ob dieser in der angegebenen Postausganges-Liste
                                    // vorhanden ist
                                    result = rmUserList.Any(checkListItems.Contains);
                                }
                            }
                        break;

                        case RMRight.BEA_ViewJournal:
                        case RMRight.BEA_ViewSentItems:
                            if ((rightsII & 32) == 32)
                            {
                                rechteModulIni = RMHelper.RMRuntime.RAReadRechteModulIni2(
                                    galvolin.common.contracts.RARechteII.Modul,
                                    poolPath, rmUserNumber);
                            }
                            // Uses the same module read as above, testing the bit for beA journal
                            // and sent items.
                            result = ((rechteModulIni & 65536) == 65536);
                            break;
                    }
                }
                else
                {
                    result = true;
                }
            }
            catch 
            {
            }

            return result;
        }


        /// <summary>
        /// Returns a new list with each entry trimmed, keeping null entries as null; a null or
        /// empty input gives an empty list.
        /// </summary>
        static System.Collections.Generic.List<string> TrimAllEntries(System.Collections.Generic.IEnumerable<string> list)
        {
            var result = new System.Collections.Generic.List<string>();
            if (list != null && list.Count() > 0)
            {
                foreach (string s in list)
                {
                    result.Add(s?.Trim());
                }
            }
            return result;        
        }
    }
}
