/*
 * Code-behind for a shadow window placed along one edge or corner, showing the matching resize
 * cursor. The ResizeDirection dependency property drives the layout. Each direction change shifts
 * RectangleRenderTransform by 25 units, aligns RectangleBlack to one side, and re-applies the
 * cursor. The cursor also depends on RaWindowResizeMode, whose setter refreshes it. HwndSource is
 * captured once the native window source has been initialised.
 */
using System;
using System.Windows;
using System.Windows.Interop;

namespace Selvolio.Shared.View.ControlsInternal
{
    public partial class RaWindowShadow
    {
        /// <summary>
        /// Defaults to Left; the change callback re-runs the layout for the new direction.
        /// </summary>
        public static readonly DependencyProperty ResizeDirectionProperty = DependencyProperty.Register("ResizeDirection",
                                                                                                        typeof(ResizeDirectionType),
                                                                                                        typeof(RaWindowShadow),
                                                                                                        new PropertyMetadata(ResizeDirectionType.Left, OnResizeDirectionPropertyChanged));
        /// <summary>
        /// Numbering starts at 1, so the enum's default value 0 names no member and matches none of
        /// the switch cases below.
        /// </summary>
        public enum ResizeDirectionType
        {
            Left = 1,
            Right,
            Top,
            TopLeft,
            TopRight,
            Bottom,
            BottomLeft,
            BottomRight
        }

        
        internal ResizeDirectionType ResizeDirection
        {
            get { return (ResizeDirectionType) GetValue(ResizeDirectionProperty); }
            set { SetValue(ResizeDirectionProperty, value); }
        }
        
        private static void OnResizeDirectionPropertyChanged(
                        DependencyObject d,
                        DependencyPropertyChangedEventArgs e)
        {
            ((RaWindowShadow)d).OnResizeDirectionChanged();
        }

        /// <summary>
        /// The explicit call is needed when resizeDirection is Left. Left equals the default, so
        /// assigning it raises no change callback, and the layout would otherwise never be applied.
        /// </summary>
        public RaWindowShadow(ResizeDirectionType resizeDirection)
        {
            InitializeComponent();

            ResizeDirection = resizeDirection;
            OnResizeDirectionChanged();
        }
        
        /// <summary>
        /// Each direction shifts the transform toward the side that RectangleBlack is aligned to.
        /// Left aligns the rectangle right and moves it +25 in X. BottomRight aligns it top-left
        /// and moves it -25 in both X and Y. Edge directions stretch along their edge, while
        /// corners pin both alignments.
        /// </summary>
        private void OnResizeDirectionChanged()
        {
            var shadowOffset = 25;

            switch (ResizeDirection)
            {
                case ResizeDirectionType.Left:
                    SetCursor();
                    RectangleRenderTransform.X = shadowOffset;
                    RectangleRenderTransform.Y = 0;
                    RectangleBlack.HorizontalAlignment = HorizontalAlignment.Right;
                    RectangleBlack.VerticalAlignment = VerticalAlignment.Stretch;
                    break;
                
                case ResizeDirectionType.Right:
                    SetCursor();
                    RectangleRenderTransform.X = -shadowOffset;
                    RectangleRenderTransform.Y = 0;
                    RectangleBlack.HorizontalAlignment = HorizontalAlignment.Left;
                    RectangleBlack.VerticalAlignment = VerticalAlignment.Stretch;
                    break;
                
                case ResizeDirectionType.Top:
                    SetCursor();
                    RectangleRenderTransform.X = 0;
                    RectangleRenderTransform.Y = shadowOffset;
                    RectangleBlack.HorizontalAlignment = HorizontalAlignment.Stretch;
                    RectangleBlack.VerticalAlignment = VerticalAlignment.Bottom;
                    break;

                case ResizeDirectionType.Bottom:
                    SetCursor();
                    RectangleRenderTransform.X = 0;
                    RectangleRenderTransform.Y = -shadowOffset;
                    RectangleBlack.HorizontalAlignment = HorizontalAlignment.Stretch;
                    RectangleBlack.VerticalAlignment = VerticalAlignment.Top;
                    break;
                
                case ResizeDirectionType.TopLeft:
                    SetCursor();
                    RectangleRenderTransform.X = shadowOffset;
                    RectangleRenderTransform.Y = shadowOffset;
                    RectangleBlack.HorizontalAlignment = HorizontalAlignment.Right;
                    RectangleBlack.VerticalAlignment = VerticalAlignment.Bottom;
                    break;

                case ResizeDirectionType.TopRight:
                    SetCursor();
                    RectangleRenderTransform.X = -shadowOffset;
                    RectangleRenderTransform.Y = shadowOffset;
                    RectangleBlack.HorizontalAlignment = HorizontalAlignment.Left;
                    RectangleBlack.VerticalAlignment = VerticalAlignment.Bottom;
                    break;
                
                case ResizeDirectionType.BottomLeft:
                    SetCursor();
                    RectangleRenderTransform.X = shadowOffset;
                    RectangleRenderTransform.Y = -shadowOffset;
                    RectangleBlack.HorizontalAlignment = HorizontalAlignment.Right;
                    RectangleBlack.VerticalAlignment = VerticalAlignment.Top;
                    break;

                case ResizeDirectionType.BottomRight:
                    SetCursor();
                    RectangleRenderTransform.X = -shadowOffset;
                    RectangleRenderTransform.Y = -shadowOffset;
                    RectangleBlack.HorizontalAlignment = HorizontalAlignment.Left;
                    RectangleBlack.VerticalAlignment = VerticalAlignment.Top;
                    break;
            }
        }

