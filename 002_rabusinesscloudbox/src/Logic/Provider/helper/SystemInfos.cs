/*
 * Collects process-wide helpers: assembly version strings, administrator checks for the current
 * user, drive-letter allocation, box-type checks on a data path, and license data read through
 * RARuntime. Most checks log their result through LoggerC and turn exceptions into false or a
 * placeholder text. LICENSE_SEPARATOR joins folder name and license into one string, which the
 * pool collector builds and GetLicenseOwner splits again.
 */
using ra.business.cloudbox.Controller;
using ra.business.cloudbox.Model;
using System.Security.Principal;
using System.Threading;
using System;
using System.Diagnostics;
using System.Reflection;
using ra.business.cloudbox.provider.Base;
using galvolin.common.ramain;

namespace ra.business.cloudbox.Logic.Provider.helper
{
    public static class SystemInfos
    {
        /// <summary>
        /// Two spaces, a dash and two spaces. Writers and GetLicenseOwner must use this same value.
        /// </summary>
        public const string LICENSE_SEPARATOR = "  -  ";

        public static string GetAssemblyVersion()
        {
            return GetAssemblyVersion(Assembly.GetExecutingAssembly());
        }

        public static string GetAssemblyVersion(Assembly assembly)
        {
            if (assembly == null) return string.Empty;
            // Reads ProductVersion, while TryGetVersionInfo reads FileVersion. A null assembly
            // gives an empty string.
            var fileVersionInfo = FileVersionInfo.GetVersionInfo(assembly.Location);
            return $"{fileVersionInfo.ProductVersion}";
        }

        public static string TryGetVersionInfo()
        {
            return TryGetVersionInfo(Assembly.GetExecutingAssembly());
        }

        public static string TryGetVersionInfo(Assembly assembly)
        {
            try
            {
                if (assembly != null)
                {
                    var fileVersionInfo = FileVersionInfo.GetVersionInfo(assembly.Location);
                    if (fileVersionInfo != null)
                        return $"{assembly.ManifestModule.Name} ({fileVersionInfo.FileVersion})";
                }
            }
            catch (Exception e)
            {
                // Errors go only to the console, not through LoggerC.
                Console.WriteLine("LoggerC.TryLogVersionInfo ERR:" + e.Message);
            }
            
            return "<no data>";
        }

        public static bool IsUserInRoleAdministators()
        {
            // Setting the policy makes Thread.CurrentPrincipal a WindowsPrincipal, which the cast
            // below relies on. The setting affects the whole AppDomain.
            AppDomain.CurrentDomain.SetPrincipalPolicy(PrincipalPolicy.WindowsPrincipal);
            WindowsPrincipal principal = (WindowsPrincipal)Thread.CurrentPrincipal;
            SecurityIdentifier sid = new SecurityIdentifier(WellKnownSidType.BuiltinAdministratorsSid, null);
            bool isAdmin = principal.IsInRole(sid);
            LoggerC.LogInfo("IsUserInRoleAdministators", isAdmin.ToString());
            return isAdmin;
        }
        public static bool IsUserAdministator()
        {
            AppDomain.CurrentDomain.SetPrincipalPolicy(PrincipalPolicy.WindowsPrincipal);
            var principal = new WindowsPrincipal(WindowsIdentity.GetCurrent());
            // Answers the same question as IsUserInRoleAdministators, but through the current
            // Windows identity instead of the thread principal.
            var hasAdministrativeRight = principal.IsInRole(WindowsBuiltInRole.Administrator);
            LoggerC.LogInfo("IsUserAdministator", hasAdministrativeRight.ToString());
            return hasAdministrativeRight;
        }

        public static bool IsUserAdminOrHasRights()
        {
            try
            {
                // Any exception from the token check counts as having no rights.
                var hasRights = GetTokenInformationC.IsUserAdminOrHasRights();
                LoggerC.LogInfo("IsUserAdminOrHasRights", hasRights.ToString());
                return hasRights;
            }
            catch (Exception e)
            {
                LoggerC.LogError("IsUserAdminOrHasRights", e);
                return false;
            }

        }

