/*
 * Builds form elements from style defaults kept in settable properties: labels, text boxes,
 * check-box composites, lines, labeled columns and bordered containers. Each public overload fills
 * its missing arguments from these defaults and passes them to one widest or private overload.
 * That overload sets the style on a new element and fills the element's own Padding from the
 * factory's padding. Check-box builders first create the inner label or text box through the same
 * methods, narrowed by the check size and paddings, and then wrap it. Reassigning a style property
 * affects only elements created afterwards.
 */
using System.Drawing;
using Selvolio.Common.Document.Core;
using Selvolio.Common.Document.Formular.Extensions;
using Color = Selvolio.Common.Document.Core.Color;
using FontStyle = System.Drawing.FontStyle;

namespace Selvolio.Common.Document.Formular
{
    public class FormularFactory
    {
        /// <summary>
        /// A null LabelMaxHeight is passed to the label's MaximalHeight unchanged.
        /// </summary>
        public Length LabelMinHeight { get; set; } = Length.Millimeter * 3.3d;
        public Font LabelFont { get; set; } = new Font("Arial", 8.7f);
        /// <summary>
        /// The padding properties are get-only, so callers change them in place. Each element keeps
        /// its own Padding instance, filled through SetFrom, so the factory's Margins object is not
        /// attached to any element.
        /// </summary>
        public Margins LabelPadding { get; } = new Margins(Length.Zero, Length.Millimeter * 0.1);
        public Length? LabelMaxHeight { get; set; }
        public Alignment LabelHorizontalAlignment { get; set; } = Alignment.Near;
        public Alignment LabelVerticalAlignment { get; set; } = Alignment.Near;
        public TextAlignment LabelTextAlignment { get; set; } = TextAlignment.Left;
        public Color LabelColor { get; set; } = Color.Black;

        /// <summary>
        /// Every Label and LabelCentered overload ends up here. Height limits, vertical alignment
        /// and color always come from the factory defaults, and word wrap is always off for labels.
        /// </summary>
        public Label Label(Length width, string text, Font font, Alignment horizontalTextAlignment, TextAlignment textAlignment)
        {
            var label = new Label
            {
                MinimalHeight = LabelMinHeight,
                MaximalHeight = LabelMaxHeight,
                Font = font,
                HorizontalTextAlignment = horizontalTextAlignment,
                VerticalTextAlignment = LabelVerticalAlignment,
                Color = LabelColor,
                TextAlignment = textAlignment,
                Text = text,
                Width = width,
                AllowWordWrap = false
            };
            label.Padding.SetFrom(LabelPadding);
            return label;
        }
        public Label Label(Length width, string text)
        {
            return Label(width, text, LabelFont, LabelHorizontalAlignment, LabelTextAlignment);
        }
        public Label Label(Length width, string text, FontStyle fontStyle)
        {
            // Font(Font, FontStyle) keeps the default family and size and changes only the style.
            return Label(width, text, new Font(LabelFont, fontStyle));
        }
        public Label Label(Length width, string text, float fontSize, FontStyle fontstyle)
        {
            // This overload keeps only the default font family; the size and style are taken from
            // the arguments.
            return Label(width, text, new Font(LabelFont.Name, fontSize, fontstyle));
        }
        public Label Label(Length width, string text, Font font)
        {
            return Label(width, text, font, LabelHorizontalAlignment, LabelTextAlignment);
        }
        /// <summary>
        /// Sets both the horizontal alignment and the text alignment to Center, ignoring
        /// LabelHorizontalAlignment and LabelTextAlignment.
        /// </summary>
        public Label LabelCentered(Length width, string text, Font font)
        {
            return Label(width, text, font, Alignment.Center, TextAlignment.Center);
        }
        public Label LabelCentered(Length width, string text, FontStyle fontstyle)
        {
          return LabelCentered(width, text, new Font(LabelFont, fontstyle));
        }
        public Label LabelCentered(Length width, string text, float fontSize, FontStyle fontstyle)
        {
          return LabelCentered(width, text, new Font(LabelFont.Name, fontSize, fontstyle));
        }
        public Label LabelCentered(Length width, string text)
        {
          return LabelCentered(width, text, LabelFont);
        }

