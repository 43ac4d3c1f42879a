/*
 * Holds one flat tblAktenAufgaben row for a tblAkten record by GUIDAkte, with no navigation
 * property and no place in tblAkten's collections. dtErledigtam cannot be null.
 */
namespace Selvolio.Data.Entity.Legacy;

using System;

public class tblAktenAufgaben
{
    public System.Guid GUIDAktenAufgabe { get; set; }
    public System.Guid GUIDAkte { get; set; }
    public System.DateTime dtTermin { get; set; }
    public System.DateTime dtErledigtam { get; set; }
    public string sAufgabe { get; set; }
    public int iBenutzernummer { get; set; }
    public string sSB { get; set; }
    public byte[] Zeitstempel { get; set; }
}
