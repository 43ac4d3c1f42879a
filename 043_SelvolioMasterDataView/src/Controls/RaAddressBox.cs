/*
 * Turns an Infragistics combo editor into an address-number entry box that searches as the user
 * types. Each text edit starts an asynchronous search on _Service, and OnSearchCompleted handles
 * the results: a single hit is adopted and its number is written back into the text box, while
 * several hits open the list, whose items source is the service's Addresses collection. Picking a
 * list item makes the next TextChanged replace the text with that item's number. _selectionchanged
 * marks these text writes made by the control itself so they do not start another search. Address
 * and RAAddress report data only while the text still matches the adopted address.
 */
using Infragistics.Controls.Editors;
using Infragistics.Controls.Editors.Primitives;
using galvolin.stm;
using Selvolio.MasterData.DataProvider.Model;
using Selvolio.MasterData.DataProvider.Service;
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Threading;

namespace Selvolio.MasterData.View.Controls
{
	public class RaAddressBox : XamComboEditor
	{
		/// <summary>
		/// Address last adopted from a list pick or a single search hit; AddressName, Address and
		/// RAAddress all read from it.
		/// </summary>
		AddressM _Address = new AddressM();
		/// <summary>
		/// Runs the searches; its Addresses collection feeds the list and its LoadAsyncCompleted
		/// event drives OnSearchCompleted.
		/// </summary>
		AddressS _Service = new AddressS();

		public static readonly DependencyProperty AddressNumberProperty = DependencyProperty.Register("AddressNumber", typeof(string), typeof(RaAddressBox),
			new FrameworkPropertyMetadata(string.Empty, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault));

		public static readonly DependencyProperty AddressNameProperty = DependencyProperty.Register("AddressName", typeof(string), typeof(RaAddressBox),
			new FrameworkPropertyMetadata(string.Empty, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault));

		public static readonly DependencyProperty AutoSearchingProperty = DependencyProperty.Register("AutoSearching", typeof(bool), typeof(RaAddressBox), new PropertyMetadata(true));

		private bool _initialized;
		/// <summary>
		/// True only while the control writes a number into the text box itself, so the TextChanged
		/// that this write raises does not start a new search.
		/// </summary>
		private bool _selectionchanged;

		public event RoutedEventHandler OnBeforeValidation;
		public event RoutedEventHandler OnValidationOK;

		SpecializedTextBox _specializedTextBox;

		static RaAddressBox()
		{
			DefaultStyleKeyProperty.OverrideMetadata(typeof(RaAddressBox), new FrameworkPropertyMetadata(typeof(RaAddressBox)));
		}

		public RaAddressBox() : base()
		{
			this.GotKeyboardFocus += new KeyboardFocusChangedEventHandler(OnGotKeyboardFocus);
			this.LostKeyboardFocus += new KeyboardFocusChangedEventHandler(OnLostKeyboardFocus);

			this.AllowFiltering = false;
			this.CustomValueEnteredAction = CustomValueEnteredActions.Add;
			this.PropertyChanged += new PropertyChangedEventHandler(OnPropertyChanged);

			this.DisplayMemberPath = nameof(AddressM.FullName);

			this.EditAreaBackground = SystemColors.InfoBrush;

			this.ItemsSource = _Service.Addresses;
			_Service.LoadAsyncCompleted += new EventHandler(OnSearchCompleted);
		}

		void OnLostKeyboardFocus(object sender, KeyboardFocusChangedEventArgs e)
		{
			// On leaving the control, an item that has focus is selected; otherwise the first item
			// whose Number equals the typed text is selected.
			AddressM address = (AddressM)this.Items.Where(x => x.IsFocused).Select(x => x.Data).FirstOrDefault();

			if (null != address)
			{
				//Lost Focus direkt auf ein Item
				SelectedItems.Add(address);
			}
			else
			{
				//Id im Textfeld wird identifiziert
                foreach (ComboEditorItem item in Items)
                {
					if ((item.Data as AddressM).Number.Equals(_specializedTextBox.Text))
					{
						SelectedItems.Add(item.Data);
						break;
					}
                }
			}

			// AddressName is refreshed from _Address, the address last adopted by OnTextChanged or
			// OnSearchCompleted.
			AddressName = _Address.FullName;
		}

		void OnPropertyChanged(object sender, PropertyChangedEventArgs e)
		{
		}

