/*
 * Holds one tblAdressenBankverbindungen row under an address, linked by GUIDAdresse and numbered
 * by the short iIDBankverbindung. Its account fields are plain strings with no format checks.
 */
namespace Selvolio.Data.Entity.Legacy;

using System;

public class tblAdressenBankverbindungen
{
    public System.Guid GUIDBankverbindung { get; set; }
    public System.Guid GUIDAdresse { get; set; }
    public short iIDBankverbindung { get; set; }
    public string sGeldinstitut { get; set; }
    public string sGeldinstitutOrt { get; set; }
    public string sBLZ { get; set; }
    public string sKontoNummer { get; set; }
    public string sBIC { get; set; }
    public string sIBAN { get; set; }
    public string sKontoInhaber { get; set; }
    /// <summary>
    /// bStandardBankverbindung is a nullable bool, and nothing here limits how many rows of one
    /// address set it to true.
    /// </summary>
    public Nullable<bool> bStandardBankverbindung { get; set; }
    public string sBemerkung { get; set; }
    public string sMandatsRefNr { get; set; }
    public string sMandatsDatum { get; set; }
    public bool bFirmenlastschrift { get; set; }
    public byte[] Zeitstempel { get; set; }
    
    public virtual tblAdressen tblAdressen { get; set; }
}
