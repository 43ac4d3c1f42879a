/*
 * A WPF control that shows two pieces of content as the two faces of a 3D scene and turns between
 * them by animating one rotation angle per face. OnApplyTemplate picks up the viewport, scale
 * transforms and rotations from named template parts. The ContentFront and ContentBack properties
 * cache their values as FrameworkElements, and layout and resizing size those elements to the
 * control. The four routed commands and the public methods all lead to ShowFront(Duration) or
 * ShowBack(Duration). The template must be applied before any show or spin call, because those
 * methods use the rotation parts directly.
 */
using System;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows;
using System.Windows.Media.Media3D;
using System.Windows.Media.Animation;

namespace Selvolio.Shared.View.Controls
{
    internal class RaFlipControl : Control
    {
        // 一种自定义的UI命令,路由事件的载体
        public static RoutedUICommand CommandShowFront;
        public static RoutedUICommand CommandShowBack;
        public static RoutedUICommand CommandSpinToFront;
        public static RoutedUICommand CommandSpinToBack;

        // 3D可视化 
        private Viewport3D _viewport3D;

        private ScaleTransform3D _scaleTransform3D_Front;
        private ScaleTransform3D _scaleTransform3D_Back;

        // Y 轴 Fliping by Angle
        private AxisAngleRotation3D _axisAngleRotation3D_Front;
        private AxisAngleRotation3D _axisAngleRotation3D_Back;

        // FrameworkElement
        private FrameworkElement _frameworkElementFront;
        private FrameworkElement _frameworkElementBack;

        static RaFlipControl()
        {
            // The commands are created once per type in the static constructor, so every
            // instance's CommandBindings refer to the same four objects.
            CommandShowFront = new RoutedUICommand("ShowFront", "ShowFront", typeof(RaFlipControl));
            CommandShowBack = new RoutedUICommand("ShowBack", "ShowBack", typeof(RaFlipControl));
            CommandSpinToFront = new RoutedUICommand("SpinToFront", "SpinToFront", typeof(RaFlipControl));
            CommandSpinToBack = new RoutedUICommand("SpinToBack", "SpinToBack", typeof(RaFlipControl));

            // Both content properties default to null. A value that is not a FrameworkElement,
            // such as a string, leaves the cached element field null, so layout and resizing skip
            // it.
            ContentFrontProperty = DependencyProperty.Register("ContentFront", typeof(object), typeof(RaFlipControl),
                new PropertyMetadata(null, OnContentFrontPropertyChanged));

            ContentBackProperty = DependencyProperty.Register("ContentBack", typeof(object), typeof(RaFlipControl),
                new PropertyMetadata(null, OnContentBackPropertyChanged));

            // Points default style lookup at this type, which is where the template with the PART_
            // names has to come from.
            DefaultStyleKeyProperty.OverrideMetadata(typeof(RaFlipControl), new FrameworkPropertyMetadata(typeof(RaFlipControl)));
        }

        // Constructor
        public RaFlipControl()
        {
            // The bindings are per instance, so a command reaches these handlers only when it is
            // raised on this control or routes up through it.
            this.CommandBindings.Add(new CommandBinding(CommandShowFront, this.OnShowFrontExecuted));
            this.CommandBindings.Add(new CommandBinding(CommandShowBack, this.OnShowBackExecuted));
            this.CommandBindings.Add(new CommandBinding(CommandSpinToFront, this.OnSpinToFrontExecuted));
            this.CommandBindings.Add(new CommandBinding(CommandSpinToBack, this.OnSpinToBackExecuted));

            // As local values these outrank any Background or border that a style would set.
            this.Background = Brushes.Orange;
            this.BorderBrush = Brushes.PaleGreen;
            this.BorderThickness = new Thickness(1.0);

            this.SizeChanged += new SizeChangedEventHandler(RaFlipControl_SizeChanged);
        }

        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();

            // Each part is found by name and cast with as, so a missing part or one of another
            // type leaves its field null.
            _viewport3D = this.GetTemplateChild("PART_Viewport3D") as Viewport3D;

            _scaleTransform3D_Front = this.GetTemplateChild("PART_ScaleTransform3D_Front") as ScaleTransform3D;
            _scaleTransform3D_Back = this.GetTemplateChild("PART_ScaleTransform3D_Back") as ScaleTransform3D;

            // Y 轴
            _axisAngleRotation3D_Front = this.GetTemplateChild("PART_AxisAngleRotation3D_Front") as AxisAngleRotation3D;
            _axisAngleRotation3D_Back = this.GetTemplateChild("PART_AxisAngleRotation3D_Back") as AxisAngleRotation3D;
        }

