using System.Diagnostics;

namespace SELVOLIO.SA.Core
{
    /// <summary>
    /// Findet laufende Prozesse und holt deren Hauptfenster in den Vordergrund.
    /// </summary>
    public class ProcessHelper
    {
        /// <summary>
        /// Liefert einen laufenden Prozess mit dem Namen, dessen Id nicht excludedProcessId ist, oder null.
        /// </summary>
        public static Process GetRunningProcess(string processName, int excludedProcessId)
        {
            foreach (Process p in Process.GetProcessesByName(processName))
            {
                if (p.Id != excludedProcessId) return p;
            }
            return null;
        }

        /// <summary>
        /// Stellt das Hauptfenster des Prozesses wieder her und aktiviert es (Win32).
        /// </summary>
        public static bool ActivateApplicationByProcess(Process process)
        {
            System.IntPtr hwnd = process == null ? System.IntPtr.Zero : process.MainWindowHandle;
            if (hwnd == System.IntPtr.Zero) return false;
            if (NativeMethods.IsIconic(hwnd)) NativeMethods.ShowWindow(hwnd, NativeMethods.SW_RESTORE);
            return NativeMethods.SetForegroundWindow(hwnd);
        }
    }
}
