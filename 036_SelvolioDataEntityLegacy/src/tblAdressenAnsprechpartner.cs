/*
 * Holds one tblAdressenAnsprechpartner row under an address, linked by GUIDAdresse and the
 * tblAdressen reference. Within that address it is numbered by the short iIDAnsprechpartner, which
 * has the same type as tblAktenBeteiligte.iIDAnsprechPartner.
 */
namespace Selvolio.Data.Entity.Legacy;

using System;

public class tblAdressenAnsprechpartner
{
    public System.Guid GUIDAnsprechpartner { get; set; }
    public System.Guid GUIDAdresse { get; set; }
    public short iIDAnsprechpartner { get; set; }
    public string sAnrede { get; set; }
    public string sTitel { get; set; }
    public string sVorname { get; set; }
    public string sAdelsprädikat { get; set; }
    public string sNachname { get; set; }
    public string sAbteilung { get; set; }
    public string sTelefon { get; set; }
    public string sTelefon2 { get; set; }
    public string sMobiltelefon { get; set; }
    public string sTelefax { get; set; }
    public string sEMail { get; set; }
    public string sBemerkung { get; set; }
    public Nullable<System.DateTime> dtGeburtstag { get; set; }
    public string sBriefanrede { get; set; }
    public string sRAEAdresse { get; set; }
    public Nullable<int> iSort { get; set; }
    /// <summary>
    /// GUIDAdresseAP is a second, nullable Guid with no navigation property beside it; only
    /// GUIDAdresse has the tblAdressen reference.
    /// </summary>
    public Nullable<System.Guid> GUIDAdresseAP { get; set; }
    public int bEMailAnfragenAutorisierung { get; set; }
    public byte[] Zeitstempel { get; set; }
    public string beAUser { get; set; }
    public string beAID { get; set; }
    
    public virtual tblAdressen tblAdressen { get; set; }
}
