/*
 * Builds a templated WPF footer bar for an RaWindow, with OK, Cancel, Save and Protocol buttons
 * plus minimize and maximize controls. Each button is configured through dependency properties
 * that the control template binds to. When the template is applied, the control finds the named
 * parts, sets each button's type and forwards its Click to one of this class's events. Children
 * declared in XAML are held in a private collection until the template's stack panel exists, then
 * moved into it. A hit-test helper reports which footer button lies under a point.
 */
using Infragistics.Windows;
using galvolin.common.ramain;
using Selvolio.Shared.View.Effects;
using Selvolio.Shared.View.Extensions;
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Markup;
using System.Windows.Media;
using System.Windows.Media.Effects;
using System.Windows.Input;

namespace Selvolio.Shared.View.Controls
{
	
	/// <summary>
	/// These attributes declare the named parts the control template may contain. OnApplyTemplate
	/// looks up each one by its constant name and skips any part that is absent or has another
	/// type.
	/// </summary>
	[TemplatePart(Name = PartRaButtonFooterOk, Type = typeof(RaButtonFooter))]
	[TemplatePart(Name = PartRaButtonFooterCancel, Type = typeof(RaButtonFooter))]
	[TemplatePart(Name = PartRaButtonMinimize, Type = typeof(RaButton))]
	[TemplatePart(Name = PartRaToggleButtonMaximize, Type = typeof(RaToggleButton))]
	[TemplatePart(Name = PartRaButtonFooterProtocol, Type = typeof(RaButtonFooter))]
	[TemplatePart(Name = PartRaButtonFooterSave, Type = typeof(RaButtonFooter))]
	[TemplatePart(Name = PartStackPanelChildren, Type = typeof(StackPanel))]
	[ContentProperty("Children")]
	public class RaWindowFooter : Control, IAddChild
	{
		/// <summary>
		/// Found by walking up from this control when the template is applied. It stays null when
		/// the footer is not inside an RaWindow, and the maximize toggle is then not wired.
		/// </summary>
		private RaWindow _raWindow;
		private const string PartRaButtonFooterOk = "PART_RaButtonFooterOk";
		private RaButtonFooter _raButtonFooterOk;
		private const string PartRaButtonFooterCancel = "PART_RaButtonFooterCancel";
		private RaButtonFooter _raButtonFooterCancel;
		private const string PartRaButtonMinimize = "PART_RaButtonMinimize";
		private const string PartRaToggleButtonMaximize = "PART_RaToggleButtonMaximize";
		private const string PartRaButtonFooterProtocol = "PART_RaButtonFooterProtocol";
		private RaButtonFooter _raButtonFooterProtocol;
		private const string PartRaButtonFooterSave = "PART_RaButtonFooterSave";
		private RaButtonFooter _raButtonFooterSave;
		private RaToggleButton _raToggleButtonMaximize;
		private const string PartStackPanelChildren = "PART_StackPanelChildren";
		private StackPanel _stackPanelChildren;
		/// <summary>
		/// Collects each template button that OnApplyTemplate finds, in lookup order: OK, Cancel,
		/// Protocol, Save, minimize, then the maximize toggle.
		/// </summary>
		private IList<System.Windows.UIElement> _ownButtons;
		//Metadata der allgemeinen Properties
		public static readonly DependencyProperty ButtonMinimizeVisibilityProperty = DependencyProperty.Register("ButtonMinimizeVisibility", typeof(Visibility), typeof(RaWindowFooter), new PropertyMetadata(Visibility.Visible));

/// <summary>
/// Like the minimize setting, this visibility is only stored here for the template to bind to. No
/// code in this class reads it.
/// </summary>
public static readonly DependencyProperty ButtonMaximizeVisibilityProperty = DependencyProperty.Register("ButtonMaximizeVisibility", typeof(Visibility), typeof(RaWindowFooter), new PropertyMetadata(Visibility.Visible));

