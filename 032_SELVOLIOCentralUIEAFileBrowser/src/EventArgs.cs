using System;

namespace SELVOLIO.Central.UI.EAFileBrowser
{
    /// <summary>
    /// Text of a log, progress or error message of the dialog.
    /// </summary>
    public class TextEventArgs : EventArgs
    {
        public TextEventArgs(string text)
        {
            this.Text = text;
        }

        public string Text { get; private set; }
    }

    /// <summary>
    /// Case whose documents are loading (CountDocuments -1) or loaded.
    /// </summary>
    public class LoadDocumentsEventArgs : EventArgs
    {
        public LoadDocumentsEventArgs(string referenceNumber, int countDocuments)
        {
            this.ReferenceNumber = referenceNumber;
            this.CountDocuments = countDocuments;
        }

        public string ReferenceNumber { get; private set; }

        public int CountDocuments { get; private set; }
    }
}
