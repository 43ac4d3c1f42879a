// Stand-in for the PDF-XChange PRO SDK wrapper (PXCProLib: PXCp_* calls of pxcpro), which no registry serves.
// Only the members the output library calls. A document handle stands for a PDFsharp document read into
// memory; a bookmark handle for one of its outline items. Results follow the SDK's convention: 0 is
// success, a code with bit 31 set is a failure.
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;
using PdfSharp.Drawing;
using PdfSharp.Pdf;
using PdfSharp.Pdf.IO;

// A VB module in the SDK: its members are reached unqualified too.
[Microsoft.VisualBasic.CompilerServices.StandardModule]
public static class PXCProLib
{
    public const int DS_OK = 0;
    public const int ERR_InvalidHandle = unchecked((int)0x82010001);
    public const int ERR_FileRead = unchecked((int)0x82010002);
    public const int ERR_FileWrite = unchecked((int)0x82010003);
    public const int ERR_DocEncrypted = unchecked((int)0x82010004);
    public const int ERR_InvalidArgument = unchecked((int)0x82010005);
    public const int ERR_NoItem = unchecked((int)0x82010006);

    public enum PXC_SpecVersion { SpecVersion13 = 0x13, SpecVersion14 = 0x14, SpecVersion15 = 0x15, SpecVersion16 = 0x16 }
    public enum PXCp_CreationDisposition { PXCp_CreationDisposition_Overwrite = 0, PXCp_CreationDisposition_New = 1 }
    public enum PXCp_OutlinePos { PBM_PARENT = 0, PBM_CHILD = 1, PBM_PREV = 2, PBM_NEXT = 3 }
    public enum PXC_StdInfoField { InfoField_Title = 0, InfoField_Subject, InfoField_Author, InfoField_Keywords, InfoField_Creator, InfoField_Producer }
    public enum PXC_OutlineStyle { OutlineStyle_Normal = 0, OutlineStyle_Italic = 1, OutlineStyle_Bold = 2 }
    public enum PXC_OutlineDestination { Dest_Page = 0, Dest_XYZ = 1, Dest_Fit = 2 }

    [StructLayout(LayoutKind.Sequential)]
    public struct PXCp_BMDestination
    {
        public PXC_OutlineDestination DestType;
        public int PageNumber;
        public double Left, Top, Right, Bottom, Zoom;
    }

    /// <summary>Bookmark attributes. Mask bit 2: the title (TitleW, LengthOfTitle characters) is set or wanted.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct PXCp_BMInfo
    {
        public int cbSize;
        public int Mask;
        public IntPtr TitleW;
        public int LengthOfTitle;
        public int Color;
        public int bOpen;
        public PXC_OutlineStyle Style;
        public PXCp_BMDestination Destination;
    }

    [StructLayout(LayoutKind.Sequential)]
    public struct PXCp_CopyPageRange
    {
        public int StartPage, EndPage, InsertBefore;
    }

    public static readonly int PXCp_BMInfo_Size = Marshal.SizeOf(typeof(PXCp_BMInfo));

    private sealed class Doc
    {
        public PdfDocument Pdf = new PdfDocument();
        public byte[] Bytes;
        public int ViewerPreferences;
    }

    private sealed class Item
    {
        public Doc Owner;
        public PdfOutline Outline;
        public PdfOutlineCollection Siblings;
    }

    private static readonly object _lock = new object();
    private static readonly Dictionary<IntPtr, Doc> _docs = new Dictionary<IntPtr, Doc>();
    private static readonly Dictionary<IntPtr, Item> _items = new Dictionary<IntPtr, Item>();
    private static int _next = 1;

    private static IntPtr NewHandle() => new IntPtr(_next++);

    private static Doc Get(IntPtr h)
    {
        lock (_lock) { return _docs.TryGetValue(h, out var d) ? d : null; }
    }

    private static IntPtr HandleOf(Doc d, PdfOutline o, PdfOutlineCollection siblings)
    {
        lock (_lock)
        {
            foreach (var kv in _items)
                if (kv.Value.Outline == o) return kv.Key;
            var h = NewHandle();
            _items[h] = new Item { Owner = d, Outline = o, Siblings = siblings };
            return h;
        }
    }

    /// <summary>Creates an empty document and gives its handle. The key and developer code are not checked here.</summary>
    public static int PXCp_Initialize(ref IntPtr pDocument, string key, string devCode)
    {
        lock (_lock) { pDocument = NewHandle(); _docs[pDocument] = new Doc(); }
        return DS_OK;
    }

