/*
 * View model for picking participants for a case file. A file number typed into a text box is
 * normalised to the "digits/digits" form and, when it matches CASEFILE_PATTERN, loaded through
 * clsAktenroutinen. Assigning Akte also sets Aktenkurzbezeichnung. A separate command adds the
 * address box text to a party tree and clears the box, and two commands close the window with a
 * result.
 */
using System;

using System.Windows;
using System.Windows.Controls;
using GalaSoft.MvvmLight.Command;
using Selvolio.Office.Controls.Classes;
using galvolin.stm;
using Selvolio.Shared.View.Controls;
using System.Text.RegularExpressions;
using Selvolio.MasterData.View.Controls;
using System.Collections.Generic;

namespace Selvolio.Office.Controls.ViewModels
{
    public class BeteiligtenauswahlViewModel : ViewModelBase
    {
        public RelayCommand<Window> CloseWindowCommand { get; private set; }
        public RelayCommand<Window> CancelWindowCommand { get; private set; }
        public RelayCommand<RaTextBox> EnterCommand { get; private set; }
        public RelayCommand<object> AddCommand { get; private set; }

        private clsAkte akte;
        private string aktenkurzbezeichnung;
        private string akteAdresseName;
        private string briefkopf;
        private Dictionary<string, string> bkList;

        /// <summary>
        /// Unanchored, so any text containing digits, a slash and digits matches, for example
        /// "12/23" or "Az 12/23".
        /// </summary>
        private const string CASEFILE_PATTERN = @"[0-9]{1,}[/][0-9]{1,}";

        public clsAkte Akte
        {
            get => akte;
            set
            {
                SetProperty(ref akte, value, nameof(Akte));

                // A null Akte leaves the previous short description in place.
                if (akte != null)
                {Aktenkurzbezeichnung = akte.sAktenkurzbezeichnung_1; }
                
            }
        }
        public string Aktenkurzbezeichnung
        {
            get => aktenkurzbezeichnung;
            set => SetProperty(ref aktenkurzbezeichnung, value, nameof(Aktenkurzbezeichnung));
        }
        public string AkteAdresseName
        {
            get => akteAdresseName;
            set => SetProperty(ref akteAdresseName, value, nameof(AkteAdresseName));
        }
        public string Briefkopf
        {
            get => briefkopf;
            set => SetProperty(ref briefkopf, value, nameof(Briefkopf));
        }

        public Dictionary<string, string> BkList
        {
            get => bkList;
            set => SetProperty(ref bkList, value, nameof(BkList));
        }

        public BeteiligtenauswahlViewModel()   
        {
            InitCommands();
        }

        private void InitCommands()
        {
            CloseWindowCommand = new RelayCommand<Window>(CloseWindow);
            CancelWindowCommand = new RelayCommand<Window>(CancelWindow);
            EnterCommand = new RelayCommand<RaTextBox>(TextboxEnter);
            AddCommand = new RelayCommand<object>(AdressBoxEnter);
        }

        private void TextboxEnter(RaTextBox textBox)
        {
            String aktennr = textBox.Text;
            // Only the first matching rule applies, checked in the order comma, dot, dash. "12,23"
            // becomes "12/23", and only the first comma is replaced. A zero right after the
            // separator fails these patterns, so "12,05" stays unchanged.
            if(Regex.IsMatch(aktennr, @"[0-9][,][1-9]"))
            {
                aktennr = new Regex(",").Replace(aktennr, "/", 1);
            } 
            else if (Regex.IsMatch(aktennr, @"[0-9][.][1-9]"))
            {
                // Replaces every dot, so "1.2.3" becomes "1/2/3".
                aktennr = aktennr.Replace(".", "/");
            }
            else if (Regex.IsMatch(aktennr, @"[0-9][-][1-9]"))
            {
                // A dash is converted only when no slash exists yet. "12-23" becomes "12/23",
                // while "12/23-1" stays unchanged.
                if (!aktennr.Contains("/"))
                {
                    aktennr = new Regex("-").Replace(aktennr, "/", 1);
                }
            }
            textBox.Text = aktennr;
            GetAkte(textBox.Text);

        }

        public void GetAkte(string aktennummer)
        {
            // The typed text is kept even when it is not a file number. Empty text clears Akte,
            // and text that does not match leaves Akte unchanged.
            AkteAdresseName = aktennummer;

            if (string.IsNullOrEmpty(AkteAdresseName))
            {
                Akte = null;
                return;
            }

            if (Regex.IsMatch(AkteAdresseName, CASEFILE_PATTERN))
            {
                clsAktenroutinen clsAkroutine = new clsAktenroutinen();
                // The lookup result is assigned directly, so a null result clears Akte without
                // touching the short description.
                Akte = clsAkroutine.getakte_net(AkteAdresseName, clsAktenroutinen.raEnumlleseart.kompLesenAlleNichtAbgelegte, true);
            }
        }

        /// <summary>
        /// Enter in der AdresseBox, fuehrt die AdressSuche aus.
        /// </summary>
        /// <param name="parameter"></param>
        private void AdressBoxEnter(object parameter)
        {
            // The parameter must be a Tuple<object,object> holding the text box first and the
            // RaPartyTree second; any other shape throws on the casts.
            Tuple<object, object> tupleReceived = (Tuple<object, object>)parameter;

            RaTextBox textBox = (RaTextBox)tupleReceived.Item1;
            RaPartyTree partyTree = (RaPartyTree)tupleReceived.Item2;

            if (!string.IsNullOrEmpty(textBox.Text))
            {
                partyTree.AddParticipant(textBox.Text, partyTree);
            }

            // Cleared in every case, including when it was already empty.
            textBox.Text = string.Empty;

        }

        private void CloseWindow(Window window)
        {
            if (window != null)
            {
                // True signals confirmation to the ShowDialog caller, and CancelWindow signals
                // false. A null window does nothing.
                window.DialogResult = true;
                window.Close();
            }
        }

        private void CancelWindow(Window window)
        {
            if (window != null)
            {
                window.DialogResult = false;
                window.Close();
            }
        }
    }
}
