using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Microsoft.Office.Interop.Outlook
{
    /// <summary>
    /// Local COM type-equivalence declaration for Outlook's MailItem interface. Its members are the Subject (55) and
    /// To (3588) dispatch slots.
    /// </summary>
    [ComImport]
    [Guid("00063034-0000-0000-C000-000000000046")]
    [TypeIdentifier]
    public interface MailItem
    {
        [DispId(55)]
        string Subject
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall)]
            set;
        }

        [DispId(3588)]
        string To
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            get;
        }
    }
}
