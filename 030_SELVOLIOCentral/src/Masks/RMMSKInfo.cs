using System;
using System.Windows.Forms;
using System.Collections.Generic;

namespace SELVOLIO.Central.Masks
{
    /// <summary>
    /// Read-only snapshot of a mask definition string: most values are parsed once in the
    /// constructor and exposed through getters only.
    /// </summary>
    public class RMMSKInfo
    {
        #region Variables
        /// <summary>Index of the source column for text item colors.</summary>
        private int _colorColumnIndex = 0;

        /// <summary>Column captions.</summary>
        private List<string> _columnCaptions = null;

        /// <summary>Column attributes.</summary>
        private string _columnAttributes = "";

        /// <summary>Column count.</summary>
        private int _columnCount = 0;

        /// <summary>MSK comment.</summary>
        private string _comment = "";

        /// <summary>Drop down style.</summary>
        private ComboBoxStyle _dropDownStyle = ComboBoxStyle.Simple;

        /// <summary>Ext1 for additional search.</summary>
        private string _ext1 = "";

        /// <summary>Ext2 for additional search.</summary>
        private string _ext2 = "";

        /// <summary>Ext3 for additional search.</summary>
        private string _ext3 = "";

        /// <summary>Actual name of the mask that was called.</summary>
        private string _fileName = "";

        /// <summary>Enable/disable first item empty.</summary>
        private bool _firstItemEmpty = false;

        /// <summary>Column maximal widths.</summary>
        private List<int> _maxWidths = null;

        /// <summary>Maximum row count.</summary>
        private int _maxRows = 0;

        /// <summary>RMMSKDefinition instance.</summary>
        private RMMSKDefinition _mskDefinition = null;

        /// <summary>MSK type (MSK_0, BUE, etc.).</summary>
        private RMMSKType _mskType = RMMSKType.None;

        /// <summary>Enable/disable multiline option.</summary>
        private bool _multiline = false;

        /// <summary>Mask name.</summary>
        private string _name = "";

        /// <summary>Enable/disable delete operation.</summary>
        private bool _noDel = false;

        /// <summary>Enable/disable edit operation.</summary>
        private bool _noEdit = false;

        /// <summary>Enable/disable insert operation.</summary>
        private bool _noInsert = false;

        /// <summary>Enable/disable move operation.</summary>
        private bool _noMove = false;

        /// <summary>Index of the search column which contains filenames without extension.</summary>
        private int _searchFileNameWOEColumnIndex = 0;

        /// <summary>Search string/key 1.</summary>
        private string _search = "";

        /// <summary>Search string/key 2.</summary>
        private string _search2 = "";

        /// <summary>Search string/key 3.</summary>
        private string _search3 = "";

        /// <summary>Data source.</summary>
        private string _source = "";

        /// <summary>Use only the first column and hide the others.</summary>
        private bool _useOnlyFirstColumn = false;

        /// <summary>Valid characters for select operation by first character(s).</summary>
        private string _validChars = "";

        /// <summary>Visible column indexes.</summary>
        private List<int> _visibleColumnIndexes = null;
        #endregion

        #region Properties
        /// <summary>
        /// Index of the source column for text item colors.
        /// </summary>
        public int ColorColumnIndex
        {
            get
            {
                return _colorColumnIndex;
            }  //getter
        } //property ColorColumnIndex


        /// <summary>
        /// Column captions.
        /// </summary>
        public List<string> ColumnCaptions
        {
            get
            {
                return _columnCaptions;
            }  //getter
        } //property ColumnCaptions


        /// <summary>
        /// Column attributes.
        /// </summary>
        public string ColumnAttributes
        {
            get
            {
                return _columnAttributes;
            }  //getter
        } //property ColumnAttributes


        /// <summary>
        /// Column count.
        /// </summary>
        public int ColumnCount
        {
            get
            {
                return _columnCount;
            }  //getter
        } //property ColumnCount


        /// <summary>
        /// MSK comment.
        /// </summary>
        public string Comment
        {
            get
            {
                return _comment;
            }  //getter
            set
            {
                _comment = value;
            } //setter
        } //property Comment


