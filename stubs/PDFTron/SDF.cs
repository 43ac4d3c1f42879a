// Stand-in for the PDFTron PDFNet SDK (not served by any registry): the low-level object layer, over PDFsharp's objects.
using System;
using System.Collections.Generic;
using System.Linq;
using PdfSharp.Pdf;
using PdfSharp.Pdf.Advanced;
using pdftron.PDF;

namespace pdftron.SDF
{
    public class SDFDoc : IDisposable
    {
        [Flags]
        public enum SaveOptions { e_incremental = 1, e_remove_unused = 2, e_hex_strings = 4, e_omit_xref = 8, e_linearized = 16, e_compatibility = 32 }
        internal readonly PDFDoc Pdf;
        internal SDFDoc(PDFDoc pdf) { Pdf = pdf; }
        public SDFDoc() : this(new PDFDoc()) { }
        public SDFDoc(string path) : this(new PDFDoc(path)) { }
        /// <summary>The file header, e.g. %PDF-1.7.</summary>
        public string GetHeader() => "%PDF-" + (Pdf.D.Version / 10) + "." + (Pdf.D.Version % 10);
        public bool InitSecurityHandler() => Pdf.InitSecurityHandler();
        public bool InitStdSecurityHandler(string password) => Pdf.InitStdSecurityHandler(password);
        public bool IsEncrypted() => Pdf.IsEncrypted();
        /// <summary>
        /// The progress and header arguments are ignored in this stub, so the saved file keeps its
        /// own header. In PDFNet, a full save writes the given header.
        /// </summary>
        public void Save(string path, SaveOptions flags, object progress, string header) => Pdf.Save(path, flags);
        public void Save(string path, SaveOptions flags) => Pdf.Save(path, flags);
        /// <summary>
        /// The progress and header arguments are ignored here as well. Only the flags are passed
        /// on.
        /// </summary>
        public byte[] Save(SaveOptions flags, object progress, string header) => Pdf.Save(flags);
        public Obj GetTrailer() => Pdf.GetTrailer();
        public Obj GetObj(int objNum) => new Obj(Pdf.D.Internals.GetAllObjects().FirstOrDefault(o => o.Internals.ObjectNumber == objNum));
        /// <summary>Exchanges what two object numbers stand for.</summary>
        public void Swap(int objNum1, int objNum2)
        {
            var a = Pdf.D.Internals.GetAllObjects().FirstOrDefault(o => o.Internals.ObjectNumber == objNum1);
            var b = Pdf.D.Internals.GetAllObjects().FirstOrDefault(o => o.Internals.ObjectNumber == objNum2);
            // Only dictionary entries are exchanged here, and only when both numbers resolve to
            // dictionaries. Any other pair is left as it was, and stream data stays with its
            // original object. PDFNet swaps the two objects whatever their type.
            if (a is PdfDictionary da && b is PdfDictionary db)
            {
                var ka = da.Elements.ToList(); var kb = db.Elements.ToList();
                da.Elements.Clear(); db.Elements.Clear();
                foreach (var kv in kb) da.Elements[kv.Key] = kv.Value;
                foreach (var kv in ka) db.Elements[kv.Key] = kv.Value;
            }
        }
        public void Dispose() { }
    }

    /// <summary>A PDF object (dictionary, array, name, number, string).</summary>
    public class Obj : IDisposable
    {
        internal readonly PdfItem Item;
        internal Obj(PdfItem item) { Item = item is PdfReference r ? r.Value : item; }
        PdfDictionary Dict => Item as PdfDictionary;
        PdfArray Arr => Item as PdfArray;
        static string Key(string k) => k.StartsWith("/") ? k : "/" + k;
        static Obj Of(PdfItem i) => i == null ? null : new Obj(i);

        public bool IsDict() => Dict != null;
        public bool IsArray() => Arr != null;
        public bool IsName() => Item is PdfName;
        public bool IsString() => Item is PdfString;
        public bool IsNumber() => Item is PdfInteger || Item is PdfReal;
        public bool IsStream() => Dict?.Stream != null;
        public int GetObjNum() => (Item as PdfObject)?.Internals.ObjectNumber ?? 0;
        public string GetName() => (Item as PdfName)?.Value.TrimStart('/') ?? "";
        public double GetNumber() => Item is PdfInteger i ? i.Value : Item is PdfReal r ? r.Value : 0;
        public string GetAsPDFText() => (Item as PdfString)?.Value ?? Item?.ToString() ?? "";
        public Obj FindObj(string key) => Dict != null && Dict.Elements.ContainsKey(Key(key)) ? Of(Dict.Elements[Key(key)]) : null;
        /// <summary>An iterator standing at the key (at the end when the key is missing).</summary>
        public DictIterator Get(string key) => new DictIterator(Dict, Key(key));
        public void Dispose() { }
        public int Size() => Arr?.Elements.Count ?? Dict?.Elements.Count ?? 0;
        public Obj GetAt(int index) => Of(Arr.Elements[index]);
        public DictIterator GetDictIterator() => new DictIterator(Dict);
        public Filters.Filter GetDecodedStream() => new Filters.Filter(Dict?.Stream?.UnfilteredValue ?? new byte[0]);

