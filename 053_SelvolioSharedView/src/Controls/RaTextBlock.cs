/*
 * Extends TextBlock so that a Type value picks its Style from a shared resource dictionary. The
 * dictionary is loaded on first use and reused by every instance. Construction, and each later
 * Type change, looks up the style keyed by StyleTextBlock plus the name of the Type value.
 */
using System;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Markup;
using System.Windows.Threading;
using Infragistics;
using Infragistics.Controls.Editors;
using Infragistics.Windows;
using Binding = System.Windows.Data.Binding;
using System.Windows.Data;
using Process = System.Diagnostics.Process;
using Selvolio.Shared.ViewModel.Resources;

namespace Selvolio.Shared.View.Controls
{
    public class RaTextBlock : TextBlock
    {
        /// <summary>
        /// Static cache, so TextBlockStyles.xaml is loaded once for all instances.
        /// </summary>
        private static SharedResourceDictionary _textBlockStyles = null;

        public static readonly DependencyProperty TypeProperty =
            DependencyProperty.Register(nameof(Type), typeof(RaTextBlockType), typeof(RaTextBlock),
                new PropertyMetadata(RaTextBlockType.Text, TypePropertyChanged));

        static RaTextBlock()
        {
            DefaultStyleKeyProperty.OverrideMetadata(typeof(RaTextBlock), new FrameworkPropertyMetadata(typeof(RaTextBlock)));
        }

        private SharedResourceDictionary TextBlockStyles
        {
            get
            {
                return _textBlockStyles ??
                       (_textBlockStyles = new SharedResourceDictionary() { Source = new Uri("Selvolio.Shared.View;component/Styles/TextBlockStyles.xaml", UriKind.RelativeOrAbsolute) });
            }
        }

        [DefaultValue(RaTextBlockType.Text)]
        public RaTextBlockType Type
        {
            get { return (RaTextBlockType)GetValue(TypeProperty); }
            set { SetValue(TypeProperty, value); }
        }


        private static void TypePropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((RaTextBlock)d).TypeChanged();
        }

        private void TypeChanged()
        {
            // For example, Type Text gives the key StyleTextBlockText; a result that is not a
            // Style sets Style to null.
            string key = $"StyleTextBlock{Type}";
            Style = TextBlockStyles[key] as Style;
        }

        public RaTextBlock()
        {
            // The property-changed callback does not run for the default Text value, so the
            // matching style is applied here.
            TypeChanged();
        }
    }
}
