/*
 * Builds a static table of property descriptors for the properties of an IDMSSignificantData
 * document, once per application, and answers lookups from it. The first constructor call creates
 * the shared CHasPropDescImpl, keeps the document it was given, and runs startInitPropDesc. That
 * method adds one CPropDesc per property, each with a signature taken from a property lambda, a
 * capability bit mask, and short and long descriptions. Later instances find the table already set
 * and return at once, so every instance reads the same descriptors whatever document it received.
 * getPropDesc forwards to the shared table and therefore needs at least one instance to have been
 * constructed first.
 */
using System;
using System.Linq.Expressions;

using talrevik.business.epostfach.core.DataLayer.ElementarData.Interfaces;

using static galvolin.bu.dms.Data.DMSDocumentFields;

namespace talrevik.business.epostfach.core.DataLayer.ElementarData {
    // statische Deskriptercache-Schicht (zwischen über
    // alle Instanzen jedoch eigenständig innerhalb einer Anwendung)
    class CEPFDocPropDesc : IHasPropDesc {

        // statische Properties-Deskriptorenspeicherung (über alle Instanzen)
        private static CHasPropDescImpl _staticPropDescImpl = null;

        // statische Referenz auf die alle Properties haltende Klasse (Kartei oder Vorgang)
        private static IDMSSignificantData _theEPFDoc = null;


        /* IHasPropDesc */
        public CPropDesc getPropDesc<T>(Expression<Func<T>> prop) {
            // Before any constructor has run, _staticPropDescImpl is null and this call throws a
            // NullReferenceException.
            return _staticPropDescImpl.getPropDesc<T>(prop);
        }


        /// <summary>
        /// Only the first call's theEPFDoc is stored; documents passed to later instances are never
        /// looked at.
        /// </summary>
        public CEPFDocPropDesc(IDMSSignificantData theEPFDoc) {
            // Hot-Spot -> wird nur einmalig initialisiert
            // ACHTUNG -> do not use Locks wg. dynamischer Initialisierung während des Initialisierungsvorgangs
            if (_staticPropDescImpl != null) {
                // Leaves both static fields as they are, so descriptors always reflect the first
                // document's property set.
                return;
            }

            // The table is assigned before it is filled. A constructor call arriving while
            // startInitPropDesc is still running therefore sees it as non-null and returns early,
            // and getPropDesc can already reach the entries added so far.
            _staticPropDescImpl = new CHasPropDescImpl();

            // Must be set before startInitPropDesc runs, because that method copies it into its
            // local doc.
            _theEPFDoc = theEPFDoc;

            // jetzt wo alles initialisert ist, noch die Eigenschaftsdeskriptorstruktur initialisieren
            startInitPropDesc();
        }


        #region private Moden

