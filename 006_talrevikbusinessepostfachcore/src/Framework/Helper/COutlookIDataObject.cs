using System.IO;
using SELVOLIO.SA.Core;

namespace talrevik.business.epostfach.core.Framework.Helper
{
    /// <summary>
    /// Drag-and-drop data of the mail client (Windows Forms) through SELVOLIO.SA.Core's OutlookDataObject:
    /// "FileGroupDescriptor" gives the file names of the dragged items, "FileContents" with an index the
    /// content of item i.
    /// </summary>
    public class COutlookIDataObject
    {
        private readonly System.Windows.Forms.IDataObject _data;
        private readonly OutlookDataObject _outlookData;

        public COutlookIDataObject(System.Windows.Forms.IDataObject data)
        {
            _data = data;
            _outlookData = new OutlookDataObject(data);
        }

        public bool GetDataPresent(string sFormat)
        {
            return _data.GetDataPresent(sFormat);
        }

        public object GetData(string sFormat)
        {
            return _outlookData.GetData(sFormat);
        }

        public MemoryStream GetData(string sFormat, int iIndex)
        {
            MemoryStream[] streams = _outlookData.GetData(sFormat) as MemoryStream[];
            return streams != null && iIndex < streams.Length ? streams[iIndex] : null;
        }
    }

    /// <summary>
    /// The same for WPF drag-and-drop data (wrapped as a Windows Forms data object).
    /// </summary>
    public class COutlookIDataObjectWpf : COutlookIDataObject
    {
        public COutlookIDataObjectWpf(System.Windows.IDataObject data)
            : base(new System.Windows.Forms.DataObject(data)) { }
    }
}