		public override void OnApplyTemplate()
		{
			base.OnApplyTemplate();

			var popup = GetTemplateChild("Popup") as Popup;
			if (popup != null)
			{
				popup.Opened += new EventHandler(popup_Opened);
			}

			// The handlers below, Address and RAAddress all use this text box, so the template has
			// to provide a SpecializedTextBox named TextBoxPresenter.
			_specializedTextBox = GetTemplateChild("TextBoxPresenter") as SpecializedTextBox;
			if (_specializedTextBox != null)
			{
				_specializedTextBox.VerticalScrollBarVisibility = ScrollBarVisibility.Hidden;
				_specializedTextBox.TextChanged += new TextChangedEventHandler(OnTextChanged);
				_specializedTextBox.PreviewKeyDown += new KeyEventHandler(OnPreviewKeyDown);
			}
		}

		void OnPreviewKeyDown(object sender, KeyEventArgs e)
		{
			var sp = sender as TextBox;
			// Length of the current text; it is 0 when the sender is not a TextBox or has no text.
			int maxlength = sp?.Text?.Length ?? 0;

			//Enter schließt Eingabe ab
			if (e.Key == Key.Enter)
            {
				// Enter in a non-empty box moves focus to the next element and is swallowed; in an
				// empty box Enter is left to the base control.
				if (maxlength > 0)
				{
					TraversalRequest request = new TraversalRequest(FocusNavigationDirection.Next);
					(System.Windows.Input.Keyboard.FocusedElement as UIElement)?.MoveFocus(request);

					e.Handled = true;
				}
			}
			//STRG+ALT+A öffnet Addressfenster
			else if (e.Key == Key.A)
			{
				// HasFlag with both flags needs Ctrl and Alt held together. The current text is
				// passed as the start number, and a blank or "0" result leaves the text unchanged.
				// Setting sp.Text raises TextChanged, which searches for the returned number.
				if (Keyboard.Modifiers.HasFlag(ModifierKeys.Alt | ModifierKeys.Control))
				{
					var nr = maxlength > 0 ? sp.Text : string.Empty;
					var nrAlpha = this.StartAddressWindow(nr);
					if (!string.IsNullOrWhiteSpace(nrAlpha) && nrAlpha != "0")
					{
						sp.Text = nrAlpha;
					}

					e.Handled = true;
				}
			}

		}

		/// <summary>
		/// Creates a COM class looked up by ProgID and returns the number it hands back through the
		/// ref argument. Any failure, including an unregistered class, yields an empty string.
		/// </summary>
		private string StartAddressWindow(string addressId = "")
		{
			var existingAddressId = addressId;
			string altasuche = "";
			string neueadresse = "";
			string neuenr = "";

			try
			{
				Type t = Type.GetTypeFromProgID("AltaDLL.AltaStartClass");
				if (t == null)
				{
					throw new Exception("Adressfenster kann nur aus laufender SelvoLio Instanz gestartet werden");
				}

				dynamic altaDLL = Activator.CreateInstance(t);
				altaDLL.Start(1, false, altasuche, ref neueadresse, ref existingAddressId, ref neuenr);

				return existingAddressId;

			}
			catch (Exception)
			{
				// ignore
			}

			return string.Empty;
		}

		void popup_Opened(object sender, EventArgs e)
		{
			var border = (sender as Popup).Child as Border;
			// Gives the drop-down a fixed width of 350.
			border.Width = 350;
		}

		void OnGotKeyboardFocus(object sender, KeyboardFocusChangedEventArgs e)
		{
			// Each focus gain starts its own 50 ms timer. The tick detaches and stops it, so it
			// fires once and selects all the text after the focus change has been handled.
			DispatcherTimer selectTimer = new DispatcherTimer();
			selectTimer.Tick += new EventHandler(selectTimer_Tick);
			selectTimer.Interval = new TimeSpan(0, 0, 0, 0, 50);
			selectTimer.Start();
		}

