/*
 * Holds a single byte Version, so its value lies from 0 to 255.
 */
namespace Selvolio.Data.Entity.Legacy;

using System;

public class SchemaVersion
{
    public byte Version { get; set; }
    public byte[] Zeitstempel { get; set; }
    public int SchemaVersionId { get; set; }
}
