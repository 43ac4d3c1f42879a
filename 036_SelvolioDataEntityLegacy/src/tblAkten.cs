/*
 * Holds one tblAkten row identified by GUIDAkte, with five child collections whose rows carry that
 * Guid back; the constructor starts each as an empty HashSet. Events.Aktennummer and
 * ChangeItems.Aktennummer match sAktenNummer in type only, with no navigation. The c fields are
 * decimal and the y fields byte, and nothing in the class checks ranges or ties fields to one
 * another.
 */
namespace Selvolio.Data.Entity.Legacy;

using System;
using System.Collections.Generic;

public class tblAkten
{
    public tblAkten()
    {
        this.tblAktenHistorie = new HashSet<tblAktenHistorie>();
        this.tblAktenSachbearbeiter = new HashSet<tblAktenSachbearbeiter>();
        this.tblAktenBeteiligte = new HashSet<tblAktenBeteiligte>();
        this.tblFibuSozienAnteile = new HashSet<tblFibuSozienAnteile>();
        this.tblAktenWiedervorlagen = new HashSet<tblAktenWiedervorlagen>();
    }

    public System.Guid GUIDAkte { get; set; }
    public string sAktenNummer { get; set; }
    public string sAktenKurzBezeichnung { get; set; }
    public string sAktenBezeichnung { get; set; }
    /// <summary>
    /// dtAnlage and dtAblage are not nullable, so a new instance holds DateTime.MinValue until they
    /// are set.
    /// </summary>
    public System.DateTime dtAnlage { get; set; }
    public short iReferat { get; set; }
    public string sAktenSachbearbeiter { get; set; }
    public string sAktenKennzeichen { get; set; }
    /// <summary>
    /// As a byte, yAnzahlAuftraggeber holds 0 to 255. Assigning a larger int needs an explicit
    /// cast, which wraps in an unchecked context: 256 becomes 0.
    /// </summary>
    public byte yAnzahlAuftraggeber { get; set; }
    public string sBemerkung { get; set; }
    public decimal cGegenstandswert { get; set; }
    public System.DateTime dtAblage { get; set; }
    public int iAblageNummer { get; set; }
    public byte yAktenArt { get; set; }
    public string sHonorarschlüssel { get; set; }
    public byte yMindestzeit { get; set; }
    public string sMandatsStatus { get; set; }
    public string sVerfahrensStatus { get; set; }
    public string sInsolvensverfahrensstatus { get; set; }
    public string sAktenStandort { get; set; }
    public string sAktenStand { get; set; }
    public string sKünftigeAktion { get; set; }
    public decimal cSaldoAktenkonto { get; set; }
    public decimal cSaldoForderungskonto { get; set; }
    public byte yOnlineAufschlagArt { get; set; }
    public decimal cOnlineAufschlag { get; set; }
    public int iAktenjahrgang { get; set; }
    public Nullable<int> iLaufendeNummer { get; set; }
    /// <summary>
    /// yIDUnterakte is a nullable byte, whereas tblFibuUnterakte.iIDUnterakte is an int. Moving a
    /// value from there to here needs a cast that keeps only 0 to 255 intact.
    /// </summary>
    public Nullable<byte> yIDUnterakte { get; set; }
    public string sMandant { get; set; }
    public string sDiktatzeichenErsteller { get; set; }
    public string sGegner { get; set; }
    public decimal cAktenumsatz { get; set; }
    public bool bHonorarvereinbarung { get; set; }
    public bool bWebAkte { get; set; }
    public bool bAkteAusDatenimport { get; set; }
    public string sGerichtsstand { get; set; }
    public string sDezernat { get; set; }
    public Nullable<int> iFarbeAktennotiz { get; set; }
    public bool bRSVDeckungsZusage { get; set; }
    public Nullable<System.DateTime> dtHonorarvereinbarung { get; set; }
    public string sAktennotiz { get; set; }
    public string sPasswort { get; set; }
    public byte[] Zeitstempel { get; set; }
    public string sWaehrung { get; set; }
    public string sAktenBezeichnungZusatz { get; set; }
    
    public virtual ICollection<tblAktenHistorie> tblAktenHistorie { get; set; }
    public virtual ICollection<tblAktenSachbearbeiter> tblAktenSachbearbeiter { get; set; }
    public virtual ICollection<tblAktenBeteiligte> tblAktenBeteiligte { get; set; }
    public virtual ICollection<tblFibuSozienAnteile> tblFibuSozienAnteile { get; set; }
    public virtual ICollection<tblAktenWiedervorlagen> tblAktenWiedervorlagen { get; set; }
}
