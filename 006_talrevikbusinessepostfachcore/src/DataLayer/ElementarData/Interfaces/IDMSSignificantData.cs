/*
 * Holds the flat DMS fields of one document; IEPFFeatures returns its document lists with this as
 * the element type. Field names mostly match IEPFAppDataRepresentation, but here the full path,
 * source and encryption are settable and the dates are not nullable. It has no extended Akte
 * fields, status, counters or attachment list. Through IHasPropDesc each property can also be
 * described.
 */
using System;

using galvolin.bu.dms.Data;

namespace talrevik.business.epostfach.core.DataLayer.ElementarData.Interfaces
{
    public interface IDMSSignificantData : IHasPropDesc
    {
        string sFullpath { get; set; }
        string sNurPfad { get; }
        string sNurDateiname { get; }

        string sAkte { get; set; }
        string sAkteKurz { get; }
        string sAkteLang { get; }

        string sAktenSB { get; }
        string sAktenSBBezeichnung { get; }

        string sDSNr { get; }
        string sAbsender { get; set; }

        string sBemerkung { get; set; }

        /// <summary>
        /// Non-nullable, unlike dtDatum in IEPFAppDataRepresentation; the same holds for dtFrist1
        /// and dtWV1 below.
        /// </summary>
        DateTime dtDatum { get; set; }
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

        string sStamp { get; set; }

        /// <summary>
        /// Settable here, while the app representation exposes Quelle and Crypto read-only.
        /// </summary>
        DMSDocumentFields.EnumQuelle Quelle { get; set; }
        DMSDocumentFields.DocumentEncryption Crypto { get; set; }

        string sUnterordner { get; set; }
        string sPool { get; set; }
        string sPoolName { get; }

        string sDKSWeg { get; set; }
        string sDKSRichtung { get; set; }
        string sDKSKuerzel { get; set; }

        DateTime dtFrist1 { get; set; }
        DateTime dtWV1 { get; set; }

        bool bDrucken { get; set; }
        bool bLoeschen { get; set; }
        bool bSofortnachricht { get; set; }

        long lOnlineRechnung { get; set; }

        bool ReceiptStamp { get; set; }

        string sUnterordnerName { get; }
    }
}
