namespace Selvolio.Kostenrisiko.Wpf.Helpers
{
    using Selvolio.Kostenrisiko.VM.Interface;

    /// <summary>
    /// The application's link to the E-Akte, handed to the view models by the main window.
    /// </summary>
    public class SendToEakte : ISendToEakte
    {
    }
}
