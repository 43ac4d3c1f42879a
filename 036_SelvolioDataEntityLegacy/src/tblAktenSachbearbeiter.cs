/*
 * Holds one tblAktenSachbearbeiter row under a tblAkten record. Its fields are spelled GuidAkte
 * rather than GUIDAkte, and lReihenfolge is a plain int.
 */
namespace Selvolio.Data.Entity.Legacy;

using System;

public class tblAktenSachbearbeiter
{
    public System.Guid GuidAktensachbearbeiter { get; set; }
    public System.Guid GuidAkte { get; set; }
    public string sAktensachbearbeiter { get; set; }
    public int lReihenfolge { get; set; }
    public byte[] Zeitstempel { get; set; }
    
    public virtual tblAkten tblAkten { get; set; }
}
