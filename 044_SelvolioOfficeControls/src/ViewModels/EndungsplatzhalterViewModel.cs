/*
 * Backs a dialog where the user picks a placeholder token or word form from a grid and composes
 * the choice into Platzhalter, with a preview in Vorschau. Choosing a tab resets all state.
 * FillDataTable then maps the tab's Name to a DataTableType, builds the grid through GetTableData
 * and turns on the flag for that tab's extra combo box. Changing a combo selection or UseUpperCase
 * rebuilds the grid. Combo commands and grid clicks join the combo's word with the last selected
 * cell's text, which is kept in PlatzhalterPartII. The close and cancel commands set the window's
 * DialogResult to true or false and close it.
 */
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Data;
using System.Windows;
using Infragistics.Windows.Controls;
using Infragistics.Windows.DataPresenter;
using Selvolio.Office.Common;
using Selvolio.Office.Word.Common;
using Selvolio.Shared.View.Controls;
using GalaSoft.MvvmLight.Command;

namespace Selvolio.Office.Controls.ViewModels;

/// <summary>
/// Holds no reference to its view: windows, combo boxes and the grid arrive as command parameters,
/// and the handlers read their Text, ActiveCell and IsDropDownOpen directly.
/// </summary>
public class EndungsplatzhalterViewModel : INotifyPropertyChanged
{
	/// <summary>
	/// One value per grid layout GetTableData can build. FillDataTable picks the value from the
	/// selected tab's Name, so tab names and the strings in that switch must stay in step.
	/// </summary>
	private enum DataTableType
	{
		Artikel,
		Pronomenendung,
		Personalpronomen,
		Substantivendung,
		Possessivpronomen,
		Substantivendung_Rubrum
	}

	/// <summary>
	/// Native owner handle passed to each MessageDialog shown by EnterComboBox.
	/// </summary>
	private nint OwnerHandle;

	/// <summary>
	/// Read by FillDataTable, so the setter assigns it before rebuilding the grid.
	/// </summary>
	private TabItemEx tabControlSelectedItem;

	/// <summary>
	/// Backing fields for the four combo selections. The constructor seeds them directly, and the
	/// sentinel 'nur Platzhalter einfügen' is stripped or replaced wherever they are read.
	/// </summary>
	private string pronomenendungSelectedItem;

	private string substantivendungSelectedItem;

	private string possessivpronomenSelectedItem;

	private string substantivendungRubrumSelectedItem;

	/// <summary>
	/// Passed to ToUpper and ToUpperFirstCase only in the Artikel, Personalpronomen and
	/// Possessivpronomen layouts; the other layouts ignore it.
	/// </summary>
	private bool useUpperCase;

	private string vorschau;

	public RelayCommand<Window> CloseWindowCommand { get; private set; }

	public RelayCommand<Window> CancelWindowCommand { get; private set; }

	public RelayCommand<RaComboBoxEx> EnterComboBoxCommand { get; private set; }

	public RelayCommand<RaComboBoxEx> SelectionChangedCommand { get; private set; }

	public RelayCommand<XamDataGrid> CellMouseUpCommand { get; private set; }

	public TabItemEx TabControlSelectedItem
	{
		get
		{
			return tabControlSelectedItem;
		}
		set
		{
			// Runs only on a real change. Text is cleared and every flag reset to false, because
			// FillDataTable only ever sets flags to true; this way only the new tab's flags end up
			// on. The field must be assigned before FillDataTable reads it. The flags and the
			// table are auto-properties, so their notifications are raised here by hand after the
			// rebuild.
			if (tabControlSelectedItem != value)
			{
				Vorschau = string.Empty;
				Platzhalter = string.Empty;
				PlatzhalterPartII = string.Empty;
				tabControlSelectedItem = value;
				UpperLowerCase = false;
				PronomenendungVisible = false;
				SubstantivendungVisible = false;
				PossessivpronomenVisible = false;
				SubstantivendungRubrumVisible = false;
				FillDataTable();
				NotifyPropertyChanged("UpperLowerCase");
				NotifyPropertyChanged("PronomenendungVisible");
				NotifyPropertyChanged("SubstantivendungVisible");
				NotifyPropertyChanged("PossessivpronomenVisible");
				NotifyPropertyChanged("SubstantivendungRubrumVisible");
				NotifyPropertyChanged("DataTableEndungen");
				NotifyPropertyChanged("TabControlSelectedItem");
			}
		}
	}

	public string PronomenendungSelectedItem
	{
		get
		{
			return pronomenendungSelectedItem;
		}
		set
		{
			// The value is stored even when its tab is not shown, but the grid is rebuilt only
			// while PronomenendungVisible is on. The property raises no change notification for
			// itself.
			pronomenendungSelectedItem = value;
			if (PronomenendungVisible)
			{
				FillDataTable();
				NotifyPropertyChanged("DataTableEndungen");
			}
		}
	}