        /// <summary>
        /// Drop down style.
        /// </summary>
        public ComboBoxStyle DropDownStyle
        {
            get
            {
                return _dropDownStyle;
            }  //getter
            set
            {
                _dropDownStyle = value;
            } //setter
        } //property DropDownStyle


        /// <summary>
        /// Ext1 for additional search.
        /// </summary>
        public string Ext1
        {
            get
            {
                return _ext1;
            }  //getter
        } //property Ext1


        /// <summary>
        /// Ext2 for additional search.
        /// </summary>
        public string Ext2
        {
            get
            {
                return _ext2;
            }  //getter
        } //property Ext2


        /// <summary>
        /// Ext3 for additional search.
        /// </summary>
        public string Ext3
        {
            get
            {
                return _ext3;
            }  //getter
        } //property Ext3


        /// <summary>
        /// Actual name of the mask that was called.
        /// </summary>
        public string FileName
        {
            get
            {
                return _fileName;
            }  //getter
            set
            {
                _fileName = value;
            } //setter
        } //property FileName


        /// <summary>
        /// Enable/disable first item empty.
        /// </summary>
        public bool FirstItemEmpty
        {
            get
            {
                return _firstItemEmpty;
            }  //getter
            set
            {
                _firstItemEmpty = value;
            } //setter
        } //property FirstItemEmpty


        /// <summary>
        /// Column maximal widths.
        /// </summary>
        public List<int> MaxWidths
        {
            get
            {
                return _maxWidths;
            }  //getter
        } //property MaxWidths


        /// <summary>
        /// Maximum row count.
        /// </summary>
        public int MaxRows
        {
            get
            {
                return _maxRows;
            }  //getter
        }  //property MaxRows


        /// <summary>
        /// RMMSKDefinition instance.
        /// </summary>
        public RMMSKDefinition MSKDefinition
        {
            get
            {
                return _mskDefinition;
            }  //getter
            set
            {
                _mskDefinition = value;
            } //setter
        } //property MSKDefinition


        /// <summary>
        /// MSK type (MSK_0, BUE, etc.).
        /// </summary>
        public RMMSKType MSKType
        {
            get
            {
                return _mskType;
            }  //getter
            set
            {
                _mskType = value;
            } //setter
        } //property MSKType


        /// <summary>
        /// Enable/disable multiline option.
        /// </summary>
        public bool Multiline
        {
            get
            {
                return _multiline;
            }  //getter
        } //property Multiline


        /// <summary>
        /// Mask name.
        /// </summary>
        public string Name
        {
            get
            {
                return _name;
            }  //getter
        } //property Name


        /// <summary>
        /// Enable/disable delete operation.
        /// </summary>
        public bool NoDel
        {
            get
            {
                return _noDel;
            }  //getter
        } //property NoDel


        /// <summary>
        /// Enable/disable edit operation.
        /// </summary>
        public bool NoEdit
        {
            get
            {
                return _noEdit;
            }  //getter
        } //property NoEdit


        /// <summary>
        /// Enable/disable insert operation.
        /// </summary>
        public bool NoInsert
        {
            get
            {
                return _noInsert;
            }  //getter
        } //property NoInsert


        /// <summary>
        /// Enable/disable move operation.
        /// </summary>
        public bool NoMove
        {
            get
            {
                return _noMove;
            }  //getter
        } //property NoMove


        /// <summary>
        /// Index of the search column which contains filenames without extension.
        /// </summary>
        public int SearchFileNameWOEColumnIndex
        {
            get
            {
                return _searchFileNameWOEColumnIndex;
            }  //getter
        } //property SearchFileNameWOEColumnIndex


        /// <summary>
        /// Search string/key 1.
        /// </summary>
        public string Search
        {
            get
            {
                return _search;
            }  //getter
        } //property Search


        /// <summary>
        /// Search string/key 2.
        /// </summary>
        public string Search2
        {
            get
            {
                return _search2;
            }  //getter
        } //property Search2


        /// <summary>
        /// Search string/key 3.
        /// </summary>
        public string Search3
        {
            get
            {
                return _search3;
            }  //getter
        } //property Search3


