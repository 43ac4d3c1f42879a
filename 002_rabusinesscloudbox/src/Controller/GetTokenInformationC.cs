using System;
using System.ComponentModel;
using System.Runtime.InteropServices;
using System.Security.Principal;

namespace ra.business.cloudbox.Controller
{
    /// <summary>
    /// Asks the access token of the current process (advapi32 GetTokenInformation) whether its user
    /// may change system settings: a member of the administrators, or a token that UAC split off an
    /// administrator's (elevated or not).
    /// </summary>
    internal static class GetTokenInformationC
    {
        private const int TokenElevationType = 18;
        private const int TokenElevationTypeFull = 2;
        private const int TokenElevationTypeLimited = 3;

        [DllImport("advapi32.dll", SetLastError = true)]
        private static extern bool GetTokenInformation(IntPtr tokenHandle, int tokenInformationClass,
            out int tokenInformation, int tokenInformationLength, out int returnLength);

        public static bool IsUserAdminOrHasRights()
        {
            var identity = WindowsIdentity.GetCurrent();
            if (new WindowsPrincipal(identity).IsInRole(WindowsBuiltInRole.Administrator))
                return true;

            if (!GetTokenInformation(identity.Token, TokenElevationType, out int elevationType, sizeof(int), out _))
                throw new Win32Exception(Marshal.GetLastWin32Error());

            return elevationType == TokenElevationTypeFull || elevationType == TokenElevationTypeLimited;
        }
    }
}