		//Metadata der OK-Button-Properties
		public static readonly DependencyProperty ButtonOkCommandProperty = DependencyProperty.Register("ButtonOkCommand", typeof(ICommand), typeof(RaWindowFooter), new PropertyMetadata(null));
		public static readonly DependencyProperty ButtonOkCommandParameterProperty = DependencyProperty.Register("ButtonOkCommandParameter", typeof(object), typeof(RaWindowFooter), new PropertyMetadata(null));
		public static readonly DependencyProperty ButtonOkImageSourceProperty = DependencyProperty.Register("ButtonOkImageSource", typeof(ImageSource), typeof(RaWindowFooter), new PropertyMetadata(null));
		/// <summary>
		/// This 28-unit default is shared as the image width for the OK, Cancel and Save buttons,
		/// and DefaultImageHeight plays the same role for height.
		/// </summary>
		private const Double DefaultImageWidth = 28;
		public static readonly DependencyProperty ButtonOkImageWidthProperty = DependencyProperty.Register("ButtonOkImageWidth", typeof(Double), typeof(RaWindowFooter), new PropertyMetadata(DefaultImageWidth));
		private const Double DefaultImageHeight = 28;
		public static readonly DependencyProperty ButtonOkImageHeightProperty = DependencyProperty.Register("ButtonOkImageHeight", typeof(Double), typeof(RaWindowFooter), new PropertyMetadata(DefaultImageHeight));
		public static readonly DependencyProperty ButtonOkTextProperty = DependencyProperty.Register("ButtonOkText", typeof(string), typeof(RaWindowFooter), new PropertyMetadata(""));
		public static readonly DependencyProperty ButtonOkVisibilityProperty = DependencyProperty.Register("ButtonOkVisibility", typeof(Visibility), typeof(RaWindowFooter), new PropertyMetadata(Visibility.Visible));

/// <summary>
/// The OK and Cancel tooltips are typed object, so a template or caller may supply rich content
/// instead of the default strings.
/// </summary>
public static readonly DependencyProperty ButtonOkToolTipProperty = DependencyProperty.Register("ButtonOkToolTip", typeof(object), typeof(RaWindowFooter), new PropertyMetadata("OK + Schließen"));

public static readonly DependencyProperty ButtonOkBackgroundTouchProperty = DependencyProperty.Register("ButtonOkBackgroundTouch", typeof(Brush), typeof(RaWindowFooter), new PropertyMetadata(null));

/// <summary>
/// The default is false, so the OK button is not the window's default button unless a caller opts
/// in.
/// </summary>
public static readonly DependencyProperty ButtonOkIsDefaultButtonProperty = DependencyProperty.Register("ButtonOkIsDefaultButton", typeof(bool), typeof(RaWindowFooter), new PropertyMetadata(false));

public static readonly DependencyProperty ButtonOkImageSourceTouchProperty = DependencyProperty.Register("ButtonOkImageSourceTouch", typeof(ImageSource), typeof(RaWindowFooter), new PropertyMetadata(null));

		//Metadata der Abbruch-Button-Properties
		public static readonly DependencyProperty ButtonCancelCommandProperty = DependencyProperty.Register("ButtonCancelCommand", typeof(ICommand), typeof(RaWindowFooter), new PropertyMetadata(null));
		public static readonly DependencyProperty ButtonCancelCommandParameterProperty = DependencyProperty.Register("ButtonCancelCommandParameter", typeof(object), typeof(RaWindowFooter), new PropertyMetadata(null));
		public static readonly DependencyProperty ButtonCancelImageSourceProperty = DependencyProperty.Register("ButtonCancelImageSource", typeof(ImageSource), typeof(RaWindowFooter), new PropertyMetadata(null));
		/// <summary>
		/// The default is false, so this control marks no button as the cancel button unless a
		/// caller opts in.
		/// </summary>
		public static readonly DependencyProperty ButtonCancelIsCancelButtonProperty = DependencyProperty.Register("ButtonCancelIsCancelButton", typeof(bool), typeof(RaWindowFooter), new PropertyMetadata(false));
		public static readonly DependencyProperty ButtonCancelImageWidthProperty = DependencyProperty.Register("ButtonCancelImageWidth", typeof(Double), typeof(RaWindowFooter), new PropertyMetadata(DefaultImageWidth));
		public static readonly DependencyProperty ButtonCancelImageHeightProperty = DependencyProperty.Register("ButtonCancelImageHeight", typeof(Double), typeof(RaWindowFooter), new PropertyMetadata(DefaultImageHeight));
		public static readonly DependencyProperty ButtonCancelTextProperty = DependencyProperty.Register("ButtonCancelText", typeof(string), typeof(RaWindowFooter), new PropertyMetadata(""));
		public static readonly DependencyProperty ButtonCancelVisibilityProperty = DependencyProperty.Register("ButtonCancelVisibility", typeof(Visibility), typeof(RaWindowFooter), new PropertyMetadata(Visibility.Visible));

public static readonly DependencyProperty ButtonCancelToolTipProperty = DependencyProperty.Register("ButtonCancelToolTip", typeof(object), typeof(RaWindowFooter), new PropertyMetadata("Abbruch + Schließen"));

public static readonly DependencyProperty ButtonCancelBackgroundTouchProperty = DependencyProperty.Register("ButtonCancelBackgroundTouch", typeof(Brush), typeof(RaWindowFooter), new PropertyMetadata(null));

public static readonly DependencyProperty ButtonCancelImageSourceTouchProperty = DependencyProperty.Register("ButtonCancelImageSourceTouch", typeof(ImageSource), typeof(RaWindowFooter), new PropertyMetadata(null));

