// Stand-in for the ADO COM library (ADODB), which cannot be had here: the members the suite calls.
// A Recordset is a System.Data.DataTable with a cursor; Save/Open(adCmdFile) persist it as DataSet XML;
// a Connection opens SQL Server through System.Data.SqlClient (the OLE DB "Provider=" part is dropped).
using System;
using System.Collections;
using System.Data;
using System.Data.SqlClient;
using System.IO;

namespace ADODB
{
    public enum ObjectStateEnum { adStateClosed = 0, adStateOpen = 1, adStateConnecting = 2, adStateExecuting = 4, adStateFetching = 8 }
    public enum DataTypeEnum { adEmpty = 0, adSmallInt = 2, adInteger = 3, adSingle = 4, adDouble = 5, adCurrency = 6, adDate = 7, adBSTR = 8, adBoolean = 11, adVariant = 12, adDecimal = 14, adTinyInt = 16, adUnsignedTinyInt = 17, adBigInt = 20, adGUID = 72, adBinary = 128, adChar = 129, adWChar = 130, adNumeric = 131, adDBDate = 133, adDBTime = 134, adDBTimeStamp = 135, adVarChar = 200, adLongVarChar = 201, adVarWChar = 202, adLongVarWChar = 203, adVarBinary = 204, adLongVarBinary = 205 }
    public enum CursorLocationEnum { adUseNone = 1, adUseServer = 2, adUseClient = 3, adUseClientBatch = 3 }
    public enum CursorTypeEnum { adOpenUnspecified = -1, adOpenForwardOnly = 0, adOpenKeyset = 1, adOpenDynamic = 2, adOpenStatic = 3 }
    public enum LockTypeEnum { adLockUnspecified = -1, adLockReadOnly = 1, adLockPessimistic = 2, adLockOptimistic = 3, adLockBatchOptimistic = 4 }
    public enum FilterGroupEnum { adFilterNone = 0, adFilterPendingRecords = 1, adFilterAffectedRecords = 2, adFilterFetchedRecords = 3, adFilterConflictingRecords = 5 }
    public enum AffectEnum { adAffectCurrent = 1, adAffectGroup = 2, adAffectAll = 3, adAffectAllChapters = 4 }
    public enum CommandTypeEnum { adCmdUnspecified = -1, adCmdText = 1, adCmdTable = 2, adCmdStoredProc = 4, adCmdUnknown = 8, adCmdFile = 256, adCmdTableDirect = 512 }
    public enum PersistFormatEnum { adPersistADTG = 0, adPersistXML = 1 }
    public enum ParameterDirectionEnum { adParamUnknown = 0, adParamInput = 1, adParamOutput = 2, adParamInputOutput = 3, adParamReturnValue = 4 }
    public enum ConnectModeEnum { adModeUnknown = 0, adModeRead = 1, adModeWrite = 2, adModeReadWrite = 3 }
    public enum FieldAttributeEnum { adFldUnspecified = -1, adFldMayBeNull = 64, adFldIsNullable = 32 }
    public enum ExecuteOptionEnum { adOptionUnspecified = -1 }

    public class Field
    {
        private readonly Recordset _rs; private readonly DataColumn _col;
        internal Field(Recordset rs, DataColumn col) { _rs = rs; _col = col; }
        public string Name { get { return _col.ColumnName; } }
        public DataTypeEnum Type
        {
            get { return _col.ExtendedProperties["adType"] is DataTypeEnum t ? t : DataTypeEnum.adVariant; }
            set { _col.ExtendedProperties["adType"] = value; if (_col.Table.Rows.Count == 0) _col.DataType = Fields.ClrType(value); }
        }
        public int DefinedSize { get { return _col.MaxLength; } set { if (_col.DataType == typeof(string)) _col.MaxLength = value > 0 ? value : -1; } }
        public int ActualSize { get { var v = Value; return v == null || v is DBNull ? 0 : Convert.ToString(v).Length; } }
        public int Attributes { get { return _col.AllowDBNull ? (int)FieldAttributeEnum.adFldIsNullable : 0; } }
        public object OriginalValue { get { var r = _rs.CurrentRow; return r != null && r.HasVersion(DataRowVersion.Original) ? r[_col, DataRowVersion.Original] : Value; } }
        public object UnderlyingValue { get { return OriginalValue; } }
        public object Value
        {
            get { var r = _rs.CurrentRow; if (r == null) throw new InvalidOperationException("Either BOF or EOF is True, or the current record has been deleted."); return r[_col]; }
            set { var r = _rs.CurrentRow; if (r == null) throw new InvalidOperationException("Either BOF or EOF is True, or the current record has been deleted."); r[_col] = value ?? DBNull.Value; }
        }
        public override string ToString() { return Convert.ToString(Value); }
    }