	public ObservableCollection<string> ListPronomenendung { get; set; }

	public bool PronomenendungVisible { get; set; }

	public string SubstantivendungSelectedItem
	{
		get
		{
			return substantivendungSelectedItem;
		}
		set
		{
			// Setting this from EnterComboBox always rebuilds the grid, because that method takes
			// this path only while SubstantivendungVisible is on.
			substantivendungSelectedItem = value;
			if (SubstantivendungVisible)
			{
				FillDataTable();
				NotifyPropertyChanged("DataTableEndungen");
			}
		}
	}

	public ObservableCollection<string> ListSubstantivendung { get; set; }

	public bool SubstantivendungVisible { get; set; }

	public string PossessivpronomenSelectedItem
	{
		get
		{
			return possessivpronomenSelectedItem;
		}
		set
		{
			// Any value other than the four list entries makes GetTableData return a grid with
			// columns but no rows.
			possessivpronomenSelectedItem = value;
			if (PossessivpronomenVisible)
			{
				FillDataTable();
				NotifyPropertyChanged("DataTableEndungen");
			}
		}
	}

	public ObservableCollection<string> ListPossessivpronomen { get; set; }

	public bool PossessivpronomenVisible { get; set; }

	public string SubstantivendungRubrumSelectedItem
	{
		get
		{
			return substantivendungRubrumSelectedItem;
		}
		set
		{
			// Setting this from EnterComboBox rebuilds the grid, since that path requires
			// SubstantivendungRubrumVisible.
			substantivendungRubrumSelectedItem = value;
			if (SubstantivendungRubrumVisible)
			{
				FillDataTable();
				NotifyPropertyChanged("DataTableEndungen");
			}
		}
	}

	public ObservableCollection<string> ListSubstantivendungRubrum { get; set; }

	public bool SubstantivendungRubrumVisible { get; set; }

	/// <summary>
	/// Null until the first tab is chosen. Each rebuild replaces it with a new table, so bindings
	/// see the change only through the DataTableEndungen notification.
	/// </summary>
	public DataTable DataTableEndungen { get; set; }

	/// <summary>
	/// Set true by FillDataTable for the Artikel, Personalpronomen and Possessivpronomen tabs,
	/// which are the layouts that apply UseUpperCase.
	/// </summary>
	public bool UpperLowerCase { get; set; }

	public bool UseUpperCase
	{
		get
		{
			return useUpperCase;
		}
		set
		{
			// Rebuilds and notifies on every set, even when the value is unchanged. With no tab
			// selected, FillDataTable does nothing but the notifications still fire.
			useUpperCase = value;
			FillDataTable();
			NotifyPropertyChanged("UseUpperCase");
			NotifyPropertyChanged("DataTableEndungen");
		}
	}

	/// <summary>
	/// Composed result text. It is a plain auto-property, so setting it raises no change
	/// notification.
	/// </summary>
	public string Platzhalter { get; set; }

	/// <summary>
	/// Text of the last selected grid cell. CellMouseUp stores it so that SelectionChanged and
	/// EnterComboBox can append it after a new combo word; it is cleared on every tab change.
	/// </summary>
	public string PlatzhalterPartII { get; set; }

	public string Vorschau
	{
		get
		{
			return vorschau;
		}
		set
		{
			vorschau = value;
			NotifyPropertyChanged("Vorschau");
		}
	}

	public event PropertyChangedEventHandler PropertyChanged;

	/// <summary>
	/// Commands are created first. The selections are then seeded through their fields rather than
	/// the setters, so no grid is built yet and DataTableEndungen stays null until a tab is chosen.
	/// </summary>
	public EndungsplatzhalterViewModel(nint ownerHandle)
	{
		InitCommands();
		OwnerHandle = ownerHandle;
		ListPronomenendung = new ObservableCollection<string>
		{
			"nur Platzhalter einfügen", "ein", "mein", "dein", "sein", "ihr", "unser"
		};
		ListSubstantivendung = new ObservableCollection<string>
		{
			"nur Platzhalter einfügen", "Angeklagte", "Antragsteller", "Anwalt", "Auftraggeber", "Beklagte", "Beteiligte", "Betroffene", "Bevollmächtigte", "Gegner",
			"Geschädigte", "Gutachter", "Kläger", "Kollege", "Mandant", "Pathologe", "Rechtsanwalt", "Versicherungsnehmer", "Widerbeklagte", "Widerkläger",
			"Zeuge"
		};
		ListPossessivpronomen = new ObservableCollection<string> { "männlich", "weiblich", "sächlich", "Mehrzahl" };
		ListSubstantivendungRubrum = new ObservableCollection<string>
		{
			"nur Platzhalter einfügen", "Angeklagte", "Beklagte", "Beteiligte", "Betroffene", "Bevollmächtigte", "Geschädigte", "Widerbeklagte"
		};
		pronomenendungSelectedItem = "nur Platzhalter einfügen";
		substantivendungSelectedItem = "nur Platzhalter einfügen";
		possessivpronomenSelectedItem = "männlich";
		substantivendungRubrumSelectedItem = "nur Platzhalter einfügen";
	}