		//Metadata der Speichern-Button-Properties
		public static readonly DependencyProperty ButtonSaveCommandProperty = DependencyProperty.Register("ButtonSaveCommand", typeof(ICommand), typeof(RaWindowFooter), new PropertyMetadata(null));
		public static readonly DependencyProperty ButtonSaveCommandParameterProperty = DependencyProperty.Register("ButtonSaveCommandParameter", typeof(object), typeof(RaWindowFooter), new PropertyMetadata(null));
		public static readonly DependencyProperty ButtonSaveImageSourceProperty = DependencyProperty.Register("ButtonSaveImageSource", typeof(ImageSource), typeof(RaWindowFooter), new PropertyMetadata(null));
		public static readonly DependencyProperty ButtonSaveImageWidthProperty = DependencyProperty.Register("ButtonSaveImageWidth", typeof(Double), typeof(RaWindowFooter), new PropertyMetadata(DefaultImageWidth));
		public static readonly DependencyProperty ButtonSaveImageHeightProperty = DependencyProperty.Register("ButtonSaveImageHeight", typeof(Double), typeof(RaWindowFooter), new PropertyMetadata(DefaultImageHeight));
		public static readonly DependencyProperty ButtonSaveTextProperty = DependencyProperty.Register("ButtonSaveText", typeof(string), typeof(RaWindowFooter), new PropertyMetadata("Speichern"));
		/// <summary>
		/// Save and Protocol start Collapsed, while OK and Cancel start Visible. A plain footer
		/// therefore shows only OK and Cancel until a caller turns the others on.
		/// </summary>
		public static readonly DependencyProperty ButtonSaveVisibilityProperty = DependencyProperty.Register("ButtonSaveVisibility", typeof(Visibility), typeof(RaWindowFooter), new PropertyMetadata(Visibility.Collapsed));

public static readonly DependencyProperty ButtonSaveToolTipProperty = DependencyProperty.Register("ButtonSaveToolTip", typeof(object), typeof(RaWindowFooter), new PropertyMetadata("Speichern"));

		//Metadata der Protokoll-Button-Properties
		public static readonly DependencyProperty ButtonProtocolCommandProperty = DependencyProperty.Register("ButtonProtocolCommand", typeof(ICommand), typeof(RaWindowFooter), new PropertyMetadata(null));
		public static readonly DependencyProperty ButtonProtocolCommandParameterProperty = DependencyProperty.Register("ButtonProtocolCommandParameter", typeof(object), typeof(RaWindowFooter), new PropertyMetadata(null));
		public static readonly DependencyProperty ButtonProtocolImageSourceProperty = DependencyProperty.Register("ButtonProtocolImageSource", typeof(ImageSource), typeof(RaWindowFooter), new PropertyMetadata(null));
		public static readonly DependencyProperty ButtonProtocolTextProperty = DependencyProperty.Register("ButtonProtocolText", typeof(string), typeof(RaWindowFooter), new PropertyMetadata("Protokoll"));
		/// <summary>
		/// Unlike the other three buttons, the Protocol button has no image width or height
		/// properties here.
		/// </summary>
		public static readonly DependencyProperty ButtonProtocolVisibilityProperty = DependencyProperty.Register("ButtonProtocolVisibility", typeof(Visibility), typeof(RaWindowFooter), new PropertyMetadata(Visibility.Collapsed));

public static readonly DependencyProperty ButtonProtocolToolTipProperty = DependencyProperty.Register("ButtonProtocolToolTip", typeof(object), typeof(RaWindowFooter), new PropertyMetadata("Protokoll anzeigen"));

