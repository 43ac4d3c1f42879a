/*
 * Holds four non-nullable ints and no navigation property, so a new instance starts with every int
 * field at 0.
 */
namespace Selvolio.Data.Entity.Legacy;


public class tblFibuUnterakte
{
    public int iAktejahrgangUnterakte { get; set; }
    public int iLaufendeNummerUnterakte { get; set; }
    public int ilaufendeNummerHauptakte { get; set; }
    public int iIDUnterakte { get; set; }
    public byte[] Zeitstempel { get; set; }
}