    public class Fields : IEnumerable
    {
        private readonly Recordset _rs;
        internal Fields(Recordset rs) { _rs = rs; }
        public int Count { get { return _rs.Table.Columns.Count; } }
        public Field this[object index]
        {
            get
            {
                DataColumn c = index is string s ? _rs.Table.Columns[s] : _rs.Table.Columns[Convert.ToInt32(index)];
                if (c == null) throw new IndexOutOfRangeException("Item cannot be found in the collection: " + index);
                return new Field(_rs, c);
            }
        }
        public void Append(string Name, DataTypeEnum Type, int DefinedSize = 0, FieldAttributeEnum Attrib = FieldAttributeEnum.adFldUnspecified, object FieldValue = null)
        {
            var c = new DataColumn(Name, ClrType(Type));
            if (c.DataType == typeof(string) && DefinedSize > 0) c.MaxLength = DefinedSize;
            c.ExtendedProperties["adType"] = Type;
            _rs.Table.Columns.Add(c);
        }
        public void Refresh() { }
        public void Delete(object index) { _rs.Table.Columns.Remove(this[index].Name); }
        public IEnumerator GetEnumerator() { foreach (DataColumn c in _rs.Table.Columns) yield return new Field(_rs, c); }
        internal static Type ClrType(DataTypeEnum t)
        {
            switch (t)
            {
                case DataTypeEnum.adSmallInt: return typeof(short);
                case DataTypeEnum.adInteger: return typeof(int);
                case DataTypeEnum.adBigInt: return typeof(long);
                case DataTypeEnum.adTinyInt: case DataTypeEnum.adUnsignedTinyInt: return typeof(byte);
                case DataTypeEnum.adSingle: return typeof(float);
                case DataTypeEnum.adDouble: return typeof(double);
                case DataTypeEnum.adCurrency: case DataTypeEnum.adDecimal: case DataTypeEnum.adNumeric: return typeof(decimal);
                case DataTypeEnum.adDate: case DataTypeEnum.adDBDate: case DataTypeEnum.adDBTime: case DataTypeEnum.adDBTimeStamp: return typeof(DateTime);
                case DataTypeEnum.adBoolean: return typeof(bool);
                case DataTypeEnum.adGUID: return typeof(Guid);
                case DataTypeEnum.adBinary: case DataTypeEnum.adVarBinary: case DataTypeEnum.adLongVarBinary: return typeof(byte[]);
                case DataTypeEnum.adVariant: return typeof(object);
                default: return typeof(string);
            }
        }
    }

    public class Recordset : IEnumerable
    {
        internal DataTable Table = new DataTable("Recordset");
        private int _pos;
        private DataRow _new;
        private object _filter = FilterGroupEnum.adFilterNone;
        private string _sort = "";
        private DataRow[] _view;

        public CursorLocationEnum CursorLocation { get; set; } = CursorLocationEnum.adUseServer;
        public CursorTypeEnum CursorType { get; set; } = CursorTypeEnum.adOpenForwardOnly;
        public LockTypeEnum LockType { get; set; } = LockTypeEnum.adLockReadOnly;
        public object ActiveConnection { get; set; }
        public object Source { get; set; }
        public int State { get; private set; }
        public int CacheSize { get; set; } = 1;
        public int MaxRecords { get; set; }
        public Fields Fields { get { return new Fields(this); } }
        public Field this[object index] { get { return Fields[index]; } }