        public static string GetNextFreeDriveLetter()
        {
            string driveLetter = MappingHelper.GetNextFreeDriveLetter().ToString();
            // MappingHelper signals that no letter is free with a space, which becomes an empty
            // string here.
            return driveLetter == " " ? string.Empty : driveLetter;
        }

        public static bool IsCloudBox()
        {
            return IsCloudBox(RARuntime.Instance.RAPlatz.sDatPath);
        }

        public static bool IsCloudBox(string raPath)
        {
            if (string.IsNullOrEmpty(raPath)) return false;
            // A null or empty path is false. Otherwise both the path check and the cloud-box check
            // must pass.
            return BaseCloudBoxCollector.IsCloudBoxPath(raPath) && BaseCloudBoxCollector.IsCloudBox(raPath);
        }

        public static bool IsMobileBox()
        {
            return IsMobileBox(SystemPaths.GetMobileBoxFolderPath());
        }

        public static bool IsMobileBox(string raPath)
        {
            if (string.IsNullOrEmpty(raPath)) return false;
            return BaseCloudBoxCollector.IsCloudBoxPath(raPath) && BaseCloudBoxCollector.IsMobileBox(raPath, true);
        }

        public static LicenseInfo GetLicenseInfo(string raPath)
        {
            var licenseOwner = string.Empty;
            var licenseNr = string.Empty;

            GetLicenseInfo(raPath, ref licenseOwner, ref licenseNr);

            return new LicenseInfo(licenseOwner, licenseNr);
        }

        public static void GetLicenseInfo(string raPath, ref string licenseOwner, ref string licenseNr)
        {
            LoggerC.LogInfo("GetLicenseInfo", "IN", raPath);
            // dummy receives two outputs that are discarded.
            var dummy = 0;

            // Entry 199 is read into licenseNr. RAErzeuge_KdNr then receives licenseNr both as
            // input and as a ref output, together with licenseOwner.
            RARuntime.Instance.RADatDollarEx(199, ref licenseNr, raPath);
            RARuntime.Instance.RAErzeuge_KdNr(licenseNr, ref licenseNr, ref licenseOwner, ref dummy, ref dummy);

            // licenseOwner is read again, from entry 23, after that call.
            RARuntime.Instance.RADatDollarEx(23, ref licenseOwner, raPath);

            if (!string.IsNullOrEmpty(licenseOwner))
            {
                // A trailing character with code 250 is removed first.
                if (licenseOwner.EndsWith(Convert.ToChar(250).ToString()))
                    licenseOwner = licenseOwner.Substring(0, licenseOwner.Length - 1);

                // Walks backward to the last non-digit, cuts off the trailing digits, trims and
                // converts to ANSI. Example: "Alpha Ltd 0042" becomes "Alpha Ltd". An owner made
                // only of digits stays unchanged and unconverted, because the loop never breaks.
                for (int i = licenseOwner.Length - 1; i >= 0; i--)
                {
                    if ("0123456789".IndexOf(licenseOwner[i]) == -1)
                    {
                        licenseOwner = RARuntime.Instance.RAToAnsi(licenseOwner.Substring(0, i + 1).Trim());
                        break;
                    }
                }
            }

            LoggerC.LogInfo("GetLicenseInfo", "OUT", licenseOwner);

        }

        public static string GetLicenseOwner(CloudBox cloudBox)
        {
            if (cloudBox == null || string.IsNullOrEmpty(cloudBox.Lizenz)) return string.Empty;
            // Example: "Alpha  -  1234" splits into Alpha and 1234, and Alpha is returned. A value
            // without the separator gives an empty string.
            var lizenz = cloudBox.Lizenz.Split(new[] { LICENSE_SEPARATOR }, StringSplitOptions.None);
            if (lizenz.Length <= 1) return string.Empty;

            return lizenz[0];
        }

        public static bool IsBoxCryptorRunning()
        {
            try
            {
                // Detection relies on a running process with exactly this name. Any failure to
                // enumerate processes counts as not running.
                var running = Process.GetProcessesByName("boxcryptorclassic").Length > 0;
                LoggerC.LogInfo("IsBoxCryptorRunning", running.ToString());
                return running;
            }
            catch (Exception e)
            {
                LoggerC.LogError("IsBoxCryptorRunning", e);
                return false;
            }
        }
    }
}