	/// <summary>
	/// Builds a fresh seven-column table for the given layout. Aktiv and Passiv hold placeholder
	/// tokens, Fall holds the row label, and MEZ, WEZ, MMZ and WMZ hold word forms. Most layouts
	/// add four rows labeled '1. Fall' to '4. Fall'; Substantivendung_Rubrum adds one.
	/// </summary>
	private DataTable GetTableData(DataTableType dtType)
	{
		// Starts empty so that appending a null selection through ?. leaves an empty string, not
		// null.
		string value = string.Empty;
		DataTable dataTable = new DataTable();
		dataTable.Columns.Add(new DataColumn("Aktiv", typeof(string)));
		dataTable.Columns.Add(new DataColumn("Passiv", typeof(string)));
		dataTable.Columns.Add(new DataColumn("Fall", typeof(string)));
		dataTable.Columns.Add(new DataColumn("MEZ", typeof(string)));
		dataTable.Columns.Add(new DataColumn("WEZ", typeof(string)));
		dataTable.Columns.Add(new DataColumn("MMZ", typeof(string)));
		dataTable.Columns.Add(new DataColumn("WMZ", typeof(string)));
		switch (dtType)
		{
		case DataTableType.Artikel:
			// Tokens go through ToUpper and words through ToUpperFirstCase, both with
			// UseUpperCase, as in the Personalpronomen and Possessivpronomen layouts.
			dataTable.Rows.Add("<@a1A>".ToUpper(UseUpperCase), "<@a1P>".ToUpper(UseUpperCase), "1. Fall", "der".ToUpperFirstCase(UseUpperCase), "die".ToUpperFirstCase(UseUpperCase), "die".ToUpperFirstCase(UseUpperCase), "die".ToUpperFirstCase(UseUpperCase));
			dataTable.Rows.Add("<@a2A>".ToUpper(UseUpperCase), "<@a2P>".ToUpper(UseUpperCase), "2. Fall", "des".ToUpperFirstCase(UseUpperCase), "der".ToUpperFirstCase(UseUpperCase), "der".ToUpperFirstCase(UseUpperCase), "der".ToUpperFirstCase(UseUpperCase));
			dataTable.Rows.Add("<@a3A>".ToUpper(UseUpperCase), "<@a3P>".ToUpper(UseUpperCase), "3. Fall", "dem".ToUpperFirstCase(UseUpperCase), "der".ToUpperFirstCase(UseUpperCase), "den".ToUpperFirstCase(UseUpperCase), "den".ToUpperFirstCase(UseUpperCase));
			dataTable.Rows.Add("<@a4A>".ToUpper(UseUpperCase), "<@a4P>".ToUpper(UseUpperCase), "4. Fall", "den".ToUpperFirstCase(UseUpperCase), "die".ToUpperFirstCase(UseUpperCase), "die".ToUpperFirstCase(UseUpperCase), "die".ToUpperFirstCase(UseUpperCase));
			break;
		case DataTableType.Pronomenendung:
			// Here the sentinel becomes '-', so the default grid shows '-', '-e', '-es' and so on.
			// With 'mein', MEZ reads mein, meines, meinem, meinen and WEZ reads meine, meiner,
			// meiner, meine. Tokens in this layout skip ToUpper.
			value += PronomenendungSelectedItem?.Replace("nur Platzhalter einfügen", "-");
			dataTable.Rows.Add("<@P1A>", "<@P1P>", "1. Fall", value, value + "e", value + "e", value + "e");
			dataTable.Rows.Add("<@P2A>", "<@P2P>", "2. Fall", value + "es", value + "er", value + "er", value + "er");
			dataTable.Rows.Add("<@P3A>", "<@P3P>", "3. Fall", value + "em", value + "er", value + "en", value + "en");
			dataTable.Rows.Add("<@P4A>", "<@P4P>", "4. Fall", value + "en", value + "e", value + "e", value + "e");
			break;
		case DataTableType.Personalpronomen:
			dataTable.Rows.Add("<@pp1A>".ToUpper(UseUpperCase), "<@pp1P>".ToUpper(UseUpperCase), "1. Fall", "er".ToUpperFirstCase(UseUpperCase), "sie".ToUpperFirstCase(UseUpperCase), "sie".ToUpperFirstCase(UseUpperCase), "sie".ToUpperFirstCase(UseUpperCase));
			dataTable.Rows.Add("<@pp2A>".ToUpper(UseUpperCase), "<@pp2P>".ToUpper(UseUpperCase), "2. Fall", "seiner".ToUpperFirstCase(UseUpperCase), "ihrer".ToUpperFirstCase(UseUpperCase), "ihrer".ToUpperFirstCase(UseUpperCase), "ihrer".ToUpperFirstCase(UseUpperCase));
			dataTable.Rows.Add("<@pp3A>".ToUpper(UseUpperCase), "<@pp3P>".ToUpper(UseUpperCase), "3. Fall", "ihm".ToUpperFirstCase(UseUpperCase), "ihr".ToUpperFirstCase(UseUpperCase), "ihnen".ToUpperFirstCase(UseUpperCase), "ihnen".ToUpperFirstCase(UseUpperCase));
			dataTable.Rows.Add("<@pp4A>".ToUpper(UseUpperCase), "<@pp4P>".ToUpper(UseUpperCase), "4. Fall", "ihn".ToUpperFirstCase(UseUpperCase), "sie".ToUpperFirstCase(UseUpperCase), "sie".ToUpperFirstCase(UseUpperCase), "sie".ToUpperFirstCase(UseUpperCase));
			break;
		case DataTableType.Substantivendung:
		{
			// The sentinel becomes empty. An empty word matches none of the suffix tests below, so
			// the else branch fills every form cell with empty strings.
			value += SubstantivendungSelectedItem?.Replace("nur Platzhalter einfügen", "");
			// Branch order matters: 'ge' is tested before the general 'e', and 'dant' before 't'.
			// Kollege loses its last letter to become Kolleg, so row 1 reads Kollege, Kollegin,
			// Kollegen, Kolleginnen.
			if (value.EndsWith("ge"))
			{
				value = value.Substring(0, value.Length - 1);
				dataTable.Rows.Add("<@S1A>", "<@S1P>", "1. Fall", value + "e", value + "in", value + "en", value + "innen");
				dataTable.Rows.Add("<@S2A>", "<@S2P>", "2. Fall", value + "en", value + "in", value + "en", value + "innen");
				dataTable.Rows.Add("<@S3A>", "<@S3P>", "3. Fall", value + "en", value + "in", value + "en", value + "innen");
				dataTable.Rows.Add("<@S4A>", "<@S4P>", "4. Fall", value + "en", value + "in", value + "en", value + "innen");
			}
			else if (value.EndsWith("dant"))
			{
				// Mandant matches here: row 1 reads Mandant, Mandantin, Mandanten, Mandantinnen,
				// and the later rows add 'en' in MEZ.
				dataTable.Rows.Add("<@S1A>", "<@S1P>", "1. Fall", value, value + "in", value + "en", value + "innen");
				dataTable.Rows.Add("<@S2A>", "<@S2P>", "2. Fall", value + "en", value + "in", value + "en", value + "innen");
				dataTable.Rows.Add("<@S3A>", "<@S3P>", "3. Fall", value + "en", value + "in", value + "en", value + "innen");
				dataTable.Rows.Add("<@S4A>", "<@S4P>", "4. Fall", value + "en", value + "in", value + "en", value + "innen");
			}
			else if (value.EndsWith("e"))
			{
				// Beklagte: row 1 gives Beklagte, Beklagte, Beklagten, Beklagten. Rows 2 and 3 add
				// 'n' in every cell, and row 4 leaves WEZ unchanged.
				dataTable.Rows.Add("<@S1A>", "<@S1P>", "1. Fall", value, value, value + "n", value + "n");
				dataTable.Rows.Add("<@S2A>", "<@S2P>", "2. Fall", value + "n", value + "n", value + "n", value + "n");
				dataTable.Rows.Add("<@S3A>", "<@S3P>", "3. Fall", value + "n", value + "n", value + "n", value + "n");
				dataTable.Rows.Add("<@S4A>", "<@S4P>", "4. Fall", value + "n", value, value + "n", value + "n");
			}
			else if (value.EndsWith("er"))
			{
				// Kläger: row 1 gives Kläger, Klägerin, Kläger, Klägerinnen. Row 2 has Klägers in
				// MEZ, and row 3 has Klägern in MMZ.
				dataTable.Rows.Add("<@S1A>", "<@S1P>", "1. Fall", value, value + "in", value, value + "innen");
				dataTable.Rows.Add("<@S2A>", "<@S2P>", "2. Fall", value + "s", value + "in", value, value + "innen");
				dataTable.Rows.Add("<@S3A>", "<@S3P>", "3. Fall", value, value + "in", value + "n", value + "innen");
				dataTable.Rows.Add("<@S4A>", "<@S4P>", "4. Fall", value, value + "in", value, value + "innen");
			}
			else if (value.EndsWith("t"))
			{
				// Replace swaps every lowercase 'a' for 'ä' before the suffix is added. Anwalt
				// becomes Anwält, so row 1 reads Anwalt, Anwältin, Anwälte, Anwältinnen, and row 2
				// has Anwalts in MEZ.
				dataTable.Rows.Add("<@S1A>", "<@S1P>", "1. Fall", value, value.Replace("a", "ä") + "in", value.Replace("a", "ä") + "e", value.Replace("a", "ä") + "innen");
				dataTable.Rows.Add("<@S2A>", "<@S2P>", "2. Fall", value + "s", value.Replace("a", "ä") + "in", value.Replace("a", "ä") + "e", value.Replace("a", "ä") + "innen");
				dataTable.Rows.Add("<@S3A>", "<@S3P>", "3. Fall", value, value.Replace("a", "ä") + "in", value.Replace("a", "ä") + "en", value.Replace("a", "ä") + "innen");
				dataTable.Rows.Add("<@S4A>", "<@S4P>", "4. Fall", value, value.Replace("a", "ä") + "in", value.Replace("a", "ä") + "e", value.Replace("a", "ä") + "innen");
			}
			else
			{
				// A word with no matched ending, and the empty sentinel, is copied unchanged into
				// every form cell.
				dataTable.Rows.Add("<@S1A>", "<@S1P>", "1. Fall", value, value, value, value);
				dataTable.Rows.Add("<@S2A>", "<@S2P>", "2. Fall", value, value, value, value);
				dataTable.Rows.Add("<@S3A>", "<@S3P>", "3. Fall", value, value, value, value);
				dataTable.Rows.Add("<@S4A>", "<@S4P>", "4. Fall", value, value, value, value);
			}
			break;
		}
		case DataTableType.Possessivpronomen:
			// The sentinel never appears in ListPossessivpronomen, so this Replace leaves list
			// values as they are. The matching below is exact and case-sensitive.
			value += PossessivpronomenSelectedItem?.Replace("nur Platzhalter einfügen", "");
			if (value == "männlich")
			{
				dataTable.Rows.Add("<@ps11A>".ToUpper(UseUpperCase), "<@ps11P>".ToUpper(UseUpperCase), "1. Fall", "sein".ToUpperFirstCase(UseUpperCase), "ihr".ToUpperFirstCase(UseUpperCase), "ihr".ToUpperFirstCase(UseUpperCase), "ihr".ToUpperFirstCase(UseUpperCase));
				dataTable.Rows.Add("<@ps21A>".ToUpper(UseUpperCase), "<@ps21P>".ToUpper(UseUpperCase), "2. Fall", "seines".ToUpperFirstCase(UseUpperCase), "ihres".ToUpperFirstCase(UseUpperCase), "ihres".ToUpperFirstCase(UseUpperCase), "ihres".ToUpperFirstCase(UseUpperCase));
				dataTable.Rows.Add("<@ps31A>".ToUpper(UseUpperCase), "<@ps31P>".ToUpper(UseUpperCase), "3. Fall", "seinem".ToUpperFirstCase(UseUpperCase), "ihrem".ToUpperFirstCase(UseUpperCase), "ihrem".ToUpperFirstCase(UseUpperCase), "ihrem".ToUpperFirstCase(UseUpperCase));
				dataTable.Rows.Add("<@ps41A>".ToUpper(UseUpperCase), "<@ps41P>".ToUpper(UseUpperCase), "4. Fall", "seinen".ToUpperFirstCase(UseUpperCase), "ihren".ToUpperFirstCase(UseUpperCase), "ihren".ToUpperFirstCase(UseUpperCase), "ihren".ToUpperFirstCase(UseUpperCase));
			}
			else if (value == "weiblich")
			{
				dataTable.Rows.Add("<@ps12A>".ToUpper(UseUpperCase), "<@ps12P>".ToUpper(UseUpperCase), "1. Fall", "seine".ToUpperFirstCase(UseUpperCase), "ihre".ToUpperFirstCase(UseUpperCase), "ihre".ToUpperFirstCase(UseUpperCase), "ihre".ToUpperFirstCase(UseUpperCase));
				dataTable.Rows.Add("<@ps22A>".ToUpper(UseUpperCase), "<@ps22P>".ToUpper(UseUpperCase), "2. Fall", "seiner".ToUpperFirstCase(UseUpperCase), "ihrer".ToUpperFirstCase(UseUpperCase), "ihrer".ToUpperFirstCase(UseUpperCase), "ihrer".ToUpperFirstCase(UseUpperCase));
				dataTable.Rows.Add("<@ps32A>".ToUpper(UseUpperCase), "<@ps32P>".ToUpper(UseUpperCase), "3. Fall", "seiner".ToUpperFirstCase(UseUpperCase), "ihrer".ToUpperFirstCase(UseUpperCase), "ihrer".ToUpperFirstCase(UseUpperCase), "ihrer".ToUpperFirstCase(UseUpperCase));
				dataTable.Rows.Add("<@ps42A>".ToUpper(UseUpperCase), "<@ps42P>".ToUpper(UseUpperCase), "4. Fall", "seine".ToUpperFirstCase(UseUpperCase), "ihre".ToUpperFirstCase(UseUpperCase), "ihre".ToUpperFirstCase(UseUpperCase), "ihre".ToUpperFirstCase(UseUpperCase));
			}
			else if (value == "sächlich")
			{
				dataTable.Rows.Add("<@ps13A>".ToUpper(UseUpperCase), "<@ps13P>".ToUpper(UseUpperCase), "1. Fall", "sein".ToUpperFirstCase(UseUpperCase), "ihr".ToUpperFirstCase(UseUpperCase), "ihr".ToUpperFirstCase(UseUpperCase), "ihr".ToUpperFirstCase(UseUpperCase));
				dataTable.Rows.Add("<@ps23A>".ToUpper(UseUpperCase), "<@ps23P>".ToUpper(UseUpperCase), "2. Fall", "seines".ToUpperFirstCase(UseUpperCase), "ihres".ToUpperFirstCase(UseUpperCase), "ihres".ToUpperFirstCase(UseUpperCase), "ihres".ToUpperFirstCase(UseUpperCase));
				dataTable.Rows.Add("<@ps33A>".ToUpper(UseUpperCase), "<@ps33P>".ToUpper(UseUpperCase), "3. Fall", "seinem".ToUpperFirstCase(UseUpperCase), "ihrem".ToUpperFirstCase(UseUpperCase), "ihrem".ToUpperFirstCase(UseUpperCase), "ihrem".ToUpperFirstCase(UseUpperCase));
				dataTable.Rows.Add("<@ps43A>".ToUpper(UseUpperCase), "<@ps43P>".ToUpper(UseUpperCase), "4. Fall", "sein".ToUpperFirstCase(UseUpperCase), "ihr".ToUpperFirstCase(UseUpperCase), "ihr".ToUpperFirstCase(UseUpperCase), "ihr".ToUpperFirstCase(UseUpperCase));
			}
			else if (value == "Mehrzahl")
			{
				dataTable.Rows.Add("<@ps14A>".ToUpper(UseUpperCase), "<@ps14P>".ToUpper(UseUpperCase), "1. Fall", "seine".ToUpperFirstCase(UseUpperCase), "ihre".ToUpperFirstCase(UseUpperCase), "ihre".ToUpperFirstCase(UseUpperCase), "ihre".ToUpperFirstCase(UseUpperCase));
				dataTable.Rows.Add("<@ps24A>".ToUpper(UseUpperCase), "<@ps24P>".ToUpper(UseUpperCase), "2. Fall", "seiner".ToUpperFirstCase(UseUpperCase), "ihrer".ToUpperFirstCase(UseUpperCase), "ihrer".ToUpperFirstCase(UseUpperCase), "ihrer".ToUpperFirstCase(UseUpperCase));
				dataTable.Rows.Add("<@ps34A>".ToUpper(UseUpperCase), "<@ps34P>".ToUpper(UseUpperCase), "3. Fall", "seinen".ToUpperFirstCase(UseUpperCase), "ihren".ToUpperFirstCase(UseUpperCase), "ihren".ToUpperFirstCase(UseUpperCase), "ihren".ToUpperFirstCase(UseUpperCase));
				dataTable.Rows.Add("<@ps44A>".ToUpper(UseUpperCase), "<@ps44P>".ToUpper(UseUpperCase), "4. Fall", "seine".ToUpperFirstCase(UseUpperCase), "ihre".ToUpperFirstCase(UseUpperCase), "ihre".ToUpperFirstCase(UseUpperCase), "ihre".ToUpperFirstCase(UseUpperCase));
			}
			break;
		case DataTableType.Substantivendung_Rubrum:
			value += SubstantivendungRubrumSelectedItem?.Replace("nur Platzhalter einfügen", "");
			// A non-empty word yields one row whose MEZ cell adds 'r': Beklagte becomes Beklagter,
			// and the other form cells keep Beklagte. The sentinel yields one row with empty form
			// cells.
			if (!string.IsNullOrEmpty(value))
			{
				dataTable.Rows.Add("<@NA>", "<@NP>", "1. Fall", value + "r", value, value, value);
			}
			else
			{
				dataTable.Rows.Add("<@NA>", "<@NP>", "1. Fall", "", "", "", "");
			}
			break;
		}
		return dataTable;
	}

