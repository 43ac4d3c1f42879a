/*
 * Holds one tblAktenWiedervorlagen row under a tblAkten record by GUIDAkte. It has both an int
 * iWiedervorlageGrund and a string sWiedervorlagegrund, which nothing here keeps in step, and
 * stores sWiedervorlageTurnus as an unparsed string.
 */
namespace Selvolio.Data.Entity.Legacy;

using System;

public class tblAktenWiedervorlagen
{
    public System.Guid GUIDWiedervorlage { get; set; }
    public System.Guid GUIDAkte { get; set; }
    public System.DateTime dtWiedervorlage { get; set; }
    public int iWiedervorlageGrund { get; set; }
    public string sWiedervorlageTurnus { get; set; }
    public string sBemerkung { get; set; }
    public short iWiedervorlageZeitaufwand { get; set; }
    public string sWiedervorlageSachbearbeiter { get; set; }
    public int iIDWiedervorlage { get; set; }
    public string sWiedervorlagegrund { get; set; }
    public byte[] Zeitstempel { get; set; }
    
    public virtual tblAkten tblAkten { get; set; }
}