        internal DataRow CurrentRow { get { if (_new != null) return _new; var v = View; return _pos >= 0 && _pos < v.Length ? v[_pos] : null; } }
        private DataRow[] View
        {
            get
            {
                if (_view == null)
                {
                    string f = _filter is string s ? s : "";
                    _view = Table.Select(f, _sort ?? "");
                }
                return _view;
            }
        }
        private void Reset() { _view = null; }

        /// <summary>
        /// A FilterGroupEnum value shows every record here, since only a string filter reaches
        /// DataTable.Select; in ADO, adFilterPendingRecords and the other group values narrow the
        /// view to changed, affected or conflicting records.
        /// </summary>
        public object Filter { get { return _filter; } set { _filter = value ?? FilterGroupEnum.adFilterNone; Reset(); _pos = 0; } }
        public string Sort { get { return _sort; } set { _sort = value ?? ""; Reset(); _pos = 0; } }
        public bool EOF { get { return _new == null && _pos >= View.Length; } }
        public bool BOF { get { return _new == null && (_pos < 0 || View.Length == 0); } }
        /// <summary>
        /// Counts the filtered rows whatever the CursorType, where ADO returns -1 for a
        /// forward-only server cursor; likewise MoveLast and MovePrevious below work on any cursor
        /// type, which ADO refuses on a forward-only one.
        /// </summary>
        public int RecordCount { get { return View.Length; } }
        public int AbsolutePosition { get { return _pos + 1; } set { _pos = value - 1; } }
        public object Bookmark { get { return CurrentRow; } set { _pos = Array.IndexOf(View, value as DataRow); } }

        public void Open(object Source = null, object ActiveConnection = null, CursorTypeEnum CursorType = CursorTypeEnum.adOpenUnspecified, LockTypeEnum LockType = LockTypeEnum.adLockUnspecified, int Options = -1)
        {
            if (Source != null) this.Source = Source;
            if (ActiveConnection != null) this.ActiveConnection = ActiveConnection;
            if (CursorType != CursorTypeEnum.adOpenUnspecified) this.CursorType = CursorType;
            if (LockType != LockTypeEnum.adLockUnspecified) this.LockType = LockType;
            string src = this.Source as string;
            if (Options == (int)CommandTypeEnum.adCmdFile || (src != null && this.ActiveConnection == null && File.Exists(src)))
            {
                var ds = new DataSet();
                ds.ReadXml(src, XmlReadMode.ReadSchema);
                Table = ds.Tables.Count > 0 ? ds.Tables[0] : new DataTable("Recordset");
                Table.AcceptChanges();
            }
            else if (!string.IsNullOrEmpty(src))
            {
                var con = this.ActiveConnection as Connection;
                if (con == null) { con = new Connection(); con.Open(Convert.ToString(this.ActiveConnection)); }
                Table = con.Fill(src);
            }
            State = (int)ObjectStateEnum.adStateOpen;
            _pos = 0; _new = null; Reset();
        }
        internal void Load(DataTable t) { Table = t; State = (int)ObjectStateEnum.adStateOpen; _pos = 0; Reset(); }
        public void Close() { State = (int)ObjectStateEnum.adStateClosed; _new = null; }
        public void Requery(int Options = -1) { Open(); }
        public void MoveFirst() { Commit(); _pos = 0; }
        public void MoveLast() { Commit(); _pos = View.Length - 1; }
        public void MoveNext() { Commit(); if (_pos < View.Length) _pos++; }
        public void MovePrevious() { Commit(); if (_pos >= 0) _pos--; }
        public void Move(int NumRecords, object Start = null) { Commit(); _pos += NumRecords; }
        public void AddNew(object FieldList = null, object Values = null) { Commit(); _new = Table.NewRow(); }
        /// <summary>
        /// Update and UpdateBatch only move a pending AddNew row into the in-memory table; nothing
        /// is written back through ActiveConnection, while ADO sends the changes to the data
        /// source.
        /// </summary>
        public void Update(object Fields = null, object Values = null) { Commit(); }
        public void UpdateBatch(AffectEnum AffectRecords = AffectEnum.adAffectAll) { Commit(); }
        public void CancelUpdate() { _new = null; }
        public void CancelBatch(AffectEnum AffectRecords = AffectEnum.adAffectAll) { _new = null; Table.RejectChanges(); Reset(); }
        private void Commit()
        {
            if (_new == null) return;
            var row = _new; _new = null;
            Table.Rows.Add(row);
            Reset();
            _pos = Array.IndexOf(View, row);
            if (_pos < 0) _pos = View.Length;
        }
        public void Delete(AffectEnum AffectRecords = AffectEnum.adAffectCurrent)
        {
            if (AffectRecords == AffectEnum.adAffectCurrent) { var r = CurrentRow; _new = null; if (r != null) r.Delete(); }
            else { foreach (var r in View) r.Delete(); }
            // AcceptChanges makes the deletion final at once and also accepts every earlier edit,
            // so a later CancelBatch cannot restore them; in ADO batch mode a deletion stays
            // pending until UpdateBatch.
            Table.AcceptChanges();
            Reset();
        }
        /// <summary>
        /// SearchDirection and Start are ignored: the search always runs forward from the current
        /// row plus SkipRecords, and a miss leaves the cursor at EOF.
        /// </summary>
        public void Find(string Criteria, int SkipRecords = 0, int SearchDirection = 1, object Start = null)
        {
            var hits = Table.Select(Criteria, _sort ?? "");
            var v = View;
            for (int i = Math.Max(0, _pos + SkipRecords); i < v.Length; i++)
                if (Array.IndexOf(hits, v[i]) >= 0) { _pos = i; return; }
            _pos = v.Length;
        }
        public void Save(object Destination = null, PersistFormatEnum PersistFormat = PersistFormatEnum.adPersistADTG)
        {
            Commit();
            string path = Convert.ToString(Destination);
            if (File.Exists(path)) File.Delete(path);
            var ds = new DataSet("Recordset");
            var copy = Table.Copy();
            ds.Tables.Add(copy);
            ds.WriteXml(path, XmlWriteMode.WriteSchema);
        }
        public Recordset Clone(LockTypeEnum LockType = LockTypeEnum.adLockUnspecified) { var r = new Recordset(); r.Load(Table); return r; }
        public IEnumerator GetEnumerator() { return Fields.GetEnumerator(); }
    }