        public Obj PutName(string key, string name) { Dict.Elements.SetName(Key(key), Key(name)); return FindObj(key); }
        public Obj PutString(string key, string value) { Dict.Elements.SetString(Key(key), value); return FindObj(key); }
        public Obj PutNumber(string key, double value) { Dict.Elements.SetReal(Key(key), value); return FindObj(key); }
        public Obj PutBool(string key, bool value) { Dict.Elements.SetBoolean(Key(key), value); return FindObj(key); }
        public Obj PutDict(string key) { var d = new PdfDictionary(); Dict.Elements[Key(key)] = d; return new Obj(d); }
        public Obj PutArray(string key) { var a = new PdfArray(); Dict.Elements[Key(key)] = a; return new Obj(a); }
        public Obj Put(string key, Obj value) { Dict.Elements[Key(key)] = value.Item is PdfObject o && o.Reference != null ? (PdfItem)o.Reference : value.Item; return value; }
        public void Erase(string key) { Dict.Elements.Remove(Key(key)); }
        public Obj PushBackName(string name) { var n = new PdfName(Key(name)); Arr.Elements.Add(n); return new Obj(n); }
        public Obj PushBackNumber(double value) { PdfItem n = value == Math.Floor(value) ? (PdfItem)new PdfInteger((int)value) : new PdfReal(value); Arr.Elements.Add(n); return new Obj(n); }
        public Obj PushBackString(string value) { var n = new PdfString(value); Arr.Elements.Add(n); return new Obj(n); }
        public Obj PushBackDict() { var d = new PdfDictionary(); Arr.Elements.Add(d); return new Obj(d); }
        public override bool Equals(object obj) => obj is Obj o && ReferenceEquals(o.Item, Item);
        public override int GetHashCode() => Item?.GetHashCode() ?? 0;
    }

    public class DictIterator : IDisposable
    {
        readonly List<KeyValuePair<string, PdfItem>> items;
        int pos;
        internal DictIterator(PdfDictionary d) { items = d?.Elements.ToList() ?? new List<KeyValuePair<string, PdfItem>>(); }
        internal DictIterator(PdfDictionary d, string key) : this(d) { pos = items.FindIndex(kv => kv.Key == key); if (pos < 0) pos = items.Count; }
        public void Dispose() { }
        public bool HasNext() => pos < items.Count;
        public void Next() { pos++; }
        public Obj Key() => new Obj(new PdfName(items[pos].Key));
        public Obj Value() => new Obj(items[pos].Value);
    }

    /// <summary>Makes objects that belong to no document yet.</summary>
    public class ObjSet : IDisposable
    {
        public Obj CreateArray() => new Obj(new PdfArray());
        public Obj CreateDict() => new Obj(new PdfDictionary());
        public Obj CreateName(string name) => new Obj(new PdfName(name.StartsWith("/") ? name : "/" + name));
        public void Dispose() { }
    }

    public class SecurityHandler
    {
        public enum Permission { e_owner = 1, e_doc_open, e_doc_modify, e_print, e_print_high, e_extract_content, e_mod_annot, e_fill_forms, e_access_support, e_assemble_doc }
        protected string UserPassword, OwnerPassword;
        protected readonly Dictionary<Permission, bool> Permissions = new Dictionary<Permission, bool>();
        public void ChangeUserPassword(string password) { UserPassword = password; }
        public void ChangeMasterPassword(string password) { OwnerPassword = password; }
        public void SetPermission(Permission perm, bool value) { Permissions[perm] = value; }
        bool P(Permission p) => !Permissions.TryGetValue(p, out var v) || v;
        internal string ApplyTo(PdfDocument d)
        {
            var s = d.SecuritySettings;
            s.UserPassword = UserPassword;
            // Without a master password a random one keeps the permissions in force.
            var owner = string.IsNullOrEmpty(OwnerPassword) ? Guid.NewGuid().ToString("N") : OwnerPassword;
            s.OwnerPassword = owner;
            s.PermitPrint = P(Permission.e_print);
            s.PermitFullQualityPrint = P(Permission.e_print_high) && P(Permission.e_print);
            s.PermitExtractContent = P(Permission.e_extract_content);
            s.PermitModifyDocument = P(Permission.e_doc_modify);
            s.PermitAnnotations = P(Permission.e_mod_annot);
            s.PermitFormsFill = P(Permission.e_fill_forms);
            s.PermitAssembleDocument = P(Permission.e_assemble_doc);
            return owner;
        }
    }

    public class StdSecurityHandler : SecurityHandler
    {
        public StdSecurityHandler() { }
        /// <summary>
        /// The key length and revision are ignored in this stub, so the encryption strength is
        /// whatever PDFsharp's security settings default to. In PDFNet, these arguments select the
        /// standard handler's key length and revision.
        /// </summary>
        public StdSecurityHandler(int keyLength, int revision) { }
    }
}

namespace pdftron.Filters
{
    /// <summary>Decoded stream data.</summary>
    public class Filter : IDisposable
    {
        internal readonly System.IO.MemoryStream Data;
        internal Filter(byte[] data) { Data = new System.IO.MemoryStream(data); }
        public void Dispose() { }
    }

    public class FilterReader : IDisposable
    {
        readonly Filter f;
        public FilterReader(Filter filter) { f = filter; }
        public int Read(byte[] buf) => f.Data.Read(buf, 0, buf.Length);
        public void Dispose() { }
    }
}
