namespace Selvolio.RaComfoBox.DataProvider.Model
{
	using System;
	using System.Collections.Generic;
	using System.Data;
	using System.Diagnostics;
	using System.IO;
	using System.Linq;
	using System.Text.RegularExpressions;
	using galvolin.common.ramain;

	using PropertyChanged;

	/// <summary>
	/// Der gesamte Inhalt einer Comfobox als .NET Type.
	/// Erstellt aus einer .rmo-Datei
	/// </summary>
	[AddINotifyPropertyChangedInterface]
	public class RaComfoBoxDefinition
	{
		/// <summary>
		/// Die ID der Definition
		/// </summary>
		public int Id { get; set; }

		/// <summary>
		/// Der Name der Definition
		/// </summary>
		public string Name { get; set; }

		/// <summary>
		/// Die Beschriftung vor dem Eingabefeld beim Aufruf
		/// </summary>
		public string Title { get; set; }

		/// <summary>
		/// Leerzeilen erlaubt
		/// </summary>
		public bool AllowEmptyRows { get; set; }

		/// <summary>
		/// Editieren erlaubt
		/// </summary>
		public bool AllowEdit { get; set; }

		/// <summary>
		/// Verschieben erlaubt
		/// </summary>
		public bool AllowMove { get; set; }

		/// <summary>
		/// Löschen erlaubt
		/// </summary>
		public bool AllowDelete { get; set; }

		/// <summary>
		/// Einfügen erlaubt
		/// </summary>
		public bool AllowInsert { get; set; }

		/// <summary>
		/// Nummerieren erlaubt
		/// </summary>
		public bool AutoIncrement { get; set; }

		/// <summary>
		/// Nutzerdefinierte Zahlenformatierung
		/// </summary>
		public string NumberFormat { get; set; }

		/// <summary>
		/// Modus für fortlaufende Nummern aktiv
		/// </summary>
		public bool NumberChoice { get; set; }

		/// <summary>
		/// Auf-/Zuklappen mit Fokuswechsel
		/// </summary>
		public bool DropDownByFocus { get; set; }

		/// <summary>
		/// Vorbelegung beim Start
		/// </summary>
		public string DefaultValue { get; set; }

		/// <summary>
		/// Maximale Anzahl Zeilen
		/// </summary>
		public int MaxRows { get; set; }

		/// <summary>
		/// Begin des editierbaren Zeilenabschnitts
		/// </summary>
		public int? EditRowFrom { get; set; }

		/// <summary>
		/// Ende des editierbaren Zeilenabschnitts
		/// </summary>
		public int? EditRowTo { get; set; }

		/// <summary>
		/// Spalte, die durchsucht wird
		/// </summary>
		public int? SearchCol { get; private set; }

		/// <summary>
		/// Pfade, in denen gesucht wird
		/// </summary>
		public string SearchPaths { get; private set; }

		/// <summary>
		/// CB-Syntax für Suchmuster
		/// </summary>
		public string SearchPattern { get; private set; }

		/// <summary>
		/// Definiton der Spalten
		/// </summary>
		public IList<RaComfoBoxColumnDefinition> ColumnDefinitions { get; private set; }

		/// <summary>
		/// Datenzeilen
		/// </summary>
		public IList<string[]> Rows { get; set; }

		/// <summary>
		/// Alle Zeilen als TAB-seperierter String
		/// </summary>
		public IEnumerable<string> Lines
		{
			get
			{
				return this.Rows.Select(r => string.Join("\t", r));
			}
		}

		/// <summary>
		/// Pfad der geladenen Comfobox-Datei
		/// </summary>
		public string SourceInfo { get; set; }

		/// <summary>
		/// Defaults: every edit permission is on and MaxRows is unlimited. Id -1 marks a definition
		/// that was not loaded from a mask.
		/// </summary>
		public RaComfoBoxDefinition()
		{
			Id = -1;
			Name = "";
			Title = "";
			MaxRows = int.MaxValue;
			AllowEmptyRows = true;
			AllowEdit = true;
			AllowMove = true;
			AllowDelete = true;
			AllowInsert = true;
			AutoIncrement = false;
			NumberFormat = "";
			DefaultValue = null;
			EditRowFrom = null;
			EditRowTo = null;
			SearchPattern = null;
			ColumnDefinitions = new List<RaComfoBoxColumnDefinition>();
			Rows = new List<string[]>();
		}

		/// <summary>
		/// Erzeugt eine Instanz aus einem bestehenden <see cref="MaskItem"/>.
		/// </summary>
		/// <param name="item">Das Quell-<see cref="MaskItem"/>.</param>
		internal RaComfoBoxDefinition(MaskItem item) : this()
		{
			Assign(item);
		}


		internal void AssignTo(ColumnFormat destination)
		{
			destination.AutomatischAusklappen = this.DropDownByFocus;
			destination.ZWahl = this.NumberChoice ? 1 : -1;
			destination.Default = this.DefaultValue;
		}