    public static int PXCp_ReadDocumentW(IntPtr pDocument, string fileName, int flags)
    {
        var d = Get(pDocument);
        if (d == null) return ERR_InvalidHandle;
        try
        {
            d.Bytes = File.ReadAllBytes(fileName);
            d.Pdf = PdfReader.Open(new MemoryStream(d.Bytes), PdfDocumentOpenMode.Modify);
            return DS_OK;
        }
        catch (PdfReaderException) { return ERR_DocEncrypted; }
        catch (Exception) { return ERR_FileRead; }
    }

    public static int PXCp_WriteDocumentW(IntPtr pDocument, string fileName, PXCp_CreationDisposition disposition, int flags)
    {
        var d = Get(pDocument);
        if (d == null) return ERR_InvalidHandle;
        if (disposition == PXCp_CreationDisposition.PXCp_CreationDisposition_New && File.Exists(fileName)) return ERR_FileWrite;
        try
        {
            using (var ms = new MemoryStream())
            {
                d.Pdf.Save(ms, false);
                File.WriteAllBytes(fileName, ms.ToArray());
            }
            return DS_OK;
        }
        catch (Exception) { return ERR_FileWrite; }
    }

    public static int PXCp_Release(IntPtr pDocument)
    {
        lock (_lock)
        {
            if (!_docs.TryGetValue(pDocument, out var d)) return ERR_InvalidHandle;
            _docs.Remove(pDocument);
            var gone = new List<IntPtr>();
            foreach (var kv in _items) if (kv.Value.Owner == d) gone.Add(kv.Key);
            foreach (var h in gone) _items.Remove(h);
            d.Pdf.Dispose();
        }
        return DS_OK;
    }

    public static int PXCp_GetPagesCount(IntPtr pDocument, ref int count)
    {
        var d = Get(pDocument);
        if (d == null) return ERR_InvalidHandle;
        count = d.Pdf.PageCount;
        return DS_OK;
    }

    public static int PXCp_RemovePage(IntPtr pDocument, int page)
    {
        var d = Get(pDocument);
        if (d == null) return ERR_InvalidHandle;
        if (page < 0 || page >= d.Pdf.PageCount) return ERR_InvalidArgument;
        d.Pdf.Pages.RemoveAt(page);
        return DS_OK;
    }

    public static int PXCp_PageGetRotate(IntPtr pDocument, int page, ref int angle)
    {
        var d = Get(pDocument);
        if (d == null) return ERR_InvalidHandle;
        if (page < 0 || page >= d.Pdf.PageCount) return ERR_InvalidArgument;
        angle = d.Pdf.Pages[page].Rotate;
        return DS_OK;
    }

    public static int PXCp_PageSetRotate(IntPtr pDocument, int page, int angle)
    {
        var d = Get(pDocument);
        if (d == null) return ERR_InvalidHandle;
        if (page < 0 || page >= d.Pdf.PageCount || angle % 90 != 0) return ERR_InvalidArgument;
        d.Pdf.Pages[page].Rotate = ((angle % 360) + 360) % 360;
        return DS_OK;
    }

    /// <summary>Copies the page ranges (zero-based, inclusive) of the source document into the destination,
    /// each before page InsertBefore, or at the end when it is -1.</summary>
    public static int PXCp_InsertPagesTo(IntPtr pSource, IntPtr pDestination, PXCp_CopyPageRange[] ranges, int rangeCount, int flags)
    {
        var s = Get(pSource);
        var d = Get(pDestination);
        if (s == null || d == null) return ERR_InvalidHandle;
        if (s.Bytes == null || ranges == null || rangeCount > ranges.Length) return ERR_InvalidArgument;
        try
        {
            using (var import = PdfReader.Open(new MemoryStream(s.Bytes), PdfDocumentOpenMode.Import))
            {
                for (int r = 0; r < rangeCount; r++)
                {
                    var range = ranges[r];
                    if (range.StartPage < 0 || range.EndPage >= import.PageCount || range.StartPage > range.EndPage) return ERR_InvalidArgument;
                    int at = range.InsertBefore;
                    for (int p = range.StartPage; p <= range.EndPage; p++)
                    {
                        if (at < 0 || at >= d.Pdf.PageCount) d.Pdf.AddPage(import.Pages[p]);
                        else d.Pdf.InsertPage(at++, import.Pages[p]);
                    }
                }
            }
            return DS_OK;
        }
        catch (PdfReaderException) { return ERR_DocEncrypted; }
    }

