/*
 * Holds one flat row tied to an address by the int iAdressNummer rather than by GUIDAdresse, with
 * no navigation property and a non-null dtZeitstempel.
 */
namespace Selvolio.Data.Entity.Legacy;

using System;

public class tblAdressenVersionsgeschichte
{
    public System.Guid GUIDHistorie { get; set; }
    public int iAdressNummer { get; set; }
    public short iTypID { get; set; }
    public System.DateTime dtZeitstempel { get; set; }
    public short iBenutzer { get; set; }
    public string sBemerkung { get; set; }
    public byte[] Zeitstempel { get; set; }
}
