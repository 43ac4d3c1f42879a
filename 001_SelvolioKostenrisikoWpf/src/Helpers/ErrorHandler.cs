namespace Selvolio.Kostenrisiko.Wpf.Helpers
{
    using Selvolio.Kostenrisiko.VM.Interface;

    /// <summary>
    /// The application's error handler, handed to the view models by the main window.
    /// </summary>
    public class ErrorHandler : IErrorHandler
    {
    }
}
