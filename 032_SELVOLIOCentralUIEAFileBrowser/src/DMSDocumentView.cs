using System;
using System.Collections.Generic;
using System.ComponentModel;

namespace SELVOLIO.Central.UI.EAFileBrowser
{
    /// <summary>
    /// A document row of the grid ("Documents" band). The columns that the dialog lays out are
    /// browsable; the record's keys and the copied file are kept for the caller only.
    /// </summary>
    public class DMSDocumentView
    {
        public string OriginalFileName { get; set; } = "";

        public DateTime Date { get; set; }

        public string Comment { get; set; } = "";

        /// <summary>"*" for the original file, else the extension of the copy (".pdf").</summary>
        public string SelectedExtension { get; set; } = "*";

        public string Rubric { get; set; } = "";

        public string KeyWord { get; set; } = "";

        /// <summary>Extensions of the copies the document can be had in (e.g. ".pdf").</summary>
        public List<string> PreviewExtensions { get; } = new List<string>();

        [Browsable(false)]
        public int RecordID { get; set; }

        [Browsable(false)]
        public string PoolShortcut { get; set; } = "";

        [Browsable(false)]
        public string ReferenceNumber { get; set; } = "";

        [Browsable(false)]
        public bool RMConfidentialityProtected { get; set; }

        /// <summary>The file copied to the temp folder when the dialog was confirmed.</summary>
        [Browsable(false)]
        public string TempFile { get; set; } = "";
    }
}
