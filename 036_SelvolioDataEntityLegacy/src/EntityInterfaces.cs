/*
 * Plain entity classes carry rows between Entity Framework 6 and the rest of the program, grouped
 * in the RAEloakte, RAKalender and Buchhaltung regions, and hold no logic beyond their
 * constructors. Relations appear twice: as scalar id properties such as FK_GUIDKosten or
 * FokoStammdatenID, and as virtual navigation properties that EF can load lazily through a proxy
 * when lazy loading is on. Each class with a collection navigation creates it as an empty HashSet
 * in its constructor, so callers can add children to a new object without a null check. Every
 * class also has a byte array Zeitstempel that none of the classes interprets.
 */
using System;
using System.Collections.Generic;
using System.Data.Entity;
using Selvolio.Data.Entity.Legacy;

namespace Selvolio.Data.Entity.Legacy
{
    #region RAEloakte

    /// <summary>
    /// One cost record keyed by the Guid GUIDKosten. It owns any number of tblKostenDetails rows,
    /// which point back through FK_GUIDKosten and the tblKosten navigation.
    /// </summary>
    public class tblKosten
    {
        public tblKosten()
        {
            // On a fresh object the set is empty rather than null, so Count is 0 and Add works at
            // once.
            this.tblKostenDetails = new HashSet<tblKostenDetails>();
        }

        public System.Guid GUIDKosten { get; set; }
        public string sAktenNr { get; set; }
        /// <summary>
        /// The case number is held twice, as text in sAktenNr and as a decimal in dAktenNr. Nothing
        /// here keeps the two in step, so changing one leaves the other as it was.
        /// </summary>
        public decimal dAktenNr { get; set; }
        public System.DateTime dtDatum { get; set; }
        public string sTaetigkeitsschluessel { get; set; }
        public string sSachbearbeiter { get; set; }
        public string sBemerkung { get; set; }
        /// <summary>
        /// Amount and rate are Nullable&lt;decimal&gt;, so a missing value is null, not 0. Lifted
        /// arithmetic then gives null, e.g. 100m * (decimal?)null is null.
        /// </summary>
        public Nullable<decimal> cBetrag { get; set; }
        public Nullable<decimal> cMwstSatz { get; set; }
        public string sWaehrung { get; set; }
        /// <summary>
        /// dRechnungsnummer is a non-nullable decimal, so a new object starts with 0 here, while
        /// cBetrag starts as null.
        /// </summary>
        public decimal dRechnungsnummer { get; set; }
        public string sDiktatzeichen { get; set; }
        public int iState { get; set; }
        public string sSource { get; set; }
        public byte[] Zeitstempel { get; set; }
        public virtual ICollection<tblKostenDetails> tblKostenDetails { get; set; }
    }

    public class tblKostenDetails
    {
        public System.Guid FK_GUIDKosten { get; set; }
        public Nullable<decimal> cKmPauschale { get; set; }
        /// <summary>
        /// Distance, share and time unit use double, while cKmPauschale and cGeschaeftswert use
        /// decimal. An expression such as cKmPauschale * fKmStrecke therefore does not compile
        /// until one side is cast.
        /// </summary>
        public Nullable<double> fKmStrecke { get; set; }
        public Nullable<double> fAnteil { get; set; }
        public Nullable<decimal> cGeschaeftswert { get; set; }
        public string sNotariat { get; set; }
        public Nullable<int> iStueckzahl { get; set; }
        public string sHonorarschluessel { get; set; }
        public Nullable<double> fZeitEinheit { get; set; }
        /// <summary>
        /// dtZeitDauer is typed as Nullable&lt;DateTime&gt;, not TimeSpan, next to the start and
        /// end times. The class derives nothing from these three values.
        /// </summary>
        public Nullable<System.DateTime> dtZeitDauer { get; set; }
        public Nullable<System.DateTime> dtZeitAnfang { get; set; }
        public Nullable<System.DateTime> dtZeitEnde { get; set; }
        public byte[] Zeitstempel { get; set; }
        /// <summary>
        /// Each detail row has its own int ID as well as FK_GUIDKosten, which matches the
        /// collection on tblKosten holding several details for one cost record.
        /// </summary>
        public int ID { get; set; }
        public virtual tblKosten tblKosten { get; set; }
    }

