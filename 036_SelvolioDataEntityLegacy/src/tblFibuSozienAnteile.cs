/*
 * Holds one decimal cAnteil per sSB under a tblAkten record. Nothing here makes the cAnteil values
 * of one record add up to a fixed total.
 */
namespace Selvolio.Data.Entity.Legacy;

using System;

public class tblFibuSozienAnteile
{
    public System.Guid GUIDSozien { get; set; }
    public System.Guid GUIDAkte { get; set; }
    public string sSB { get; set; }
    public decimal cAnteil { get; set; }
    public short iIDSozien { get; set; }
    public byte[] Zeitstempel { get; set; }
    
    public virtual tblAkten tblAkten { get; set; }
}
