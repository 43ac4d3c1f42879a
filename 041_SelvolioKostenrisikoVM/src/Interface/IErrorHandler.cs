namespace Selvolio.Kostenrisiko.VM.Interface
{
    /// <summary>
    /// Handed in by the window that hosts the view models (the WPF application's ErrorHandler) and passed on
    /// to the quota table view model.
    /// </summary>
    public interface IErrorHandler
    {
    }
}
