/*
 * Decides whether a reference (Akte) or an E-Akte DMS document is confidential for a given RM
 * user, and packs the references and documents to check into an encrypted string. The static
 * constructor reads the data path, pool, current user, that user's RM admin right and two switches
 * once, and every check reads these values. Public overloads fill in the current user, pool or
 * data path and forward to the protected Internal methods. Those methods load the reference
 * through RMReferenceHelper or the documents through a DMS data source. RMConfidentialityInfos and
 * RMConfidentialityInfo hold the items and convert them to and from the '|'-joined,
 * SimpleCryptor-encrypted form.
 */
using SELVOLIO.SA.Central.Crypto;
using SELVOLIO.SA.Core;
using SimpleCryptor = SELVOLIO.SA.Central.Crypto.SimpleCryptor;
using galvolin.bu.dms.Data;
using galvolin.bu.dms.Data.DataSources;
using galvolin.stm;
using Selvolio.Central.Ui.Dialogs;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace SELVOLIO.Central
{
    /// <summary>
    /// All members are static and the fields are assigned only in the static constructor, so a
    /// change to parameter 635, the flag files or the current user's admin right is seen only after
    /// a restart.
    /// </summary>
    public class RMConfidentiality
    {
        private static string _currentDatPath = "";
        private static string _currentPoolShortcut = "";
        private static int _currentRMUserNumber = 0;
        private static bool _currentRMUserIsRMAdmin = false;
        /// <summary>
        /// Feature switch, true when the value of RM parameter 635 contains the marker text or the
        /// test flag file exists; every Internal method tests it first, and the reference, list and
        /// field-based checks return false while it is off.
        /// </summary>
        private static bool _rmParameter_635_2023_03_24 = false;
        /// <summary>
        /// Enables the detailed WriteLogIf output; the summary line at the end of the constructor
        /// is written either way.
        /// </summary>
        private static bool _confidentialityLogging = false;

        static RMConfidentiality()
        {
            _currentDatPath = RMHelper.GetDatPath();
            _currentPoolShortcut = RMHelper.GetRMCurrentPoolShortcut();
            _currentRMUserNumber = RMHelper.GetRMCurrentUserNumber();
            // Cached so that IsRMAdmin answers for the current user without asking RMRightHelper
            // again.
            _currentRMUserIsRMAdmin = RMRightHelper.IsRMRight(_currentRMUserNumber, _currentDatPath, _currentPoolShortcut, RMRight.RMAdmin);
            _rmParameter_635_2023_03_24 = (RMHelper.GetRMDatDollar(635).Contains("2023.03.24") || System.IO.File.Exists(@"C:\RA\rmConfidentialityTest.flg")); // 2023.03.24
            _confidentialityLogging = System.IO.File.Exists(@"C:\RA\rmConfidentialityLogging.flg");
            Util.WriteLog(string.Format("RMConfidentiality: Parameter {0} / Logging {1} / Current user ({2}) {3}", _rmParameter_635_2023_03_24 ? "set" : "not set", _confidentialityLogging ? "enabled" : "disabled", _currentRMUserNumber, _currentRMUserIsRMAdmin ? "is RMAdmin" : "is not RMAdmin")); // not localized, only internal logging
        }

        #region Public static methods

        /// <summary>
        /// Returns a fixed text; the pool, reference and user arguments are not used.
        /// </summary>
        public static string CreateInfoText_ReferenceProtected(string poolShortcut, string referenceNumber, int rmUserNumber)
        {
            return "Akte wurde gesperrt.";
        }

        /// <summary>
        /// count is not used, so one document and many documents get the same text.
        /// </summary>
        public static string CreateInfoText_OneOrMoreDocumentsProtected(int count)
        {
            return "Dokument wurde gesperrt.";
        }

        /// <summary>
        /// Obsolete with error set to true, so any call to this and the next two methods fails to
        /// compile.
        /// </summary>
        [Obsolete("Wird nicht mehr verwendet.", true)]
        public static string CreateInfoText_OneOrMoreDocumentsProtected()
            => "Für mindestens ein E-Akten-Dokument in der Anlage besteht eine Vertraulichkeitssperre. Ein Versand der Nachricht über den Postausgang ist nur durch den zur Akte gespeicherten Akten-Sachbearbeiter bzw. ausgewählten Co-Akten-Sachbearbeiter möglich.";
        [Obsolete("Wird nicht mehr verwendet.", true)]
        public static string CreateInfoText_OneOrMoreDocumentsProtected_InSelection()
            => "Mindestens ein E-Akten-Dokument in der Auswahl wurde durch den Aktensachbearbeiter als vertraulich gesperrt und kann nicht ausgewählt werden.";
        [Obsolete("Wird nicht mehr verwendet.", true)]
        public static string CreateInfoText_OneOrMoreReferencesProtected()
            => "Für mindestens ein E-Akten-Dokument in der Anlage besteht eine Vertraulichkeitssperre. Ein Versand der Nachricht über den Postausgang ist nur durch den zur Akte gespeicherten Akten-Sachbearbeiter bzw. ausgewählten Co-Akten-Sachbearbeiter möglich..";

        /// <summary>
        /// A null collection is passed on as null items, which the internal method treats as
        /// nothing to check and answers false.
        /// </summary>
        public static bool ContainsProtectedDMSDocument(RMConfidentialityInfos infos, int rmUserNumber)
        {
            return ContainsProtectedDMSDocumentInternal(infos?.Items, rmUserNumber);
        }

        public static bool ContainsProtectedDMSDocument(IEnumerable<RMConfidentialityInfo> items, int rmUserNumber)
        {
            return ContainsProtectedDMSDocumentInternal(items, rmUserNumber);
        }

        /// <summary>
        /// A null collection becomes null items, for which the internal method returns false.
        /// </summary>
        public static bool ContainsProtectedReference(RMConfidentialityInfos infos, int rmUserNumber)
        {
            return ContainsProtectedReferenceInternal(infos?.Items, rmUserNumber);
        }

        public static bool ContainsProtectedReference(IEnumerable<RMConfidentialityInfo> items, int rmUserNumber)
        {
            return ContainsProtectedReferenceInternal(items, rmUserNumber);
        }

        /// <summary>
        /// A record ID of zero or less always throws, as does a document that cannot be loaded; see
        /// IsProtectedDMSDocumentInternal(int, int).
        /// </summary>
        public static bool IsProtectedDMSDocument(int dmsRecordID, int rmUserNumber)
        {
            return IsProtectedDMSDocumentInternal(dmsRecordID, rmUserNumber);
        }

        /// <summary>
        /// Null is accepted and yields false, while any non-null value of another type throws. The
        /// admin check is left to the internal method by passing false.
        /// </summary>
        public static bool IsProtectedDMSDocument(object dmsDocumentFieldsObject, int rmUserNumber)
        {
            if(dmsDocumentFieldsObject != null)
            {
                if (!(dmsDocumentFieldsObject is DMSDocumentFields))
                {
                    throw new Exception("Type of dmsDocumentFieldsObject is not DMSDocumentFields"); // not localized - should not occur
                }
            }
            return IsProtectedDMSDocumentInternal(dmsDocumentFieldsObject as DMSDocumentFields, rmUserNumber, false);
        }

        /// <summary>
        /// Current user: a null info, a null Reference or an RM admin gives false without a lookup.
        /// Otherwise the admin check is already done, so true is passed as userIsAdminChecked.
        /// </summary>
        public static bool IsProtectedReference(RMReferenceShortInfo referenceShortInfo)
        {
            if(referenceShortInfo != null && referenceShortInfo.Reference != null)
            {
                if (!IsRMAdmin(_currentRMUserNumber))
                {
                    return IsProtectedReferenceInternal(_currentDatPath, referenceShortInfo.PoolShortcut, referenceShortInfo.Reference.Number, _currentRMUserNumber, true);
                }
            }
            return false;
        }

        /// <summary>
        /// Explicit user, so the internal method checks admin rights itself, after the SB and
        /// password tests; the info's own pool is used with the current data path.
        /// </summary>
        public static bool IsProtectedReference(RMReferenceShortInfo referenceShortInfo, int rmUserNumber)
        {
            if (referenceShortInfo != null && referenceShortInfo.Reference != null)
            {
                return IsProtectedReferenceInternal(_currentDatPath, referenceShortInfo.PoolShortcut, referenceShortInfo.Reference.Number, rmUserNumber, false);
            }
            return false;
        }

        /// <summary>
        /// Current user in the current pool; RM admins get false without loading the reference.
        /// </summary>
        public static bool IsProtectedReference(string referenceNumber)
        {
            if (!IsRMAdmin(_currentRMUserNumber))
            {
                return IsProtectedReferenceInternal(_currentDatPath, _currentPoolShortcut, referenceNumber, _currentRMUserNumber, true);
            }
            return false;
        }

        /// <summary>
        /// This and the following overloads only fill in the current data path or pool and let the
        /// internal method check admin rights.
        /// </summary>
        public static bool IsProtectedReference(string referenceNumber, int rmUserNumber)
        {
            return IsProtectedReferenceInternal(_currentDatPath, _currentPoolShortcut, referenceNumber, rmUserNumber, false);
        }

        public static bool IsProtectedReference(string poolShortcut, string referenceNumber, int rmUserNumber)
        {
            return IsProtectedReferenceInternal(_currentDatPath, poolShortcut, referenceNumber, rmUserNumber, false);
        }

        public static bool IsProtectedReference(string datPath, string poolShortcut, string referenceNumber, int rmUserNumber)
        {
            return IsProtectedReferenceInternal(datPath, poolShortcut, referenceNumber, rmUserNumber, false);
        }

        #endregion





        #region Protected static methods

        /// <summary>
        /// Answers whether at least one listed DMS document is hidden from the user. Admins pass at
        /// once; for other users all IDs are loaded with one QueryDocuments call and checked in
        /// turn until the first protected document. IDs the query does not return are not checked.
        /// Example: items with record IDs 12, 12 and 0 query only document 12.
        /// </summary>
        protected static bool ContainsProtectedDMSDocumentInternal(IEnumerable<RMConfidentialityInfo> items, int rmUserNumber)
        {
            bool result = false;
            // Null when items is null or empty, which leads to the else branch and a result of
            // false.
            List<int> dmsDocumentIDs = RMConfidentialityInfos.GetDMSDocumentIDs(items);
            if(_rmParameter_635_2023_03_24 && dmsDocumentIDs != null && dmsDocumentIDs.Count > 0)
            {
                Util.WriteLogIf(_confidentialityLogging, "RMConfidentiality (ContainsProtectedDMSDocument): Record ID's to test: " + string.Join(", ", dmsDocumentIDs));
                if (IsRMAdmin(rmUserNumber))
                {
                    Util.WriteLogIf(_confidentialityLogging, string.Format("RMConfidentiality (ContainsProtectedDMSDocument): User {0} is RM admin (can view all protected data)", rmUserNumber));
                }
                else
                {
                    using (DMSDocumentDataSourceBase dataSource = DMSDocumentDataSourceBase.CreateNewDefaultDataSource())
                    using (DMSDocumentList dmsDocumentsOfReference = new DMSDocumentList(dataSource))
                    {
                        if (dmsDocumentsOfReference.QueryDocuments(dmsDocumentIDs.ToArray()) > 0)
                        {
                            foreach (DMSDocumentFields dmsDocumentFields in dmsDocumentsOfReference)
                            {
                                Util.WriteLogIf(_confidentialityLogging, string.Format("RMConfidentiality (ContainsProtectedDMSDocument): Check DMS document... {0}", dmsDocumentFields.RecordID));
                                // true because the admin check above already failed, so it is not
                                // repeated for each document.
                                if(IsProtectedDMSDocumentInternal(dmsDocumentFields, rmUserNumber, true))
                                {
                                    Util.WriteLogIf(_confidentialityLogging, string.Format("RMConfidentiality (ContainsProtectedDMSDocument): Document {0} protected", dmsDocumentFields.RecordID));
                                    result = true;
                                    break;
                                }
                                Util.WriteLogIf(_confidentialityLogging, string.Format("RMConfidentiality (ContainsProtectedDMSDocument): Document {0} not protected", dmsDocumentFields.RecordID));
                            }
                        }
                        else
                        {
                            Util.WriteLogIf(_confidentialityLogging, "RMConfidentiality (ContainsProtectedDMSDocument): No records from DMS loaded"); // not localized - internal logging
                        }
                    }
                }
            }
            else
            {
                Util.WriteLogIf(_confidentialityLogging, "RMConfidentiality (ContainsProtectedDMSDocument): No record ID's in list of RMConfidentialityInfo items"); // not localized - internal logging
            }
            return result;
        }

        /// <summary>
        /// Checks each item's reference in the current data path with the item's own pool and stops
        /// at the first protected one. Items are not deduplicated, so a reference listed twice is
        /// checked twice.
        /// </summary>
        protected static bool ContainsProtectedReferenceInternal(IEnumerable<RMConfidentialityInfo> items, int rmUserNumber)
        {
            bool result = false;

            if (_rmParameter_635_2023_03_24 && items != null && items.Any())
            {
                Util.WriteLogIf(_confidentialityLogging, "RMConfidentiality (ContainsProtectedReference): Start..."); // not localized - internal logging
                if (IsRMAdmin(rmUserNumber))
                {
                    Util.WriteLogIf(_confidentialityLogging, string.Format("RMConfidentiality (ContainsProtectedReference): User {0} is RM admin (can view all protected data)", rmUserNumber)); // not localized - internal logging
                }
                else
                {
                    foreach (RMConfidentialityInfo info in items)
                    {
                        // true because admins were handled before the loop.
                        if (IsProtectedReferenceInternal(_currentDatPath, info.PoolShortcut, info.ReferenceNumber, rmUserNumber, true))
                        {
                            result = true;
                            break;
                        }
                    }
                }
                Util.WriteLogIf(_confidentialityLogging, "RMConfidentiality (ContainsProtectedReference): End"); // not localized - internal logging
            }
            return result;
        }

        /// <summary>
        /// Loads one document by record ID and hands its fields to the field-based check. A data
        /// source without SupportsVertrauensStellung gives false without loading anything.
        /// </summary>
        protected static bool IsProtectedDMSDocumentInternal(int dmsRecordID, int rmUserNumber)
        {
            bool result = false;

            if (_rmParameter_635_2023_03_24 && dmsRecordID > 0)
            {
                Util.WriteLogIf(_confidentialityLogging, "RMConfidentiality (IsProtectedDMSDocument): Start..."); // not localized - internal logging
                if (IsRMAdmin(rmUserNumber))
                {
                    Util.WriteLogIf(_confidentialityLogging, string.Format("RMConfidentiality (IsProtectedDMSDocument): User {0} is RM admin (can view all protected data)", rmUserNumber)); // not localized - internal logging
                }
                else
                {
                    using (DMSDocumentDataSourceBase dataSource = DMSDocumentDataSourceBase.CreateNewDefaultDataSource())
                    {
                        if (dataSource.SupportsVertrauensStellung)
                        {
                            using (DMSDocument dmsDocument = new DMSDocument(dataSource))
                            {
                                // Load returns the loaded record ID; any other value is treated as
                                // a failed load and throws the German message.
                                if (dmsDocument.Load(dmsRecordID) == dmsRecordID)
                                {
                                    result = IsProtectedDMSDocumentInternal((DMSDocumentFields)dmsDocument, rmUserNumber, true);
                                }
                                else
                                {
                                    throw new Exception(string.Format("Dokument '{0}' konnte nicht aus der E-Akte geladen werden.", dmsRecordID));
                                }
                            }
                        }
                    }
                }
                Util.WriteLogIf(_confidentialityLogging, "RMConfidentiality (IsProtectedDMSDocument): End"); // not localized - internal logging
            }
            else
            {
                throw new Exception(string.Format("E-Akte-ID ungültig ({0}).", dmsRecordID)); // not localized - should not occur
            }
            return result;
        }

        /// <summary>
        /// A document counts only when the switch is on, the fields are present and
        /// HasVertrauensStellung is set. The user may then view it if listed in
        /// VertrauenstellungUserIds or VertrauenstellungCoUserIds, or if an RM admin when the
        /// caller has not checked that yet. A user number of zero or less never may. Example: user
        /// 17, user IDs [5], co-user IDs [17] can view, so the result is false.
        /// </summary>
        protected static bool IsProtectedDMSDocumentInternal(DMSDocumentFields dmsItem, int rmUserNumber, bool userIsAdminChecked)
        {
            bool result = false;
            bool userCanView = false;
            if (_rmParameter_635_2023_03_24 && dmsItem != null && dmsItem.HasVertrauensStellung)
            {
                Util.WriteLogIf(_confidentialityLogging, string.Format("RMConfidentiality (IsProtectedDMSDocument): Check user {0}. Document confidential users: {1} additionally: {2}", rmUserNumber, string.Join(", ", dmsItem.VertrauenstellungUserIds), string.Join(", ", dmsItem.VertrauenstellungCoUserIds)));
                if (rmUserNumber > 0)
                {
                    userCanView = dmsItem.VertrauenstellungUserIds != null && dmsItem.VertrauenstellungUserIds.Contains(rmUserNumber);
                    if (!userCanView)
                    {
                        userCanView = dmsItem.VertrauenstellungCoUserIds != null && dmsItem.VertrauenstellungCoUserIds.Contains(rmUserNumber);
                    }
                    if (!userCanView && !userIsAdminChecked)
                    {
                        userCanView = IsRMAdmin(rmUserNumber);
                    }
                }
                // userCanView is inverted because the method answers "protected", not "visible".
                result = (!userCanView);
                Util.WriteLogIf(_confidentialityLogging, "RMConfidentiality (IsProtectedDMSDocument): Result: Document " + ((result) ? "protected" : "not protected"));
            }
            return result;
        }

        /// <summary>
        /// The number is trimmed, and an empty number or a disabled switch gives false before any
        /// lookup. result means "user may view" throughout and is inverted on return. A reference
        /// that passes RMReferenceHelper.Check is viewable unless sPasswort starts with '@'. In
        /// that case only a user number above zero can view it, through a reference SB, the user
        /// number inside the password, or RM admin rights. A reference that fails Check leaves
        /// result false and is reported protected.
        /// </summary>
        protected static bool IsProtectedReferenceInternal(string datPath, string poolShortcut, string referenceNumber, int rmUserNumber, bool userIsAdminChecked)
        {
            referenceNumber = (referenceNumber ?? "").Trim();
            if (!_rmParameter_635_2023_03_24 || string.IsNullOrEmpty(referenceNumber)) return false;
            Util.WriteLogIf(_confidentialityLogging, "RMConfidentiality (IsProtectedReferenceInternal): Start... (" + referenceNumber + ")"); // not localized - internal logging
            bool result = false;
            List<string> listReferenceSBs = null;
            Util.WriteLogIf(_confidentialityLogging, "RMConfidentiality (IsProtectedReferenceInternal): Get reference..."); // not localized - internal logging
            clsAkte item = RMReferenceHelper.GetBufferedReference(datPath, poolShortcut, referenceNumber);
            Util.WriteLogIf(_confidentialityLogging, "RMConfidentiality (IsProtectedReferenceInternal): Get reference...OK"); // not localized - internal logging
            if (RMReferenceHelper.Check(item))
            {
                result = true;
                // '@' has no case, so this is a plain first-character test.
                if (item.sPasswort.StartsWith("@", StringComparison.OrdinalIgnoreCase))
                {
                    result = false;
                    if (rmUserNumber > 0)
                    {
                        Util.WriteLogIf(_confidentialityLogging, "RMConfidentiality (IsProtectedReferenceInternal): Get reference SBs..."); // not localized - internal logging
                        listReferenceSBs = RMReferenceHelper.GetReferenceSBs(item);
                        Util.WriteLogIf(_confidentialityLogging, "RMConfidentiality (IsProtectedReferenceInternal): Get reference SBs...OK"); // not localized - internal logging
                        if (listReferenceSBs != null)
                        {
                            foreach (string sbShortcut in listReferenceSBs)
                            {
                                Util.WriteLogIf(_confidentialityLogging, "RMConfidentiality (IsProtectedReferenceInternal): Get usernumber by SB..."); // not localized - internal logging
                                // Each SB shortcut is mapped to its user number; the first match
                                // grants access and ends the loop.
                                if (RMHelper.GetRMSBUserNumber(sbShortcut) == rmUserNumber)
                                {
                                    Util.WriteLogIf(_confidentialityLogging, "RMConfidentiality (IsProtectedReferenceInternal): Get usernumber by SB...OK"); // not localized - internal logging
                                    result = true;
                                    break;
                                }
                                Util.WriteLogIf(_confidentialityLogging, "RMConfidentiality (IsProtectedReferenceInternal): Get usernumber by SB...OK"); // not localized - internal logging
                            }
                        }
                        // A length above three guarantees Substring(1, 3) has its three
                        // characters. Example: '@042x' parses "042" as 42, so user 42 may view;
                        // '@ab1' fails to parse and is ignored.
                        if (!result && item.sPasswort.Length > 3)
                        {
                            int pwUserNumber;
                            if (int.TryParse(item.sPasswort.Substring(1, (3)), out pwUserNumber))
                            {
                                result = (pwUserNumber == rmUserNumber);
                            }
                        }
                        // Admin rights are checked last, and only when the caller has not already
                        // done so.
                        if (!result && !userIsAdminChecked)
                        {
                            result = IsRMAdmin(rmUserNumber);
                        }
                    }
                }
            }
            Util.WriteLogIf(_confidentialityLogging, "RMConfidentiality (IsProtectedReferenceInternal): End"); // not localized - internal logging
            return (!result);
        }

        /// <summary>
        /// Answers from the cached flag for the current user; any other user number costs one
        /// RMRightHelper call on every check.
        /// </summary>
        protected static bool IsRMAdmin(int rmUserNumber)
        {
            if (rmUserNumber == _currentRMUserNumber)
            {
                return _currentRMUserIsRMAdmin;
            }
            return RMRightHelper.IsRMRight(rmUserNumber, _currentDatPath, _currentPoolShortcut, RMRight.RMAdmin);
        }

        #endregion
    }

    /// <summary>
    /// Items returns the list itself, so callers add and remove entries on it directly.
    /// </summary>
    public class RMConfidentialityInfos
    {
        private readonly List<RMConfidentialityInfo> _items = null;

        public RMConfidentialityInfos()
        {
            _items = new List<RMConfidentialityInfo>();
        }

        public List<RMConfidentialityInfo> Items => _items;

        public RMConfidentialityInfo FirstOrDefaultByTypeKey(string typeKey)
        {
            return FirstOrDefaultByTypeKey(_items, typeKey);
        }

        /// <summary>
        /// Null items give null; otherwise returns the first item whose TypeKey is ordinally and
        /// case-sensitively equal to typeKey, or null.
        /// </summary>
        public static RMConfidentialityInfo FirstOrDefaultByTypeKey(IEnumerable<RMConfidentialityInfo> items, string typeKey)
        {
            RMConfidentialityInfo result = null;
            if(items != null)
            {
                result = items.FirstOrDefault(n => n.TypeKey == typeKey);
            }
            return result;
        }

        /// <summary>
        /// Reverses ToSerializedSpecialString. It decrypts with a SimpleCryptor built from
        /// "RMConfidentialityInfos", splits on '|' and parses each non-empty part as one item,
        /// skipping parts that do not parse. A decrypted null or empty string gives an empty
        /// collection rather than null.
        /// </summary>
        public static RMConfidentialityInfos FromSerializedSpecialString(string value)
        {
            RMConfidentialityInfos result = null;
            RMConfidentialityInfo item = null;
            string serialized = new SimpleCryptor("RMConfidentialityInfos").DecryptFromBase64(value);
            string[] serializedItems = (serialized ?? "").Split("|".ToCharArray());
            if (serializedItems != null)
            {
                result = new RMConfidentialityInfos();
                if (serializedItems.Length > 0)
                {
                    foreach (string serializedItem in serializedItems)
                    {
                        if (!string.IsNullOrEmpty(serializedItem))
                        {
                            item = RMConfidentialityInfo.FromSerializedSpecialString(serializedItem);
                            if (item != null)
                            {
                                result.Items.Add(item);
                            }
                        }
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Collects the distinct record IDs above zero in first-seen order, and returns null, not
        /// an empty list, for null or empty input. Example: 7, 0, 3, 7 gives [7, 3].
        /// </summary>
        public static List<int> GetDMSDocumentIDs(IEnumerable<RMConfidentialityInfo> items)
        {
            List<int> result = null;
            if (items != null && items.Any())
            {
                result = new List<int>();
                foreach (RMConfidentialityInfo item in items)
                {
                    if (item.DMSRecordID > 0 && !result.Contains(item.DMSRecordID))
                    {
                        result.Add(item.DMSRecordID);
                    }
                }
            }
            return result;
        }

        public string ToSerializedSpecialString()
        {
            return ToSerializedSpecialString(this);
        }

        /// <summary>
        /// Each item is serialized and encrypted on its own, the results are joined with '|', and
        /// the joined text is encrypted again with the collection's SimpleCryptor. The trailing
        /// separator is trimmed, so one item yields no '|', and a null or empty collection encrypts
        /// an empty string.
        /// </summary>
        public static string ToSerializedSpecialString(RMConfidentialityInfos value)
        {
            string serializedResult = "";
            if(value != null)
            {
                foreach(RMConfidentialityInfo item in value.Items)
                {
                    serializedResult += item.ToSerializedSpecialString() + "|";
                }
            }
            return new SimpleCryptor("RMConfidentialityInfos").EncryptToBase64(serializedResult.TrimEnd("|".ToCharArray()));
        }

        public override string ToString() // for debugging only...
        {
            string result = "";
            if(_items != null)
            {
                foreach(RMConfidentialityInfo item in _items)
                {
                    result += item.ToString() + "\r\n";
                }
            }
            return result;
        }
    }

    /// <summary>
    /// One entry to check: a reference given by pool and number, plus a DMS document when
    /// DMSRecordID is above zero; the TYPEKEY constants give values for TypeKey.
    /// </summary>
    public class RMConfidentialityInfo
    {
        public const string TYPEKEY_NONE = "";
        public const string TYPEKEY_MESSAGE = "M";
        public const string TYPEKEY_ATTACHMENT = "A";

        public string TypeKey { get; set; } = "";
        public string PoolShortcut { get; set; } = "";
        public string ReferenceNumber { get; set; } = "";
        public int DMSRecordID { get; set; } = 0;

        public RMConfidentialityInfo()
        {
        }

        public RMConfidentialityInfo(string typeKey, string poolShortcut, string referenceNumber, int dmsRecordID)
        {
            TypeKey = typeKey;
            DMSRecordID = dmsRecordID;
            PoolShortcut = poolShortcut;
            ReferenceNumber = referenceNumber;
        }

        /// <summary>
        /// Decrypts with the item's SimpleCryptor, splits on '|' and passes each part through
        /// FromBase64. Three parts are read as pool, reference and record ID with an empty TypeKey,
        /// and four parts start with TypeKey. Any other count gives null, which the collection
        /// parser skips.
        /// </summary>
        public static RMConfidentialityInfo FromSerializedSpecialString(string value)
        {
            RMConfidentialityInfo result = null;
            string serialized = new SimpleCryptor("RMConfidentialityInfo").DecryptFromBase64(value);
            string[] serializedItems = (serialized ?? "").Split("|".ToCharArray());
            if (serializedItems != null)
            {
                switch (serializedItems.Length)
                {
                    case 3:
                        result = new RMConfidentialityInfo(TYPEKEY_NONE, serializedItems[0].FromBase64(), serializedItems[1].FromBase64(), serializedItems[2].FromBase64().ToInt());
                        break;
                    case 4:
                        result = new RMConfidentialityInfo(serializedItems[0].FromBase64(), serializedItems[1].FromBase64(), serializedItems[2].FromBase64(), serializedItems[3].FromBase64().ToInt());
                        break;
                }
            }
            return result;
        }

        public string ToSerializedSpecialString()
        {
            return ToSerializedSpecialString(this);
        }

        /// <summary>
        /// Always writes all four fields through ToBase64 in the order FromSerializedSpecialString
        /// expects for four parts; a null value encrypts an empty string.
        /// </summary>
        public static string ToSerializedSpecialString(RMConfidentialityInfo value)
        {
            string result = "";
            if(value != null)
            {
                result = value.TypeKey.ToBase64() + "|" + value.PoolShortcut.ToBase64() + "|" + value.ReferenceNumber.ToBase64() + "|" + value.DMSRecordID.ToString().ToBase64();
            }
            return new SimpleCryptor("RMConfidentialityInfo").EncryptToBase64(result);
        }

        public override string ToString() // for debugging only...
        {
            return string.Format("TypeKey: {0} / Pool: {1} / Akte: {2} / DMSRecordID: {3}", TypeKey, PoolShortcut, ReferenceNumber, DMSRecordID);
        }
    }
}
