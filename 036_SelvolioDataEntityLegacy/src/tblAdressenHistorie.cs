/*
 * Holds one tblAdressenHistorie row for an address, linked back by GUIDAdresse. It repeats
 * tblAdressen's sStraße, sLänderkennzeichen, sPLZ, sOrt and sPostfach fields under the same names,
 * plus a nullable dtÄnderung and an sDiktatzeichen.
 */
namespace Selvolio.Data.Entity.Legacy;

using System;

public class tblAdressenHistorie
{
    public System.Guid GUIDHistorie { get; set; }
    public System.Guid GUIDAdresse { get; set; }
    public string sStraße { get; set; }
    public string sLänderkennzeichen { get; set; }
    public string sPLZ { get; set; }
    public string sOrt { get; set; }
    public string sPostfachNummer { get; set; }
    public string sPostfachPLZ { get; set; }
    public string sPostfachOrt { get; set; }
    public string sBemerkung { get; set; }
    public Nullable<System.DateTime> dtÄnderung { get; set; }
    public string sDiktatzeichen { get; set; }
    public byte[] Zeitstempel { get; set; }
    
    public virtual tblAdressen tblAdressen { get; set; }
}