    public static int PXCp_SetDocumentInfoW(IntPtr pDocument, PXC_StdInfoField field, string value)
    {
        var d = Get(pDocument);
        if (d == null) return ERR_InvalidHandle;
        var info = d.Pdf.Info;
        switch (field)
        {
            case PXC_StdInfoField.InfoField_Title: info.Title = value; break;
            case PXC_StdInfoField.InfoField_Subject: info.Subject = value; break;
            case PXC_StdInfoField.InfoField_Author: info.Author = value; break;
            case PXC_StdInfoField.InfoField_Keywords: info.Keywords = value; break;
            case PXC_StdInfoField.InfoField_Creator: info.Creator = value; break;
            default: return ERR_InvalidArgument;
        }
        return DS_OK;
    }

    public static int PXCp_SetSpecVersion(IntPtr pDocument, PXC_SpecVersion version)
    {
        var d = Get(pDocument);
        if (d == null) return ERR_InvalidHandle;
        d.Pdf.Version = ((int)version >> 4) * 10 + ((int)version & 0xF);
        return DS_OK;
    }

    /// <summary>Viewer preference flags; 256 opens the document with the bookmarks shown.</summary>
    public static int PXCp_GetViewerPreferences(IntPtr pDocument, ref int preferences)
    {
        var d = Get(pDocument);
        if (d == null) return ERR_InvalidHandle;
        preferences = d.ViewerPreferences | (d.Pdf.PageMode == PdfPageMode.UseOutlines ? 256 : 0);
        return DS_OK;
    }

    public static int PXCp_SetViewerPreferences(IntPtr pDocument, int preferences)
    {
        var d = Get(pDocument);
        if (d == null) return ERR_InvalidHandle;
        d.ViewerPreferences = preferences;
        d.Pdf.PageMode = (preferences & 256) != 0 ? PdfPageMode.UseOutlines : PdfPageMode.UseNone;
        return DS_OK;
    }

    public static int PXCp_OptimizeRemoveNamedDests(IntPtr pDocument)
    {
        var d = Get(pDocument);
        if (d == null) return ERR_InvalidHandle;
        d.Pdf.Internals.Catalog.Elements.Remove("/Dests");
        return DS_OK;
    }

    public static int PXCp_OptimizeStreamCompression(IntPtr pDocument)
    {
        var d = Get(pDocument);
        if (d == null) return ERR_InvalidHandle;
        d.Pdf.Options.CompressContentStreams = true;
        return DS_OK;
    }

    public static int PXCp_EnableSecurity(IntPtr pDocument, bool enable, string userPassword, string ownerPassword)
    {
        var d = Get(pDocument);
        if (d == null) return ERR_InvalidHandle;
        if (enable)
        {
            d.Pdf.SecuritySettings.UserPassword = userPassword ?? string.Empty;
            d.Pdf.SecuritySettings.OwnerPassword = ownerPassword ?? string.Empty;
        }
        return DS_OK;
    }

    /// <summary>The first top-level bookmark; ERR_NoItem when the document has none.</summary>
    public static int PXCp_GetRootBMItem(IntPtr pDocument, ref IntPtr item)
    {
        var d = Get(pDocument);
        if (d == null) return ERR_InvalidHandle;
        item = IntPtr.Zero;
        if (d.Pdf.Outlines.Count == 0) return ERR_NoItem;
        item = HandleOf(d, d.Pdf.Outlines[0], d.Pdf.Outlines);
        return DS_OK;
    }

    public static int PXCp_BMGetItem(IntPtr pDocument, IntPtr item, PXCp_OutlinePos position, ref IntPtr result)
    {
        var d = Get(pDocument);
        result = IntPtr.Zero;
        Item it;
        lock (_lock) { if (d == null || !_items.TryGetValue(item, out it)) return ERR_InvalidHandle; }
        int i = it.Siblings.IndexOf(it.Outline);
        switch (position)
        {
            case PXCp_OutlinePos.PBM_CHILD:
                if (it.Outline.Outlines.Count == 0) return ERR_NoItem;
                result = HandleOf(d, it.Outline.Outlines[0], it.Outline.Outlines);
                break;
            case PXCp_OutlinePos.PBM_NEXT:
                if (i < 0 || i + 1 >= it.Siblings.Count) return ERR_NoItem;
                result = HandleOf(d, it.Siblings[i + 1], it.Siblings);
                break;
            case PXCp_OutlinePos.PBM_PREV:
                if (i <= 0) return ERR_NoItem;
                result = HandleOf(d, it.Siblings[i - 1], it.Siblings);
                break;
            // PBM_PARENT falls through to here, so this stub cannot step from a bookmark up to its
            // parent and answers ERR_InvalidArgument. The SDK's PXCp_BMGetItem gives the parent
            // bookmark for PBM_PARENT.
            default:
                return ERR_InvalidArgument;
        }
        return DS_OK;
    }