        /// <summary>
        /// Gives the viewport and both content elements the full available size, and claims all of
        /// it for the control.
        /// </summary>
        protected override Size MeasureOverride(Size availableSize)
        {
            if (_viewport3D != null)
                _viewport3D.Measure(availableSize);
            if (_frameworkElementFront != null)
                _frameworkElementFront.Measure(availableSize);
            if (_frameworkElementBack != null)
                _frameworkElementBack.Measure(availableSize);

            return availableSize;
        }

        /// <summary>
        /// All three children get the same rectangle at the origin, so they lie on top of one
        /// another.
        /// </summary>
        protected override Size ArrangeOverride(Size finalSize)
        {
            Rect size = new Rect(finalSize);
            if (_viewport3D != null)
                _viewport3D.Arrange(size);
            if (_frameworkElementFront != null)
                _frameworkElementFront.Arrange(size);
            if (_frameworkElementBack != null)
                _frameworkElementBack.Arrange(size);

            return finalSize;
        }

        /// <summary>
        /// The show commands switch sides instantly, using a zero duration. The spin commands
        /// animate for 500 ms.
        /// </summary>
        private void OnShowFrontExecuted(object sender, ExecutedRoutedEventArgs e)
        {
            ShowFront();
        }

        private void OnShowBackExecuted(object sender, ExecutedRoutedEventArgs e)
        {
            ShowBack();
        }

        private void OnSpinToFrontExecuted(object sender, ExecutedRoutedEventArgs e)
        {
            SpinToFront();
        }

        private void OnSpinToBackExecuted(object sender, ExecutedRoutedEventArgs e)
        {
            SpinToBack();
        }

        /// <summary>
        /// Sizes the content first, then stretches only the front scale transform along the longer
        /// axis. The back transform is never changed here.
        /// </summary>
        private void RaFlipControl_SizeChanged(object sender, SizeChangedEventArgs e)
        {
            this.RefreshContentSizes();

            // x is width over height and y is its reciprocal. For 400x200, x = 2 and y = 0.5.
            double x = this.ActualWidth / this.ActualHeight;
            double y = this.ActualHeight / this.ActualWidth;

            System.Console.WriteLine("RaFlipControl.SizeChanged:          WxH=" + this.ActualWidth.ToString() + "x" + this.ActualHeight.ToString() + ", newScaleX?=" + x.ToString() + ", newScaleY=" + y.ToString() + ", X/Y=" + (x / y).ToString() + ", Y/X=" + (y / x).ToString());
            System.Console.WriteLine("RaFlipControl.SizeChanged:          RenderSize WxH=" + _viewport3D.RenderSize.Width.ToString() + "x" + _viewport3D.RenderSize.Height.ToString());

            // Portrait 200x400 gives y = 2, so ScaleX = 1 and ScaleY = 2. Landscape 400x200 takes
            // the else branch with ScaleX = 2 and ScaleY = 1. A square gives y = 1, which also
            // lands in the else branch with both scales at 1.
            if (y > 1)
            {
                if (_scaleTransform3D_Front != null)
                {
                    _scaleTransform3D_Front.ScaleX = 1.0;
                    _scaleTransform3D_Front.ScaleY = y;

                    System.Console.WriteLine("RaFlipControl.SizeChanged: P        ScaleX=" + _scaleTransform3D_Front.ScaleX.ToString() + ", ScaleY=" + _scaleTransform3D_Front.ScaleY.ToString() + ", ScaleZ=" + _scaleTransform3D_Front.ScaleZ.ToString());
                }
            }
            else
            {
                if (_scaleTransform3D_Front != null)
                {
                    _scaleTransform3D_Front.ScaleX = x;
                    _scaleTransform3D_Front.ScaleY = 1.0;

                    System.Console.WriteLine("RaFlipControl.SizeChanged: L        ScaleX=" + _scaleTransform3D_Front.ScaleX.ToString() + ", ScaleY=" + _scaleTransform3D_Front.ScaleY.ToString() + ", ScaleZ=" + _scaleTransform3D_Front.ScaleZ.ToString());
                }
            }
        }