    /// <summary>
    /// RaEloakteContext exposes this class through its VERSION set. liD is an int id, and the
    /// version text is kept as a string in sVersionsNr.
    /// </summary>
    public class VERSION
    {
        public int liD { get; set; }
        public string sVersionsNr { get; set; }
        public string sScriptName { get; set; }
        public System.DateTime dtDatum { get; set; }
        public byte[] Zeitstempel { get; set; }
    }

    #endregion

    #region RAKalender

    /// <summary>
    /// Link row between a job and a workplace: JobKey and WorkplaceId sit beside the Jobs and
    /// Workplaces navigations. Workplaces lists these rows in its WorkplaceJobs collection, so one
    /// workplace can hold many jobs through it.
    /// </summary>
    public class WorkplaceJobs
    {
        public int JobKey { get; set; }
        public int WorkplaceId { get; set; }
        public byte[] Zeitstempel { get; set; }
        public virtual Jobs Jobs { get; set; }
        public virtual Workplaces Workplaces { get; set; }
    }

    public class Workplaces
    {
        public Workplaces()
        {
            this.JobSchedule = new HashSet<JobSchedule>();
            this.WorkplaceJobs = new HashSet<WorkplaceJobs>();
        }

        public int WorkplaceId { get; set; }
        public string WorkplaceName { get; set; }
        /// <summary>
        /// Benutzernummer may be null. IsMobilBox is a plain bool that is false on a new object.
        /// </summary>
        public Nullable<int> Benutzernummer { get; set; }
        public string Computer { get; set; }
        public bool IsMobilBox { get; set; }
        public byte[] Zeitstempel { get; set; }
        public virtual ICollection<JobSchedule> JobSchedule { get; set; }
        public virtual ICollection<WorkplaceJobs> WorkplaceJobs { get; set; }
    }

    /// <summary>
    /// Pairs CalendarId and CalendarReplicaId with XDataCalendarId and XDataReplicaId. There are no
    /// navigation properties, so related rows must be fetched by these ids.
    /// </summary>
    public class XDataSyncJobs
    {
        public int JobId { get; set; }
        public string CalendarId { get; set; }
        public System.Guid CalendarReplicaId { get; set; }
        public string XDataCalendarId { get; set; }
        public System.Guid XDataReplicaId { get; set; }
        /// <summary>
        /// EnabledState is a byte, not a bool, so it holds any value from 0 to 255. The class
        /// defines no meaning for those values.
        /// </summary>
        public byte EnabledState { get; set; }
        /// <summary>
        /// LastExecutionTime is null on a new object and may stay null, so readers have to handle
        /// that case.
        /// </summary>
        public Nullable<System.DateTime> LastExecutionTime { get; set; }
        public byte[] Zeitstempel { get; set; }
    }

    #endregion

    #region Buchhaltung

    /// <summary>
    /// A single booking line. FokoID is a non-nullable int, while the Gebuehren, Zahlungs, Hf and
    /// Zins ids are Nullable&lt;int&gt;. A booking thus always has a FokoID value, but any detail
    /// link may be absent; each id sits beside the navigation of the matching detail class.
    /// </summary>
    public class ZvBuchungen
    {
        public int ID { get; set; }
        public byte[] Zeitstempel { get; set; }
        public int FokoID { get; set; }
        public Nullable<int> GebuehrendetailsID { get; set; }
        public Nullable<int> ZahlungsdetailsID { get; set; }
        public Nullable<int> HfDetailsID { get; set; }
        public Nullable<int> ZinsdetailsID { get; set; }
        public int LaufendeNummer { get; set; }
        public string Buchungstext { get; set; }
        /// <summary>
        /// Schuldnerzuordnung ranges from -32768 to 32767 or is null, and Buchungsart ranges from 0
        /// to 255.
        /// </summary>
        public Nullable<short> Schuldnerzuordnung { get; set; }
        public Nullable<decimal> Betrag { get; set; }
        public byte Buchungsart { get; set; }
        /// <summary>
        /// Storniert is a plain flag; setting it changes no other property, and Betrag stays as it
        /// was.
        /// </summary>
        public bool Storniert { get; set; }
        public Nullable<System.DateTime> Buchungsdatum { get; set; }
        public bool Eurobuchung { get; set; }
        /// <summary>
        /// Erstellt and Geandert are DateTime.MinValue on a new object until set, and ErstelltVon
        /// and GeaendertVon start as null.
        /// </summary>
        public System.DateTime Erstellt { get; set; }
        public string ErstelltVon { get; set; }
        public System.DateTime Geandert { get; set; }
        public string GeaendertVon { get; set; }
        public virtual ZvForderungskonten ZvForderungskonten { get; set; }
        public virtual ZvGebuehrendetails ZvGebuehrendetails { get; set; }
        public virtual ZvHfDetails ZvHfDetails { get; set; }
        public virtual ZvZahlungsdetails ZvZahlungsdetails { get; set; }
        public virtual ZvZinsdetails ZvZinsdetails { get; set; }
    }

