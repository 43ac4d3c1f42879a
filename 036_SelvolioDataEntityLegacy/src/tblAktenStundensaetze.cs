/*
 * Holds fStundensatz as a float, not a decimal like tblAkten's c fields, so a value such as 0.1 is
 * stored only approximately. GuidAkte is nullable.
 */
namespace Selvolio.Data.Entity.Legacy;

using System;

public class tblAktenStundensaetze
{
    public System.Guid GUIDAktenStundensatz { get; set; }
    public Nullable<System.Guid> GuidAkte { get; set; }
    public string sSachbearbeiter { get; set; }
    public float fStundensatz { get; set; }
    public byte[] Zeitstempel { get; set; }
}