		/// <summary>
		/// Only values the format actually carries overwrite the current ones, so a null permission
		/// keeps its value. The Not* flags are inverted: 0 means the action is allowed.
		/// </summary>
		internal void AssignAsUpdate(ColumnFormat source)
		{
			if (!string.IsNullOrEmpty(source.Name))
				Title = source.Name;

			MaxRows = source.MaxRows ?? MaxRows;

			if (source.AllowEmptyRows != null)
				AllowEmptyRows = source.AllowEmptyRows == 1;

			if (source.NotEdit != null)
				AllowEdit = source.NotEdit == 0;

			if (source.NotMove != null)
				AllowMove = source.NotMove == 0;

			if (source.NotDel != null)
				AllowDelete = source.NotDel == 0;

			if (source.NotInsert != null)
				AllowInsert = source.NotInsert == 0;

			if (source.EditRowRanges != null)
			{
				EditRowFrom = source.EditRowRanges[0];
				EditRowTo = source.EditRowRanges[1];
			}

			// A null ZWahl, or any value other than 1, turns number mode off.
			NumberChoice = source.ZWahl == 1;

			DefaultValue = source.Default;
			DropDownByFocus = source.AutomatischAusklappen;
		}

		/// <summary>
		/// Copies the mask format. A missing MaxRows falls back to short.MaxValue here, not to the
		/// constructor's int.MaxValue.
		/// </summary>
		internal void Assign(MaskItem source)
		{
			Id = source.Id;
			Name = source.Name;
			Title = source.Format.Description;
			MaxRows = source.Format.MaxRows ?? short.MaxValue;
			AllowEmptyRows = source.Format.AllowEmptyRows == 1;
			AllowEdit = (source.Format.NotEdit ?? 0) == 0;
			AllowMove = (source.Format.NotMove ?? 0) == 0;
			AllowDelete = (source.Format.NotDel ?? 0) == 0;
			AllowInsert = (source.Format.NotInsert ?? 0) == 0;
			AutoIncrement = !string.IsNullOrEmpty(source.Format.ColAttrib) &&
							source.Format.ColAttrib.IndexOf("NumAutoIncr", StringComparison.OrdinalIgnoreCase) > -1;
			NumberFormat = "0";
			// Example: ColAttrib "NumAutoIncr,Format=000;" gives NumberFormat "000". The Format
			// entry must be followed by ',' or ';'. At the end of the string it does not match,
			// and the value stays "0".
			if (!string.IsNullOrEmpty(source.Format.ColAttrib) && source.Format.ColAttrib.IndexOf("Format", StringComparison.OrdinalIgnoreCase) > -1)
			{
				var regex = new Regex("(Format=.*?)[,;]", RegexOptions.IgnoreCase);
				if (regex.IsMatch(source.Format.ColAttrib))
					NumberFormat = regex.Match(source.Format.ColAttrib).Groups[1].Value.Split("=".ToCharArray())[1];
			}

			// Suchmuster
			SearchPattern = source.Format.InputPattern;
			// Only the directory part of each search entry is kept. Both are joined with
			// Path.PathSeparator.
			if (!string.IsNullOrEmpty(source.Format.Search))
				SearchPaths = System.IO.Path.GetDirectoryName(source.Format.Search);
			if (!string.IsNullOrEmpty(source.Format.Search2))
			{
				if (!string.IsNullOrEmpty(SearchPaths))
					SearchPaths += Path.PathSeparator;
				SearchPaths += Path.GetDirectoryName(source.Format.Search2);
			}
			SearchPaths = this.ReplacePathVariables(SearchPaths);

			SearchCol = source.Format.SearchCol;

			// weitere
			NumberChoice = source.Format.ZWahl == 1;
			if (source.Format.EditRowRanges != null)
			{
				EditRowFrom = source.Format.EditRowRanges[0];
				EditRowTo = source.Format.EditRowRanges[1];
			}
			DefaultValue = source.Format.Default;
			DropDownByFocus = source.Format.AutomatischAusklappen;

			// Spaltenformat
			this.ColumnDefinitions.Clear();
			// A null Cols count still yields one column definition.
			for (var i = 0; i < (source.Format.Cols ?? 1); i++)
			{
				this.ColumnDefinitions.Add(new RaComfoBoxColumnDefinition(source.Format, i));
			}

			// setzt eine neue Datenquelle (Datei)
			try
			{
				this.SourceInfo = source.Fullpath;
			}
			catch(Exception)
			{
				Debug.WriteLine("failed to combine path");
			}
		}

		/// <summary>
		/// Empty input returns "", so SearchPaths is never null after Assign. Trailing separators
		/// are trimmed so "$Dat\x" does not end up with a doubled separator.
		/// </summary>
		private string ReplacePathVariables(string value)
		{
			if (string.IsNullOrEmpty(value))
				return "";

			var instance = RARuntime.Instance;
			var appPath = instance.RAPlatz.sPoolPath;
			var datPath = instance.RAPlatz.sDatPath;

			// Backslashs etc trimmen und rauswerfen
			appPath = appPath.TrimEnd(Path.DirectorySeparatorChar);
			datPath = datPath.TrimEnd(Path.DirectorySeparatorChar);
			
			value = value.Replace("$Dat", datPath);
			value = value.Replace("$Pool", appPath);

			return value;
		}