    /// <summary>
    /// Joins a ZvFokoStammdaten record to a party. FokoStammdatenID is required and PkaBeteiligteID
    /// is optional, and both ZvFokoStammdaten and ZvPkaBeteiligte list these rows in their
    /// ZvFokoBeteiligte collections.
    /// </summary>
    public class ZvFokoBeteiligte
    {
        public int ID { get; set; }
        public byte[] Zeitstempel { get; set; }
        public int FokoStammdatenID { get; set; }
        public Nullable<int> PkaBeteiligteID { get; set; }
        public byte Beteiligtenart { get; set; }
        /// <summary>
        /// Reihenfolge is a short, and nothing in the class keeps its values unique or gapless
        /// within one record.
        /// </summary>
        public short Reihenfolge { get; set; }
        public int Adressnummer { get; set; }
        public virtual ZvFokoStammdaten ZvFokoStammdaten { get; set; }
        public virtual ZvPkaBeteiligte ZvPkaBeteiligte { get; set; }
    }

    /// <summary>
    /// Owns the ZvFokoBeteiligte and ZvForderungskonten collections, whose items each carry a
    /// FokoStammdatenID. All bool flags are false on a new object.
    /// </summary>
    public class ZvFokoStammdaten
    {
        public ZvFokoStammdaten()
        {
            this.ZvFokoBeteiligte = new HashSet<ZvFokoBeteiligte>();
            this.ZvForderungskonten = new HashSet<ZvForderungskonten>();
        }

        public int ID { get; set; }
        public byte[] Zeitstempel { get; set; }
        public string ForderungTitel { get; set; }
        public string Kontozusatzbezeichnung { get; set; }
        public bool UeberzahlungNachBgb { get; set; }
        public bool Verbraucherdarlehen { get; set; }
        public bool Auslandsangelegenheit { get; set; }
        public bool AnwaltVertrittSchuldner { get; set; }
        public bool EigeneAnsprueche { get; set; }
        /// <summary>
        /// AnzahlGlaeubiger is a byte from 0 to 255, and the class does not tie it to the number of
        /// items in ZvFokoBeteiligte.
        /// </summary>
        public byte AnzahlGlaeubiger { get; set; }
        public bool Gerichtskostenbefreiung { get; set; }
        public bool Gerichtsstandvereinbahrung { get; set; }
        public string Waehrung { get; set; }
        public virtual ICollection<ZvFokoBeteiligte> ZvFokoBeteiligte { get; set; }
        public virtual ICollection<ZvForderungskonten> ZvForderungskonten { get; set; }
    }

    /// <summary>
    /// Collects the ZvBuchungen that belong to it. Jahrgang, LaufendeAktennummer, Unterakte and
    /// Unterkonto also appear on ZvSalden, but no navigation joins the two classes, so matching
    /// them means comparing these four values.
    /// </summary>
    public class ZvForderungskonten
    {
        public ZvForderungskonten()
        {
            this.ZvBuchungen = new HashSet<ZvBuchungen>();
        }