        /// <summary>
        /// Writes explicit Width and Height onto the content elements. These local values replace
        /// any size the caller gave them.
        /// </summary>
        private void RefreshContentSizes()
        {
            System.Console.WriteLine("RaFlipControl.RefreshContentSizes:  WxH=" + this.ActualWidth.ToString() + "x" + this.ActualHeight.ToString());

            if (_frameworkElementFront != null)
            {
                _frameworkElementFront.Width = this.ActualWidth;
                _frameworkElementFront.Height = this.ActualHeight;
            }
            if (_frameworkElementBack != null)
            {
                _frameworkElementBack.Width = this.ActualWidth;
                _frameworkElementBack.Height = this.ActualHeight;
            }
        }

        /// <summary>
        /// A zero duration makes the animations below jump straight to their end values.
        /// </summary>
        readonly Duration _durationNoAnimation = new Duration(TimeSpan.FromMilliseconds(0));
        readonly Duration _durationAnimation = new Duration(TimeSpan.FromMilliseconds(500));

        public void ShowFront()
        {
            ShowFront(_durationNoAnimation);
        }

        public void ShowBack()
        {
            ShowBack(_durationNoAnimation);
        }

        public void SpinToFront()
        {
            ShowFront(_durationAnimation);
        }

        public void SpinToBack()
        {
            ShowBack(_durationAnimation);
        }

        /// <summary>
        /// Chooses the direction from the front rotation's current angle. While a turn is in
        /// progress, that angle is neither 0 nor 360, so Spin goes toward the front.
        /// </summary>
        public void Spin()
        {
            if (this.IsContentFrontVisible)
                this.SpinToBack();
            else
                this.SpinToFront();
        }

        /// <summary>
        /// Reads the live, possibly animated angle. The front counts as visible before the template
        /// is applied, or at exactly 0 or 360. ShowFront leaves the angle at 360, because a
        /// finished animation holds its end value by default. ShowBack leaves it at 180, and so
        /// does a ShowFront stopped halfway through at 270.
        /// </summary>
        public bool IsContentFrontVisible
        {
            get
            {
                if (_axisAngleRotation3D_Front == null)
                    return true;

                if (_axisAngleRotation3D_Front.Angle.Equals(0))
                    return true;

                if (_axisAngleRotation3D_Front.Angle.Equals(360))
                    return true;

                return false;
            }
        }

        /// <summary>
        /// Both faces turn half a revolution together: the front goes from 180 to 360 while the
        /// back goes from 0 to 180. Each animation starts from its fixed From value rather than the
        /// current angle, so calling this again restarts the turn.
        /// </summary>
        public void ShowFront(Duration duration)
        {
            _axisAngleRotation3D_Front.BeginAnimation(AxisAngleRotation3D.AngleProperty, new DoubleAnimation(180, 360, duration));
            _axisAngleRotation3D_Back.BeginAnimation(AxisAngleRotation3D.AngleProperty, new DoubleAnimation(0, 180, duration));
        }

        /// <summary>
        /// Mirror of ShowFront. The front goes from 0 to 180 and the back from 180 to 360, which
        /// leaves the front rotation at 180.
        /// </summary>
        public void ShowBack(Duration duration)
        {
            _axisAngleRotation3D_Front.BeginAnimation(AxisAngleRotation3D.AngleProperty, new DoubleAnimation(0, 180, duration));
            _axisAngleRotation3D_Back.BeginAnimation(AxisAngleRotation3D.AngleProperty, new DoubleAnimation(180, 360, duration));
        }

        public static readonly DependencyProperty ContentFrontProperty;
        public static readonly DependencyProperty ContentBackProperty;

        public object ContentFront
        {
            get
            {
                return GetValue(ContentFrontProperty);
            }
            set
            {
                SetValue(ContentFrontProperty, value);
            }
        }
        /// <summary>
        /// The property is registered with this owner type, so d is this control or a subclass of
        /// it.
        /// </summary>
        private static void OnContentFrontPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            (d as RaFlipControl).OnContentFrontChanged(e.NewValue);
        }
        /// <summary>
        /// Only the reference is stored here. The new element gets its explicit size at the next
        /// SizeChanged, through RefreshContentSizes.
        /// </summary>
        private void OnContentFrontChanged(object newValue)
        {
            _frameworkElementFront = newValue as FrameworkElement;
        }

        public object ContentBack
        {
            get
            {
                return GetValue(ContentBackProperty);
            }
            set
            {
                SetValue(ContentBackProperty, value);
            }
        }
        private static void OnContentBackPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            (d as RaFlipControl).OnContentBackChanged(e.NewValue);
        }
        /// <summary>
        /// The same caching as the front: a value that is not a FrameworkElement clears the field.
        /// </summary>
        private void OnContentBackChanged(object newValue)
        {
            _frameworkElementBack = newValue as FrameworkElement;
        }
    }
}
