/*
 * Concrete check boxes over flexible-height text: one holds a Label, the other a TextBox. Both
 * inherit total-width sizing from CheckBox.
 */
namespace Selvolio.Common.Document.Formular
{
    public abstract class CheckBoxTextElement : CheckBox<FlexibleHeightTextElemet>
    {
        protected CheckBoxTextElement(FlexibleHeightTextElemet textElement) : base(textElement)
        {
        }
    }


    public class CheckBoxLabel : CheckBoxTextElement
    {
        /// <summary>
        /// Casts back the element given to the constructor, which accepts only a Label.
        /// </summary>
        public Label Label { get { return this.TextElement as Label; } }

        public CheckBoxLabel(Label textElement) : base(textElement)
        {
        }
    }

    public class CheckBoxTextBox : CheckBoxTextElement
    {
        public CheckBoxTextBox(TextBox textElement) : base(textElement)
        {
        }

        public TextBox TextBox { get { return this.TextElement as TextBox; } }

        /// <summary>
        /// Forwards to the text box, so the check box keeps no background of its own.
        /// </summary>
        public Core.Color Background
        {
            get { return this.TextBox.Background; }
            set { this.TextBox.Background = value; }
        }
    }
}