		/// <summary>
		/// Each of the four Click events is raised from the matching template button's Click
		/// handler set up in OnApplyTemplate. The null-conditional invoke makes a click with no
		/// subscribers do nothing.
		/// </summary>
		public event EventHandler ButtonOkClick;
		private void RaiseButtonOkClick()
		{
			ButtonOkClick?.Invoke(this, EventArgs.Empty);
		}


		public event EventHandler ButtonCancelClick;
		private void RaiseButtonCancelClick()
		{
			ButtonCancelClick?.Invoke(this, EventArgs.Empty);
		}

		public event EventHandler ButtonProtocolClick;
		private void RaiseButtonProtocolClick()
		{
			ButtonProtocolClick?.Invoke(this, EventArgs.Empty);
		}

		public event EventHandler ButtonSaveClick;
		private void RaiseButtonSaveClick()
		{
			ButtonSaveClick?.Invoke(this, EventArgs.Empty);
		}

		/// <summary>
		/// Recomputed on every read. It asks the RARuntime singleton for the string stored under
		/// key 249 and is true when that string contains the letter "I".
		/// </summary>
		public bool IsUsingTextMode
		{
			get
			{
				return RARuntime.Instance.get_RADat(249).Contains("I");
			}
		}

		/// <summary>
		/// Points the default style key at this type, so WPF looks up the theme style and template
		/// declared for RaWindowFooter instead of the one for Control.
		/// </summary>
		static RaWindowFooter()
		{
			FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(typeof(RaWindowFooter), new FrameworkPropertyMetadata(typeof(RaWindowFooter)));
		}

		#region Von System.Windows.Markup.IAddChild

		/// <summary>
		/// XAML content lands here through IAddChild and the ContentProperty attribute. Only
		/// UIElement values are kept, and anything else is dropped without an error. Elements go
		/// into whichever collection Children currently returns.
		/// </summary>
		public void AddChild(Object value)
		{
			UIElement child = value as UIElement;
			if (child != null)
			{
				Children.Add(child);
			}
		}

		/// <summary>
		/// Loose text placed inside the footer in XAML is deliberately dropped.
		/// </summary>
		public void AddText(String text)
		{
		}

		#endregion
		public Visibility ButtonMinimizeVisibility
		{
			get { return (Visibility)GetValue(ButtonMinimizeVisibilityProperty); }
			set { this.SetValue(ButtonMinimizeVisibilityProperty, value); }
		}

		public Visibility ButtonMaximizeVisibility
		{
			get { return (Visibility)GetValue(ButtonMaximizeVisibilityProperty); }
			set { this.SetValue(ButtonMaximizeVisibilityProperty, value); }
		}

		public ICommand ButtonOkCommand
		{
			get { return (ICommand)GetValue(ButtonOkCommandProperty); }
			set { this.SetValue(ButtonOkCommandProperty, value); }
		}
		public Object ButtonOkCommandParameter
		{
			get { return (Object)GetValue(ButtonOkCommandParameterProperty); }
			set { this.SetValue(ButtonOkCommandParameterProperty, value); }
		}
		public ImageSource ButtonOkImageSource
		{
			get { return (ImageSource)GetValue(ButtonOkImageSourceProperty); }
			set { this.SetValue(ButtonOkImageSourceProperty, value); }
		}
		public Double ButtonOkImageWidth
		{
			get { return (Double)GetValue(ButtonOkImageWidthProperty); }
			set { this.SetValue(ButtonOkImageWidthProperty, value); }
		}
		public Double ButtonOkImageHeight
		{
			get { return (Double)GetValue(ButtonOkImageHeightProperty); }
			set { this.SetValue(ButtonOkImageHeightProperty, value); }
		}
		public string ButtonOkText
		{
			get { return (string)GetValue(ButtonOkTextProperty); }
			set { this.SetValue(ButtonOkTextProperty, value); }
		}
		public Visibility ButtonOkVisibility
		{
			get { return (Visibility)GetValue(ButtonOkVisibilityProperty); }
			set { this.SetValue(ButtonOkVisibilityProperty, value); }
		}

