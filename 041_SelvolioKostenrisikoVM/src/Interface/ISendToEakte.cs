namespace Selvolio.Kostenrisiko.VM.Interface
{
    /// <summary>
    /// Handed in by the window that hosts the view models (the WPF application's SendToEakte), like IErrorHandler.
    /// </summary>
    public interface ISendToEakte
    {
    }
}
