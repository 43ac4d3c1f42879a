/*
 * Holds a license key string as a compile-time constant.
 */
namespace Selvolio.Shared.View.Controls.Helper
{
    /// <summary>
    /// Has no access modifier, so it is internal to this assembly.
    /// </summary>
    class Constants
    {
        public const string LicenseKeyPdfNet = "YOUR_PDFNET_LICENSE_KEY";
    }
}
