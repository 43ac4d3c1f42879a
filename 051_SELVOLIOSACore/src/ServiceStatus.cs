using System.ComponentModel;

namespace SELVOLIO.SA.Core
{
    /// <summary>
    /// Status of a Windows service; the values 1-7 are those of System.ServiceProcess.ServiceControllerStatus,
    /// None means the service was not found.
    /// </summary>
    public enum ServiceStatus
    {
        [Description("Nicht installiert")]
        None = 0,
        [Description("Beendet")]
        Stopped = 1,
        [Description("Wird gestartet")]
        StartPending = 2,
        [Description("Wird beendet")]
        StopPending = 3,
        [Description("Gestartet")]
        Running = 4,
        [Description("Wird fortgesetzt")]
        ContinuePending = 5,
        [Description("Wird angehalten")]
        PausePending = 6,
        [Description("Angehalten")]
        Paused = 7
    }
}