    public class RecordsetClass : Recordset { }
    public class ConnectionClass : Connection { }

    public class Connection
    {
        private SqlConnection _con;
        private SqlTransaction _tx;
        public string ConnectionString { get; set; } = "";
        public CursorLocationEnum CursorLocation { get; set; } = CursorLocationEnum.adUseServer;
        public ConnectModeEnum Mode { get; set; }
        public int CommandTimeout { get; set; } = 30;
        public int ConnectionTimeout { get; set; } = 15;
        public string Provider { get; set; } = "";
        public string DefaultDatabase { get; set; }
        public int State { get { return _con != null && _con.State == System.Data.ConnectionState.Open ? (int)ObjectStateEnum.adStateOpen : (int)ObjectStateEnum.adStateClosed; } }

        public void Open(string ConnectionString = "", string UserID = "", string Password = "", int Options = -1)
        {
            if (!string.IsNullOrEmpty(ConnectionString)) this.ConnectionString = ConnectionString;
            var b = new System.Data.Common.DbConnectionStringBuilder { ConnectionString = this.ConnectionString };
            foreach (var k in new[] { "Provider", "DataTypeCompatibility", "MARS Connection", "Auto Translate", "Use Procedure for Prepare", "Use Encryption for Data", "Tag with column collation when possible", "Persist Security Info" })
                if (b.ContainsKey(k)) b.Remove(k);
            if (!string.IsNullOrEmpty(UserID)) b["User ID"] = UserID;
            if (!string.IsNullOrEmpty(Password)) b["Password"] = Password;
            _con = new SqlConnection(b.ConnectionString);
            _con.Open();
            if (!string.IsNullOrEmpty(DefaultDatabase)) _con.ChangeDatabase(DefaultDatabase);
        }
        public void Close() { if (_con != null) _con.Close(); _con = null; }
        /// <summary>
        /// Does nothing; ADO's Cancel stops a pending asynchronous Execute or Open.
        /// </summary>
        public void Cancel() { }
        internal SqlCommand NewCommand(string sql)
        {
            if (_con == null) throw new InvalidOperationException("The connection is closed.");
            return new SqlCommand(sql, _con, _tx) { CommandTimeout = CommandTimeout };
        }
        internal DataTable Fill(string sql)
        {
            var t = new DataTable("Recordset");
            using (var a = new SqlDataAdapter(NewCommand(sql))) a.Fill(t);
            return t;
        }
        public Recordset Execute(string CommandText, out object RecordsAffected, int Options = -1)
        {
            var cmd = NewCommand(CommandText);
            var t = new DataTable("Recordset");
            // Options is ignored, so CommandText always runs as SQL text, where ADO also accepts a
            // table name or stored procedure name when Options says so.
            using (var r = cmd.ExecuteReader()) { t.Load(r); RecordsAffected = r.RecordsAffected; }
            var rs = new Recordset { ActiveConnection = this }; rs.Load(t);
            return rs;
        }
        public Recordset Execute(string CommandText) { object n; return Execute(CommandText, out n); }
        public int BeginTrans() { _tx = _con.BeginTransaction(); return 1; }
        public void CommitTrans() { _tx.Commit(); _tx = null; }
        public void RollbackTrans() { _tx.Rollback(); _tx = null; }
    }