		public object ButtonOkToolTip
		{
			get { return (object)GetValue(ButtonOkToolTipProperty); }
			set { this.SetValue(ButtonOkToolTipProperty, value); }
		}

		public Brush ButtonOkBackgroundTouch
		{
			get { return (Brush)GetValue(ButtonOkBackgroundTouchProperty); }
			set { this.SetValue(ButtonOkBackgroundTouchProperty, value); }
		}

		public bool ButtonOkIsDefaultButton
		{
			get { return (bool)GetValue(ButtonOkIsDefaultButtonProperty); }
			set { this.SetValue(ButtonOkIsDefaultButtonProperty, value); }
		}

		public ImageSource ButtonOkImageSourceTouch
		{
			get { return (ImageSource)GetValue(ButtonOkImageSourceTouchProperty); }
			set { this.SetValue(ButtonOkImageSourceTouchProperty, value); }
		}

		public ICommand ButtonCancelCommand
		{
			get { return (ICommand)GetValue(ButtonCancelCommandProperty); }
			set { this.SetValue(ButtonCancelCommandProperty, value); }
		}
		public Object ButtonCancelCommandParameter
		{
			get { return (Object)GetValue(ButtonCancelCommandParameterProperty); }
			set { this.SetValue(ButtonCancelCommandParameterProperty, value); }
		}
		public ImageSource ButtonCancelImageSource
		{
			get { return (ImageSource)GetValue(ButtonCancelImageSourceProperty); }
			set { this.SetValue(ButtonCancelImageSourceProperty, value); }
		}
		public bool ButtonCancelIsCancelButton
		{
			get { return (bool)GetValue(ButtonCancelIsCancelButtonProperty); }
			set { this.SetValue(ButtonCancelIsCancelButtonProperty, value); }
		}
		public Double ButtonCancelImageWidth
		{
			get { return (Double)GetValue(ButtonCancelImageWidthProperty); }
			set { this.SetValue(ButtonCancelImageWidthProperty, value); }
		}
		public Double ButtonCancelImageHeight
		{
			get { return (Double)GetValue(ButtonCancelImageHeightProperty); }
			set { this.SetValue(ButtonCancelImageHeightProperty, value); }
		}
		public string ButtonCancelText
		{
			get { return (string)GetValue(ButtonCancelTextProperty); }
			set { this.SetValue(ButtonCancelTextProperty, value); }
		}
		public Visibility ButtonCancelVisibility
		{
			get { return (Visibility)GetValue(ButtonCancelVisibilityProperty); }
			set { this.SetValue(ButtonCancelVisibilityProperty, value); }
		}

		public object ButtonCancelToolTip
		{
			get { return (object)GetValue(ButtonCancelToolTipProperty); }
			set { this.SetValue(ButtonCancelToolTipProperty, value); }
		}

		public Brush ButtonCancelBackgroundTouch
		{
			get { return (Brush)GetValue(ButtonCancelBackgroundTouchProperty); }
			set { this.SetValue(ButtonCancelBackgroundTouchProperty, value); }
		}

		public ImageSource ButtonCancelImageSourceTouch
		{
			get { return (ImageSource)GetValue(ButtonCancelImageSourceTouchProperty); }
			set { this.SetValue(ButtonCancelImageSourceTouchProperty, value); }
		}