        /// <summary>
        /// Auto-size labels get no width, height limits or alignment. Only color, font, text
        /// alignment, text and padding are set, and the text alignment is Left unless one is
        /// passed.
        /// </summary>
        public AutoSizeLabel AutoSizeLabel(string text)
        {
            return AutoSizeLabel(text, LabelFont, TextAlignment.Left);
        }
        public AutoSizeLabel AutoSizeLabel(string text, TextAlignment textAlignment)
        {
            return AutoSizeLabel(text, LabelFont, textAlignment);
        }
        public AutoSizeLabel AutoSizeLabel(string text, FontStyle fontStyle)
        {
            return AutoSizeLabel(text, new Font(LabelFont, fontStyle), TextAlignment.Left);
        }
        public AutoSizeLabel AutoSizeLabel(string text, float fontSize, FontStyle fontStyle)
        {
            return AutoSizeLabel(text, new Font(LabelFont.Name, fontSize, fontStyle), TextAlignment.Left);
        }
        public AutoSizeLabel AutoSizeLabel(string text, Font font)
        {
            return AutoSizeLabel(text, font, TextAlignment.Left);
        }
        /// <summary>
        /// Every AutoSizeLabel overload ends up here, and so does each CheckBoxAutoLabel through
        /// them.
        /// </summary>
        public AutoSizeLabel AutoSizeLabel(string text, Font font, TextAlignment textAlignment)
        {
            var label = new AutoSizeLabel
            {
                Color = LabelColor,
                Font = font,
                TextAlignment = textAlignment,
                Text = text
            };
            label.Padding.SetFrom(LabelPadding);
            return label;
        }

        public Length TextBoxMinHeight { get; set; } = Length.Millimeter * 4.5d;
        public Font TextBoxFont { get; set; } = new Font("Arial", 8.5f);
        public Margins TextBoxPadding { get; } = new Margins(Length.Millimeter * 0.2);
        public Length? TextBoxMaxHeight { get; set; }
        public Alignment TextBoxHorizontalAlignment { get; set; } = Alignment.Near;
        public Alignment TextBoxVerticalAlignment { get; set; } = Alignment.Center;
        public Color TextBoxColor { get; set; } = Color.Black;
        public Color TextBoxBackground { get; set; } = Color.Control;

        /// <summary>
        /// Uses TextBoxVerticalAlignment (Center by default) and keeps word wrap on.
        /// </summary>
        public TextBox TextBox(Length width, string text)
        {
            return TextBox(width, TextBoxMinHeight, text, TextBoxVerticalAlignment, TextBoxHorizontalAlignment, TextAlignment.Left, true);
        }
        /// <summary>
        /// Besides overriding the minimal height, this overload forces vertical alignment to Near
        /// instead of TextBoxVerticalAlignment.
        /// </summary>
        public TextBox TextBox(Length width, Length mininalHeightOverride, string text)
        {
            return TextBox(width, mininalHeightOverride, text, Alignment.Near, TextBoxHorizontalAlignment, TextAlignment.Left, true);
        }
        /// <summary>
        /// Right-aligned both as a block (Far) and as text (Right), with word wrap off.
        /// </summary>
        public TextBox TextBoxRightNoWrap(Length width, string text)
        {
            return TextBox(width, TextBoxMinHeight, text, TextBoxVerticalAlignment, Alignment.Far, TextAlignment.Right, false);
        }
        /// <summary>
        /// Font, maximal height, color and background always come from the factory defaults; only
        /// size, alignment and wrapping vary between callers.
        /// </summary>
        private TextBox TextBox(Length width, Length minimalHeight, string text, Alignment verticalAlignment, Alignment horizontalALignment, TextAlignment textAlignment, bool allowWordWrap)
        {
            var textbox = new TextBox
            {
                MinimalHeight = minimalHeight,
                MaximalHeight = TextBoxMaxHeight,
                Font = TextBoxFont,
                HorizontalTextAlignment = horizontalALignment,
                VerticalTextAlignment = verticalAlignment,
                Color = TextBoxColor,
                Background = TextBoxBackground,
                TextAlignment = textAlignment,
                Text = text,
                Width = width,
                AllowWordWrap = allowWordWrap
            };
            textbox.Padding.SetFrom(TextBoxPadding);
            return textbox;
        }

        public Length CheckBoxSize { get; set; } = Length.Millimeter * 2;
        public Length CheckBoxThickness { get; set; } = Length.Millimeter * 0.3;
        public Color CheckBoxColor { get; set; } = Color.Black;
        /// <summary>
        /// Applied as the check's padding for CheckBoxLabel and CheckBoxAutoLabel.
        /// CheckBoxTextBoxPadding differs only in its larger top and bottom (1.25 mm instead of 0.7
        /// mm), which lines the check up with the taller text box.
        /// </summary>
        public Margins CheckBoxLabelPadding { get; }
            = new Margins(
                left: Length.Zero,
                top: Length.Millimeter * 0.7,
                right: Length.Millimeter * 1.3,
                bottom: Length.Millimeter * 0.7
              );
        public Margins CheckBoxTextBoxPadding { get; }
            = new Margins(
                left: Length.Zero,
                top: Length.Millimeter * 1.25,
                right: Length.Millimeter * 1.3,
                bottom: Length.Millimeter * 1.25
              );
        public Margins CheckBoxTextElementPadding { get; } = new Margins(Length.Zero);
        public Alignment CheckBoxVerticalAlignment { get; set; } = Alignment.Near;
        public Alignment CheckBoxTextElementVerticalAlignment { get; set; } = Alignment.Center;

