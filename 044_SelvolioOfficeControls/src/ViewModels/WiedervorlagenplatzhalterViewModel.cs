using galvolin.stm;
using galvolin.stm.Sachbearbeiter;
using GalaSoft.MvvmLight.Command;
using Selvolio.Office.Controls.Classes;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows;
using System.Xml.Linq;
using galvolin.common.ramain;

namespace Selvolio.Office.Controls.ViewModels
{
	/// <summary>
	/// ViewModel für die Verwaltung der Wiedervorlagenplatzhalter.
	/// </summary>
	public class WiedervorlagenplatzhalterViewModel : ViewModelBase
	{
		#region commands
		/// <summary>
		/// Befehl zum Schließen des Fensters.
		/// </summary>
		public RelayCommand<Window> CloseWindowCommand { get; private set; }

		/// <summary>
		/// Befehl zum Abbrechen des Fensters.
		/// </summary>
		public RelayCommand<Window> CancelWindowCommand { get; private set; }
		
		/// <summary>
		/// Befehl für die Verarbeitung der SelectionChanged-Ereignisse.
		/// </summary>
		public RelayCommand<object> SelectionChangedCommand { get; private set; }
		#endregion commands

		#region properties
		private string preview;
		/// <summary>
		/// Ein Platzhalter-Vorschau.
		/// </summary>
		public string Preview
		{
			get { return preview; }
			set { SetProperty(ref preview, value); }
		}

		private string tage;
		/// <summary>
		/// Gibt die Anzahl der Tage an.
		/// </summary>
		public string Tage
		{
			get
			{
                // A null or empty value is replaced by "1" on the first read, so the preview
                // always has a number of days. The getter raises PropertyChanged itself in this
                // case.
                if (string.IsNullOrEmpty(tage))
				{
                    SetProperty(ref tage, "1");
                }
				return tage;
            }
			set
			{
				// Input that is not numeric is dropped and the old value stays. The preview is
				// still rebuilt either way.
				if (value.IsNumeric())
				{
					SetProperty(ref tage, value);
                }
				SelectionChanged(this);
			}
		}

		private bool checkBoxSbIsEnabled;
		/// <summary>
		/// Gibt an, ob der CheckBox-Sachbearbeiter aktiviert ist.
		/// </summary>
		public bool CheckBoxSbIsEnabled
		{
			get { return checkBoxSbIsEnabled; }
			set
			{
				SetProperty(ref checkBoxSbIsEnabled, value);
				// The checkbox and the clerk list are mutually exclusive, so turning one on
				// disables the other.
				ListSbIsEnabled = !value;
				SelectionChanged(this);
			}
		}

		private bool listSbIsEnabled;
		/// <summary>
		/// Gibt an, ob die List-Sachbearbeiter aktiviert ist.
		/// </summary>
		public bool ListSbIsEnabled
		{
			get { return listSbIsEnabled; }
			set { SetProperty(ref listSbIsEnabled, value); }
		}
		/// <summary>
		/// Eine Liste für Wiedervorlagenrhythmen.
		/// </summary>
		public List<string> ListRhythmus
		{
			get
			{
				// A new list is built on every read. Only the first letter of the chosen entry
				// goes into the preview, so "e" stands for "einmalig".
				return new List<string> { "einmalig", "täglich", "wöchentlich", "monatlich", "vierteljährlich", "halbjährlich", "jährlich" };
			}
		}

		/// <summary>
        /// Der ausgewählte Wiedervorlagenrhythmus.
        /// </summary>
        public string SelectedRhythmus { get; set; }

        /// <summary>
		/// Eine Liste für Wiedervorlageräume.
		/// </summary>
        public List<string> ListZeitraum
		{
			get
			{
                return new List<string> { "Tag", "Woche", "Monat", "Vierteljahr", "Jahr" };
            }
		}

		/// <summary>
        /// Der ausgewählte Wiedervorlageraum.
        /// </summary>
        public string SelectedZeitraum { get; set; }
		
		/// <summary>
		/// Eine Liste für Wiedervorlagegründe.
		/// </summary>
        public List<string> ListWVGruende
		{
			get
			{
				List<string> list = new List<string>();

                // Every read of this property loads the reasons again and overwrites
                // SelectedGrund.
                var wvGruende = new galvolin.stm.colwvgruende();
                wvGruende.bWVGrundEinlesen = false;

                wvGruende.DatenEinlesen();

				if (wvGruende.Count > 0)
				{
                    foreach (galvolin.stm.clsWVGrund wvgrund in wvGruende)
                    {
                        string wvText = wvgrund.sWVGrundText.Replace("\0", string.Empty);
						if(wvText.Length != 0)
						{
                            // A single-character text is skipped when it is "+", "╚" or "È".
                            // Longer texts and other single characters are kept.
                            if (wvText.Length > 1 || (wvText != "+" && wvText != "╚" && wvText != "È"))
                            {
                                // Only reason numbers up to 99 are listed, as "<number>. <text>".
                                // The preview later reads the number back by splitting at the
                                // first dot.
                                if (wvgrund.lWVNummer <= 99)
                                {
                                    string item = wvgrund.lWVNummer + ". " + wvgrund.sWVGrundText;
                                    list.Add(item);
                                }
                            }
						}
                    }
				}
                // First() throws when no reason passes the filters, so the list must never end up
                // empty.
                SelectedGrund = list.First();

                return list;
            }
		}
        /// <summary>
        /// Der ausgewählte Wiedervorlagegrund.
        /// </summary>
        public string SelectedGrund { get; set; }

