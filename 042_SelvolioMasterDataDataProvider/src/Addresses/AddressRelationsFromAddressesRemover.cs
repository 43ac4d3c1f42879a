/*
 * For each given address number, reads its address relations, optionally strips that number from
 * each related address's stored data, then re-adds the relation through the relation routines with
 * the overwrite flag. One relation-routine object and one address-routine object are created per
 * call and shared across the loop. For each related address, the stored record is loaded, its
 * representative list or contact-person collection is edited, and it is written back only when
 * something changed. Errors are logged at address, relation and write level, so a failing item
 * does not stop the loop. The result counts relations whose re-add completed.
 */
using System;
using System.Linq;
using galvolin.common.ramain;
using System.ComponentModel.Composition;
using galvolin.common.logging;
using galvolin.stm;

namespace Selvolio.MasterData.DataProvider.Addresses
{
    /// <summary>
    /// Führt das Bereinigen der Bezüge durch, die in der DB-Tabelle Adressen gespeichert werden.
    /// </summary>
    [Export(typeof(IAddressRelationsRemover))]
    public class AddressRelationsFromAddressesRemover : IAddressRelationsRemover
    {
        /// <summary>
        /// Backing field; null means no filter was assigned.
        /// </summary>
        Func<galvolin.stm.clsBezugAdrItem, bool> _shouldRemoveRelationFromAddressData;

        /// <summary>
        /// Decides per relation whether the related address's data is edited. When unset, the
        /// getter yields a predicate that accepts everything, so by default every relation is
        /// cleaned. Returning false still lets the relation be re-added and counted, while a
        /// predicate that throws skips both.
        /// </summary>
        public Func<clsBezugAdrItem, bool> ShouldRemoveRelationFromAddressData
            {
            get { return _shouldRemoveRelationFromAddressData ?? ((_) => true); }
            set { _shouldRemoveRelationFromAddressData = value; }
            }
        public RemoveAddressRelationsResult RemoveAddressRelations(RemoveAddressRelationsParams param)
        {
            if (param == null)
                throw new ArgumentNullException($"{nameof(param)}");

            var result = new RemoveAddressRelationsResult(0);
            // A null or empty list returns a zero count before any routine objects are created.
            if (param.AddressInfos == null || param.AddressInfos.Length == 0)
                return result;

            var adrBezugRoutines = new clsAdressbezug(false);
            var addressRoutines = new AdressenClass();
            addressRoutines.GetrennteAusgabedesNamens = true;
            addressRoutines.AdressDLL_KeinAustausch = true;

            foreach (var addressInfo in param.AddressInfos)
            {
                try
                {
                    // Non-numeric numbers such as "A12" are skipped silently, while "0012" parses
                    // to 12.
                    if (!int.TryParse(addressInfo.AddressNr, out int relAdrNr))
                        continue;

                    var adrBezugItem = adrBezugRoutines.Fill(relAdrNr).FirstOrDefault();
                    // Only the first entry returned by Fill is used. No entry, or no relation
                    // list, skips the address.
                    if (adrBezugItem?.lstBezugAdr == null)
                        continue;

                    foreach (var relation in adrBezugItem.lstBezugAdr)
                    {
                        try
                        {

                            if (ShouldRemoveRelationFromAddressData(relation))
                            {
                                try
                                {
                                    RemoveAdrNrRelationFromAddress(addressRoutines, relAdrNr, relation);
                                }
                                catch (Exception ex)
                                {
                                    LogEx(ex);
                                }
                            }

                            //add relation again into collection using "overwrite" parameter to have non-existing relations removed from it
                            adrBezugRoutines.Add(relAdrNr, relation.BAdrNr, relation.BArt, true);

                            // Counted once per relation whose re-add succeeded, whether or not any
                            // address data changed or the removal threw.
                            result.ChangedDatasetsCount = result.ChangedDatasetsCount + 1;
                        }
                        catch (Exception ex)
                        {
                            LogEx(ex);
                        }
                    }
                }
                catch (Exception ex)
                {
                    LogEx(ex);
                }
            }

            return result;
        }

        /// <summary>
        /// Loads the related address by BAdrNr. A returned Nr that differs after trimming means the
        /// address was not found, so nothing is written. Only representative,
        /// counter-representative and contact-person kinds are edited; other kinds leave isChanged
        /// false.
        /// </summary>
        void RemoveAdrNrRelationFromAddress(AdressenClass addressRoutines, int adrNrToRemove, clsBezugAdrItem relation)
        {
            var addressData = new Adresse();
            var relationAdrNr = relation.BAdrNr.ToString().Trim();

            addressRoutines.GetAdresse(relationAdrNr, ref addressData);

            if (addressData?.Nr?.Trim() != relationAdrNr)
            {
                return;
            }

            var isChanged = false;
            if (relation.BArt == clsAdressbezug.eBezugsart.Gegenvertreter || relation.BArt == clsAdressbezug.eBezugsart.Vertreter)
            {
                isChanged = RemoveVertreterAddressNrFromAddress(addressData, adrNrToRemove);
            }

            if (relation.BArt == clsAdressbezug.eBezugsart.Ansprechpartner)
            {
                isChanged = RemoveAnsprechpartnerAddressNrFromAddress(addressData, adrNrToRemove);
            }

            if (isChanged)
            {
                bool BItemgeändert = false;
                bool doAusschliessend = false;
                addressRoutines.PutAdresse(ref addressData, ref BItemgeändert, ref doAusschliessend);
            }
        }

        bool RemoveAnsprechpartnerAddressNrFromAddress(Adresse address, int addressNr)
        {
            if (address.colAnsprechpartner == null)
            {
                return false;
            }
            // RemoveAll drops every contact with that number. Setting bGeändert marks the
            // collection so the write-back includes it.
            var nRemoved = address.colAnsprechpartner?.RemoveAll(ap => ap.lAdressnummer == addressNr);
            if (nRemoved > 0)
                address.colAnsprechpartner.bGeändert = true;
            return nRemoved > 0;
        }

        bool RemoveVertreterAddressNrFromAddress(Adresse address, int addressNr)
        {
            if (string.IsNullOrWhiteSpace(address.Ver))
            {
                return false;
            }
            char delimiter = ',';
            // The sequence is lazy and evaluated twice. Example: Ver "12, 34,,56" without 34
            // becomes "12,56", so spacing and empty entries are normalized whenever a match is
            // removed. With no match, Ver is left untouched.
            var verTrimmed = address.Ver.Split(delimiter).Where(v => !string.IsNullOrWhiteSpace(v)).Select(v => v.Trim());
            string adrNrStr = addressNr.ToString();
            bool containsNr = verTrimmed.Contains(adrNrStr);
            if (containsNr)
            {
                address.Ver = string.Join(delimiter.ToString(), verTrimmed.Where(v => v != adrNrStr));
            }

            return containsNr;
        }

        void LogEx(Exception ex, string msg = "")
        {
            try
            {
                // Errors from the logger itself are swallowed so logging inside a catch block
                // cannot throw out of the loop.
                LogFacade.Error(msg, ex);
            }
            catch (Exception)
            {
            }
        }
    }
}
