/*
 * Backs a message dialog with a type, a title, a text and an optional "do not show again" box.
 * Accepting the dialog can store that box in a profile file under the key given by
 * DoNotShowAgainText, while cancelling never writes anything.
 */
using GalaSoft.MvvmLight.Command;
using Selvolio.Central.Ui.Dialogs;
using Selvolio.Office.Controls.Classes;
using Selvolio.Office.Word.Common;
using galvolin.common.ramain;
using System;
using System.IO;
using System.Windows;

namespace Selvolio.Office.Controls.ViewModels
{
	public class MessageDialogViewModel : ViewModelBase
	{
		public RelayCommand<Window> CloseWindowCommand { get; private set; }

		public RelayCommand<Window> CancelWindowCommand { get; private set; }

		private DialogType messageDialogType;
		public DialogType MessageDialogType
		{
			get { return messageDialogType; }
			set { SetProperty(ref messageDialogType, value, "MessageDialogType"); }
		}

		private string messageTitle;
		public string MessageTitle
		{
			get { return messageTitle; }
			set { SetProperty(ref messageTitle, value, "MessageTitle"); }
		}

		private string messageText;
		public string MessageText
		{
			get { return messageText; }
			set { SetProperty(ref messageText, value, "MessageText"); }
		}

		private bool doNotShowAgain;
		public bool DoNotShowAgain
		{
			get { return doNotShowAgain; }
			set { SetProperty(ref doNotShowAgain, value, "DoNotShowAgain"); }
		}

		private bool doNotShowAgainVisible;
		public bool DoNotShowAgainVisible
		{
			get { return doNotShowAgainVisible; }
			set { SetProperty(ref doNotShowAgainVisible, value, "DoNotShowAgainVisible"); }
		}

		/// <summary>
		/// Used as the profile key in CloseWindow. When it is null or empty the checkbox choice is
		/// never saved, whatever DoNotShowAgain holds.
		/// </summary>
		private string doNotShowAgainText;
		public string DoNotShowAgainText
		{
			get { return doNotShowAgainText; }
			set { SetProperty(ref doNotShowAgainText, value, "DoNotShowAgainText"); }
		}

		public MessageDialogViewModel()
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
			// Only a checked box is written, so the stored value is always true. The write happens
			// before the null-window check, so it also runs when no window is passed.
			if (!String.IsNullOrEmpty(doNotShowAgainText) && doNotShowAgain )
			{
				string iniFilePath = SharedProperties.IniFile;
				if ( String.IsNullOrEmpty( iniFilePath )  )
				{
					// Falls back to a per-user file under the data path. For example, sDatPath
					// "D:\Dat" and user number 7 give "D:\Dat\Benutzer\7\DIALOG.INI".
					iniFilePath = Path.Combine( RARuntime.Instance.RAPlatz.sDatPath , "Benutzer" , RARuntime.Instance.RABenutzer.lNummer.ToString(), "DIALOG.INI" );
				}

				RARuntime.Instance.RAPutProfileBoolean( "SelvoLio OfficeAddIn.365", doNotShowAgainText, doNotShowAgain, iniFilePath );
			}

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
