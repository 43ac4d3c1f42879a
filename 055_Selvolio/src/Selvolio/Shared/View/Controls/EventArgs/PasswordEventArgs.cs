using System.ComponentModel;

namespace Selvolio.Shared.View.Controls.EventArgs
{
    /// <summary>
    ///   Represents the document and event data for a password.
    /// </summary>
    public class PasswordEventArgs : DocumentEventArgs
    {
        #region Public Properties

        /// <summary>
        ///   Gets or sets a Handled value indicating whether a password handled.
        /// </summary>
        public bool Handled { get; set; }

        /// <summary>
        ///   Gets or sets the password.
        /// </summary>
        public string Password { get; set; }

        #endregion

        #region Constructor

        /// <summary>
        ///   Initializes a new instance of the <see cref="PasswordEventArgs" /> class.
        /// </summary>
        public PasswordEventArgs()
            : this(string.Empty)
        {
        }

        /// <summary>
        ///   Initializes a new instance of the <see cref="PasswordEventArgs" /> class.
        /// </summary>
        /// <param name="fileName">Name of the file.</param>
        public PasswordEventArgs(string fileName)
            : base(fileName, false)
        {
            // A new instance starts unhandled with an empty password, so a subscriber that does
            // nothing leaves the request unanswered.
            Handled = false;
            // Empty rather than null, so readers can use the password without a null check when no
            // one supplied one.
            Password = string.Empty;
        }

        #endregion
    }

    /// <summary>
    ///   Represents the document and event data for loading a document.
    /// </summary>
    public class DocumentEventArgs : CancelEventArgs
    {
        #region Constructor

        /// <summary>
        /// Initializes a new instance of the <see cref="DocumentEventArgs"/> class.
        /// </summary>
        /// <param name="fileName">Name of the file.</param>
        public DocumentEventArgs(string fileName)
            : this(fileName, false)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DocumentEventArgs"/> class.
        /// </summary>
        /// <param name="fileName">Name of the file.</param>
        /// <param name="cancel">if set to <c>true</c> [cancel].</param>
        public DocumentEventArgs(string fileName, bool cancel)
            : base(cancel)
        {
            // The file name is stored as given; null or empty is not rejected, and the
            // parameterless password constructor passes an empty string.
            FileName = fileName;
        }

        #endregion

        #region  Public Properties

        /// <summary>
        /// Gets or sets the name of the file.
        /// </summary>
        /// <value>The name of the file.</value>
        public string FileName { get; set; }

        #endregion
    }

    /// <summary>
    ///   Represents the document and event data for a save modified document.
    /// </summary>
    public class SaveModifiedDocumentEventArgs : CancelEventArgs
    {
        #region Constructor

        /// <summary>
        /// Initializes a new instance of the <see cref="SaveModifiedDocumentEventArgs"/> class.
        /// </summary>
        /// <param name="fileName">Name of the file.</param>
        public SaveModifiedDocumentEventArgs(string fileName)
            : this(fileName, false)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="SaveModifiedDocumentEventArgs"/> class.
        /// </summary>
        /// <param name="fileName">Name of the file.</param>
        /// <param name="cancel">if set to <c>true</c> [cancel].</param>
        public SaveModifiedDocumentEventArgs(string fileName, bool cancel)
            : base(cancel)
        {
            // Set only here, so the file name cannot change after the event is raised, unlike in
            // DocumentEventArgs.
            FileName = fileName;
        }

        #endregion

        #region  Public Properties

        /// <summary>
        /// Gets the name of the file.
        /// </summary>
        /// <value>The name of the file.</value>
        public string FileName { get; private set; }

        #endregion
    }

    /// <summary>
    /// Represents the event data for a search in the receipt stamp.
    /// </summary>
    public class ReceiptStampEventArgs
    {
        #region Public Properties

        /// <summary>
        /// Gets the name of the file.
        /// </summary>
        /// <value>The name of the file.</value>
        public string FileName { get; private set; }

        /// <summary>
        /// Gets a value indicating whether the stamp is available when initialization of the viewer is done.
        /// </summary>
        /// <value>The availibility of the stamp.</value>
        public bool StampExists { get; private set; }

        #endregion

        #region Constructor

        /// <summary>
        /// Initializes a new instance of the <see cref="ReceiptStampEventArgs"/> class.
        /// </summary>
        /// <param name="stampExists">if set to <c>true</c> [stamp exists].</param>
        /// <param name="fileName">Name of the file.</param>
        public ReceiptStampEventArgs(bool stampExists, string fileName)
        {
            StampExists = stampExists;
            FileName = fileName;
        }

        #endregion
    }
}