		void OnTextChanged(object sender, TextChangedEventArgs e)
		{
			if (!this.AutoSearching)
				return;

				//Direkt auf Eintrag gegangen
			if (this.SelectedItems.Count > 0)
			{
				// A text change while an item is selected is treated as a pick from the list. The
				// selection is cleared before the text is rewritten, so the nested TextChanged
				// skips this branch and, because of the guard, also skips the search.
				_Address = (AddressM)this.SelectedItems[0];

				this.SelectedItem = null;
				this.SelectedItems.Clear();

				//Change auf Textfeld wird nicht behandelt
				_selectionchanged = true;
				(sender as TextBox).Text = _Address.Number.ToString();
				_selectionchanged = false;

				OnValidationOK?.Invoke(this, new RoutedEventArgs());
			}
			//Ansonsten wird Adresse aus dem Textfeld geladen
			else if (!_selectionchanged)
			{
				// Any other edit closes the list and raises OnBeforeValidation. It then starts an
				// asynchronous search for the typed text, whose results arrive in
				// OnSearchCompleted.
				this.IsDropDownOpen = false;
				OnBeforeValidation?.Invoke(this, new RoutedEventArgs());

				_Service.LoadAsync((sender as TextBox).Text);
			}

		}

		void selectTimer_Tick(object sender, EventArgs e)
		{
			DispatcherTimer selectTimer = (DispatcherTimer)sender;
			selectTimer.Tick -= selectTimer_Tick;
			selectTimer.Stop();

			_specializedTextBox.SelectAll();
			this.IsDropDownOpen = false;
		}

		void OnSearchCompleted(object sender, EventArgs e)
		{
			ObservableCollection<AddressM> addresses = ((IAddressService)sender).Addresses;

			try
			{
				if (addresses.Count > 0)
				{
					if (addresses.Count == 1)
					{
						// A single hit is adopted at once, and its number replaces the text under
						// the same guard used in OnTextChanged.
						_Address = addresses[0];
						AddressName = _Address.FullName;

						//Change auf Textfeld wird nicht behandelt
						_selectionchanged = true;
						_specializedTextBox.Text = _Address.Number.ToString();
						_selectionchanged = false;

						OnValidationOK?.Invoke(this, new RoutedEventArgs());

						/// Adresse gefunden bei nachträglicher Eingabe mit aktiviertem Drop, nicht Codeohningbox
						int nr = 0;
						// The list opens only when the written number does not parse as an int:
						// "4711" keeps it closed, "A12" opens it.
						this.IsDropDownOpen = !int.TryParse(_specializedTextBox.Text, out nr);
					}
					else
					{
						// Several hits open the list so the user can choose; no hits close it.
						this.IsDropDownOpen = true;
					}
				}
				else
				{
					this.IsDropDownOpen = false;
				}
			}
			catch (Exception ex)
			{
				// Errors while applying a result are shown in a warning dialog instead of being
				// propagated.
				Selvolio.Central.Ui.Dialogs.SharedProperties.ImageSource = "Warning";
				Selvolio.Central.Ui.Dialogs.MessageDialog.Show(ex.Message, "Adressnummerneingabe");

			}
		
		}

		public string AddressNumber
		{
			get
			{
				return (string)GetValue(AddressNumberProperty);
			}
			set
			{
				SetValue(AddressNumberProperty, value);
			}
		}

		public string AddressName
		{
			get
			{
				return (string)GetValue(AddressNameProperty);
			}
			set
			{
				SetValue(AddressNameProperty, value);
			}
		}

		public bool AutoSearching
		{
			get
			{
				return (bool)GetValue(AutoSearchingProperty);
			}
			set
			{
				SetValue(AutoSearchingProperty, value);
			}
		}

		public string FilterCriteria { get; set; }

		/// <summary>
		/// Returns _Address only while the text still equals its DisplayValue; once the user edits
		/// the text, a new empty AddressM is returned.
		/// </summary>
		public AddressM Address
		{
			get
			{
				if (_Address.DisplayValue.Equals(_specializedTextBox.Text))
				{
					return _Address;
				}

				return new AddressM();
			}

		}

		/// <summary>
		/// Uses the same text check. On a match an Adresse is filled by AdressenClass.GetAdresse
		/// from the number; otherwise an empty Adresse is returned.
		/// </summary>
		public Adresse RAAddress
		{
			get
			{
				var raAddress = new Adresse();
				if (_Address.DisplayValue.Equals(_specializedTextBox.Text))
				{
					new AdressenClass().GetAdresse(_Address.Number.ToString(), ref raAddress, string.Empty, string.Empty);
				}

				return raAddress;
			}

		}

	}
}