        /// <summary>
        /// Data source.
        /// </summary>
        public string Source
        {
            get
            {
                return _source;
            }  //getter
        } //property Source


        /// <summary>
        /// Use only the first column and hide the others.
        /// </summary>
        public bool UseOnlyFirstColumn
        {
            get
            {
                return _useOnlyFirstColumn;
            }  //getter
            set
            {
                _useOnlyFirstColumn = value;
            } //setter
        } //property UseOnlyFirstColumn


        /// <summary>
        /// Valid characters for select operation by first character(s).
        /// </summary>
        public string ValidChars
        {
            get
            {
                return _validChars;
            }  //getter
        } //property ValidChars


        /// <summary>
        /// Visible column indexes.
        /// </summary>
        public List<int> VisibleColumnIndexes
        {
            get
            {
                return _visibleColumnIndexes;
            }  //getter
        } //property VisibleColumnIndexes
        #endregion

        #region Constructor
        /// <summary>
        /// Constructor.
        /// </summary>
        public RMMSKInfo() : this("") { }


        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="mskDefinitionString">MSK configuration string.</param>
        public RMMSKInfo(string mskDefinitionString)
        {
            // All fields are filled here, so an empty string still produces an object with a
            // definition; IsValid tells whether it is usable.
            this.Initialize(mskDefinitionString);
        } //constructor
        #endregion

        #region Initialization
        /// <summary>
        /// Initializes the object with the specified msk configuration. 
        /// </summary>
        /// <param name="mskDefinitionString">MSK configuration string.</param>
        private void Initialize(string mskDefinitionString)
        {
            // Set definition object
            _mskDefinition = new RMMSKDefinition(mskDefinitionString);

            // Init internals
            _comment = _mskDefinition.Comment;
            // These values come from the definition object itself, not from its settings list.
            _fileName = _mskDefinition.FileName;
            // The type is read before the helpers below because each type-specific property
            // depends on it.
            _mskType = _mskDefinition.Type;

            // Init properties that are type-specific
            _dropDownStyle = GetProperty_DropDownStyle(_mskType);
            // The type-based value is set before the settings and no setting below writes this
            // field, so only the property setter can change it later.
            _firstItemEmpty = GetProperty_FirstItemEmpty(_mskType);
            // Same as above: only the property setter can override the type-based value.
            _useOnlyFirstColumn = GetProperty_UseOnlyFirstCol(_mskType);

            // Read configuration settings
            _colorColumnIndex = SELVOLIO.SA.Core.Util.ToInt(_mskDefinition.Settings.GetValue("ColorCol")) - 1;
            // Definitions count columns from 1 and this field from 0, e.g. "ColorCol=3" gives 2. A
            // missing key ends up as -1 if the converter returns 0 for empty text.
            _columnCaptions = RMMSKDefinitionBase.ParseHashtagSeparatedStrings(_mskDefinition.Settings.GetValue("ColCaptions"));
            _columnAttributes = _mskDefinition.Settings.GetValue("ColAttrib");
            _columnCount = SELVOLIO.SA.Core.Util.ToInt(_mskDefinition.Settings.GetValue("Cols"));
            _ext1 = _mskDefinition.Settings.GetValue("Ext");
            _ext2 = _mskDefinition.Settings.GetValue("Ext2");
            _ext3 = _mskDefinition.Settings.GetValue("Ext3");
            // Widths use the same '#'-separated format as captions, but are parsed as numbers.
            _maxWidths = RMMSKDefinitionBase.ParseHashtagSeparatedNumbers(_mskDefinition.Settings.GetValue("MaxLength"));
            _maxRows = SELVOLIO.SA.Core.Util.ToInt(_mskDefinition.Settings.GetValue("MaxRows"));
            // Any nonzero number turns the flag on, e.g. "2" counts as true, not just "1".
            _multiline = (SELVOLIO.SA.Core.Util.ToInt(_mskDefinition.Settings.GetValue("Multiline")) != 0);
            _name = _mskDefinition.Settings.GetValue("Name");
            // The "Not..." keys set flags that forbid an operation: nonzero means the operation is
            // off.
            _noDel = (SELVOLIO.SA.Core.Util.ToInt(_mskDefinition.Settings.GetValue("NotDel")) != 0);
            _noEdit = (SELVOLIO.SA.Core.Util.ToInt(_mskDefinition.Settings.GetValue("NotEdit")) != 0);
            _noInsert = (SELVOLIO.SA.Core.Util.ToInt(_mskDefinition.Settings.GetValue("NotInsert")) != 0);
            _noMove = (SELVOLIO.SA.Core.Util.ToInt(_mskDefinition.Settings.GetValue("NotMove")) != 0);
            _search = _mskDefinition.Settings.GetValue("Search");
            _search2 = _mskDefinition.Settings.GetValue("Search2");
            _search3 = _mskDefinition.Settings.GetValue("Search3");
            _source = _mskDefinition.Settings.GetValue("Source");
            // Converted from 1-based to 0-based like ColorCol, e.g. "TextCol=1" gives column 0.
            _searchFileNameWOEColumnIndex = SELVOLIO.SA.Core.Util.ToInt(_mskDefinition.Settings.GetValue("TextCol")) - 1;
            _validChars = _mskDefinition.Settings.GetValue("ValidChars");
            // "View" is parsed by its own column-index routine rather than the numbers parser used
            // for MaxLength.
            _visibleColumnIndexes = RMMSKDefinitionBase.ParseColumnIndexes(_mskDefinition.Settings.GetValue("View"));
        } //method Initialize
        #endregion

