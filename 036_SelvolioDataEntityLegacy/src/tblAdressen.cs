/*
 * Holds one address record with two identifiers, the Guid GUIDAdresse and the int iAdressNummer,
 * plus mostly string fields with no format checks. Rows of tblAdressenAnsprechpartner,
 * tblAdressenBankverbindungen, tblAdressenHistorie and tblAdressenVertreter carry the same
 * GUIDAdresse and sit in the four child collections, which the constructor starts as empty
 * HashSets. Other types refer to an address by an int number instead, such as
 * Attendees.Adressnummer, tblAktenBeteiligte.iAdressnummer and
 * tblAdressenVersionsgeschichte.iAdressNummer, with no navigation property.
 */
namespace Selvolio.Data.Entity.Legacy;

using System;
using System.Collections.Generic;

public class tblAdressen
{
    public tblAdressen()
    {
        this.tblAdressenAnsprechpartner = new HashSet<tblAdressenAnsprechpartner>();
        this.tblAdressenBankverbindungen = new HashSet<tblAdressenBankverbindungen>();
        this.tblAdressenHistorie = new HashSet<tblAdressenHistorie>();
        this.tblAdressenVertreter = new HashSet<tblAdressenVertreter>();
    }

    /// <summary>
    /// Child rows copy this value into their own GUIDAdresse field. Because it is a plain setter,
    /// changing it here does not update those children.
    /// </summary>
    public System.Guid GUIDAdresse { get; set; }
    public int iAdressNummer { get; set; }
    public string sAnrede { get; set; }
    public string sErsteAdresszeile { get; set; }
    public string sTitel { get; set; }
    public string sVorname { get; set; }
    public string sAdelsprädikat { get; set; }
    public string sNachname { get; set; }
    public string sAdresszusatz { get; set; }
    public string sStraße { get; set; }
    public string sLänderkennzeichen { get; set; }
    public string sPLZ { get; set; }
    public string sOrt { get; set; }
    public string sBriefanrede { get; set; }
    public string sTelefon { get; set; }
    public string sTelefon2 { get; set; }
    public string sInternettelefon { get; set; }
    public string sMobiltelefon { get; set; }
    public string sTelefax { get; set; }
    public string sEMail { get; set; }
    public string sHomepage { get; set; }
    public string sPostfachNummer { get; set; }
    public string sPostfachPLZ { get; set; }
    public string sPostfachOrt { get; set; }
    public string sAdressNotiz { get; set; }
    public string sAdressKennzeichen { get; set; }
    public string sAdressKennzeichen2 { get; set; }
    public string sAdressKennzeichen3 { get; set; }
    public string sStaatsangehörigkeit { get; set; }
    /// <summary>
    /// dtGeburtstag is nullable, so an address without a value holds null rather than a default
    /// date.
    /// </summary>
    public Nullable<System.DateTime> dtGeburtstag { get; set; }
    public string sGeburtsort { get; set; }
    public string sGeburtsname { get; set; }
    public string sRechtsform { get; set; }
    public string sRegisterNummer { get; set; }
    public string sRegistergericht { get; set; }
    /// <summary>
    /// Nullable bools such as this one have three states, so a check for false does not catch null.
    /// </summary>
    public Nullable<bool> bVorsteuerabzugsberechtigt { get; set; }
    public Nullable<bool> bKorrespondenzMitVertreter { get; set; }
    public Nullable<int> iRechtsschutzAdresse { get; set; }
    public string sVersicherungsNummer { get; set; }
    public string sBemerkung { get; set; }
    public string sBeruf { get; set; }
    public string sSteuerNummer { get; set; }
    public string sUStIdNr { get; set; }
    public string sVermerkeZusätze { get; set; }
    public Nullable<bool> bEBriefkasten { get; set; }
    public string sEBriefkastenNummer { get; set; }
    public Nullable<bool> bLöschSchutz { get; set; }
    public string sCloudAccount { get; set; }
    public string sCloudService { get; set; }
    /// <summary>
    /// These four ints are not nullable, so a new instance starts with each at 0.
    /// bEMailAnfragenAutorisierung is typed int, as is the field of the same name in
    /// tblAdressenAnsprechpartner, so values other than 0 and 1 fit.
    /// </summary>
    public int iNotifyCloudChanged { get; set; }
    public Nullable<System.DateTime> dtZustellungGeaendert { get; set; }
    public int lBenutzerNrZustellungGeaendert { get; set; }
    public int iZustellung { get; set; }
    public int bEMailAnfragenAutorisierung { get; set; }
    public byte[] Zeitstempel { get; set; }
    public string beAUser { get; set; }
    public string beAID { get; set; }
    
    public virtual ICollection<tblAdressenAnsprechpartner> tblAdressenAnsprechpartner { get; set; }
    public virtual ICollection<tblAdressenBankverbindungen> tblAdressenBankverbindungen { get; set; }
    public virtual ICollection<tblAdressenHistorie> tblAdressenHistorie { get; set; }
    public virtual ICollection<tblAdressenVertreter> tblAdressenVertreter { get; set; }
}
