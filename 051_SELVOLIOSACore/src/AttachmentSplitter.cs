using System;
using System.Collections.Generic;
using System.IO;
using System.Security;
using System.Security.Cryptography;

namespace SELVOLIO.SA.Core
{
    /// <summary>
    /// Aufteilung der angehängten Dateien auf versendbare MessageParts sortiert nach Dateigröße absteigend.
    /// </summary>
    public class AttachmentSplitter
    {
        /// <summary>
        /// Each attachment is first cut by FileSplitter with the same limit. The pieces are sorted
        /// largest first and packed in that order. A new message starts whenever the next piece
        /// would push the current one over the limit. There is no back-filling: with limit 10,
        /// pieces 7, 5, 4, 3 go to messages 1, 2, 2, 3, although the 3 would have fitted into
        /// message 1.
        /// </summary>
        public static SplittedAttachments Split(List<string> attachmentFiles, string outputPath, long maxAttachmentSize)
        {
            SplittedAttachments retval = new SplittedAttachments();
            List<string> splittedList = null;
            List<string> totalList = new List<string>();
            long currentFileSize = 0;
            long currentMessageBytes = 0;
            int currentMessageNumber = 0;
            // A null list returns an empty result with CountMessages 0, even before
            // maxAttachmentSize is validated.
            if (attachmentFiles == null) return retval; // Exemption : empty attachments!
            if (maxAttachmentSize <= 0) throw new ArgumentOutOfRangeException("maxAttachmentSize", maxAttachmentSize, "MaxAttachmentSize must be grater than 0.");
            foreach (string file in attachmentFiles)
            {
                splittedList = FileSplitter.Split(file, outputPath, maxAttachmentSize, true);
                if (splittedList != null && splittedList.Count > 0)
                {
                    totalList.AddRange(splittedList);
                }
            }
            // Paths that are null or no longer exist sort after all existing files.
            totalList.Sort(new FileComparer_BySize(true));
            if (totalList != null && totalList.Count > 0)
            {
                // Message numbers start at 1.
                currentMessageNumber = 1;
                foreach (string s in totalList)
                {
                    currentFileSize = Util.GetFileSize(s);
                    if (currentMessageBytes + currentFileSize > maxAttachmentSize)
                    {
                        currentMessageBytes = 0;
                        currentMessageNumber++;
                    }
                    currentMessageBytes += currentFileSize;
                    // OriginalFile and File both hold the piece's path.
                    retval.Items.Add(new SplittedAttachment(currentMessageNumber, s, s));
                }
            }
            // The last message number used, so 0 when no pieces were produced.
            retval.CountMessages = currentMessageNumber;
            retval.MaxSize = maxAttachmentSize;
            return retval;
        }
    }

    /// <summary>
    /// Liefert die Daten einer aufgesplitteten Datei.
    /// </summary>
    public class SplittedAttachments
    {
        private int _countMessages = 0;
        private long _maxSize = 0;
        private List<SplittedAttachment> _items = null;

        public SplittedAttachments()
        {
            _items = new List<SplittedAttachment>();
        }

        /// <summary>
        /// Liefert die Anzahl von MessageParts, die im Ergebnis der Aufsplittung enthalten sind.
        /// </summary>
        public int CountMessages
        {
            get { return _countMessages; }
            set { _countMessages = value; }
        }

        /// <summary>
        /// Liefert die gewünschte Maximalgröße für einen MessagePart.
        /// </summary>
        public long MaxSize
        {
            get { return _maxSize; }
            set { _maxSize = value; }
        }

        /// <summary>
        /// Liefert die Liste von Teilen der Aufsplittung der Datei.
        /// </summary>
        public List<SplittedAttachment> Items
        {
            get { return _items; }
        }

        /// <summary>
        /// Liefert eine Liste von Teilen der Aufsplittung der Datei für eine angegebene MessageNumber.
        /// </summary>
        /// <param name="messageNumber">MessageNumber, für die die Aufsplittung abgerufen werden soll.</param>
        public List<SplittedAttachment> GetItems(int messageNumber)
        {
            // Linear filter. An unknown message number gives an empty list, never null.
            List<SplittedAttachment> retlist = new List<SplittedAttachment>();
            foreach (SplittedAttachment sa in _items)
            {
                if (sa.MessageNumber == messageNumber)
                {
                    retlist.Add(sa);
                }
            }
            return retlist;
        }

        /// <summary>
        /// Liefert eine Liste von Dateinamen der angehängten Dateien für eine gewünschte MessageNumber.
        /// </summary>
        /// <param name="messageNumber">MessageNumber, für die die Dateinamen angehängter Dateien abgerufen werden soll.</param>
        public List<string> GetItemsFiles(int messageNumber)
        {
            List<string> retlist = new List<string>();
            foreach (SplittedAttachment sa in _items)
            {
                if (sa.MessageNumber == messageNumber)
                {
                    retlist.Add(sa.File);
                }
            }
            return retlist;
        }
    }

    /// <summary>
    /// Verwaltet die Daten eines aufgesplitteten Dateiteils.
    /// </summary>
    public class SplittedAttachment
    {
        public int MessageNumber { get; set; }
        public string OriginalFile { get; set; }
        public string File { get; set; }

        public SplittedAttachment() : this(0, "", "")
        {
        }

        /// <summary>
        /// blockNumber is stored as MessageNumber.
        /// </summary>
        public SplittedAttachment(int blockNumber, string originalFile, string file)
        {
            MessageNumber = blockNumber;
            OriginalFile = originalFile;
            File = file;
        }
    }

    /// <summary>
    /// Vergleicht Dateien anhand ihrer Dateigröße.
    /// </summary>
    internal class FileComparer_BySize : IComparer<string>
    {
        private bool _sortDescending = false;

        public FileComparer_BySize(bool sortDescending)
        {
            _sortDescending = sortDescending;
        }

        /// <summary>
        /// Vergleicht Dateien nach ihrer Dateigröße mit dem Ziel dieselben absteigend von groß nach klein zu sortieren.
        /// </summary>
        /// <returns>1 x > y, 0 x = y, -1 x < y (wenn SortDescending True dann umgekehrt</returns>
        int IComparer<string>.Compare(string x, string y)
        {
            if (x == null || !File.Exists(x))
            {
                // Null or missing paths compare equal to each other and smaller than any existing
                // file. After inversion for descending order they come last.
                return (y != null && File.Exists(y)) ? -1 : 0;
            }
            else if (y == null || !File.Exists(y))
            {
                return 1;
            }
            else
            {
                long cx = Util.GetFileSize(x);
                long cy = Util.GetFileSize(y);
                int n = 0;
                try
                {
                    n = cx.CompareTo(cy);
                }
                catch
                {
                }
                return _sortDescending == true ? n * -1 : n;
            }
        }
    }
}
