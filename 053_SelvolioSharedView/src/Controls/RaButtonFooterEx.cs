/*
 * A footer-bar button that resolves what it displays from an interaction mode (mouse or touch) and
 * a presentation mode. Changes to Text, ImageSource and PresentationMode all go through
 * UpdatePresentationVisibilities, which passes the current values to the ControlPresentation
 * helper created in the constructor. Once the template is applied, the button finds its enclosing
 * RaWindow and, unless InteractionType was set locally, binds InteractionType one-way to the
 * window's value. OnPropertyChanged then recomputes the read-only BackgroundComputed and
 * ImageSourceComputed values whenever their mouse or touch inputs or the interaction type change.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Media;
using Selvolio.Shared.View.ControlPresentation;
using Selvolio.Shared.View.Extensions;
using Selvolio.Shared.View.Types;

namespace Selvolio.Shared.View.Controls
{
    /// <summary>
    ///     Button component for use in a footer bar
    /// </summary>
    public class RaButtonFooterEx : Button
    {
        public enum ButtonType
        {
            Unknown,
            OK,
            Cancel,
            Save,
            Protocol,
            Minimize,
            NavBeginning,
            NavLeft,
            NavRight,
            NavEnd,
            RotateLeft,
            RotateRight,
            ZoomIn,
            ZoomOut
        }
        /// <summary>
        /// Metadata defaults for ImageWidth and ImageHeight, giving a 28 by 28 image unless
        /// overridden.
        /// </summary>
        private const double DefaultImageHeight = 28;
        private const double DefaultImageWidth = 28;
        private RaWindow _raWindow;
        /// <summary>
        /// Defaults to an empty string rather than null; every change re-runs the presentation
        /// update with the new text.
        /// </summary>
        public static readonly DependencyProperty TextProperty =
            DependencyProperty.Register("Text", typeof (string), typeof (RaButtonFooterEx),
                new PropertyMetadata(string.Empty, delegate(DependencyObject o, DependencyPropertyChangedEventArgs args)
                {
                    UpdatePresentationVisibilities(o);
                }));

        /// <summary>
        /// Readable by anyone but settable only inside this assembly; it starts as Unknown, the
        /// first enum member.
        /// </summary>
        public ButtonType Type { get; internal set; }

        /// <summary>
        ///     Button text
        /// </summary>
        public string Text
        {
            get { return (string) GetValue(TextProperty); }
            set { SetValue(TextProperty, value); }
        }

        public static readonly DependencyProperty ImageWidthProperty =
            DependencyProperty.Register("ImageWidth", typeof (double), typeof (RaButtonFooterEx),
                new PropertyMetadata(DefaultImageWidth));

        public double ImageWidth
        {
            get { return (double) GetValue(ImageWidthProperty); }
            set { SetValue(ImageWidthProperty, value); }
        }

        public static readonly DependencyProperty ImageHeightProperty =
            DependencyProperty.Register("ImageHeight", typeof (double), typeof (RaButtonFooterEx),
                new PropertyMetadata(DefaultImageHeight));

        public double ImageHeight
        {
            get { return (double) GetValue(ImageHeightProperty); }
            set { SetValue(ImageHeightProperty, value); }
        }

        /// <summary>
        /// Besides the presentation update here, a change also reaches OnPropertyChanged, which
        /// recomputes ImageSourceComputed.
        /// </summary>
        public static readonly DependencyProperty ImageSourceProperty =
            DependencyProperty.Register("ImageSource", typeof(ImageSource), typeof(RaButtonFooterEx),
                new PropertyMetadata(null, delegate(DependencyObject o, DependencyPropertyChangedEventArgs args)
            {
                UpdatePresentationVisibilities(o);
            }));

        public ImageSource ImageSource
        {
            get { return (ImageSource) GetValue(ImageSourceProperty); }
            set { SetValue(ImageSourceProperty, value); }
        }

        /// <summary>
        /// Registered without metadata, so it defaults to null, and null makes the touch case fall
        /// back to ImageSource.
        /// </summary>
        public static readonly DependencyProperty ImageSourceTouchProperty =
            DependencyProperty.Register("ImageSourceTouch", typeof (ImageSource), typeof (RaButtonFooterEx));

        public ImageSource ImageSourceTouch
        {
            get { return (ImageSource) GetValue(ImageSourceTouchProperty); }
            set { SetValue(ImageSourceTouchProperty, value); }
        }

        /// <summary>
        /// The key stays private so only this class can write the computed image; outside code
        /// reads it through ImageSourceComputedProperty.
        /// </summary>
        private static readonly DependencyPropertyKey ImageSourceComputedPropertyKey =
            DependencyProperty.RegisterReadOnly("ImageSourceComputed", typeof (ImageSource), typeof (RaButtonFooterEx),
                new PropertyMetadata(null));

        public static readonly DependencyProperty ImageSourceComputedProperty =
            ImageSourceComputedPropertyKey.DependencyProperty;

        public ImageSource ImageSourceComputed
        {
            get { return (ImageSource) GetValue(ImageSourceComputedProperty); }
        }

        public static readonly DependencyProperty ImageStretchProperty =
            DependencyProperty.Register("ImageStretch", typeof (Stretch), typeof (RaButtonFooterEx),
                new PropertyMetadata(Stretch.Uniform));

        public Stretch ImageStretch
        {
            get { return (Stretch) GetValue(ImageStretchProperty); }
            set { SetValue(ImageStretchProperty, value); }
        }

        /// <summary>
        /// Like ImageSourceTouch, a null value makes touch mode fall back to the ordinary
        /// Background.
        /// </summary>
        public static readonly DependencyProperty BackgroundTouchProperty =
            DependencyProperty.Register("BackgroundTouch", typeof (Brush), typeof (RaButtonFooterEx));

        public Brush BackgroundTouch
        {
            get { return (Brush) GetValue(BackgroundTouchProperty); }
            set { SetValue(BackgroundTouchProperty, value); }
        }

        /// <summary>
        /// Written only through this private key from RefreshBackgroundComputed; it stays null
        /// until Background, BackgroundTouch or InteractionType first changes.
        /// </summary>
        private static readonly DependencyPropertyKey BackgroundComputedPropertyKey =
            DependencyProperty.RegisterReadOnly("BackgroundComputed", typeof (Brush), typeof (RaButtonFooterEx),
                new PropertyMetadata(null));

        public static readonly DependencyProperty BackgroundComputedProperty =
            BackgroundComputedPropertyKey.DependencyProperty;

        public Brush BackgroundComputed
        {
            get { return (Brush) GetValue(BackgroundComputedProperty); }
        }

        public static readonly DependencyProperty InteractionTypeProperty =
            DependencyProperty.Register("InteractionType", typeof (InteractionType), typeof (RaButtonFooterEx),
                new PropertyMetadata(InteractionType.Mouse));

        /// <summary>
        ///     Interaction type of the button, typically Mouse or Touch. By default, this property is automatically computed
        ///     from the surrounding RaWindow's InteractionType property. However, this can be overridden locally by explicitly
        ///     setting in XAML
        /// </summary>
        public InteractionType InteractionType
        {
            get { return (InteractionType) GetValue(InteractionTypeProperty); }
            set { SetValue(InteractionTypeProperty, value); }
        }

        /// <summary>
        /// The protected setter lets subclasses replace the helper; UpdatePresentationVisibilities
        /// tolerates it being null.
        /// </summary>
        public ControlPresentation.ControlPresentation Presentation { get; protected set; }

        /// <summary>
        /// The default comes from GetControlPresentationModeSetting, which runs once when the
        /// static field is initialised, so every instance shares that value until PresentationMode
        /// is set.
        /// </summary>
        public static readonly DependencyProperty PresentationModeProperty =
            DependencyProperty.Register("PresentationMode", typeof (ControlPresentationMode), typeof (RaButtonFooterEx),
                new PropertyMetadata(ControlPresentation.ControlPresentation.GetControlPresentationModeSetting(),
                    OnControlPresentationModeChanged));

        public ControlPresentationMode PresentationMode
        {
            get { return (ControlPresentationMode) GetValue(PresentationModeProperty); }
            set { SetValue(PresentationModeProperty, value); }
        }

        private static void OnControlPresentationModeChanged(DependencyObject dependencyObject,
            DependencyPropertyChangedEventArgs dependencyPropertyChangedEventArgs)
        {
            UpdatePresentationVisibilities(dependencyObject);
        }

        /// <summary>
        /// Shared by the Text, ImageSource and PresentationMode callbacks. It does nothing if the
        /// object is not this button type or if Presentation is null.
        /// </summary>
        private static void UpdatePresentationVisibilities(DependencyObject dependencyObject)
        {
            var button = dependencyObject as RaButtonFooterEx;
            if (button != null && button.Presentation !=  null)
            {
                button.Presentation.Update(button.PresentationMode, button.Text, button.ImageSource);
            }
        }

        public RaButtonFooterEx()
        {
            Presentation = new ControlPresentation.ControlPresentation();
            // Uses the overload without an image because ImageSource is still at its null default
            // at this point; later changes pass the image through UpdatePresentationVisibilities.
            Presentation.Update(PresentationMode, Text);
        }

        static RaButtonFooterEx()
        {
            // Makes WPF look up the theme style keyed by this type instead of inheriting the plain
            // Button style.
            FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(typeof (RaButtonFooterEx),
                new FrameworkPropertyMetadata(typeof (RaButtonFooterEx)));
        }

        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();
            // Looked up here rather than in the constructor because the enclosing window can only
            // be found once the button sits in the visual tree.
            _raWindow = this.GetParent<RaWindow>();
            // UnsetValue means no local value exists, so a value set in XAML or code wins. The
            // binding itself then counts as a local value, so a second template application does
            // not rebind. OneWay keeps the button from pushing its value back to the window.
            if (_raWindow != null && ReadLocalValue(InteractionTypeProperty) == DependencyProperty.UnsetValue)
                SetBinding(InteractionTypeProperty, new Binding
                {
                    Source = _raWindow,
                    Path = new PropertyPath("InteractionType"),
                    Mode = BindingMode.OneWay
                });
        }
        /// <summary>
        /// InteractionType appears in both checks because switching between mouse and touch changes
        /// which source each computed value uses.
        /// </summary>
        protected override void OnPropertyChanged(DependencyPropertyChangedEventArgs e)
        {
            base.OnPropertyChanged(e);
            if (e.Property == BackgroundProperty
                || e.Property == BackgroundTouchProperty
                || e.Property == InteractionTypeProperty)
            {
                RefreshBackgroundComputed();
            }
            if (e.Property == ImageSourceProperty
                || e.Property == ImageSourceTouchProperty
                || e.Property == InteractionTypeProperty)
            {
                RefreshImageSourceComputed();
            }
        }

        private void RefreshBackgroundComputed()
        {
            // Only Mouse and Touch are handled; any other InteractionType leaves
            // BackgroundComputed unchanged. For example, with Touch and BackgroundTouch null, the
            // result is Background.
            switch (InteractionType)
            {
                case InteractionType.Mouse:
                    SetValue(BackgroundComputedPropertyKey, Background);
                    break;
                case InteractionType.Touch:
                    SetValue(BackgroundComputedPropertyKey, BackgroundTouch ?? Background);
                    break;
            }
        }

        private void RefreshImageSourceComputed()
        {
            // Mirrors RefreshBackgroundComputed. In touch mode ImageSourceTouch is used when it is
            // set, otherwise ImageSource; other interaction types leave the value as it was.
            switch (InteractionType)
            {
                case InteractionType.Mouse:
                    SetValue(ImageSourceComputedPropertyKey, ImageSource);
                    break;
                case InteractionType.Touch:
                    SetValue(ImageSourceComputedPropertyKey, ImageSourceTouch ?? ImageSource);
                    break;
            }
        }
    }
}