	/// <summary>
	/// Rebuilds DataTableEndungen for the selected tab and turns on that tab's flags. Resetting the
	/// flags is left to the TabControlSelectedItem setter. This method raises no notifications, so
	/// each caller raises DataTableEndungen afterwards. With no tab selected, nothing happens.
	/// </summary>
	private void FillDataTable()
	{
		if (tabControlSelectedItem != null)
		{
			// Matches the tab's Name literally; a tab with any other name falls into default.
			switch (tabControlSelectedItem.Name)
			{
			case "Artikel":
				DataTableEndungen = GetTableData(DataTableType.Artikel);
				UpperLowerCase = true;
				break;
			case "Pronomenendung":
				DataTableEndungen = GetTableData(DataTableType.Pronomenendung);
				PronomenendungVisible = true;
				break;
			case "Personalpronomen":
				DataTableEndungen = GetTableData(DataTableType.Personalpronomen);
				UpperLowerCase = true;
				break;
			case "Substantivendung":
				DataTableEndungen = GetTableData(DataTableType.Substantivendung);
				SubstantivendungVisible = true;
				break;
			case "Possessivpronomen":
				DataTableEndungen = GetTableData(DataTableType.Possessivpronomen);
				UpperLowerCase = true;
				PossessivpronomenVisible = true;
				break;
			case "Substantivendung_Rubrum":
				DataTableEndungen = GetTableData(DataTableType.Substantivendung_Rubrum);
				SubstantivendungRubrumVisible = true;
				break;
			default:
				// An unknown tab name clears the existing table in place instead of replacing it.
				DataTableEndungen.Clear();
				break;
			}
		}
	}