		public System.Data.DataTable CreateFullContent(out int selectedIndex, bool callFromWindow = false)
		{
			return this.CreateContentInternal(true, out selectedIndex, callFromWindow);
		}

		public System.Data.DataTable CreateContent(out int selectedIndex)
		{
			return this.CreateContentInternal(false, out selectedIndex, false);
		}

		/// <summary>
		/// Without ignoreVisibility, column 0 "NumberChoice" holds the 1-based row number, then
		/// come the data columns, then "DisplayMemberPath" holding the visible non-colour cells
		/// joined by tabs. With ignoreVisibility, only the data columns are created.
		/// </summary>
		private DataTable CreateContentInternal(bool ignoreVisibility, out int selectedIndex, bool callFromWindow = false)
		{
			selectedIndex = -1;	// nix ausgewählt

			var result = new DataTable(Name);	// liefert ob ganze Komischion oder nur sichtbare Spalten

			if (!ignoreVisibility)
				result.Columns.Add("NumberChoice", typeof(string));

			var visibilityDict = new Dictionary<int, bool>();
			var colorDict = new Dictionary<int, bool>();
			var index = ignoreVisibility ? 0 : 1;
			foreach (var c in ColumnDefinitions)
			{
				visibilityDict.Add(index++, c.Visible || ignoreVisibility);
				colorDict.Add(index, c.DataType == RaComfoBoxColumnDataType.Color);
				// A duplicate column name gets the index as a suffix. This renames the column
				// definition itself, not just the table column.
				if (result.Columns.Contains(c.Name))
				{
					c.Name = c.Name + index.ToString();
				}
				var column = result.Columns.Add(c.Name, c.DataType.MapType());
				column.Caption = c.Caption;

				// For ids 7 and 21, MaxLength is only set when the call comes from the window.
				if ((callFromWindow || (Id != 7 && Id != 21)) && c.DataSize > 0)		// Meldung ist die MsgBox, in der anderen haengt sich die Combobox auf
					column.MaxLength = c.DataSize;
			}
			if (!ignoreVisibility)
				result.Columns.Add("DisplayMemberPath", typeof(string));

			var defaultValue = (this.DefaultValue ?? string.Empty).Split(new[] { "\t" }, StringSplitOptions.None);
			var rowIndex = 0;
			
			var values = new List<object>();
			// Each row must have no more cells than there are column definitions, otherwise the
			// dictionary lookups fail.
			foreach (var row in this.Rows)
			{
				var tempRowColorMys = "";

				//include NC
				var NCindex = ignoreVisibility ? 0 : 1;
				index = NCindex; 
				var tempIndex = NCindex;
				values.Clear();
				if (!ignoreVisibility)
					values.Add(rowIndex+1);
				foreach (var item in row)
				{
					var visible = visibilityDict[index];

					index++;
					if (colorDict[index] == false && visible)   //int Wert, rest hat vorher ein Leerzeichen bekommen, dann sonst Aenderung der Indizes
						tempRowColorMys += index == NCindex+1 ? item : string.Format("\t{0}", item);
					values.Add(item);

					tempIndex++;
				}

				if (!ignoreVisibility)
				{
					values.Add(tempRowColorMys);
				}
					
				// Zeilen, die ungültige Längen enthalten, müssen angepasst werden
				var newRow = null as DataRow;
				var tooLong = false;
				// DataTable rejects strings longer than MaxLength with ArgumentException, so the
				// row is retried with truncated cells. Example: MaxLength 5 turns "Abcdefg" into
				// "Abcde".
				try
				{
					newRow = result.Rows.Add(values.ToArray());
				}
				catch (ArgumentException)
				{
					tooLong = true;
				}

				if (tooLong)
				{
					var items = values.ToArray();
					for (var i = 0; i < result.Columns.Count; i++)
					{
						if (result.Columns[i].MaxLength > -1 && result.Columns[i].MaxLength < items[i].ToString().Count())
						{
							var value = items[i].ToString().Substring(0, result.Columns[i].MaxLength);
							items[i] = value;
						}
					}
					newRow = result.Rows.Add(items);
				}

				// zu markierende Zeile vermerken
				if (selectedIndex < 0 && newRow.ItemArray.Length!=0)
				{
					// The first tab field of DefaultValue is compared with the first data cell.
					// The first matching row wins.
					if (values[0] != null && 
						defaultValue[0].Equals( values[ ignoreVisibility ? 0 : 1].ToString() ) )
					{
						selectedIndex = rowIndex;
					}
				}

				rowIndex++;
			}

			// If a default is set but no row matches, the first row is preselected.
			if (this.Rows.Any() && !string.IsNullOrEmpty(this.DefaultValue) && selectedIndex < 0)
				selectedIndex = 0;
			return result;
		}
	}
}
