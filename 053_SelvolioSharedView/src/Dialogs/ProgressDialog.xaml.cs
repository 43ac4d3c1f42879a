/*
 * Progress window that serves as its own progress view model and mirrors a progress bar's looping
 * state. The constructor binds the progress bar's LoopingMode into a private attached property, so
 * any change to it runs a callback. That callback, along with OnApplyTemplate, starts the bar when
 * the data context asks for infinite looping, and closing stops it. Button visibility, labels and
 * progress range are dependency properties with defaults. The OK, cancel and close commands set
 * DialogResult and close the window.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Input;
using Selvolio.Shared.View.Controls;
using Selvolio.Shared.View.Dialogs.Interfaces;
using Selvolio.Shared.View.Types;
using Selvolio.Shared.ViewModel.Commands;

namespace Selvolio.Shared.View.Dialogs
{
	/// <summary>
	/// Interaction logic for ProgressDialog.xaml
	/// </summary>
	public partial class ProgressDialog : RaWindow, IProgressDialogVm
	{
		public ProgressDialog()
		{
			InitializeComponent();
			
			// This must come after InitializeComponent, because progressBar has to exist to serve
			// as the binding source.
			RegisterForNotification ("LoopingMode", progressBar, new PropertyChangedCallback (ProgressBarLoopingMode_Changed));
		}
		
		private void ProgressBarLoopingMode_Changed (DependencyObject d, DependencyPropertyChangedEventArgs e)
		{
			var progressBar = this.progressBar;
			// The running state only changes while the window is visible. It follows the data
			// context's ProgressBarLoopingMode, not the changed value itself.
			if (IsVisible)
			{
				progressBar.IsRunning = (DataContext.ProgressBarLoopingMode == LoopMode.Infinite);
			}
		}

		public override void OnApplyTemplate()
		{
			base.OnApplyTemplate();
			// Starts a bar that is already in infinite mode once the template is applied. This
			// covers the case where no change notification arrives later. DataContext must be set
			// by this point.
			if (DataContext.ProgressBarLoopingMode == LoopMode.Infinite)
			{
				progressBar.IsRunning = true;
			}
		}

		protected override void OnClosing(CancelEventArgs e)
		{
			// The base runs first so Closing handlers can cancel. The bar is stopped only when the
			// close really goes ahead.
			base.OnClosing(e);
			if (e.Cancel == false && progressBar.IsRunning == true)
			{
				progressBar.IsRunning = false;
			}
		}
		
		/// <summary>
		/// A dependency property name can be registered only once per owner type. Registrations are
		/// therefore cached in the static dictionary under "ListenAttached"+name. Later calls reuse
		/// the cached property and supply the callback through OverrideMetadata for this window's
		/// type. Binding the window's attached property to the source path makes every change of
		/// that source property raise the callback.
		/// </summary>
		private void RegisterForNotification (string propertyName, object source, PropertyChangedCallback callback)
		{
			var binding = new Binding (propertyName);
			binding.Source = source;
			var propertyDescriptor = "ListenAttached" + propertyName;
			DependencyProperty dependencyProperty = null;
			if (_registeredListenerProperties.ContainsKey(propertyDescriptor) == false)
			{
				_registeredListenerProperties.Add (propertyDescriptor, 
				                          dependencyProperty = DependencyProperty.RegisterAttached (propertyDescriptor, 					                                             				 typeof(object), 
				                                             				 this.GetType (), 
				                                             				 new PropertyMetadata (callback)));
			}
			else
			{
				dependencyProperty = _registeredListenerProperties[propertyDescriptor];
				dependencyProperty.OverrideMetadata (this.GetType (), new PropertyMetadata (callback));
			}
			BindingOperations.SetBinding (this, dependencyProperty, binding);
		}

		public Visibility ButtonCancelVisibility
		{
			get { return (Visibility)GetValue(ButtonCancelVisibilityProperty); }
			set { SetValue(ButtonCancelVisibilityProperty, value); }
		}
		/// <summary>
		/// The defaults show Cancel and the header close button and hide OK. Other code can swap
		/// them once the work is done.
		/// </summary>
		public static readonly DependencyProperty ButtonCancelVisibilityProperty =
			DependencyProperty.Register("ButtonCancelVisibility", typeof (Visibility), typeof (ProgressDialog), new PropertyMetadata(Visibility.Visible));

		public Visibility ButtonOkVisibility
		{
			get { return (Visibility)GetValue(ButtonOkVisibilityProperty); }
			set { SetValue(ButtonOkVisibilityProperty, value); }
		}
		public static readonly DependencyProperty ButtonOkVisibilityProperty =
			DependencyProperty.Register("ButtonOkVisibility", typeof (Visibility), typeof (ProgressDialog), new PropertyMetadata(Visibility.Collapsed));

		public Visibility HeaderButtonCloseVisibility
		{
			get { return (Visibility)GetValue(HeaderButtonCloseVisibilityProperty); }
			set { SetValue(HeaderButtonCloseVisibilityProperty, value); }
		}
		public static readonly DependencyProperty HeaderButtonCloseVisibilityProperty =
			DependencyProperty.Register("HeaderButtonCloseVisibility", typeof (Visibility), typeof (ProgressDialog), new PropertyMetadata(Visibility.Visible));

		public bool IsCompleted
		{
			get { return (bool)GetValue(IsCompletedProperty); }
			set { SetValue(IsCompletedProperty, value); }
		}
		public static readonly DependencyProperty IsCompletedProperty =
			DependencyProperty.Register("IsCompleted", typeof (bool), typeof (ProgressDialog), new PropertyMetadata(false));

		public string LabelText
		{
			get { return (string)GetValue(LabelTextProperty); }
			set { SetValue(LabelTextProperty, value); }
		}
		public static readonly DependencyProperty LabelTextProperty =
			DependencyProperty.Register("LabelText", typeof (string), typeof (ProgressDialog), new PropertyMetadata(string.Empty));

		public string SubLabelText
		{
			get { return (string)GetValue(SubLabelTextProperty); }
			set { SetValue(SubLabelTextProperty, value); }
		}
		public static readonly DependencyProperty SubLabelTextProperty =
			DependencyProperty.Register("SubLabelText", typeof (string), typeof (ProgressDialog), new PropertyMetadata(string.Empty));

		public LoopMode ProgressBarLoopingMode
		{
			get { return (LoopMode)GetValue(ProgressBarLoopingModeProperty); }
			set { SetValue(ProgressBarLoopingModeProperty, value); }
		}
		/// <summary>
		/// Defaults to a single run. The looping time defaults to 1000, and minimum and maximum
		/// both start at 0.0, so callers should set a real range.
		/// </summary>
		public static readonly DependencyProperty ProgressBarLoopingModeProperty =
			DependencyProperty.Register("ProgressBarLoopingMode", typeof (LoopMode), typeof (ProgressDialog), new PropertyMetadata(LoopMode.Once));

		public int ProgressBarLoopingTime
		{
			get { return (int)GetValue(ProgressBarLoopingTimeProperty); }
			set { SetValue(ProgressBarLoopingTimeProperty, value); }
		}
		public static readonly DependencyProperty ProgressBarLoopingTimeProperty =
			DependencyProperty.Register("ProgressBarLoopingTime", typeof (int), typeof (ProgressDialog), new PropertyMetadata(1000));

		public double ProgressBarMaxValue
		{
			get { return (double)GetValue(ProgressBarMaxValueProperty); }
			set { SetValue(ProgressBarMaxValueProperty, value); }
		}
		public static readonly DependencyProperty ProgressBarMaxValueProperty =
			DependencyProperty.Register("ProgressBarMaxValue", typeof (double), typeof (ProgressDialog), new PropertyMetadata(0.0));

		public double ProgressBarMinValue
		{
			get { return (double)GetValue(ProgressBarMinValueProperty); }
			set { SetValue(ProgressBarMinValueProperty, value); }
		}
		public static readonly DependencyProperty ProgressBarMinValueProperty =
			DependencyProperty.Register("ProgressBarMinValue", typeof (double), typeof (ProgressDialog), new PropertyMetadata(0.0));

		public string ProgressBarText
		{
			get { return (string)GetValue(ProgressBarTextProperty); }
			set { SetValue(ProgressBarTextProperty, value); }
		}
		public static readonly DependencyProperty ProgressBarTextProperty =
			DependencyProperty.Register("ProgressBarText", typeof (string), typeof (ProgressDialog), new PropertyMetadata(string.Empty));

		public double ProgressBarValue
		{
			get { return (double)GetValue(ProgressBarValueProperty); }
			set { SetValue(ProgressBarValueProperty, value); }
		}
		public static readonly DependencyProperty ProgressBarValueProperty =
			DependencyProperty.Register("ProgressBarValue", typeof (double), typeof (ProgressDialog), new PropertyMetadata(0.0));

		/// <summary>
		/// Shared by all ProgressDialog instances, so each listener property is registered only
		/// once for the whole process.
		/// </summary>
		private static Dictionary<string, DependencyProperty> _registeredListenerProperties = new Dictionary<string, DependencyProperty>();

		/// <summary>
		/// Typed view of the data context. It returns null when the context does not implement
		/// IProgressDialogVm.
		/// </summary>
		public new IProgressDialogVm DataContext
		{
			get { return base.DataContext as IProgressDialogVm; }
			set { base.DataContext = value; }
		}

		public ICommand ButtonCancelClickCommand
		{
			get
			{
				return new RelayCommand (() => 
				{
					DialogResult = false;
					this.Close ();
				});
			}
		}

		public ICommand ButtonOkClickCommand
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

		public ICommand CloseWindowCommand
		{
			get
			{
				return new RelayCommand (() => 
				{
					// Closing from the header reports success only if the view model says the work
					// is completed.
					DialogResult = DataContext.IsCompleted;
					this.Close ();
				});
			}
		}
	}
}
