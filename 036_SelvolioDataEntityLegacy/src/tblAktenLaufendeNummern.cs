/*
 * Holds an iNummernkreis, an iJahrgang and an lLaufendeNummer as flat ints, with no navigation
 * property.
 */
namespace Selvolio.Data.Entity.Legacy;

using System;

public class tblAktenLaufendeNummern
{
    public System.Guid GuidLfdNummern { get; set; }
    public int iNummernkreis { get; set; }
    public int iJahrgang { get; set; }
    public int lLaufendeNummer { get; set; }
    public byte[] Zeitstempel { get; set; }
}