    /// <summary>Fills the bookmark's attributes. With no title buffer only LengthOfTitle is given; with one,
    /// up to LengthOfTitle characters of the title are copied into it.</summary>
    public static int PXCp_BMGetItemInfo(IntPtr pDocument, IntPtr item, ref PXCp_BMInfo info)
    {
        var d = Get(pDocument);
        Item it;
        lock (_lock) { if (d == null || !_items.TryGetValue(item, out it)) return ERR_InvalidHandle; }
        var o = it.Outline;
        string title = o.Title ?? string.Empty;
        if ((info.Mask & 2) != 0)
        {
            if (info.TitleW == IntPtr.Zero) info.LengthOfTitle = title.Length;
            else
            {
                int n = Math.Min(title.Length, info.LengthOfTitle);
                Marshal.Copy(title.ToCharArray(), 0, info.TitleW, n);
                info.LengthOfTitle = n;
            }
        }
        info.bOpen = o.Opened ? 1 : 0;
        var c = o.TextColor;
        info.Color = c.IsEmpty ? 0 : (c.R | (c.G << 8) | (c.B << 16));
        // The destination is always reported as Dest_Page with only PageNumber set, and Style is
        // not written. The SDK reports the bookmark's own destination type and style.
        info.Destination.DestType = PXC_OutlineDestination.Dest_Page;
        info.Destination.PageNumber = PageIndex(d, o.DestinationPage);
        return DS_OK;
    }

    /// <summary>Adds a bookmark as the last child of parent (IntPtr.Zero: at the top level) to the page of
    /// info.Destination and gives its handle.</summary>
    public static int PXCp_BMInsertItem(IntPtr pDocument, IntPtr parent, int position, ref IntPtr newItem, ref PXCp_BMInfo info)
    {
        var d = Get(pDocument);
        if (d == null) return ERR_InvalidHandle;
        PdfOutlineCollection target = d.Pdf.Outlines;
        if (parent != IntPtr.Zero)
        {
            lock (_lock) { if (!_items.TryGetValue(parent, out var p)) return ERR_InvalidHandle; target = p.Outline.Outlines; }
        }
        int page = info.Destination.PageNumber;
        if (page < 0 || page >= d.Pdf.PageCount) return ERR_InvalidArgument;
        string title = (info.Mask & 2) != 0 && info.TitleW != IntPtr.Zero ? Marshal.PtrToStringUni(info.TitleW, info.LengthOfTitle) : string.Empty;
        // The position argument is ignored, so every new bookmark is appended as the last child of
        // its parent. The SDK places the new item relative to parent according to position.
        var o = target.Add(title, d.Pdf.Pages[page], info.bOpen != 0);
        if (info.Color != 0)
            o.TextColor = XColor.FromArgb(info.Color & 0xFF, (info.Color >> 8) & 0xFF, (info.Color >> 16) & 0xFF);
        newItem = HandleOf(d, o, target);
        return DS_OK;
    }

    public static int PXCp_BMDeleteAllItems(IntPtr pDocument)
    {
        var d = Get(pDocument);
        if (d == null) return ERR_InvalidHandle;
        d.Pdf.Outlines.Clear();
        return DS_OK;
    }

    private static int PageIndex(Doc d, PdfPage page)
    {
        if (page == null) return -1;
        for (int i = 0; i < d.Pdf.PageCount; i++)
            if (ReferenceEquals(d.Pdf.Pages[i], page) || d.Pdf.Pages[i].Reference == page.Reference) return i;
        return -1;
    }

    /// <summary>Result codes of the library: bit 31 set means failure.</summary>
    public static class PXError
    {
        public static bool IS_DS_SUCCESSFUL(int x) => (x & unchecked((int)0x80000000)) == 0;
        public static bool IS_DS_FAILED(int x) => !IS_DS_SUCCESSFUL(x);

        public static string ErrorMessage(int code, bool report)
        {
            string text;
            switch (code)
            {
                case DS_OK: text = "OK"; break;
                case ERR_InvalidHandle: text = "Invalid document or item handle"; break;
                case ERR_FileRead: text = "The file could not be read"; break;
                case ERR_FileWrite: text = "The file could not be written"; break;
                case ERR_DocEncrypted: text = "The document is encrypted"; break;
                case ERR_InvalidArgument: text = "Invalid argument"; break;
                case ERR_NoItem: text = "No such item"; break;
                default: text = "Error 0x" + code.ToString("X8"); break;
            }
            if (report) text += " (" + Environment.StackTrace + ")";
            return text;
        }
    }

    /// <summary>Instance form of the result-code test.</summary>
    public class PDFError
    {
        public bool IS_DS_SUCCESSFUL(int x) => PXError.IS_DS_SUCCESSFUL(x);
        public bool IS_DS_FAILED(int x) => PXError.IS_DS_FAILED(x);
    }
}
