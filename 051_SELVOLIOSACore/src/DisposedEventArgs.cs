/*
 * Event data type that carries nothing beyond EventArgs itself.
 */
namespace SELVOLIO.SA.Core
{
    public class DisposedEventArgs : System.EventArgs
    {
        public DisposedEventArgs()
        {
        }
    }
}
