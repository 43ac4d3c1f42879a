/*
 * Holds one chosen greeting value for a dialog. The close command returns DialogResult true and
 * the cancel command returns false; in both cases a null window parameter leaves the dialog
 * untouched.
 */
using GalaSoft.MvvmLight.Command;
using Selvolio.Office.Controls.Classes;
using System.Windows;

namespace Selvolio.Office.Controls.ViewModels
{
	public class GrussformelViewModel : ViewModelBase
	{
		public RelayCommand<Window> CloseWindowCommand { get; private set; }

		public RelayCommand<Window> CancelWindowCommand { get; private set; }

		private string selectedValue;
		/// <summary>
		/// Set from the view, this string is the dialog's only result and stays null until
		/// something is chosen.
		/// </summary>
		public string SelectedValue
		{
			get { return selectedValue; }
			set { SetProperty(ref selectedValue, value, "SelectedValue"); }
		}

		public GrussformelViewModel()
		{
			InitCommands();
		}

		private void InitCommands()
		{
			CloseWindowCommand = new RelayCommand<Window>(CloseWindow);
			CancelWindowCommand = new RelayCommand<Window>(CancelWindow);
		}

		private void CloseWindow(Window window)
		{
			if (window != null)
			{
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
