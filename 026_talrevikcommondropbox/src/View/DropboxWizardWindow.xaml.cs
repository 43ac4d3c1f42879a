/*
 * Hosts the Dropbox wizard control in a dialog window, handing it the authorization URL and result
 * callback when loaded, and closing with a dialog result once the control reports a choice.
 */
using talrevik.common.dropbox.View.Events;
using talrevik.common.dropbox.View.Events.Args;
using talrevik.common.dropbox.View.ViewModels;
using System.Windows;

namespace talrevik.common.dropbox.View
{
	/// <summary>
	/// Interaction logic for DropboxWizardWindow.xaml
	/// </summary>
	public partial class DropboxWizardWindow : Window
	{
		#region [-- Fields --]

		/// <summary>
		/// Subscribed to the wizard only if non-null when the window loads, so assign it before
		/// showing the window.
		/// </summary>
		public RegistrationResultInfoEvent GetRegistrationResultInfo;

		private bool _buttonClicked;

		#endregion [-- Fields --]

		#region [-- Dependency Properties --]

		public static readonly DependencyProperty AuthorizationUrlProperty = DependencyProperty.Register(
			"AuthorizationUrl",
			typeof(string),
			typeof(DropboxWizardWindow),
			new PropertyMetadata(string.Empty));

		#endregion [-- Dependency Properties --]

		#region [-- Properties --]

		public string AuthorizationUrl
		{
			get { return (string)GetValue(AuthorizationUrlProperty); }
			set { SetValue(AuthorizationUrlProperty, value); }
		}
		#endregion [-- Properties --]

		#region [-- Constructors --]

		public DropboxWizardWindow()
		{
			InitializeComponent();
			InitializeData();
		}

		#endregion [-- Constructors --]

		#region [-- Event Handler --]

		private void DropboxWizardControl_DialogResult(object sender, DialogResultEventArgs e)
		{
			_buttonClicked = true;
			// Cancel maps to false and any other choice to true.
			DialogResult = !e.IsCancel;
			this.Close();
		}

		private void RaWindow2_Loaded(object sender, RoutedEventArgs e)
		{
			// Copied once on load, so later changes to AuthorizationUrl do not reach the wizard.
			DropboxWizard.AuthorizationUrl = AuthorizationUrl;

			if(GetRegistrationResultInfo != null)
			{
				// Subscribes the delegate as it stands at load time, so reassigning the field
				// afterwards has no effect.
				DropboxWizard.GetRegistrationResultInfo += GetRegistrationResultInfo.Invoke;
			}
		}
		#endregion [-- Event Handler --]

		#region [-- Private Methods --]

		private void InitializeData()
		{
			// XAML bindings resolve against this window's own properties, such as
			// AuthorizationUrl.
			DataContext = this;
		}

		#endregion [-- Private Methods --]
	}
}
