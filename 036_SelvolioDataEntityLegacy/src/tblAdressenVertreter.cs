/*
 * Pairs two addresses by Guid. GUIDAdresse has the tblAdressen reference while
 * GUIDAdresseVertreter has none, so only the first side navigates.
 */
namespace Selvolio.Data.Entity.Legacy;

using System;

public class tblAdressenVertreter
{
    public System.Guid GUIDVertreter { get; set; }
    public System.Guid GUIDAdresse { get; set; }
    public System.Guid GUIDAdresseVertreter { get; set; }
    public short iIDVertreter { get; set; }
    public byte[] Zeitstempel { get; set; }
    
    public virtual tblAdressen tblAdressen { get; set; }
}
