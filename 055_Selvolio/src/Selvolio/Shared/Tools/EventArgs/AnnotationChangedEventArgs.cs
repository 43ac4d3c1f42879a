using System;
using System.Windows;
using pdftron.PDF;
using pdftron.PDF.Tools.Utilities;
using Size = System.Windows.Size;

namespace Selvolio.Shared.Tools.EventArgs
{
    /// <summary>
    /// Used for the AnnotationChanged event.
    /// </summary>
    public class AnnotationChangedEventArgs : RoutedEventArgs
    {
        /// <summary>
        /// Gets the FileModificationDate.
        /// </summary>
        /// <returns>
        /// The FileModificationDate.
        /// </returns>
        public Date ModificationDate { get; private set; }

        /// <summary>
        /// Gets the original EventArgs.
        /// </summary>
        /// <returns>
        /// The original EventArgs.
        /// </returns>
        public RoutedEventArgs OriginalEventArgs { get; private set; }

        /// <summary>
        /// Gets the text.
        /// </summary>
        /// <returns>
        /// The text.
        /// </returns>
        public string Text { get; private set; }

        /// <summary>
        /// Initializes a new instance of the <see cref="AnnotationChangedEventArgs"/> class.
        /// </summary>
        public AnnotationChangedEventArgs(string text) : this(null, text, null) { }

        /// <summary>
        /// Initializes a new instance of the <see cref="AnnotationChangedEventArgs"/> class.
        /// </summary>
        public AnnotationChangedEventArgs(RoutedEventArgs e, string text, Date modificationDate)
        {
            // A missing date defaults to the current UTC time, so ModificationDate is never null.
            if (modificationDate == null)
            {
                modificationDate = Utils.GetUtcDate();
            }

            // A missing source event is replaced by an empty one, so OriginalEventArgs is never
            // null.
            if (e == null)
            {
                e = new RoutedEventArgs();
            }

            ModificationDate = modificationDate;
            OriginalEventArgs = e;
            // Text is stored as given; null is not replaced.
            Text = text;
        }
    }
}
