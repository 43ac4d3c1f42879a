using System;
using System.ComponentModel;
using galvolin.bu.dms.Data;

namespace SELVOLIO.Central.UI.EAFileBrowser
{
    /// <summary>
    /// A folder row of the grid: the folder's name, its documents ("Documents" band) and its sub
    /// folders ("ChildFolders" band).
    /// </summary>
    public class DMSFolderView
    {
        public event EventHandler<TextEventArgs> ErrorMessage;
        public event EventHandler<TextEventArgs> Log;
        public event EventHandler<TextEventArgs> Progress;

        public DMSFolderView(DMSDocumentFolder folder)
        {
            this.DMSFolder = folder;
        }

        public string Name
        {
            get { return this.DMSFolder != null ? this.DMSFolder.Name : ""; }
        }

        /// <summary>Whether the row starts expanded (the case's root folder).</summary>
        public bool InitialExpanded { get; set; }

        public BindingList<DMSFolderView> ChildFolders { get; } = new BindingList<DMSFolderView>();

        public BindingList<DMSDocumentView> Documents { get; } = new BindingList<DMSDocumentView>();

        [Browsable(false)]
        public DMSDocumentFolder DMSFolder { get; set; }

        /// <summary>Documents of this folder and all its sub folders.</summary>
        public int GetTotalCountDocuments()
        {
            int count = this.Documents.Count;
            foreach (DMSFolderView child in this.ChildFolders)
                count += child.GetTotalCountDocuments();
            return count;
        }
    }
}
