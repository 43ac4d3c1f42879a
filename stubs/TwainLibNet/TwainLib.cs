// Stand-in for TwainLibNet.TwainLib (the TWAIN scanner session; a device, not to be had here).
// 004's DMSScan only holds the session; nothing is scanned through it.
namespace TwainLibNet
{
    public class TwainLib
    {
    }
}
