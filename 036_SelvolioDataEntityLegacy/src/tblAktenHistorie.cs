/*
 * Holds one tblAktenHistorie row under a tblAkten record, linked by GUIDAkte and the tblAkten
 * reference, with a non-null date and a short iTätigkeit.
 */
namespace Selvolio.Data.Entity.Legacy;

using System;

public class tblAktenHistorie
{
    public System.Guid GUIDAktenHistorienEintrag { get; set; }
    public System.Guid GUIDAkte { get; set; }
    public System.DateTime dtAktenHistorienEintrag { get; set; }
    public short iTätigkeit { get; set; }
    public int iIDAktenhistorie { get; set; }
    public byte[] Zeitstempel { get; set; }
    
    public virtual tblAkten tblAkten { get; set; }
}
