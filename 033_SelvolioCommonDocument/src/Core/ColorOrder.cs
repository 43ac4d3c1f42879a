/*
 * Channel orders for colour values, with or without an alpha channel.
 */
namespace Selvolio.Common.Document.Core
{
    public enum ColorOrder
    {
        Argb = 0,
        Rgba = 1,
        Rgb = 2,
    }
}
