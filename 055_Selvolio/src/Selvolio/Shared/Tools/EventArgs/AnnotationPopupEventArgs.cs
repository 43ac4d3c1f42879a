using System;
using pdftron.PDF.Annots;
using pdftron.SDF;
using Selvolio.Shared.Tools.View.Controls;

namespace Selvolio.Shared.Tools.EventArgs
{
    /// <summary>
    /// Used for the AnnotationPopupOpened event.
    /// </summary>
    public class AnnotationPopupEventArgs : System.EventArgs
    {
        /// <summary>
        /// Gets the document of this event.
        /// </summary>
        /// <returns>
        /// The document of this event.
        /// </returns>
        public SDFDoc Document { get; private set; }

        /// <summary>
        /// Gets the markup of this event.
        /// </summary>
        /// <returns>
        /// The content of this event.
        /// </returns>
        public Markup Content { get; private set; }
        /// <summary>
        /// Gets the popup of this event.
        /// </summary>
        /// <returns>
        /// The popup of this event.
        /// </returns>
        public AnnotationPopup Popup { get; set; }

        /// <summary>
        /// Initializes a new instance of the <see cref="AnnotationPopupEventArgs"/> class.
        /// </summary>
        public AnnotationPopupEventArgs(Markup content, SDFDoc document)
        {
            // Popup is not set here and stays null until a handler assigns the popup it creates.
            Content = content;
            Document = document;
        }
    }
}