	private void InitCommands()
	{
		CloseWindowCommand = new RelayCommand<Window>(CloseWindow);
		CancelWindowCommand = new RelayCommand<Window>(CancelWindow);
		EnterComboBoxCommand = new RelayCommand<RaComboBoxEx>(EnterComboBox);
		SelectionChangedCommand = new RelayCommand<RaComboBoxEx>(SelectionChanged);
		CellMouseUpCommand = new RelayCommand<XamDataGrid>(CellMouseUp);
	}

	/// <summary>
	/// Adopts the text typed into a combo box as the new word, but only on the Substantivendung and
	/// Substantivendung_Rubrum tabs. Substantivendung accepts text ending in 'e' or 'er'; the
	/// Rubrum tab accepts 'ene' or 'te'. Rejected text gets a modal message naming it, and nothing
	/// changes. Accepted text sets the selected item, which rebuilds the grid, and is joined with
	/// PlatzhalterPartII. The drop-down is closed in every case, on any tab.
	/// </summary>
	private void EnterComboBox(RaComboBoxEx comboBoxEx)
	{
		if (comboBoxEx != null)
		{
			if (SubstantivendungVisible)
			{
				// For example, Richter is accepted and later built by the 'er' branch of
				// GetTableData, while Zeugin is rejected.
				if (comboBoxEx.Text.EndsWith("e") || comboBoxEx.Text.EndsWith("er"))
				{
					SubstantivendungSelectedItem = comboBoxEx.Text;
					Vorschau = "Vorschau: " + SubstantivendungSelectedItem + PlatzhalterPartII;
					Platzhalter = SubstantivendungSelectedItem + PlatzhalterPartII;
				}
				else
				{
					new MessageDialog(OwnerHandle, DialogType.Ok, "Endungsplatzhalter", "'" + comboBoxEx.Text + "' kann nicht mit einem Endungsplatzhalter versehen werden!", 200, 400).ShowDialog();
				}
			}
			else if (SubstantivendungRubrumVisible)
			{
				if (comboBoxEx.Text.EndsWith("ene") || comboBoxEx.Text.EndsWith("te"))
				{
					SubstantivendungRubrumSelectedItem = comboBoxEx.Text;
					Vorschau = "Vorschau: " + SubstantivendungRubrumSelectedItem + PlatzhalterPartII;
					Platzhalter = SubstantivendungRubrumSelectedItem + PlatzhalterPartII;
				}
				else
				{
					new MessageDialog(OwnerHandle, DialogType.Ok, "Endungsplatzhalter", "'" + comboBoxEx.Text + "' kann nicht mit einem Endungsplatzhalter versehen werden!", 200, 400).ShowDialog();
				}
			}
			comboBoxEx.IsDropDownOpen = false;
		}
	}

