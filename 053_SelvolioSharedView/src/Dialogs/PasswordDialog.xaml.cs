/*
 * Modal password prompt that puts focus on its password control once loaded. It closes with
 * DialogResult true or false through OK and Cancel commands meant for binding from XAML. Label,
 * password text and mask character are dependency properties, so XAML can bind them. The obsolete
 * LabelText wrapper reads and writes the same storage as LabelContent.
 */
using System;
using System.Windows;
using System.Windows.Input;
using Selvolio.Shared.View.Controls;
using Selvolio.Shared.View.Dialogs.Interfaces;
using Selvolio.Shared.ViewModel.Commands;

namespace Selvolio.Shared.View.Dialogs
{
	/// <summary>
    /// Interaction logic for PasswordDialog.xaml
	/// </summary>
	public partial class PasswordDialog : RaWindow
	{
		public PasswordDialog()
		{
			this.InitializeComponent();

			// Focus is set on Loaded, because the control is not ready to take focus during
			// construction.
			this.Loaded += PasswordDialog_Loaded;
		}

		private void PasswordDialog_Loaded(object sender, RoutedEventArgs e)
		{
			passwordControl.Focus ();
		}

		/// <summary>
		/// Hides Window.DataContext with a typed view. If the context is not an IPasswordDialogVm,
		/// the getter returns null.
		/// </summary>
		public new IPasswordDialogVm DataContext
		{
			get { return base.DataContext as IPasswordDialogVm; }
			set { base.DataContext = value; }
		}

		public ICommand CancelClickCommand
		{
			get
			{
				// Each read creates a new command. Setting DialogResult only works when the window
				// was opened with ShowDialog.
				return new RelayCommand (() => 
				{
					DialogResult = false;
					this.Close ();
				});
			}
		}

		public ICommand OkClickCommand
		{
			get
			{
				return new RelayCommand (() => 
				{
					DialogResult = true;
					this.Close ();
				});
			}
		}

        public object LabelContent
        {
            get { return GetValue (LabelContentProperty); }
            set { SetValue (LabelContentProperty, value); }
        }
        public static readonly DependencyProperty LabelContentProperty =
            DependencyProperty.Register ("LabelContent", typeof (object), typeof (PasswordDialog), new PropertyMetadata (null));

        [Obsolete ("Please use LabelContent instead.")]
		public string LabelText
		{
            // Returns null when LabelContent holds something other than a string.
            get { return GetValue (LabelContentProperty) as string; }
			set { SetValue (LabelContentProperty, value); }
		}
		public static readonly DependencyProperty LabelTextProperty =
			DependencyProperty.Register("LabelText", typeof (string), typeof (PasswordDialog), new PropertyMetadata(string.Empty));

		public string Password
		{
			get { return GetValue (PasswordProperty) as string; }
			set { SetValue (PasswordProperty, value); }
		}
		public static readonly DependencyProperty PasswordProperty =
			DependencyProperty.Register("Password", typeof (string), typeof (PasswordDialog), new PropertyMetadata(string.Empty));

		public char PasswordChar
		{
			get { return (char)GetValue (PasswordCharProperty); }
			set { SetValue (PasswordCharProperty, value); }
		}
		public static readonly DependencyProperty PasswordCharProperty =
			DependencyProperty.Register("PasswordChar", typeof (char), typeof (PasswordDialog), new PropertyMetadata('●'));

		public override void OnApplyTemplate()
		{
			base.OnApplyTemplate ();
		}
	}
}