		/// <summary>
        /// Eine Liste für Sachbearbeiter.
        /// </summary>
        public List<string> ListSachbearbeiter
		{
			get{
				List<string> list = new List<string>();
                // When no document clerk is set, the search is treated as already finished and the
                // first entry is selected instead.
                bool sbFound = DocumentSachbearbeiter.Length == 0;

				// Reads the clerks from standard\sbtermin.xml under the data path. The cast to int
				// throws when a "Benutzernummer" attribute is missing or not numeric.
				foreach (clsSachbearbeiter sb in (from x in XDocument.Load(Path.Combine(RARuntime.Instance.RAPlatz.sDatPath, "standard", "sbtermin.xml")).Root.Elements("Sachbearbeiter")
													   select new clsSachbearbeiter
													   {
														   Vorname = (string)x.Attribute("Vorname"),
														   Name = (string)x.Attribute("Name"),
														   Key = (string)x.Attribute("Kuerzel"),
														   iBenutzerNr = (int)x.Attribute("Benutzernummer")
													   }).ToList())
				{
					// Entries are tab-separated as key, first name and name. The preview splits at
					// the tab to get the key back.
					list.Add(sb.Key + "\t" + sb.Vorname + "\t" + sb.Name);
                    if (!sbFound && DocumentSachbearbeiter == sb.Key)
                    {
                        sbFound = true;
                        SelectedSacharbeiter = sb.Key + "\t" + sb.Vorname + "\t" + sb.Name;
                    }
                }
                // Reading this list always switches the clerk checkbox on, and with it the list
                // off. As a side effect this triggers a preview update.
                CheckBoxSbIsEnabled = true;
                if (string.IsNullOrEmpty(SelectedSacharbeiter))
				{
                    // First() throws when the XML file lists no clerks.
                    SelectedSacharbeiter = list.First();
                }
                return list;
            }
		}

        /// <summary>
        /// Der ausgewählte Sachbearbeiter.
        /// </summary>
        public string SelectedSacharbeiter { get; set; }
        
        /// <summary>
        /// Die ausgewählte Dokumentensachbearbeiter.
        /// </summary>
        public string DocumentSachbearbeiter { get; set; }
        #endregion properties
        #region constructor
        /// <summary>
		/// Konstruktor für WiedervorlagenplatzhalterViewModel.
		/// </summary>
		public WiedervorlagenplatzhalterViewModel()
		{
			InitCommands();
		}
        #endregion constructor

        #region commands
        /// <summary>
		/// Initialisiert die Befehle.
		/// </summary>
		private void InitCommands()
		{
			CloseWindowCommand = new RelayCommand<Window>(CloseWindow);
			CancelWindowCommand = new RelayCommand<Window>(CancelWindow);
            SelectionChangedCommand = new RelayCommand<object>(SelectionChanged);
        }

		/// <summary>
        /// Verarbeitet die SelectionChanged-Ereignisse.
        /// </summary>
        /// <param name="sender">Das Auslöseobjekt.</param>
        private void SelectionChanged(object sender)
		{
            // Builds the placeholder as <WVauto-rhythm-days+period-reason[-clerk]>. For example,
            // "wöchentlich", 2 days, "Woche", reason "5. …" and clerk key "AB" with the checkbox
            // off give <WVauto-w-2w-5-AB>. SelectedGrund must already be set, otherwise Split
            // throws.
            Preview = "<WVauto-"
                + (!string.IsNullOrEmpty(SelectedRhythmus) ? SelectedRhythmus.Substring(0, 1) : "e") + "-"
                + Tage + (!string.IsNullOrEmpty(SelectedZeitraum) ? SelectedZeitraum.Substring(0, 1).ToLower() : "t") + "-"
                + SelectedGrund.Split('.')[0]
                + (!CheckBoxSbIsEnabled ? "-" + SelectedSacharbeiter.Split(Convert.ToChar(9))[0].Trim() : string.Empty) + ">";
        }

		/// <summary>
        /// Schließt das Fenster.
        /// </summary>
        /// <param name="window">Das zu schließende Fenster.</param>
        private void CloseWindow(Window window)
		{
			if (window != null)
			{
				window.DialogResult = true;
				window.Close();
			}
		}

		/// <summary>
        /// Bricht das Fenster ab.
        /// </summary>
        /// <param name="window">Das abzubrechende Fenster.</param>
        private void CancelWindow(Window window)
		{
			if (window != null)
			{
				window.DialogResult = false;
				window.Close();
			}
		}
        #endregion commands
    }
}