        public int ID { get; set; }
        public byte[] Zeitstempel { get; set; }
        public int FokoStammdatenID { get; set; }
        public System.DateTime LetzteAenderung { get; set; }
        public short Jahrgang { get; set; }
        public int LaufendeAktennummer { get; set; }
        /// <summary>
        /// Because Unterakte is Nullable&lt;byte&gt;, null and 0 are different values when accounts
        /// are compared.
        /// </summary>
        public Nullable<byte> Unterakte { get; set; }
        public string Unterkonto { get; set; }
        public virtual ICollection<ZvBuchungen> ZvBuchungen { get; set; }
        public virtual ZvFokoStammdaten ZvFokoStammdaten { get; set; }
    }

    public class ZvGebuehrendetails
    {
        public ZvGebuehrendetails()
        {
            this.ZvBuchungen = new HashSet<ZvBuchungen>();
        }

        public int ID { get; set; }
        public byte[] Zeitstempel { get; set; }
        public string OpRechnungsnummer { get; set; }
        public string Massnahme { get; set; }
        public byte Berechnungsgrundlage { get; set; }
        /// <summary>
        /// None of the rate and amount fields is computed here. For example, TzvRaGebuehr is not
        /// derived from TzvRaQuote, Zehntelsatz or Gegenstandswert, so callers set each one.
        /// </summary>
        public Nullable<decimal> Zehntelsatz { get; set; }
        public Nullable<decimal> TzvRaQuote { get; set; }
        public Nullable<decimal> TzvRaGebuehr { get; set; }
        public Nullable<decimal> TzvBeQuote { get; set; }
        public Nullable<decimal> TzvBeGebuehr { get; set; }
        public Nullable<decimal> Mehrwertsteuer { get; set; }
        public Nullable<decimal> Gegenstandswert { get; set; }
        public Nullable<decimal> Auslagen { get; set; }
        public bool GebuchtInAktenkonto { get; set; }
        /// <summary>
        /// Stornodatum is null unless set. It is separate from the Storniert flag on ZvBuchungen,
        /// and nothing keeps the two in step.
        /// </summary>
        public Nullable<System.DateTime> Stornodatum { get; set; }
        public virtual ICollection<ZvBuchungen> ZvBuchungen { get; set; }
    }

    public class ZvHfAbtretungsdetails
    {
        public ZvHfAbtretungsdetails()
        {
            this.ZvHfDetails = new HashSet<ZvHfDetails>();
        }

        public int ID { get; set; }
        public byte[] Zeitstempel { get; set; }
        public System.DateTime Abtretungsdatum { get; set; }
        public string Name { get; set; }
        public string Plz { get; set; }
        public string Ort { get; set; }
        public string Auslandskennzeichen { get; set; }
        public virtual ICollection<ZvHfDetails> ZvHfDetails { get; set; }
    }

    /// <summary>
    /// Each of the five nullable ids pairs with a navigation to one detail class. Each of those
    /// classes keeps a ZvHfDetails collection, so one detail row can be shared by several
    /// ZvHfDetails rows.
    /// </summary>
    public class ZvHfDetails
    {
        public ZvHfDetails()
        {
            this.ZvBuchungen = new HashSet<ZvBuchungen>();
        }

        public int ID { get; set; }
        public byte[] Zeitstempel { get; set; }
        public Nullable<int> MietdetailsID { get; set; }
        public Nullable<int> AbtretungsdetailsID { get; set; }
        public Nullable<int> VerbraucherkreditdetailsID { get; set; }
        public Nullable<int> VertragdetailsID { get; set; }
        public Nullable<int> ZyklusdetailsID { get; set; }
        public string Forderungsbezeichnung { get; set; }
        public Nullable<byte> Katalognummer1 { get; set; }
        public Nullable<byte> Katalognummer2 { get; set; }
        public string Rechnungsbezeichnung { get; set; }
        public string Rechnungsnummer { get; set; }
        /// <summary>
        /// Both invoice dates are optional, and the class does not check that RechnungsdatumVon is
        /// not after RechnungsdatumBis.
        /// </summary>
        public Nullable<System.DateTime> RechnungsdatumVon { get; set; }
        public Nullable<System.DateTime> RechnungsdatumBis { get; set; }
        public virtual ICollection<ZvBuchungen> ZvBuchungen { get; set; }
        public virtual ZvHfAbtretungsdetails ZvHfAbtretungsdetails { get; set; }
        public virtual ZvHfMietdetails ZvHfMietdetails { get; set; }
        public virtual ZvHfVerbraucherkreditdetails ZvHfVerbraucherkreditdetails { get; set; }
        public virtual ZvHfVertragsdetails ZvHfVertragsdetails { get; set; }
        public virtual ZvHfZyklusdetails ZvHfZyklusdetails { get; set; }
    }