		public ICommand ButtonSaveCommand
		{
			get { return (ICommand)GetValue(ButtonSaveCommandProperty); }
			set { this.SetValue(ButtonSaveCommandProperty, value); }
		}
		public Object ButtonSaveCommandParameter
		{
			get { return (Object)GetValue(ButtonSaveCommandParameterProperty); }
			set { this.SetValue(ButtonSaveCommandParameterProperty, value); }
		}
		public ImageSource ButtonSaveImageSource
		{
			get { return (ImageSource)GetValue(ButtonSaveImageSourceProperty); }
			set { this.SetValue(ButtonSaveImageSourceProperty, value); }
		}
		public Double ButtonSaveImageWidth
		{
			get { return (Double)GetValue(ButtonSaveImageWidthProperty); }
			set { this.SetValue(ButtonSaveImageWidthProperty, value); }
		}
		public Double ButtonSaveImageHeight
		{
			get { return (Double)GetValue(ButtonSaveImageHeightProperty); }
			set { this.SetValue(ButtonSaveImageHeightProperty, value); }
		}
		public string ButtonSaveText
		{
			get { return (string)GetValue(ButtonSaveTextProperty); }
			set { this.SetValue(ButtonSaveTextProperty, value); }
		}
		public Visibility ButtonSaveVisibility
		{
			get { return (Visibility)GetValue(ButtonSaveVisibilityProperty); }
			set { this.SetValue(ButtonSaveVisibilityProperty, value); }
		}

		public object ButtonSaveToolTip
		{
			get { return (object)GetValue(ButtonSaveToolTipProperty); }
			set { this.SetValue(ButtonSaveToolTipProperty, value); }
		}

		public ICommand ButtonProtocolCommand
		{
			get { return (ICommand)GetValue(ButtonProtocolCommandProperty); }
			set { this.SetValue(ButtonProtocolCommandProperty, value); }
		}
		public Object ButtonProtocolCommandParameter
		{
			get { return (Object)GetValue(ButtonProtocolCommandParameterProperty); }
			set { this.SetValue(ButtonProtocolCommandParameterProperty, value); }
		}
		public ImageSource ButtonProtocolImageSource
		{
			get { return (ImageSource)GetValue(ButtonProtocolImageSourceProperty); }
			set { this.SetValue(ButtonProtocolImageSourceProperty, value); }
		}
		public string ButtonProtocolText
		{
			get { return (string)GetValue(ButtonProtocolTextProperty); }
			set { this.SetValue(ButtonProtocolTextProperty, value); }
		}
		public Visibility ButtonProtocolVisibility
		{
			get { return (Visibility)GetValue(ButtonProtocolVisibilityProperty); }
			set { this.SetValue(ButtonProtocolVisibilityProperty, value); }
		}

		public object ButtonProtocolToolTip
		{
			get { return (object)GetValue(ButtonProtocolToolTipProperty); }
			set { this.SetValue(ButtonProtocolToolTipProperty, value); }
		}

		UIElementCollection _internalChildren;

		/// <summary>
		/// Before the template is applied this returns the private holding collection. Afterwards
		/// it returns the template stack panel's children. If the template has no such panel,
		/// children stay in the holding collection.
		/// </summary>
		public UIElementCollection Children
		{
			get
			{
				if (_stackPanelChildren != null)
					return _stackPanelChildren.Children;
				return _internalChildren;
			}
		}

		/// <summary>
		/// This Content property is separate from the XAML content target, which the class
		/// attribute sets to Children.
		/// </summary>
		public static readonly DependencyProperty ContentProperty = DependencyProperty.Register("Content", typeof(object), typeof(RaWindowFooter), new PropertyMetadata(null));
		public object Content
		{
			get { return GetValue(ContentProperty); }
			set { SetValue(ContentProperty, value); }
		}

		/// <summary>
		/// Only OnApplyTemplate assigns this, through the backing field, so it is null before the
		/// template is applied.
		/// </summary>
		public RaWindow RaWindow
		{
			get { return _raWindow; }
			private set { _raWindow = value; }
		}

		public static readonly DependencyProperty BorderBrushButtonProperty = DependencyProperty.Register("BorderBrushButton", typeof(Brush), typeof(RaWindowFooter), new PropertyMetadata(null));
		public Brush BorderBrushButton
		{
			get { return (Brush)GetValue(BorderBrushButtonProperty); }
			set { SetValue(BorderBrushButtonProperty, value); }
		}

