/*
 * Holds one tblAktenBeteiligte row for a tblAkten record, linked by GUIDAkte and the tblAkten
 * reference and numbered by the int iIDBeteiligter.
 */
namespace Selvolio.Data.Entity.Legacy;

using System;

public class tblAktenBeteiligte
{
    public System.Guid GUIDBeteiligter { get; set; }
    /// <summary>
    /// GUIDAdresse is nullable and has no navigation property. The iAdressnummer beside it is a
    /// non-null int that defaults to 0, so the two can disagree, and nothing here keeps them in
    /// step.
    /// </summary>
    public Nullable<System.Guid> GUIDAdresse { get; set; }
    public System.Guid GUIDAkte { get; set; }
    public int iIDBeteiligter { get; set; }
    public int iBeteiligtenArt { get; set; }
    public string sBeteiligtenKennzeichen { get; set; }
    public string sBetreffZeile1 { get; set; }
    public string sBetreffZeile2 { get; set; }
    public string sBetreffZeile3 { get; set; }
    public short iIDAnsprechPartner { get; set; }
    public bool bVorsteuerabzug { get; set; }
    public bool bDeaktiviert { get; set; }
    public int iRangfolge { get; set; }
    public int iUnterbeteiligte { get; set; }
    public int iAdressnummer { get; set; }
    public decimal cSelbstbeteiligung { get; set; }
    public byte[] Zeitstempel { get; set; }
    
    public virtual tblAkten tblAkten { get; set; }
}
