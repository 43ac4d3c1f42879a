/*
 * Lets the user pick one or more addresses from a XamDataGrid that shows AddressInfoList. Each
 * selection change rebuilds SelectedAddressInfo from the grid and drops addresses stored in
 * another data pool. The close or cancel command ends the dialog with DialogResult true or false
 * for the caller to act on.
 */
using GalaSoft.MvvmLight.Command;
using Infragistics.Windows.DataPresenter;
using Selvolio.Office.Controls.Classes;
using galvolin.business.textverarbeitung;
using galvolin.common.ramain;
using galvolin.stm;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Forms;

namespace Selvolio.Office.Controls.ViewModels
{
	public class NameSelectionViewModel : ViewModelBase
	{
		public RelayCommand<Window> CloseWindowCommand { get; private set; }

		public RelayCommand<Window> CancelWindowCommand { get; private set; }

		public RelayCommand<XamDataGrid> SelectedItemChangedCommand { get; private set; }

		public RelayCommand<XamDataGrid> GridLoadedCommand { get; private set; }

		private List<clsAdrInfo> addressInfoList;
		public List<clsAdrInfo> AddressInfoList
		{
			get { return addressInfoList; }
			set { SetProperty(ref addressInfoList, value, "AddressInfoList"); }
		}

		private List<clsAdrInfo> selectedAddressInfo;
		public List<clsAdrInfo> SelectedAddressInfo
		{
			get { return selectedAddressInfo; }
			set { SetProperty(ref selectedAddressInfo, value, "SelectedAddressInfo"); }
		}

		public NameSelectionViewModel()
		{
			InitCommands();
		}

		private void InitCommands()
		{
			CloseWindowCommand = new RelayCommand<Window>(CloseWindow);
			CancelWindowCommand = new RelayCommand<Window>(CancelWindow);
			SelectedItemChangedCommand = new RelayCommand<XamDataGrid>(SelectedItemChanged);
			GridLoadedCommand = new RelayCommand<XamDataGrid>(GridLoaded);
		}

		/// <summary>
		/// For a non-empty grid, marks the first record active and focuses the grid. When the data
		/// path equals the pool path, compared without regard to case, the pool-name column is
		/// collapsed.
		/// </summary>
		private void GridLoaded(XamDataGrid grid)
		{
			if (grid.Records.Count > 0)
			{
				grid.Records[0].IsActive = true;
				grid.Focus();
			}

			if (RARuntime.Instance.RAPlatz.sDatPath.ToLower() == RARuntime.Instance.RAPlatz.sPoolPath.ToLower())
			{
				grid.FieldLayouts.First().Fields["sDatenpoolbezeichnung"].Visibility = Visibility.Collapsed;
			}

		}

		/// <summary>
		/// The list is replaced on every change, so it reflects only the latest selection. Each
		/// selected address outside the current pool shows its own notice and is left out. The
		/// ActiveDataItem fallback, used only when SelectedDataItems is null, adds the active row
		/// without that pool check.
		/// </summary>
		private void SelectedItemChanged(XamDataGrid grid)
		{
			SelectedAddressInfo = new List<clsAdrInfo>();

			if (grid.SelectedDataItems != null)
			{
				foreach (var dataItem in grid.SelectedDataItems)
				{
					var selectedItem = (dataItem as clsAdrInfo);

					if (!selectedItem.bAktuellerDatenpool)
					{
						RARuntime.Instance.RAMsgBoxEx("Adressen können nur in dem Datenpool aufgerufen werden, in dem sie gespeichert sind", "Hinweis", MessageBoxButtons.OK);
					}
					else
					{
						SelectedAddressInfo.Add(selectedItem);
					}
				}

			}
			else if (grid.ActiveDataItem != null)
			{
				SelectedAddressInfo.Add(grid.ActiveDataItem as clsAdrInfo);
			}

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
