/*
 * Recognises IO errors caused by another process holding a file open or locked.
 */
using System.IO;

namespace Selvolio.Common.Document.Printing.Extensions
{
    internal static class ExceptionExtensions
    {
        private const int HResultSharedViolation = 32;
        private const int HResultLockViolation = 33;

        public static bool IsExceptionFromFileBeingBlockedByOtherProcess(this IOException ex)
        {
            // Keeps the low 16 bits of the HResult, where the Win32 error code sits: 0x80070020
            // gives 32, the sharing violation.
            var errorCode = ex.HResult & ((1 << 16) - 1);

            if (errorCode == HResultSharedViolation || errorCode == HResultLockViolation)
            {
                return true;
            }

            return false;
        }
    }
}