        /// <summary>
        /// A null isChecked produces an unchecked box just as false does, because IsChecked takes
        /// isChecked == true.
        /// </summary>
        public CheckBoxLabel CheckBoxLabel(Length totalWidth, string text)
        {
            return CheckBoxLabel(totalWidth, text, false);
        }
        public CheckBoxLabel CheckBoxLabel(Length totalWidth, string text, Alignment checkVerticalAlignment)
        {
            return CheckBoxLabel(totalWidth, text, checkVerticalAlignment, false);
        }
        public CheckBoxLabel CheckBoxLabel(Length totalWidth, string text, bool? isChecked)
        {
            return CheckBoxLabel(totalWidth, text, CheckBoxVerticalAlignment, isChecked);
        }
        /// <summary>
        /// The inner label is narrowed by the check size and both paddings so that check and label
        /// together fit totalWidth. The label is built through Label(width, text), so it uses the
        /// default label font, alignment and no word wrap.
        /// </summary>
        public CheckBoxLabel CheckBoxLabel(Length totalWidth, string text, Alignment checkVerticalAlignment, bool? isChecked)
        {
            var iconWidth = totalWidth - CheckBoxSize - CheckBoxLabelPadding.Horizontal - CheckBoxTextElementPadding.Horizontal;
            var label = new CheckBoxLabel(Label(iconWidth, text))
            {
                CheckSize = CheckBoxSize,
                CheckLineThickness = CheckBoxThickness,
                CheckColor = CheckBoxColor,
                CheckVerticalAlignment = checkVerticalAlignment,
                TextElementVerticalAlignment = CheckBoxTextElementVerticalAlignment,
                IsChecked = isChecked == true
            };
            label.CheckPadding.SetFrom(CheckBoxLabelPadding);
            label.TextElementPadding.SetFrom(CheckBoxTextElementPadding);
            return label;
        }
        public CheckBoxTextBox CheckBoxTextBox(Length totalWidth, string text)
        {
            return CheckBoxTextBox(totalWidth, text, false);
        }
        public CheckBoxTextBox CheckBoxTextBox(Length totalWidth, string text, bool? isChecked)
        {
            return CheckBoxTextBox(totalWidth, text, CheckBoxVerticalAlignment, isChecked);
        }
        public CheckBoxTextBox CheckBoxTextBox(Length totalWidth, string text, Alignment checkVerticalAlignment, bool? isChecked)
        {
            // The width subtraction reads CheckBoxLabelPadding, not CheckBoxTextBoxPadding.
            // Changing only CheckBoxTextBoxPadding's left or right side therefore does not change
            // the inner text box width.
            return CheckBoxTextBox(TextBox(totalWidth - CheckBoxSize - CheckBoxLabelPadding.Horizontal - CheckBoxTextElementPadding.Horizontal, text), checkVerticalAlignment, isChecked);
        }
        public CheckBoxTextBox CheckBoxTextBox(Length totalWidth, Length mininalHeightOverride, string text, bool? isChecked)
        {
            return CheckBoxTextBox(totalWidth, mininalHeightOverride, text, CheckBoxVerticalAlignment, isChecked);
        }
        /// <summary>
        /// This path goes through the minimal-height TextBox overload, so the inner text box also
        /// gets Near vertical text alignment.
        /// </summary>
        public CheckBoxTextBox CheckBoxTextBox(Length totalWidth, Length mininalHeightOverride, string text, Alignment checkVerticalAlignment, bool? isChecked)
        {
            return CheckBoxTextBox(TextBox(totalWidth - CheckBoxSize - CheckBoxLabelPadding.Horizontal - CheckBoxTextElementPadding.Horizontal, mininalHeightOverride, text), checkVerticalAlignment, isChecked);
        }
        public CheckBoxTextBox CheckBoxTextBox(Length totalWidth, Length mininalHeightOverride, string text)
        {
            return CheckBoxTextBox(totalWidth, mininalHeightOverride, text, false);
        }
        /// <summary>
        /// The shared wrapper for every CheckBoxTextBox overload. It uses the text-box padding for
        /// the check and the common text-element padding.
        /// </summary>
        private CheckBoxTextBox CheckBoxTextBox(TextBox textBox, Alignment checkVerticalAlignment, bool? isChecked)
        {
            var result = new CheckBoxTextBox(textBox)
            {
                CheckSize = CheckBoxSize,
                CheckLineThickness = CheckBoxThickness,
                CheckColor = CheckBoxColor,
                CheckVerticalAlignment = checkVerticalAlignment,
                TextElementVerticalAlignment = CheckBoxTextElementVerticalAlignment,
                IsChecked = isChecked == true
            };
            result.CheckPadding.SetFrom(CheckBoxTextBoxPadding);
            result.TextElementPadding.SetFrom(CheckBoxTextElementPadding);
            return result;
        }
        /// <summary>
        /// Auto-size labels have no width, so nothing is subtracted here. No overload takes a check
        /// alignment, so CheckBoxVerticalAlignment always applies.
        /// </summary>
        public CheckBoxAutoLabel CheckBoxAutoLabel(string text, bool? isChecked)
        {
            return CheckBoxAutoLabel(AutoSizeLabel(text), isChecked);
        }
        public CheckBoxAutoLabel CheckBoxAutoLabel(string text)
        {
            return CheckBoxAutoLabel(text, false);
        }
        public CheckBoxAutoLabel CheckBoxAutoLabel(string text, FontStyle fontStyle, bool? isChecked)
        {
            return CheckBoxAutoLabel(AutoSizeLabel(text, fontStyle), isChecked);
        }
        public CheckBoxAutoLabel CheckBoxAutoLabel(string text, FontStyle fontStyle)
        {
            return CheckBoxAutoLabel(text, fontStyle, false);
        }
        public CheckBoxAutoLabel CheckBoxAutoLabel(string text, float fontSize, FontStyle fontStyle, bool? isChecked)
        {
            return CheckBoxAutoLabel(AutoSizeLabel(text, fontSize, fontStyle), isChecked);
        }
        public CheckBoxAutoLabel CheckBoxAutoLabel(string text, float fontSize, FontStyle fontStyle)
        {
            return CheckBoxAutoLabel(text, fontSize, fontStyle, false);
        }
        public CheckBoxAutoLabel CheckBoxAutoLabel(string text, Font font, bool? isChecked)
        {
            return CheckBoxAutoLabel(AutoSizeLabel(text, font), isChecked);
        }
        public CheckBoxAutoLabel CheckBoxAutoLabel(string text, Font font)
        {
            return CheckBoxAutoLabel(text, font, false);
        }
        private CheckBoxAutoLabel CheckBoxAutoLabel(AutoSizeLabel label, bool? isChecked)
        {
            var result = new CheckBoxAutoLabel(label)
            {
                CheckSize = CheckBoxSize,
                CheckLineThickness = CheckBoxThickness,
                CheckColor = CheckBoxColor,
                CheckVerticalAlignment = CheckBoxVerticalAlignment,
                TextElementVerticalAlignment = CheckBoxTextElementVerticalAlignment,
                IsChecked = isChecked == true
            };
            result.CheckPadding.SetFrom(CheckBoxLabelPadding);
            result.TextElementPadding.SetFrom(CheckBoxTextElementPadding);
            return result;
        }


