/*
 * Describes the layout of the import journal: its service class ID, default file name, a header
 * label and a column index for each journal field, and the record and list types that hold journal
 * rows. TJournalRecordR keeps its values in public fields and shows them through read-only
 * properties. TJournalRecordRW offers the same columns as settable properties. CEPFJournalDS is a
 * bindable list of read-only records with a date range and a line-number map. The header and index
 * values are static fields rather than constants, so code can reassign them at run time.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using System.Xml.Serialization;

// RALib
using talrevik.business.epostfach.core.Framework;
using talrevik.business.epostfach.core.Framework.Helper;
using talrevik.business.epostfach.core.Framework.Interfaces;
using talrevik.business.epostfach.core.ServiceProvider.DataService;
using talrevik.business.epostfach.core.ApplicationLayer.Interfaces;
using talrevik.business.epostfach.core.DataLayer;

namespace talrevik.business.epostfach.core.ServiceProvider.Interfaces {
  public class IEPFJournalServiceDef {

    public const string ClassID = "EPFJournalService";
    public const string DEF_JOURNAL_FILENAME = "ImportProtokoll.dat";

    public static string COL_HEADER_AKTION = "Aktion"; // herausgelöschte in einem von 3 mögl. Modis
    public static string COL_HEADER_DATUM = "Datum"; // ZeitStempel zur Aktion
    public static string COL_HEADER_DATEI = "Datei"; // Dateiname des Schriftstückes des E-Postfaches
    public static string COL_HEADER_ART = "Art"; // MIME-Typ Kodierung
    public static string COL_HEADER_AKTE = "Akte"; // Mandats- / Aktenreferenz 
    public static string COL_HEADER_EPOSTKORB = "Postkorb"; // EPostkorbName
    public static string COL_HEADER_BENUTZER = "Benutzer"; // RA-Benutzer(SNr), der die einzelnen Schriftstücke gelöscht hat
    public static string COL_HEADER_POOL = "Pool"; // Unterbenutzer /MitarbeiterKt

    public static string COL_HEADER_ERGEBNIS = "Ergebnis"; // Ergebnis : 0 => importiert  ; 1 => Akte bereits vorhanden (d.h. Übernahme erfolgte bereits , 2 => Fehler beim Import ; 3 => Löschung  
    public static string COL_HEADER_DATENSATZNR = "Satznr."; // von EASY vergebene Datensatznummer

    /// <summary>
    /// Indices run from 0 to 12, thirteen columns in all; only the first ten have a header label
    /// above, and the three reserved columns have none.
    /// </summary>
    public static int COL_AKTION = 0;
    public static int COL_DATUM = 1;
    public static int COL_DATEI = 2;
    public static int COL_ART = 3;
    public static int COL_AKTE = 4;
    public static int COL_EPOSTKORB = 5;
    public static int COL_BENUTZER = 6;
    public static int COL_POOL = 7;
    public static int COL_ERGEBNIS = 8;
    public static int COL_DATENSATZNR = 9;
    public static int COL_RESERVED1 = 10; // ProtokollVersion
    public static int COL_RESERVED2 = 11; // Ursprungs-EFach bzw. Ziel-EFach in Mehrfachübernahmelisten
    public static int COL_RESERVED3 = 12; // Protokollbezeichnung 

    /// <summary>
    /// Fields are public so code filling the record sets them directly, while bound views see only
    /// the read-only properties.
    /// </summary>
    public class TJournalRecordR {

      public string sAktion;
      public DateTime dtDatum;
      public string sDatei;
      public string sArt;
      public string sAkte;
      public string sEPostkorb;
      public int iBenutzer;
      public string sPool;
      public int iErgebnis;
      public int iDatensatzNr;
      public string sReserved1;
      public string sReserved2;
      public string sReserved3;
      /// <summary>
      /// Has no property, so property-based binding does not show it as a column.
      /// </summary>
      public long _lineNr;

      public string Aktion {
        get { return sAktion; }
      }

      public DateTime Datum {
        get { return dtDatum; }
      }

      public string Datei {
        get { return sDatei; }
      }

      public string Art {
        get { return sArt; }
      }

      public string Akte {
        get { return sAkte; }
      }

      public string EPostkorb {
        get { return sEPostkorb; }
      }

      public int Benutzer {
        get { return iBenutzer; }
      }

      public string Pool {
        get { return sPool; }
      }

      public int Ergebnis {
        get { return iErgebnis; }
      }

      public int DatensatzNr {
        get { return iDatensatzNr; }
      }

      /// <summary>
      /// Browsable(false) hides VersionTag and the three Reserved properties from grids and
      /// property views that honor the attribute; ImportEFach and Comment remain visible as aliases
      /// of Reserved2 and Reserved3.
      /// </summary>
      [System.ComponentModel.Browsable(false)]
      public string VersionTag {
        get { return Reserved1; }
      }

      [System.ComponentModel.Browsable(false)]
      public string Reserved1 {
        get { return sReserved1; }
      }

      public string ImportEFach {
        get { return Reserved2; }
      }

      [System.ComponentModel.Browsable(false)]
      public string Reserved2 {
        get { return sReserved2; }
      }

      public string Comment {
        get { return Reserved3; }
      }

      [System.ComponentModel.Browsable(false)]
      public string Reserved3 {
        get { return sReserved3; }
      }
    } // TJournalRecordR

    public class TJournalRecordRW {
      public string Aktion { get; set; }
      public DateTime Datum { get; set; }
      public string Datei { get; set; }
      public string Art { get; set; }
      public string Akte { get; set; }
      public string EPostkorb { get; set; }
      public int Benutzer { get; set; }
      public string Pool { get; set; }
      public int Ergebnis { get; set; }
      public int DatensatzNr { get; set; }
      /// <summary>
      /// The alias properties write through to the reserved ones, so VersionTag and Reserved1
      /// always hold the same value.
      /// </summary>
      public string VersionTag {
        get { return Reserved1; }
        set { Reserved1 = value; }
      }
      public string Reserved1 { get; set; }
      public string ImportEFach {
        get { return Reserved2; }
        set { Reserved2 = value; }
      }
      public string Reserved2 { get; set; }
      public string Comment {
        get { return Reserved3; }
        set { Reserved3 = value; }
      }
      public string Reserved3 { get; set; }
    } // TJournalRecordRW

    public class CEPFJournalDS : CSimpleBindingList<TJournalRecordR> {

      public DateTime _von;
      public DateTime _bis;
      public Dictionary<long, long> _dicLineNr;

      public CEPFJournalDS(CMySyncContext appSyncContext)
        : base(appSyncContext) {
        // The line-number map starts empty, and both ends of the date range start at
        // CEPFDataConvention.EmptyDate.
        _dicLineNr = new Dictionary<long, long>();
        _von = CEPFDataConvention.EmptyDate;
        _bis = CEPFDataConvention.EmptyDate;
      }
    }

  } // IEPFJournalServiceDef
}