    public class ZvHfMietdetails
    {
        public ZvHfMietdetails()
        {
            this.ZvHfDetails = new HashSet<ZvHfDetails>();
        }

        public int ID { get; set; }
        public byte[] Zeitstempel { get; set; }
        public string Plz { get; set; }
        public string Ort { get; set; }
        public string Auslandskennzeichen { get; set; }
        public string Strasse { get; set; }
        public virtual ICollection<ZvHfDetails> ZvHfDetails { get; set; }
    }

    public class ZvHfVerbraucherkreditdetails
    {
        public ZvHfVerbraucherkreditdetails()
        {
            this.ZvHfDetails = new HashSet<ZvHfDetails>();
        }

        public int ID { get; set; }
        public byte[] Zeitstempel { get; set; }
        public System.DateTime Vertragsdatum { get; set; }
        public decimal Zinssatz { get; set; }
        public virtual ICollection<ZvHfDetails> ZvHfDetails { get; set; }
    }

    public class ZvHfVertragsdetails
    {
        public ZvHfVertragsdetails()
        {
            this.ZvHfDetails = new HashSet<ZvHfDetails>();
        }

        public int ID { get; set; }
        public byte[] Zeitstempel { get; set; }
        public string Vertragsart { get; set; }
        public virtual ICollection<ZvHfDetails> ZvHfDetails { get; set; }
    }

    public class ZvHfZyklusdetails
    {
        public ZvHfZyklusdetails()
        {
            this.ZvHfDetails = new HashSet<ZvHfDetails>();
        }

        public int ID { get; set; }
        public byte[] Zeitstempel { get; set; }
        /// <summary>
        /// Beginndatum is required while Enddatum may be null. Werktag is Nullable&lt;byte&gt; and
        /// Zyklusart is a byte, with no check between them.
        /// </summary>
        public System.DateTime Beginndatum { get; set; }
        public Nullable<System.DateTime> Enddatum { get; set; }
        public Nullable<byte> Werktag { get; set; }
        public byte Zyklusart { get; set; }
        public virtual ICollection<ZvHfDetails> ZvHfDetails { get; set; }
    }

    public class ZvPkaBeteiligte
    {
        public ZvPkaBeteiligte()
        {
            this.ZvFokoBeteiligte = new HashSet<ZvFokoBeteiligte>();
        }

        public int ID { get; set; }
        public byte[] Zeitstempel { get; set; }
        public byte PkaTyp { get; set; }
        public string Bezeichnung { get; set; }
        public int Adressnummer { get; set; }
        public virtual ICollection<ZvFokoBeteiligte> ZvFokoBeteiligte { get; set; }
    }

    /// <summary>
    /// Stored balance figures for one account key (Jahrgang, LaufendeAktennummer, Unterakte,
    /// Unterkonto), plus the ZvSaldenbeteiligte rows that point back through SaldenID.
    /// </summary>
    public class ZvSalden
    {
        public ZvSalden()
        {
            this.ZvSaldenbeteiligte = new HashSet<ZvSaldenbeteiligte>();
        }

