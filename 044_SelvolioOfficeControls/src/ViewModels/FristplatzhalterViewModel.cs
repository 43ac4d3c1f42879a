/*
 * Collects a deadline number and formatting flags in a dialog and turns them into a placeholder
 * string that wraps "^Frist" plus the number in marker tokens. The close and cancel commands end
 * the window with DialogResult true or false, so the caller can decide whether to read
 * Fristplatzhalter.
 */
using GalaSoft.MvvmLight.Command;
using Selvolio.Office.Controls.Classes;
using System;
using System.Windows;

namespace Selvolio.Office.Controls.ViewModels
{
    public class FristplatzhalterViewModel : ViewModelBase
    {
        public RelayCommand<Window> CloseWindowCommand { get; private set; }

        public RelayCommand<Window> CancelWindowCommand { get; private set; }

        private int frist;
        public int Frist
        {
            get { return frist; }
            set { SetProperty(ref frist, value, "Frist"); }
        }

        public string Fristplatzhalter
        {
            get
            {
                var start = String.Empty;
                var end = String.Empty;

                if (isBold)
                {
                    start += "@BOLD_START@";
                    end += "@BOLD_END@";
                }

                if (isItalic)
                {
                    start += "@ITALIC_START@";
                    end += "@ITALIC_END@";
                }

                if (isUnderlined)
                {
                    start += "@UNDERLINE_START@";
                    end += "@UNDERLINE_END@";
                }

                if (isCentered)
                {
                    start += "@CENTER_FRIST@";
                }

                return start + "^Frist" + frist.ToString() + end;
            }
        }

        private bool isBold;
        public bool IsBold
        {
            get { return isBold; }
            set { SetProperty(ref isBold, value, "IsBold"); }
        }

        private bool isItalic;
        public bool IsItalic
        {
            get { return isItalic; }
            set { SetProperty(ref isItalic, value, "IsItalic"); }
        }

        private bool isUnderlined;
        public bool IsUnderlined
        {
            get { return isUnderlined; }
            set { SetProperty(ref isUnderlined, value, "IsUnderlined"); }
        }

        private bool isCentered;
        public bool IsCentered
        {
            get { return isCentered; }
            set { SetProperty(ref isCentered, value, "IsCentered"); }
        }

        public FristplatzhalterViewModel()
        {
            InitCommands();
        }

        private void InitCommands()
        {
            CloseWindowCommand = new RelayCommand<Window>(CloseWindow);
            CancelWindowCommand = new RelayCommand<Window>(CancelWindow);
        }

        /// <summary>
        /// A null window is ignored. Otherwise DialogResult true marks acceptance before the window
        /// closes; WPF only allows DialogResult on a window opened with ShowDialog.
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
        /// Works like CloseWindow but sets DialogResult to false, so the caller sees the dialog as
        /// cancelled.
        /// </summary>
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
