/*
 * Extends the Infragistics data tree with three styling properties for expand and collapse glyphs:
 * two images and a width. They hold values for a style or template to use. The static constructor
 * registers the tree's own default style key.
 */
using Infragistics.Controls.Menus;
using System.Windows;
using System.Windows.Media;

namespace Selvolio.Shared.View.Controls
{
    public class RaDataTree : XamDataTree
    {
        /// <summary>
        /// Image for the expand glyph; null by default.
        /// </summary>
        public static readonly DependencyProperty ExpandImageProperty =
            DependencyProperty.Register(nameof(ExpandImage), typeof(ImageSource), typeof(RaDataTree), new PropertyMetadata(null));

        public ImageSource ExpandImage
        {
            get { return (ImageSource)GetValue(ExpandImageProperty); }
            set { SetValue(ExpandImageProperty, value); }
        }

        /// <summary>
        /// Image for the collapsed glyph; null by default.
        /// </summary>
        public static readonly DependencyProperty CollapsedImageProperty =
            DependencyProperty.Register(nameof(CollapsedImage), typeof(ImageSource), typeof(RaDataTree), new PropertyMetadata(null));

        public ImageSource CollapsedImage
        {
            get { return (ImageSource)GetValue(CollapsedImageProperty); }
            set { SetValue(CollapsedImageProperty, value); }
        }

        /// <summary>
        /// NaN (auto width) until set.
        /// </summary>
        public static readonly DependencyProperty ExpandCollapsedImageWidthProperty =
            DependencyProperty.Register(nameof(ExpandCollapsedImageWidth), typeof(double), typeof(RaDataTree), new PropertyMetadata(double.NaN));

        public double ExpandCollapsedImageWidth
        {
            get { return (double)GetValue(ExpandCollapsedImageWidthProperty); }
            set { SetValue(ExpandCollapsedImageWidthProperty, value); }
        }

        /// <summary>
        /// Makes WPF look up the default style by RaDataTree rather than by XamDataTree.
        /// </summary>
        static RaDataTree()
        {
            FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(typeof(RaDataTree), new FrameworkPropertyMetadata(typeof(RaDataTree)));
        }
    }
}