		/// <summary>
		/// The default for this integer is 100. This class only stores it for the template to use.
		/// </summary>
		public static readonly DependencyProperty WidthForAllButtonsProperty = DependencyProperty.Register("WidthForAllButtons", typeof(int), typeof(RaWindowFooter), new PropertyMetadata(100));
		public int WidthForAllButtons
		{
			get { return (int)GetValue(WidthForAllButtonsProperty); }
			set { SetValue(WidthForAllButtonsProperty, value); }
		}

		public RaWindowFooter()
		{
			// The holding collection uses this control as both its visual parent and its logical
			// parent. Children added before the template is applied therefore already belong to
			// the footer's trees.
			_internalChildren = new UIElementCollection(this, this);
			_ownButtons = new List<UIElement>();
		}

		

		/// <summary>
		/// Order matters here. The parent window is found first because the maximize toggle is
		/// wired only when a window exists, and buffered children are moved last, once the stack
		/// panel part is known.
		/// </summary>
		public override void OnApplyTemplate()
		{
			base.OnApplyTemplate();

			// Searches the ancestors for the nearest RaWindow. Subscribing to StateChanged keeps
			// the maximize toggle in step when the window state changes by other means.
			_raWindow = FrameworkElementExtension.GetParent<RaWindow>(this); 
			if (_raWindow != null) _raWindow.StateChanged += window_StateChanged;

			// For each footer button found, the same steps run: record it, set its ButtonType so
			// it knows its role, and forward Click to this class's event.
			_raButtonFooterOk = GetTemplateChild(PartRaButtonFooterOk) as RaButtonFooter;
			if (_raButtonFooterOk != null)
			{
				_ownButtons.Add(_raButtonFooterOk);
				_raButtonFooterOk.Type = RaButtonFooter.ButtonType.OK;
				_raButtonFooterOk.Click += delegate(object o, RoutedEventArgs e)
				{
					RaiseButtonOkClick();
				};
				// Only the OK button gets this handler. It gives the button's image a monochrome
				// effect while the button is disabled and removes the effect when the button is
				// enabled again.
				_raButtonFooterOk.IsEnabledChanged += delegate(object sender, DependencyPropertyChangedEventArgs args)
				{
					try
					{
						// Searches the button's visual descendants for an Image. If the template
						// has none yet, nothing happens.
						var img = Utilities.GetDescendantFromType(_raButtonFooterOk, typeof(Image), true) as Image;
						if (img != null)
						{
							if (_raButtonFooterOk.IsEnabled)
							{
								img.Effect = null;
							}
							else
							{
								img.Effect = new MonochromeEffect();
							}
						}
					}
					catch (Exception e)
					{
						// Any failure while finding the image or setting its effect is written to
						// the console, so it does not propagate out of the IsEnabledChanged event.
						Console.WriteLine(e);
					}
				};
			}

			_raButtonFooterCancel = GetTemplateChild(PartRaButtonFooterCancel) as RaButtonFooter;
			if (_raButtonFooterCancel != null)
			{
				_ownButtons.Add(_raButtonFooterCancel);
				_raButtonFooterCancel.Type = RaButtonFooter.ButtonType.Cancel;
				_raButtonFooterCancel.Click += delegate(object o, RoutedEventArgs e)
				{
					RaiseButtonCancelClick();
				};
			}

			_raButtonFooterProtocol = GetTemplateChild(PartRaButtonFooterProtocol) as RaButtonFooter;
			if (_raButtonFooterProtocol != null)
			{
				_ownButtons.Add(_raButtonFooterProtocol);
				_raButtonFooterProtocol.Type = RaButtonFooter.ButtonType.Protocol;
				_raButtonFooterProtocol.Click += delegate(object o, RoutedEventArgs e)
				{
					RaiseButtonProtocolClick();
				};
			}

			_raButtonFooterSave = GetTemplateChild(PartRaButtonFooterSave) as RaButtonFooter;
			if (_raButtonFooterSave != null)
			{
				_ownButtons.Add(_raButtonFooterSave);
				_raButtonFooterSave.Type = RaButtonFooter.ButtonType.Save;
				_raButtonFooterSave.Click += delegate(object o, RoutedEventArgs e)
				{
					RaiseButtonSaveClick();
				};
			}

			
			// The minimize part only gets a button type and a place in the button list. No Click
			// forwarding is set up for it here.
			RaButtonFooter raButtonFooterMinimize = GetTemplateChild(PartRaButtonMinimize) as RaButtonFooter;
			if (raButtonFooterMinimize != null)
			{
				_ownButtons.Add(raButtonFooterMinimize);
				raButtonFooterMinimize.Type = RaButtonFooter.ButtonType.Minimize;
			}

			// The toggle is used only when both the part and the parent window exist. Its
			// IsChecked is set to true when the window is already maximized, and otherwise it is
			// left as the template set it.
			_raToggleButtonMaximize = GetTemplateChild(PartRaToggleButtonMaximize) as RaToggleButton;
			if (_raToggleButtonMaximize != null && _raWindow != null)
			{
				_ownButtons.Add(_raToggleButtonMaximize);
				if (_raWindow.WindowState == WindowState.Maximized) _raToggleButtonMaximize.IsChecked = true;
			}

			// Moves every buffered child into the template panel. Each child is removed from the
			// holding collection first so it has no parent left when it is added to the panel.
			_stackPanelChildren = GetTemplateChild(PartStackPanelChildren) as StackPanel;
			if (_stackPanelChildren != null)
			{
				// This takes index 0 on each pass while removing it, so the loop drains the
				// collection front to back. With three children A, B, C the panel ends up as A, B,
				// C in their original order.
				while (_internalChildren.Count > 0) 
				{
					UIElement child = _internalChildren[0];
					_internalChildren.Remove(child);
					_stackPanelChildren.Children.Add(child);
				}
				// Clearing the holding collection makes Children return the panel's collection
				// from now on.
				_internalChildren = null;
			}
		}