        public int ID { get; set; }
        public byte[] Zeitstempel { get; set; }
        public short Jahrgang { get; set; }
        public int LaufendeAktennummer { get; set; }
        public Nullable<byte> Unterakte { get; set; }
        public string Unterkonto { get; set; }
        /// <summary>
        /// Berechnet and Berechnungsdatum are two separate non-nullable DateTime values, each
        /// DateTime.MinValue until set.
        /// </summary>
        public System.DateTime Berechnet { get; set; }
        public string Aktenkurzbezeichnung { get; set; }
        public Nullable<byte> Referat { get; set; }
        public string Sachbearbeiter { get; set; }
        public string Aktenkennzeichen { get; set; }
        public string Sachstand { get; set; }
        public Nullable<byte> Akteninfo { get; set; }
        public string BetreffMandant { get; set; }
        public string BetreffGegner { get; set; }
        public string Titel { get; set; }
        public string LetzteBuchung { get; set; }
        public int AnzahlBuchungen { get; set; }
        /// <summary>
        /// The totals are plain decimal fields filled from outside. Changing an Anfaengliche or
        /// Gezahlte value does not recompute the matching Offene value.
        /// </summary>
        public decimal Gesamtforderung { get; set; }
        public decimal SummeZahlungen { get; set; }
        public decimal SummeRaKosten { get; set; }
        public decimal AnfaenglicheHauptforderungen { get; set; }
        public decimal AnfaenglicheHfZinsen { get; set; }
        public decimal AnfaenglicheKostenzinsen { get; set; }
        public decimal AnfaenglicheGesamtkosten { get; set; }
        public decimal AnfaenglicheUnverzKosten { get; set; }
        public decimal AnfaenglicheVerzKosten { get; set; }
        public decimal GezahlteHauptforderungen { get; set; }
        public decimal GezahlteHfZinsen { get; set; }
        public decimal GezahlteKostenzinsen { get; set; }
        public decimal GezahlteGesamtkosten { get; set; }
        public decimal GezahlteUnverzKosten { get; set; }
        public decimal GezahlteVerzKosten { get; set; }
        public decimal OffeneHauptforderungen { get; set; }
        public decimal OffeneHfZinsen { get; set; }
        public decimal OffeneKostenzinsen { get; set; }
        public decimal OffeneGesamtkosten { get; set; }
        public decimal OffeneUnverzKosten { get; set; }
        public decimal OffeneVerzKosten { get; set; }
        public string AkteninfoText { get; set; }
        public System.DateTime Berechnungsdatum { get; set; }
        public virtual ICollection<ZvSaldenbeteiligte> ZvSaldenbeteiligte { get; set; }
    }

    public class ZvSaldenbeteiligte
    {
        public int ID { get; set; }
        public int SaldenID { get; set; }
        public byte[] Zeitstempel { get; set; }
        public byte Beteiligtenart { get; set; }
        public int Adressnummer { get; set; }
        public virtual ZvSalden ZvSalden { get; set; }
    }

    public class ZvZahlungsdetails
    {
        public ZvZahlungsdetails()
        {
            this.ZvBuchungen = new HashSet<ZvBuchungen>();
        }

        public int ID { get; set; }
        public byte[] Zeitstempel { get; set; }
        public byte Verrechnungstyp { get; set; }
        public Nullable<int> HfNummer { get; set; }
        public virtual ICollection<ZvBuchungen> ZvBuchungen { get; set; }
    }

    public class ZvZinsdetails
    {
        public ZvZinsdetails()
        {
            this.ZvBuchungen = new HashSet<ZvBuchungen>();
        }

        public int ID { get; set; }
        public byte[] Zeitstempel { get; set; }
        /// <summary>
        /// Zinssatz is required, while Minimalzins and Maximalzins are optional and are not checked
        /// against each other or against Zinssatz.
        /// </summary>
        public decimal Zinssatz { get; set; }
        public byte Zinsart { get; set; }
        public Nullable<decimal> Minimalzins { get; set; }
        public Nullable<decimal> Maximalzins { get; set; }
        public byte Zinszyklus { get; set; }
        public byte Zinsbeginntyp { get; set; }
        public Nullable<System.DateTime> Zinsbeginndatum { get; set; }
        public Nullable<System.DateTime> Zinsenddatum { get; set; }
        public virtual ICollection<ZvBuchungen> ZvBuchungen { get; set; }
    }

    #endregion

}