	private void SelectionChanged(RaComboBoxEx comboBoxEx)
	{
		if (comboBoxEx != null)
		{
			if (PronomenendungVisible)
			{
				Vorschau = "Vorschau: " + PronomenendungSelectedItem?.Replace("nur Platzhalter einfügen", "") + PlatzhalterPartII;
				Platzhalter = PronomenendungSelectedItem?.Replace("nur Platzhalter einfügen", "") + PlatzhalterPartII;
			}
			else if (SubstantivendungVisible)
			{
				Vorschau = "Vorschau: " + SubstantivendungSelectedItem?.Replace("nur Platzhalter einfügen", "") + PlatzhalterPartII;
				Platzhalter = SubstantivendungSelectedItem?.Replace("nur Platzhalter einfügen", "") + PlatzhalterPartII;
			}
			else if (SubstantivendungRubrumVisible)
			{
				Vorschau = "Vorschau: " + SubstantivendungRubrumSelectedItem?.Replace("nur Platzhalter einfügen", "") + PlatzhalterPartII;
				Platzhalter = SubstantivendungRubrumSelectedItem?.Replace("nur Platzhalter einfügen", "") + PlatzhalterPartII;
			}
			else
			{
				// Tabs with no word combo use only the stored cell text. This includes
				// Possessivpronomen, whose flag is not tested here.
				Vorschau = "Vorschau: " + PlatzhalterPartII;
				Platzhalter = PlatzhalterPartII;
			}
		}
	}