        /// <summary>
        /// Adds 32 descriptors in a fixed order. Each block creates a CPropDesc, derives its
        /// signature from a lambda naming one property of doc, sets PropCapabilities as an OR of
        /// single-bit flags, fills both descriptions and stores the result with putPropDesc.
        /// </summary>
        private void startInitPropDesc() {
            // Eigenschaftsdeskriptor-Initialisierungsschicht
            IDMSSignificantData doc = _theEPFDoc;

            // Reassigned to a new CPropDesc at the start of every block, so settings from one
            // property never carry over to the next.
            CPropDesc propDesc = null;

            // Eigenschaftsdeskriptorstruktur initialisieren

            // Kartei

            // Aktennummer
            propDesc = new CPropDesc();
            propDesc.calcPropSignature(() => doc.sAkte);
            // 0x4 | 0x8 | 0x20 | 0x40 = 0x6C. The same mask recurs for sAbsender, sBemerkung,
            // sRAEPost_AbsAdresse and sRAEPost_EmpfName.
            propDesc.PropCapabilities = 0x00000004 | // lesen
                						0x00000008 | //			| Flag 4
                						0x00000020 | //                     | Online
                						0x00000040;  //					| Flag 8
            propDesc.ShortDescription = "Aktennummer";
            propDesc.LongDescription = "Das Akteninformationsobjekt.";
            _staticPropDescImpl.putPropDesc(propDesc);


            // Aktenkurzbezeichnung
            propDesc = new CPropDesc();
            propDesc.calcPropSignature(() => doc.sAkteKurz);
            // 0x6 sets the same two bits as 0x2 | 0x4 further down, so the mask is 0x6 | 0x20 |
            // 0x80 = 0xA6. sAkteLang and sAktenSB use the identical value.
            propDesc.PropCapabilities = 0x00000006 | // lesen | schreiben
                						0x00000020 | //                     | Online
                						0x00000080;  //   		              | Readonly
            propDesc.ShortDescription = "Aktenkurzbezeichnung";
            propDesc.LongDescription = "Aktenkurzbezeichnung";
            _staticPropDescImpl.putPropDesc(propDesc);


            // Aktenbezeichnung
            propDesc = new CPropDesc();
            propDesc.calcPropSignature(() => doc.sAkteLang);
            propDesc.PropCapabilities = 0x00000006 | // lesen | schreiben
                						0x00000020 | //                     | Online
                						0x00000080;  //   		              | Readonly
            propDesc.ShortDescription = "Aktenbezeichnung";
            propDesc.LongDescription = "Aktenbezeichnung";
            _staticPropDescImpl.putPropDesc(propDesc);


            // Aktensachbearbeiter
            propDesc = new CPropDesc();
            propDesc.calcPropSignature(() => doc.sAktenSB);
            propDesc.PropCapabilities = 0x00000006 | // lesen | schreiben
                						0x00000020 | //                     | Online
                						0x00000080;  //   		              | Readonly
            // sAktenSB and sAktenSBBezeichnung share the ShortDescription "SB" and the same
            // LongDescription, so only their signatures and masks tell the two entries apart.
            propDesc.ShortDescription = "SB";
            propDesc.LongDescription = "Aktensachbearbeiter";
            _staticPropDescImpl.putPropDesc(propDesc);

            // Aktensachbearbeiter-Bezeichnung
            propDesc = new CPropDesc();
            propDesc.calcPropSignature(() => doc.sAktenSBBezeichnung);
            // 0x2 | 0x4 | 0x80 = 0x86. These are the same write, read and Readonly bits as
            // sAkteKurz, but without the Online bit 0x20; sDSNr uses the identical mask.
            propDesc.PropCapabilities = 0x00000002 | //      | schreiben
            							0x00000004 | //      		| lesen
                						0x00000080;  //   		| Readonly
            propDesc.ShortDescription = "SB";
            propDesc.LongDescription = "Aktensachbearbeiter";
            _staticPropDescImpl.putPropDesc(propDesc);

            // DS-Nr vom DMS
            propDesc = new CPropDesc();
            propDesc.calcPropSignature(() => doc.sDSNr);
            propDesc.PropCapabilities = 0x00000002 | //      | schreiben
                						0x00000004 | //      		| lesen
                						0x00000080;  //   		| Readonly
            propDesc.ShortDescription = "Die DMS-RekordID";
            propDesc.LongDescription = "Die RekordID, die nach der Speicherung des Dokumentes vom DMS zurückgegeben wird.";
            _staticPropDescImpl.putPropDesc(propDesc);

            // Absender
            propDesc = new CPropDesc();
            propDesc.calcPropSignature(() => doc.sAbsender);
            propDesc.PropCapabilities = 0x00000004 | // lesen
            							0x00000008 | //					| Flag 4
            							0x00000020 | //                     | Online
			                            0x00000040;  //					| Flag 8
            propDesc.ShortDescription = "Absender";
            propDesc.LongDescription = "Der Absender des Dokumentes";
            _staticPropDescImpl.putPropDesc(propDesc);

            // Bemerkung
            propDesc = new CPropDesc();
            propDesc.calcPropSignature(() => doc.sBemerkung);
            propDesc.PropCapabilities = 0x00000004 | // lesen
            							0x00000008 | //					| Flag 4
            							0x00000020 | //                     | Online
			                            0x00000040;  //					| Flag 8
            propDesc.ShortDescription = "Bemerkung";
            propDesc.LongDescription = "Der Betreff einer Mail bzw. Bemerkung bei importierten Dateien";
            _staticPropDescImpl.putPropDesc(propDesc);

            // Datum
            propDesc = new CPropDesc();
            propDesc.calcPropSignature(() => doc.dtDatum);
            // 0x2 | 0x4 | 0x8 | 0x20 | 0x40 = 0x6E, which is the sAkte mask plus the write bit
            // 0x2.
            propDesc.PropCapabilities = 0x00000002 | // - 		| schreiben
            							0x00000004 | // -		| lesen
            							0x00000008 | //					| Flag 4
            							0x00000020 | //                     | Online
			                            0x00000040;  //					| Flag 8
            propDesc.ShortDescription = "Eingangsdatum";
            propDesc.LongDescription = "Das Datum des Emailseingangs oder der Datei";
            _staticPropDescImpl.putPropDesc(propDesc);

            // Schlagwort
            propDesc = new CPropDesc();
            propDesc.calcPropSignature(() => doc.sSchlagW);
            // Adds bit 0x10, which no comment labels, to the sAkte mask, giving 0x7C. sRubrik,
            // sPosteing, sUnterordner and sPool carry the same value.
            propDesc.PropCapabilities = 0x00000004 | // lesen
			                            0x00000008 | //					| Flag 4
			                            0x00000010 |
			                            0x00000020 | //                     | Online
			                            0x00000040;  //					| Flag 8
            propDesc.ShortDescription = "Schlagwort";
            propDesc.LongDescription = "Das Schlagwort";
            _staticPropDescImpl.putPropDesc(propDesc);


            // Rubrik
            propDesc = new CPropDesc();
            propDesc.calcPropSignature(() => doc.sRubrik);
            propDesc.PropCapabilities = 0x00000004 | // lesen
			                            0x00000008 | //					| Flag 4
			                            0x00000010 |
			                            0x00000020 | //                     | Online
			                            0x00000040;  //					| Flag 8
            propDesc.ShortDescription = "Rubrik";
            propDesc.LongDescription = "Die Rubrik";

            _staticPropDescImpl.putPropDesc(propDesc);



            // Korb
            propDesc = new CPropDesc();
            propDesc.calcPropSignature(() => doc.sPosteing);
            propDesc.PropCapabilities = 0x00000004 | // lesen
			                            0x00000008 | //					| Flag 4
			                            0x00000010 |
			                            0x00000020 | //                     | Online
			                            0x00000040;  //					| Flag 8
            propDesc.ShortDescription = "Korb";
            propDesc.LongDescription = "Der Benutzer-Postkorb, in den das Dokument gesendet wird.";
            _staticPropDescImpl.putPropDesc(propDesc);

            
            /** RAEPost-Felder */

            // MailAktennummer des Sendenden Sachbearbeiter
            propDesc = new CPropDesc();
            // Of the RAEPost fields, the sender file number, sender name, sender clerk, recipient
            // clerk, recipient address and CC address use only 0x4 | 0x8 = 0xC, without the Online
            // bit.
            propDesc.calcPropSignature(() => doc.sRAEPost_AbSAkte);
            propDesc.PropCapabilities = 0x00000004 | // lesen
                						0x00000008;  //	Flag 4
            propDesc.ShortDescription = "Aktennummer des Absenders";
            propDesc.LongDescription = "Die Aktennumer vom Absender";
            _staticPropDescImpl.putPropDesc(propDesc);


            // Name des Sendenden
            propDesc = new CPropDesc();
            propDesc.calcPropSignature(() => doc.sRAEPost_AbsName);
            propDesc.PropCapabilities = 0x00000004 | // lesen
			                            0x00000008;  //		Flag 4
            propDesc.ShortDescription = "Name des Absenders";
            propDesc.LongDescription = "Der Name des Absenders";
            _staticPropDescImpl.putPropDesc(propDesc);


            // Sendender Sachbearbeiter
            propDesc = new CPropDesc();
            propDesc.calcPropSignature(() => doc.sRAEPost_AbsSB);
            propDesc.PropCapabilities = 0x00000004 | // lesen
                						0x00000008;  //	Flag 4
            propDesc.ShortDescription = "Der sendende Sachbearbeiter";
            propDesc.LongDescription = "Der sendende Sachbearbeiter";
            _staticPropDescImpl.putPropDesc(propDesc);



            // Elektronische Adresse des Sendenden
            propDesc = new CPropDesc();
            // Unlike most of its RAEPost neighbours, the sender address carries the full 0x6C
            // mask, including Online.
            propDesc.calcPropSignature(() => doc.sRAEPost_AbsAdresse);
            propDesc.PropCapabilities = 0x00000004 | // lesen
			                            0x00000008 | //					| Flag 4
			                            0x00000020 | //                     | Online
			                            0x00000040;  //					| Flag 8
            propDesc.ShortDescription = "Absenderadresse";
            propDesc.LongDescription = "Die Emailadresse des Absenders";
            _staticPropDescImpl.putPropDesc(propDesc);


            // Name des Empfängers
            propDesc = new CPropDesc();
            // Also 0x6C, matching the sender address rather than the other recipient fields.
            propDesc.calcPropSignature(() => doc.sRAEPost_EmpfName);
            propDesc.PropCapabilities = 0x00000004 | // lesen
			                            0x00000008 | //					| Flag 4
			                            0x00000020 | //                     | Online
			                            0x00000040;  //					| Flag 8
            propDesc.ShortDescription = "Empfänger";
            propDesc.LongDescription = "Der Name des Empfängers";
            _staticPropDescImpl.putPropDesc(propDesc);


            // Empfängender Sachbearbeiter
            propDesc = new CPropDesc();
            propDesc.calcPropSignature(() => doc.sRAEPost_EmpfSB);
            propDesc.PropCapabilities = 0x00000004 | // lesen
                						0x00000008;  //	Flag 4
            propDesc.ShortDescription = "Empfängende Sachbearbeiter";
            propDesc.LongDescription = "Der empfangende Sachbearbeiter";
            _staticPropDescImpl.putPropDesc(propDesc);


            // Elektronische Adresse des Empfängers
            propDesc = new CPropDesc();
            propDesc.calcPropSignature(() => doc.sRAEPost_EmpfAdresse);
            propDesc.PropCapabilities = 0x00000004 | // lesen
			                            0x00000008;  //	Flag 4
            propDesc.ShortDescription = "Empfänger";
            propDesc.LongDescription = "Die Emailadresse des Empfängers";
            _staticPropDescImpl.putPropDesc(propDesc);


            propDesc = new CPropDesc();
            // Describes sRAEPost_EmpfCCAdresse with the same 0xC mask as the recipient address.
            propDesc.calcPropSignature(() => doc.sRAEPost_EmpfCCAdresse);
            propDesc.PropCapabilities = 0x00000004 | // lesen
			                            0x00000008;  //	Flag 4
            propDesc.ShortDescription = "CC-EmailAdresse";
            propDesc.LongDescription = "Die CC-Emailadresse als Empfängers";
            _staticPropDescImpl.putPropDesc(propDesc);


            // Quelle
            propDesc = new CPropDesc();
            propDesc.calcPropSignature(() => doc.Quelle);
            // 0x1 | 0x4 | 0x8 | 0x20 = 0x2D. Bit 0x1, commented "unchanged", appears only here and
            // on sNurPfad and sNurDateiname.
            propDesc.PropCapabilities = 0x00000001 | // unchanged
                						0x00000004 | // lesen
                						0x00000008 | //					| Flag 4
			                            0x00000020; //					| Online
            propDesc.ShortDescription = "Quelle";
            propDesc.LongDescription = "Der Ursprung des Dokumentes";
            _staticPropDescImpl.putPropDesc(propDesc);


            // Entschlüsselung
            propDesc = new CPropDesc();
            propDesc.calcPropSignature(() => doc.Crypto);
            // 0x4 | 0x8 | 0x20 = 0x2C, which is Quelle's mask without bit 0x1.
            propDesc.PropCapabilities = 0x00000004 | // lesen
			                            0x00000008 | //					| Flag 4
			                            0x00000020; //					| Online
            propDesc.ShortDescription = "Entschlüsselung";                            
            propDesc.LongDescription = "Die Art der Verschlüsselung";
            _staticPropDescImpl.putPropDesc(propDesc);


            // Unterordner
            propDesc = new CPropDesc();
            // 0x7C, the same as sSchlagW. The long description ties the subfolder to the current
            // file number.
            propDesc.calcPropSignature(() => doc.sUnterordner);
            propDesc.PropCapabilities = 0x00000004 | // lesen
			                            0x00000008 | //					| Flag 4
			                            0x00000010 |
			                            0x00000020 | //                     | Online
			                            0x00000040; //					| Flag 8

            
            propDesc.ShortDescription = "Unterordner";
            propDesc.LongDescription = "Der Zielunterordner, der in der aktuellen Akte (theAktenInfo) existiert.";
            _staticPropDescImpl.putPropDesc(propDesc);


            // Pool
            propDesc = new CPropDesc();
            propDesc.calcPropSignature(() => doc.sPool);
            propDesc.PropCapabilities = 0x00000004 | // lesen
			                            0x00000008 | //					| Flag 4
			                            0x00000010 |
			                            0x00000020 | //                     | Online
			                            0x00000040; //					| Flag 8
            propDesc.ShortDescription = "Datenpool";
            propDesc.LongDescription = "Der Zielpool, in den das Dokument gespeichert wird.";
            _staticPropDescImpl.putPropDesc(propDesc);


            // absoluter Pfad
            propDesc = new CPropDesc();
            propDesc.calcPropSignature(() => doc.sNurPfad);
            // 0x1 | 0x4 = 0x5, the smallest mask in the table, with no Online bit.
            propDesc.PropCapabilities = 0x00000001 | //             | unchanged
			                            0x00000004; //	| lesen
            propDesc.ShortDescription = "Pfad";
            propDesc.LongDescription = "Der Dateipfad des Dokumentes";
            _staticPropDescImpl.putPropDesc(propDesc);


            // Dateiname
            propDesc = new CPropDesc();
            propDesc.calcPropSignature(() => doc.sNurDateiname);
            // 0x25, which is sNurPfad's bits plus Online 0x20.
            propDesc.PropCapabilities = 0x00000001 | //             | unchanged
                						0x00000004 | //  	| lesen
			                            0x00000020; //               | Online
            propDesc.ShortDescription = "Dateiname";
            propDesc.LongDescription = "Der Dateiname des Dokumentes";
            _staticPropDescImpl.putPropDesc(propDesc);


            // Fristenkontrolle aktiv
            propDesc = new CPropDesc();
            propDesc.calcPropSignature(() => doc.dtFrist1);
            // 0x20 | 0x8 | 0x40 = 0x68, without the bit 0x4 that the comments label as reading.
            // dtWV1, bDrucken, bLoeschen, bSofortnachricht and lOnlineRechnung use the same mask.
            propDesc.PropCapabilities = 0x00000020 | //               | Online
                						0x00000008 | //					| Flag 4
			                            0x00000040; //					| Flag 8
            propDesc.ShortDescription = "Drucken";
            propDesc.LongDescription = "Ob das Dokument (beim Speichern) gedruckt werden soll.";
            _staticPropDescImpl.putPropDesc(propDesc);


            // WV aktiv
            propDesc = new CPropDesc();
            propDesc.calcPropSignature(() => doc.dtWV1);
            propDesc.PropCapabilities = 0x00000020 | //               | Online
                						0x00000008 | //					| Flag 4
			                            0x00000040; //					| Flag 8
            propDesc.ShortDescription = "Drucken";
            propDesc.LongDescription = "Ob das Dokument (beim Speichern) gedruckt werden soll.";
            _staticPropDescImpl.putPropDesc(propDesc);


            // Drucken
            propDesc = new CPropDesc();
            propDesc.calcPropSignature(() => doc.bDrucken);
            propDesc.PropCapabilities = 0x00000020 | //               | Online
                						0x00000008 | //					| Flag 4
			                            0x00000040; //					| Flag 8
            propDesc.ShortDescription = "Drucken";
            propDesc.LongDescription = "Ob das Dokument (beim Speichern) gedruckt werden soll.";
            _staticPropDescImpl.putPropDesc(propDesc);


            // Löschen
            propDesc = new CPropDesc();
            propDesc.calcPropSignature(() => doc.bLoeschen);
            propDesc.PropCapabilities = 0x00000020 | //               | Online
                						0x00000008 | //					| Flag 4
			                            0x00000040; //					| Flag 8
            propDesc.ShortDescription = "Löschen";
            propDesc.LongDescription = "Ob das Dokument gelöscht werden soll (nicht gespeichert).";
            _staticPropDescImpl.putPropDesc(propDesc);


            // Sofortnachricht
            propDesc = new CPropDesc();
            propDesc.calcPropSignature(() => doc.bSofortnachricht);
            propDesc.PropCapabilities = 0x00000020 | //               | Online
                						0x00000008 | //					| Flag 4
			                            0x00000040; //					| Flag 8
            propDesc.ShortDescription = "Sofortnachrict";
            propDesc.LongDescription = "Ob beim Speichern eine Sofortnachricht an den Postkorbbenutzer gesendet werden soll.";
            _staticPropDescImpl.putPropDesc(propDesc);


            // Online-Rechnung
            propDesc = new CPropDesc();
            propDesc.calcPropSignature(() => doc.lOnlineRechnung);
            propDesc.PropCapabilities = 0x00000020 | //               | Online
                						0x00000008 | //					| Flag 4
			                            0x00000040; //					| Flag 8
            propDesc.ShortDescription = "Onlinerechnung";
            propDesc.LongDescription = "Ob eine Kopie der Datei in FiBu gespeichert werden soll.";
            _staticPropDescImpl.putPropDesc(propDesc);


            // alles initialisert
        }
        #endregion
    }
}
