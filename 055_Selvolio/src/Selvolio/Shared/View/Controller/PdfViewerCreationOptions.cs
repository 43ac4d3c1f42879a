/*
 * Holds a single, lazily created set of PdfViewer options that callers read and change through
 * Instance. The private constructor makes Instance the only way to get an object, and the defaults
 * are filled in the first time Instance is read.
 */
using System;

using galvolin.common.ramain;

namespace Selvolio.Shared.View.Controller
{
    /// <summary>
    /// Provides access to options which define behaviour and preferences of PdfViewer.
    /// </summary>
    public class PdfViewerCreationOptions
    {
        #region instance
        private static PdfViewerCreationOptions pdfViewViewerCreationOptions;

        /// <summary>
        /// Gets singleton instance of PdfViewer creation options.
        /// </summary>
        public static PdfViewerCreationOptions Instance => pdfViewViewerCreationOptions ?? (pdfViewViewerCreationOptions = new PdfViewerCreationOptions());

        #endregion
        #region properties

        public bool IsAntiAliasingEnabled { get; set; }
        public bool IsCachingEnabled { get; set; }
        public bool IsProgressiveRenderingEnabled { get; set; }
        public bool IsUpdatePageLayoutAfterDocumentLoadEnabled { get; set; }
        public string TempPath { get; set; }
        public bool UseBuildInRasterizer { get; set; }
        public bool UseSoftwareRendering { get; set; }
        #endregion
        #region constructor

        private PdfViewerCreationOptions()
        {
            IsAntiAliasingEnabled = true;
            IsCachingEnabled = false;
            IsProgressiveRenderingEnabled = true;
            IsUpdatePageLayoutAfterDocumentLoadEnabled = false;
            // TempPath starts as an empty string rather than null.
            TempPath = String.Empty;
            UseBuildInRasterizer = true;
            // Software rendering is on by default only when runtime entry 283 contains the marker
            // "#60986#"; otherwise it starts false.
            UseSoftwareRendering = RARuntime.Instance.get_RADat(283).Contains("#60986#");
        }
        #endregion

    }
}