        /// <summary>
        /// SetBorder and Line share these two values, so borders and lines built by one factory
        /// look the same.
        /// </summary>
        public Length BorderThickness { get; set; } = Length.Millimeter * 0.2d;
        public Color BorderColor { get; set; } = Color.Black;
        public void SetBorder(IBorder iBorder)
        {
            iBorder.SetBorder(BorderThickness, BorderColor);
        }

        public HorizontalLine Line(Length length)
        {
            return new HorizontalLine(length, BorderThickness, BorderColor);
        }

        public Length LabeledColumnLabelWidth { get; set; } = Length.Millimeter * 7;
        public Length LabeledColumnLabelSpacing { get; set; } = Length.Millimeter * 2;
        public Color LabeledColumnLabelBackground { get; set; } = Color.LightGray;
        public Font LabeledColumnLabelFont { get; set; } = new Font("Arial", 13, FontStyle.Bold);
        public Color LabeledColumnLabelColor { get; set; } = Color.Black;
        /// <summary>
        /// The content width is what remains after the label and spacing. For example, a 100 mm
        /// total gives 100 − 7 − 2 = 91 mm. The result is not checked for being positive here.
        /// </summary>
        public LabeledColumn LabeledColumnFromTotalWidth(Length totalWidth, string labelText)
        {
            return new LabeledColumn(
                LabeledColumnLabelWidth,
                LabeledColumnLabelSpacing,
                totalWidth - LabeledColumnLabelWidth - LabeledColumnLabelSpacing
             )
            { 
                LabelBackground = LabeledColumnLabelBackground,
                LabelColor = LabeledColumnLabelColor,
                LabelFont = LabeledColumnLabelFont,
                LabelText = labelText
            };
        }
        
        /// <summary>
        /// The element is placed in a new container, and the border is added from BorderThickness
        /// and BorderColor only when requested.
        /// </summary>
        public FixedPositionContainer AsContainer(IElement element, bool withBorder)
        {
            var container = new FixedPositionContainer();
            container.Add(element);
            if (withBorder) this.SetBorder(container);
            return container;
        }
    }
}
