// Hands on to the Ude.NetStandard package (NuGet), a port of Mozilla's universal charset detector.
namespace SELVOLIO.SA.Core.InternalCharsetDetectorA
{
    /// <summary>
    /// Feed/DataEnd/Charset/Reset of a charset detector (Ude.ICharsetDetector).
    /// </summary>
    public interface ICharsetDetector : Ude.ICharsetDetector
    {
    }

    /// <summary>
    /// The detector of CharsetDetectorA (Ude.CharsetDetector).
    /// </summary>
    public class CSDetector : Ude.CharsetDetector, ICharsetDetector
    {
    }
}