    public class Parameter
    {
        public string Name { get; set; }
        public DataTypeEnum Type { get; set; }
        public ParameterDirectionEnum Direction { get; set; } = ParameterDirectionEnum.adParamInput;
        public int Size { get; set; }
        public object Value { get; set; }
    }

    public class Parameters : IEnumerable
    {
        private readonly ArrayList _list = new ArrayList();
        public int Count { get { return _list.Count; } }
        public Parameter this[object index]
        {
            get { if (index is string s) { foreach (Parameter p in _list) if (string.Equals(p.Name, s, StringComparison.OrdinalIgnoreCase)) return p; return null; } return (Parameter)_list[Convert.ToInt32(index)]; }
        }
        public void Append(object Object) { _list.Add(Object); }
        public void Delete(object index) { _list.Remove(this[index]); }
        public void Refresh() { }
        public IEnumerator GetEnumerator() { return _list.GetEnumerator(); }
    }

    public class Command
    {
        public object ActiveConnection { get; set; }
        public string CommandText { get; set; }
        public CommandTypeEnum CommandType { get; set; } = CommandTypeEnum.adCmdText;
        public int CommandTimeout { get; set; } = 30;
        public bool Prepared { get; set; }
        public Parameters Parameters { get; } = new Parameters();
        public Parameter CreateParameter(string Name = "", DataTypeEnum Type = DataTypeEnum.adEmpty, ParameterDirectionEnum Direction = ParameterDirectionEnum.adParamInput, int Size = 0, object Value = null)
        {
            return new Parameter { Name = Name, Type = Type, Direction = Direction, Size = Size, Value = Value };
        }
        public Recordset Execute(out object RecordsAffected, object Parameters = null, int Options = -1)
        {
            var con = ActiveConnection as Connection;
            var cmd = con.NewCommand(CommandText);
            if (CommandType == CommandTypeEnum.adCmdStoredProc) cmd.CommandType = System.Data.CommandType.StoredProcedure;
            // Parameter Type, Size and Direction are not passed on and output values are never
            // copied back, whereas ADO fills output and return-value parameters after execution;
            // the Parameters argument of Execute is also ignored.
            foreach (Parameter p in this.Parameters)
                cmd.Parameters.AddWithValue(string.IsNullOrEmpty(p.Name) ? "@p" + cmd.Parameters.Count : p.Name, p.Value ?? DBNull.Value);
            var t = new DataTable("Recordset");
            using (var r = cmd.ExecuteReader()) { t.Load(r); RecordsAffected = r.RecordsAffected; }
            var rs = new Recordset { ActiveConnection = con }; rs.Load(t);
            return rs;
        }
        public Recordset Execute() { object n; return Execute(out n); }
    }
}