	private void CellMouseUp(XamDataGrid xamDataGrid)
	{
		if (xamDataGrid.ActiveCell == null)
		{
			return;
		}
		Cell activeCell = xamDataGrid.ActiveCell;
		// Every column is treated alike, so a click in Fall or in a form column composes that text
		// rather than a token.
		if (activeCell.IsSelected)
		{
			if (PronomenendungVisible)
			{
				Vorschau = "Vorschau: " + PronomenendungSelectedItem?.Replace("nur Platzhalter einfügen", "") + activeCell.ConvertedValue.ToString();
				Platzhalter = PronomenendungSelectedItem?.Replace("nur Platzhalter einfügen", "") + activeCell.ConvertedValue.ToString();
			}
			else if (SubstantivendungVisible)
			{
				Vorschau = "Vorschau: " + SubstantivendungSelectedItem?.Replace("nur Platzhalter einfügen", "") + activeCell.ConvertedValue.ToString();
				Platzhalter = SubstantivendungSelectedItem?.Replace("nur Platzhalter einfügen", "") + activeCell.ConvertedValue.ToString();
			}
			else if (SubstantivendungRubrumVisible)
			{
				Vorschau = "Vorschau: " + SubstantivendungRubrumSelectedItem?.Replace("nur Platzhalter einfügen", "") + activeCell.ConvertedValue.ToString();
				Platzhalter = SubstantivendungRubrumSelectedItem?.Replace("nur Platzhalter einfügen", "") + activeCell.ConvertedValue.ToString();
			}
			else
			{
				// Same fall-through as in SelectionChanged: the Artikel, Personalpronomen and
				// Possessivpronomen tabs use the cell text alone.
				Vorschau = "Vorschau: " + activeCell.ConvertedValue.ToString();
				Platzhalter = activeCell.ConvertedValue.ToString();
			}
			// Stored after composing, so a later SelectionChanged or EnterComboBox pairs the next
			// combo word with this cell.
			PlatzhalterPartII = activeCell.ConvertedValue.ToString();
		}
		else
		{
			Vorschau = string.Empty;
			Platzhalter = activeCell.ConvertedValue.ToString();
		}
	}

	/// <summary>
	/// DialogResult is set before Close so that ShowDialog returns true to the caller.
	/// </summary>
	private void CloseWindow(Window window)
	{
		if (window != null)
		{
			window.DialogResult = true;
			window.Close();
		}
	}

	/// <summary>
	/// Same as CloseWindow, but ShowDialog returns false.
	/// </summary>
	private void CancelWindow(Window window)
	{
		if (window != null)
		{
			window.DialogResult = false;
			window.Close();
		}
	}

	/// <summary>
	/// Public so that the setters can raise notifications for auto-properties. The name string must
	/// match the property name exactly for bindings to refresh.
	/// </summary>
	public void NotifyPropertyChanged(string propertyName)
	{
		this.PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
	}
}