		/// <summary>
		/// Mirrors the window state onto the maximize toggle. The sender is cast to RaWindow, which
		/// holds because only the RaWindow found in OnApplyTemplate is subscribed.
		/// </summary>
		private void window_StateChanged(object sender, EventArgs e)
		{
			if (_raToggleButtonMaximize != null) 
			{
				RaWindow window = (RaWindow)sender;
				// Minimizing leaves the toggle untouched, so it still shows the state to return
				// to. For example, Maximized then Minimized keeps it checked, and restoring to
				// Normal then unchecks it.
				if (window.WindowState == WindowState.Minimized) return;
				_raToggleButtonMaximize.IsChecked = window.WindowState == WindowState.Maximized;
			}
		}

		/// <summary>
		/// Scratch list shared by GetChildAtPosition and its two hit-test callbacks. Each query
		/// replaces it with a new list.
		/// </summary>
		private IList<DependencyObject> _hitTestResults;
		/// <summary>
		/// The filter runs on visuals during the hit test. An element whose exact runtime type is
		/// RaButtonFooter is recorded and the whole test stops. Subclasses do not match this check.
		/// For any other element, ContinueSkipSelf skips that element but still tests its
		/// descendants.
		/// </summary>
		private HitTestFilterBehavior MyHitTestFilter(DependencyObject o)
		{
			if (o.GetType() == typeof(RaButtonFooter))
			{
				_hitTestResults.Add(o);
				return HitTestFilterBehavior.Stop;
			}
			return HitTestFilterBehavior.ContinueSkipSelf;
		}

		/// <summary>
		/// Returns the first element recorded by either callback for a point in this control's
		/// coordinates, or null when nothing was recorded.
		/// </summary>
		public DependencyObject GetChildAtPosition(Point pt)
		{
			_hitTestResults = new List<DependencyObject>();
			// Both the filter and the result callback write into the shared list. Because each one
			// returns Stop, at most one entry is recorded per query.
			VisualTreeHelper.HitTest(this, MyHitTestFilter, MyHitTestResult, new System.Windows.Media.PointHitTestParameters(pt));
			if (_hitTestResults.Count > 0)
				return _hitTestResults[0];
			else
				return null;
		}

		/// <summary>
		/// Records the visual hit and stops, so any deeper or later hits are not reported.
		/// </summary>
		private HitTestResultBehavior MyHitTestResult(HitTestResult result)
		{
			_hitTestResults.Add(result.VisualHit);
			return HitTestResultBehavior.Stop;
		}
	}
}
