/*
 * Gives the Outlook add-in the logged-in user's settings from RAWORD.INI, in the user's folder
 * below the runtime's pool path, along with small helpers for JSON text and for bringing a window
 * to the front. GetConfig reads the INI line by line and keeps track of the current section. It
 * copies key/value pairs only while it is inside [Allgemein] or [EMail].
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;
using galvolin.common.ramain;
using Newtonsoft.Json;

namespace Selvolio.Office.Outlook.Common
{
    /// <summary>The user's settings the Outlook add-in works with: the [Allgemein] and [EMail] sections of RAWORD.INI.</summary>
    public class SelvoLioConfig
    {
        /// <summary>
        /// Keys compare case-insensitively, so "Name" and "NAME" are one entry.
        /// </summary>
        public Dictionary<string, string> Allgemein { get; set; } = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        public Dictionary<string, string> EMail { get; set; } = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
    }

    public static class ConfigurationService
    {
        /// <summary>Reads the configuration from the logged-in user's RAWORD.INI; a missing file gives empty sections.</summary>
        public static SelvoLioConfig GetConfig()
        {
            // For example, pool path C:\ra\dat and user 7 give C:\ra\dat\BENUTZER\7\RAWORD.INI.
            string iniFile = Path.Combine(RARuntime.Instance.RAPlatz.sPoolPath, "BENUTZER", RARuntime.Instance.RABenutzer.lNummer.ToString(), "RAWORD.INI");
            SelvoLioConfig config = new SelvoLioConfig();
            if (!File.Exists(iniFile))
                return config;
            // Stays null until a known section header appears, so lines of any other section are
            // skipped.
            Dictionary<string, string> section = null;
            foreach (string line in File.ReadAllLines(iniFile))
            {
                string text = line.Trim();
                if (text.StartsWith("[") && text.EndsWith("]"))
                {
                    string name = text.Substring(1, text.Length - 2);
                    section = name.Equals("Allgemein", StringComparison.OrdinalIgnoreCase) ? config.Allgemein
                        : name.Equals("EMail", StringComparison.OrdinalIgnoreCase) ? config.EMail : null;
                }
                else if (section != null && text.Contains("="))
                {
                    int pos = text.IndexOf('=');
                    // Splits at the first '=' only, so "a=b=c" gives key "a" and value "b=c"; a
                    // repeated key overwrites the earlier value.
                    section[text.Substring(0, pos).Trim()] = text.Substring(pos + 1).Trim();
                }
            }
            return config;
        }
    }

    public static class SerilalizationHelper
    {
        public static string JsonSerialize(object value)
        {
            return JsonConvert.SerializeObject(value);
        }
    }

    public static class WinAPI
    {
        [DllImport("user32.dll")]
        private static extern bool SetForegroundWindow(IntPtr hWnd);

        /// <summary>Brings the window to the front.</summary>
        public static bool ActivateWindow(IntPtr hWnd)
        {
            return SetForegroundWindow(hWnd);
        }
    }
}
