using System.Windows;
using System.Windows.Media;
using Selvolio.Shared.View.Controls;

namespace Selvolio.Shared.View.Controls
{
    /// <summary>
    /// ToolTip Steuerelement für WPF
    /// </summary>
    /// <seealso cref="System.Windows.Controls.ToolTip" />
    public class RaToolTip : System.Windows.Controls.ToolTip
    {
        #region Konstruktoren
        /// <summary>
        /// Initializes static members of the <see cref="RaToolTip"/> class.
        /// </summary>
        static RaToolTip()
        {
            // Points the default style lookup at this type so the theme template for RaToolTip is
            // used.
            FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(typeof(RaToolTip), new FrameworkPropertyMetadata(typeof(RaToolTip)));
        }
        #endregion

        #region DependencyProperties
        /// <summary>
        /// DependencyProperty für Caption
        /// </summary>
        public static readonly DependencyProperty CaptionProperty =
                DependencyProperty.Register("Caption", typeof(string), typeof(RaToolTip), new PropertyMetadata(string.Empty));

        /// <summary>
        /// DependencyProperty für CaptionRight
        /// </summary>
        public static readonly DependencyProperty CaptionRightProperty =
                DependencyProperty.Register("CaptionRight", typeof(string), typeof(RaToolTip), new PropertyMetadata(string.Empty));

        /// <summary>
        /// DependencyProperty für Image
        /// </summary>
        public static readonly DependencyProperty ImageProperty =
                DependencyProperty.Register("Image", typeof(ImageSource), typeof(RaToolTip), new PropertyMetadata(null));

        /// <summary>
        /// The value is an int, not a double, and defaults to 325. Bindings must supply a
        /// whole-number width.
        /// </summary>
        public static readonly DependencyProperty ToolTipMaxWidthProperty =
                DependencyProperty.Register("ToolTipMaxWidth", typeof(int), typeof(RaToolTip), new PropertyMetadata(325));

        /// <summary>
        /// Editor description
        /// </summary>
        public string Caption
        {
            get { return (string)GetValue(CaptionProperty); }
            set { SetValue(CaptionProperty, value); }
        }

        /// <summary>
        /// Editor preview value (On the right hand side of the editor)
        /// </summary>
        public string CaptionRight
        {
            get { return (string)GetValue(CaptionRightProperty); }
            set { SetValue(CaptionRightProperty, value); }
        }

        /// <summary>
        /// Bild des Tooltips
        /// </summary>
        public ImageSource Image
        {
            get { return (ImageSource)GetValue(ImageProperty); }
            set { SetValue(ImageProperty, value); }
        }

        public int ToolTipMaxWidth
        {
            get { return (int)GetValue(ToolTipMaxWidthProperty); }
            set { SetValue(ToolTipMaxWidthProperty, value); }
        }

        #endregion
    }
}
