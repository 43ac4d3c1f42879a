/*
 * Holds one flat row with an int ID and a GUIDAkte but no navigation property. dtEintragDatumZeit
 * is required and dtDatumZeit is nullable.
 */
namespace Selvolio.Data.Entity.Legacy;

using System;

public class tblAktenSchilder
{
    public int ID { get; set; }
    public System.Guid GUIDAkte { get; set; }
    public System.DateTime dtEintragDatumZeit { get; set; }
    public Nullable<System.DateTime> dtDatumZeit { get; set; }
    public int iBenutzernummer { get; set; }
    public string sDiktatzeichen { get; set; }
    public byte[] Zeitstempel { get; set; }
}
