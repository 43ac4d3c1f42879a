/*
 * Supplies DataGridView parts for two kinds of column. AktenNrCell parses text into its own
 * AktenNr object and shows it again as 'Nummer/YY', adding '-Unterakte' and '+Unterkonto' when
 * they are set. The grid reads a sortable long index as the cell value but shows the formatted
 * text. AktenNr ranks case numbers by that index, and XPAktenNrRowComparer orders whole rows by
 * the text of their first two cells. For dates, the grid asks CalendarCell for its EditType, hosts
 * a CalendarEditingControl and loads the cell's DateTime into it, and the control marks the cell
 * dirty on each change.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace galvolin.ui
{

#region	Beispiele aus dem MSDN für DataGridView (Anfang)
		#region AktenNrCell
		public class AktenNrCell: DataGridViewTextBoxCell
		{
			/// <summary>
			/// Each cell holds its own parsed case number. Both the displayed text and the GetValue
			/// result come from this object, not from the stored string.
			/// </summary>
			public AktenNr ANr = new AktenNr();

            public AktenNrCell() : base() {
                this.Style.Format = "";
            }

			/// <summary>
			/// Only string values re-parse ANr; any other value leaves the previous number in place
			/// and stores its text again. Example: "123/05-2" parses to Nummer 123, so the cell
			/// stores "123/05-2". Text the parser rejects zeroes ANr, so an empty string is stored.
			/// </summary>
			protected override bool SetValue(int rowIndex, object value) {
				if (value is string)
					ANr.SetAktenNr((string) value);
				if (ANr.Nummer > 0)
					return base.SetValue (rowIndex, ANr.ToString());
				else
					return base.SetValue(rowIndex, string.Empty);
			}

			/// <summary>
			/// Returns the long index from ToAktenIndex, not the stored text. Comparisons on the
			/// cell value therefore order by year, number, sub-file and sub-account.
			/// </summary>
			protected override object GetValue(int rowIndex) {
				return ANr.ToAktenIndex();
			}

			/// <summary>
			/// The value argument is ignored and the text comes from ANr, so a number of zero shows
			/// as an empty cell.
			/// </summary>
			protected override object GetFormattedValue(object value, int rowIndex, 
				ref DataGridViewCellStyle cellStyle, TypeConverter valueTypeConverter, 
				TypeConverter formattedValueTypeConverter, DataGridViewDataErrorContexts context) {
				if (ANr.Nummer > 0) {
					return ANr.ToString();
				} else {
					return string.Empty;
				}
			}

			public override void InitializeEditingControl(int rowIndex, object initialFormattedValue, 
				DataGridViewCellStyle dataGridViewCellStyle) {
				base.InitializeEditingControl(rowIndex, initialFormattedValue, dataGridViewCellStyle);
			}

			public override Type ValueType {
				get {
					return typeof(string);
				}
			}

			public override object DefaultNewRowValue {
				get {
					return string.Empty;
				}
			}
		}
		#endregion

        #region ClassAktenNrColumn
		/// <summary>
		/// Column whose cells are created from an AktenNrCell template.
		/// </summary>
		[ToolboxBitmap(typeof(UIGlobalVars), "galvolin.ui.Resources.AktenColumn.bmp")]
		[Description("SELVOLIO NET AktenNummern-Spalte")]
		public class AktenNrColumn: DataGridViewColumn
		{
            public AktenNrColumn() : base(new AktenNrCell()) {

            }
			#region	Properties
			public override DataGridViewCell CellTemplate {
				get {
					return base.CellTemplate;
				}
				set {
					// Null passes the check. Otherwise the type must be AktenNrCell itself or a
					// type it derives from, or InvalidCastException is thrown.
					if (value != null && !value.GetType().IsAssignableFrom(typeof(AktenNrCell))) {
						throw new InvalidCastException("Must be a AktenNrCell");
					}
					base.CellTemplate = value;
				}
            }
        }
        #endregion
		#endregion

        #region ClassAktenNr
        public class AktenNr : IComparable {
			public int Nummer;
			public int Jahr;
			public int Unterakte;
			public int Unterkonto;

            public AktenNr() {

            }

            public AktenNr(string value) {
                SetAktenNr(value);
            }

            /// <summary>
            /// Packs the parts into one sortable number: four-digit year times 10^9, plus Nummer
            /// times 10,000, plus Unterakte times 100, plus Unterkonto. Two-digit years above 60
            /// count as 19xx and the rest as 20xx. Example: 123/05-2 gives 2005·10^9 + 1,230,000 +
            /// 200 = 2,005,001,230,200.
            /// </summary>
            public long ToAktenIndex() {
				long val = 0;
				if (Jahr > 60)
					val += (1900 + Jahr) * 1000000000L;
				else
					val += (2000 + Jahr) * 1000000000L;
				val += Nummer * 10000;
				val += Unterakte * 100;
				val += Unterkonto;
				return val;
			}

			/// <summary>
			/// Null or empty input leaves every field as it was. Otherwise uiAktennummer parses the
			/// text. When it reports not OK, or throws before OK is read, all four parts are reset
			/// to zero, which the cell treats as no number.
			/// </summary>
			public void SetAktenNr(string value) {
				if (!string.IsNullOrEmpty(value)) {
					bool ok = false;
					try {
						uiAktennummer aNr = new uiAktennummer(value, true, false);
						ok = aNr.OK;
						Nummer = aNr.LaufendeNummer;
						// Drops the first two characters of the year, so 2005 becomes "05" and
						// then 5.
						int.TryParse(aNr.Jahrgang.ToString().Substring(2), out Jahr);
						Unterakte = aNr.UnteraktenNummer;
						Unterkonto = 0;
					} catch { }
					if (!ok) { 
						Nummer = 0;
						Jahr = 0;
						Unterakte = 0;
						Unterkonto = 0;
					}
				}
			}

			/// <summary>
			/// The year always prints with two digits. Unterakte appears only when above zero, and
			/// Unterkonto only when nonzero. Example: Nummer 7, Jahr 5, Unterakte 0, Unterkonto 3
			/// gives "7/05+3".
			/// </summary>
			public override string ToString() {
				string res = Nummer.ToString() + "/" + Jahr.ToString("00");
				if (Unterkonto == 0) {
					if (Unterakte > 0)
						res += "-" + Unterakte.ToString();
				} else {
					if (Unterakte > 0)
						res += "-" + Unterakte.ToString();
					res += "+" + Unterkonto.ToString();

				}
				return res;
			}

			#region IComparable Member

			/// <summary>
			/// Orders by ToAktenIndex. A null or non-AktenNr argument raises inside the try, and
			/// the method then reports equality (0).
			/// </summary>
			public int CompareTo(object obj) {
				try {
					long thisAkt = ToAktenIndex();
					long otherAkt = (obj as AktenNr).ToAktenIndex();
					if (thisAkt > otherAkt)
						return 1;
					if (thisAkt < otherAkt)
						return -1;
				} catch { }
				return 0;
			}

			#endregion
        }
        #endregion

        #region ClassXPAktenNrRowComparer
		/// <summary>
		/// This class is a System.Collections.IComparer implementation that takes DataGridViewRow objects
		/// as comparison parameters. It contains a switch statement that controls the sorting behavior of the
		/// grid.
		/// </summary>
		public class XPAktenNrRowComparer : System.Collections.IComparer
		{
			private int sortOrderModifier = 1;

			/// <summary>
			/// Any sort order other than Descending keeps the multiplier at 1, so None sorts
			/// ascending.
			/// </summary>
			public XPAktenNrRowComparer(SortOrder sortOrder) {
				if (sortOrder == SortOrder.Descending) {
					sortOrderModifier = -1;
				} else if (sortOrder == SortOrder.Ascending) {
					sortOrderModifier = 1;
				}
			}

			/// <summary>
			/// Compares the text of cell 1 first and falls back to cell 0 on a tie, using
			/// culture-aware String.Compare. The result is then negated for descending order. Both
			/// cells need non-null values.
			/// </summary>
			public int Compare(Object x, Object y) {

				DataGridViewRow DataGridViewRow1 = (DataGridViewRow)x;
				DataGridViewRow DataGridViewRow2 = (DataGridViewRow)y;

				int CompareResult = String.Compare(
					DataGridViewRow1.Cells[1].Value.ToString(),
					DataGridViewRow2.Cells[1].Value.ToString());
				if (CompareResult == 0)
					CompareResult = String.Compare(
						DataGridViewRow1.Cells[0].Value.ToString(),
						DataGridViewRow2.Cells[0].Value.ToString());
				return CompareResult * sortOrderModifier;
			}
		}
        #endregion
#endregion

        #region	Calender in DataGridView
        public class CalendarCell: DataGridViewTextBoxCell {
			public CalendarCell()
				: base() {
				// Format "d" shows the value as a short date in the grid.
				this.Style.Format = "d";
			}

			public override void InitializeEditingControl(int rowIndex, object initialFormattedValue,
				DataGridViewCellStyle dataGridViewCellStyle) {
				base.InitializeEditingControl(rowIndex, initialFormattedValue, dataGridViewCellStyle);
				CalendarEditingControl ctl =
					DataGridView.EditingControl as CalendarEditingControl;
				// Runs after the grid has hosted the editing control. The unboxing cast requires
				// the cell value to be a DateTime.
				ctl.Value = (DateTime)this.Value;
			}

			public override Type EditType {
				get {
					// Return the type of the editing contol that CalendarCell uses.
					return typeof(CalendarEditingControl);
				}
			}

            public override Type ValueType {
				get {
					// Return the type of the value that CalendarCell contains.
                    return typeof(DateTime);
				}
			}

			public override object DefaultNewRowValue {
				get {
					// Use the current date and time as the default value.
					return System.DateTime.Now;
				}
			}
		}
        /// <summary>
        /// Hosts a DateTimePicker as the grid's editor. The grid assigns EditingControlDataGridView
        /// and EditingControlRowIndex and reads the edited value back through
        /// EditingControlFormattedValue.
        /// </summary>
        class CalendarEditingControl: DateTimePicker, IDataGridViewEditingControl {
            DataGridView dataGridView;
            private bool valueChanged = false;
            int rowIndex;
            public CalendarEditingControl() {
                this.Format = DateTimePickerFormat.Short;
            }
            #region IDataGridViewEditingControl Members
            /// <summary>
            /// Exchanges the date as short-date text. The setter accepts only strings and parses
            /// them with the current culture.
            /// </summary>
            public object EditingControlFormattedValue {
                get {
                    return this.Value.ToShortDateString();
                }
                set {
                    if (value is String)
                        this.Value = DateTime.Parse((String)value);
                }
            }
            public object GetEditingControlFormattedValue(DataGridViewDataErrorContexts context) {
                return EditingControlFormattedValue;
            }
            /// <summary>
            /// Maps the cell style onto the drop-down calendar: the cell fore colour becomes the
            /// calendar text colour and the cell back colour the month background.
            /// </summary>
            public void ApplyCellStyleToEditingControl(DataGridViewCellStyle dataGridViewCellStyle) {
                this.Font = dataGridViewCellStyle.Font;
                this.CalendarForeColor = dataGridViewCellStyle.ForeColor;
                this.CalendarMonthBackground = dataGridViewCellStyle.BackColor;
            }
            public int EditingControlRowIndex {
                get {
                    return rowIndex;
                }
                set {
                    rowIndex = value;
                }
            }
            public bool EditingControlWantsInputKey(Keys key, bool dataGridViewWantsInputKey) {
                //Let the DateTimePicker handle the keys listed.
                switch (key & Keys.KeyCode) {
                    case Keys.Left:   case Keys.Up:     case Keys.Down:
                    case Keys.Right:  case Keys.Home:   case Keys.End:
                    case Keys.PageDown:  case Keys.PageUp:
                        return true;
                    default:
                        return !dataGridViewWantsInputKey;
                }
            }
            public void PrepareEditingControlForEdit(bool selectAll) {
                // No preparation needed when a DataGridView cell enters edit mode.
            }
            public bool RepositionEditingControlOnValueChange {
                get {
                    return false;
                }
            }
            public DataGridView EditingControlDataGridView {
                get {
                    return dataGridView;
                }
                set {
                    dataGridView = value;
                }
            }
            public bool EditingControlValueChanged {
                get {
                    return valueChanged;
                }
                set {
                    valueChanged = value;
                }
            }
            public Cursor EditingPanelCursor {
                get { return base.Cursor; }
            }
            #endregion
            /// <summary>
            /// NotifyCurrentCellDirty tells the grid the cell has an uncommitted edit. This relies
            /// on the grid having set EditingControlDataGridView first.
            /// </summary>
            protected override void OnValueChanged(EventArgs eventargs) {
                // Notify the DataGridView that the contents of the cell have changed.
                valueChanged = true;
                this.EditingControlDataGridView.NotifyCurrentCellDirty(true);
                base.OnValueChanged(eventargs);
            }
        }
		#endregion Class CalendarCell

}
