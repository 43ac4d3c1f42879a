using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Microsoft.Office.Interop.Outlook
{
    /// <summary>
    /// Local COM type-equivalence declaration for Outlook's Inspector interface. Its only member is the CurrentItem
    /// dispatch slot 8450.
    /// </summary>
    [ComImport]
    [Guid("00063005-0000-0000-C000-000000000046")]
    [TypeIdentifier]
    public interface Inspector
    {
        [DispId(8450)]
        object CurrentItem
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.IDispatch)]
            get;
        }
    }
}