        #region Methods
        /// <summary>
        /// Is MSK definition valid.
        /// </summary>
        /// <returns>A boolean value indicating whether the MSK definition is valid.</returns>
        public bool IsValid()
        {
            // None and MaskeNULL share the value 0, so both tests match the same type; the test
            // mask is excluded as well.
            return (_mskDefinition != null && _mskDefinition.Type != RMMSKType.None && _mskDefinition.Type != RMMSKType.MaskeNULL && _mskDefinition.Type != RMMSKType.MaskeTest);
        } //method IsValid
        #endregion

        #region Helpers
        /// <summary>
        /// Get property DropDownStyle for a given type
        /// </summary>
        /// <param name="type">MSK type</param>
        private static ComboBoxStyle GetProperty_DropDownStyle(RMMSKType type)
        {
            // The type argument is unused: every type gets DropDownList here.
            ComboBoxStyle ret = ComboBoxStyle.DropDownList;

            // Return
            return ret;
        } //method GetProperty_DropDownStyle


        /// <summary>
        /// Get property FirstItemEmpty for a given type
        /// </summary>
        /// <param name="type">MSK type</param>
        private static bool GetProperty_FirstItemEmpty(RMMSKType type)
        {
            // Only the three types below put an empty first item at the top of the list.
            bool ret = false;

            switch (type)
            {
                case RMMSKType.SchlagW:
                case RMMSKType.AAbschr:
                case RMMSKType.FotoKop:
                    ret = true;
                    break;

                default:
                    break;
            } //switch

            // Return
            return ret;
        } //method GetProperty_FirstItemEmpty


        /// <summary>
        /// Get property UseOnlyFirstCol for a given type
        /// </summary>
        /// <param name="type">MSK type</param>
        private static bool GetProperty_UseOnlyFirstCol(RMMSKType type)
        {
            // The types below show their first column only and hide the rest.
            bool ret = false;

            switch (type)
            {
                case RMMSKType.AdrRecht:
                case RMMSKType.AdrLkz:
                case RMMSKType.AdrKenn:
                case RMMSKType.AdrKenn2:
                case RMMSKType.KorM:
                case RMMSKType.KorG:
                case RMMSKType.KorI:
                case RMMSKType.KorW:
                case RMMSKType.KorMU:
                case RMMSKType.KorGU:
                case RMMSKType.KorBN:
                case RMMSKType.KorWN:
                case RMMSKType.MaskeK1:
                    ret = true;
                    break;

                default:
                    break;
            } //switch

            // Return
            return ret;
        } //method GetProperty_UseOnlyFirstCol
        #endregion
    } //class RMMSKInfo
} //namespace
