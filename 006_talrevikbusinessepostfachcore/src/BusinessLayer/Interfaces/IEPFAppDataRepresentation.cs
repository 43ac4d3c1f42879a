/*
 * The app service hands out one flat, bindable view per inbox document through this interface. It
 * gathers path parts, file-record (Akte) fields, sender and recipient fields, dates, pool and
 * subfolder, action flags and status. Attachments come as a BindingList of the same interface, so
 * a document and its attachments share one shape and can use the same columns. The concrete
 * document behind a row is reached with getDocument and rebound to another file with setDocument.
 */
using System;
using System.ComponentModel;
using talrevik.business.epostfach.core.DataLayer.Document;
using talrevik.business.epostfach.core.Framework.Interfaces;

using galvolin.bu.dms.Data;

namespace talrevik.business.epostfach.core.BusinessLayer.Interfaces
{
    public interface IEPFAppDataRepresentation
    {
        /// <summary>
        /// Read-only here, while IDMSSignificantData lets callers set it; in this interface the
        /// only member that takes a file path is setDocument.
        /// </summary>
        string sFullpath { get; }
        string sNurPfad { get; }
        string sNurDateiname { get; }

        string sAkte { get; set; }
        string sAkteKurz { get; }
        string sAkteLang { get; }
        string sAkteKurzExtended { get; }
        string sAkteLangExtended { get; }

        string sAktenSB { get; }
        string sAktenSBBezeichnung { get; }

        string sDSNr { get; }

        string sAbsender { get; set; }

        string sBemerkung { get; set; }

        /// <summary>
        /// Nullable here but non-nullable in IDMSSignificantData, so code converting between the
        /// two has to decide what a null date becomes; dtZugangsdatum is non-nullable in both.
        /// </summary>
        Nullable<DateTime> dtDatum { get; set; }

        DateTime dtZugangsdatum { get; set; }

        string sSchlagW { get; set; }
        string sRubrik { get; set; }
        string sPosteing { get; set; }

        string sRAEPost_AbSAkte { get; set; }
        string sRAEPost_AbsName { get; set; }
        string sRAEPost_AbsSB { get; set; }
        string sRAEPost_AbsAdresse { get; set; }
        string sRAEPost_EmpfName { get; set; }
        string sRAEPost_EmpfSB { get; set; }
        string sRAEPost_EmpfAdresse { get; set; }
        string sRAEPost_EmpfCCAdresse { get; set; }

        DMSDocumentFields.EnumQuelle Quelle  { get; }
        DMSDocumentFields.DocumentEncryption Crypto  { get; }

        string sUnterordner { get; set; }

        string sPool { get; set; }

        DMSDocumentFields.DokumentBearbeitungStati DokumentStatus { get; set; }

        int iDokumentStatus { get; set; }

        bool UserAllowsItToSave { get; set; }

        string sDKSWeg { get; set; }
        string sDKSRichtung { get; set; }
        string sDKSKuerzel { get; set; }

        /// <summary>
        /// dtFrist1 and dtWV1 have settable string twins below; sDTFrist2 and sDTWV2 have no
        /// DateTime counterpart in this interface.
        /// </summary>
        Nullable<DateTime> dtFrist1 { get; set; }
        Nullable<DateTime> dtWV1 { get; set; }

        string sStamp { get; set; }

        bool bDrucken { get; set; }
        bool bLoeschen { get; set; }
        bool bSofortnachricht { get; set; }

        long lOnlineRechnung  { get; set; }

        string sUnterordnerName { get; }
        string sPoolName { get; }

        string sDTFrist1 { get; set; }
        string sDTFrist2 { get; set; }
        string sDTWV1 { get; set; }
        string sDTWV2 { get; set; }

        [Browsable(false)] 
        bool TheDispatchState { get; }

        int Notizen { get; set; }
        int Verfuegungen { get; set; }
        bool ReceiptStamp { get; set; }
        bool IsMessageConfidantial { get; set; }

        /// <summary>
        /// Typed as this same interface, so attachments carry every field above and bind to the
        /// same layout; BindingList raises ListChanged when items are added or removed.
        /// </summary>
        BindingList<IEPFAppDataRepresentation> TheAttachments { get; }


        /// <summary>
        /// Returns the concrete CEPFDocument rather than an interface, so callers of this member
        /// depend on the DataLayer.Document type.
        /// </summary>
        CEPFDocument getDocument ();

        void SerializeIfNecessaryAsync();

        void setDocument (string sFilePath);

    }
}