        /// <summary>
        /// Null until OnSourceInitialized has run, because the window has no presentation source
        /// before then.
        /// </summary>
        internal HwndSource HwndSource { get; private set; }

        /// <summary>
        /// Every assignment re-applies the cursor, even when the value is unchanged.
        /// </summary>
        internal ResizeMode RaWindowResizeMode
        {
            get { return _raWindowResizeMode; }
            set
            {
                _raWindowResizeMode = value;

                SetCursor();
            }
        }

        /// <summary>
        /// Starts as CanResize, so resize cursors show until another mode is set.
        /// </summary>
        private ResizeMode _raWindowResizeMode = ResizeMode.CanResize;

        protected override void OnSourceInitialized(EventArgs e)
        {
            base.OnSourceInitialized(e);

            HwndSource = PresentationSource.FromVisual(this) as HwndSource;
        }

        /// <summary>
        /// Only CanResize and CanResizeWithGrip give resize cursors; NoResize and CanMinimize fall
        /// back to the arrow. Diagonal cursors pair corners on the same diagonal: TopLeft and
        /// BottomRight use SizeNWSE, TopRight and BottomLeft use SizeNESW.
        /// </summary>
        private void SetCursor()
        {
            if(RaWindowResizeMode == ResizeMode.CanResize || RaWindowResizeMode == ResizeMode.CanResizeWithGrip)
            {
                switch (ResizeDirection)
                {
                case ResizeDirectionType.Left:
                    Cursor = System.Windows.Input.Cursors.SizeWE;
                    break;

                case ResizeDirectionType.Right:
                    Cursor = System.Windows.Input.Cursors.SizeWE;
                    break;

                case ResizeDirectionType.Top:
                    Cursor = System.Windows.Input.Cursors.SizeNS;
                    break;

                case ResizeDirectionType.Bottom:
                    Cursor = System.Windows.Input.Cursors.SizeNS;
                    break;

                case ResizeDirectionType.TopLeft:
                    Cursor = System.Windows.Input.Cursors.SizeNWSE;
                    break;

                case ResizeDirectionType.TopRight:
                    Cursor = System.Windows.Input.Cursors.SizeNESW;
                    break;

                case ResizeDirectionType.BottomLeft:
                    Cursor = System.Windows.Input.Cursors.SizeNESW;
                    break;

                case ResizeDirectionType.BottomRight:
                    Cursor = System.Windows.Input.Cursors.SizeNWSE;
                    break;
                }
            }
            else
            {
                Cursor = System.Windows.Input.Cursors.Arrow;
            }
        }
    }
}
