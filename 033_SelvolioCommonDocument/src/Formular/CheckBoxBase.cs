/*
 * Holds the state shared by every check box: checked flag, mark size, thickness, color, paddings
 * and vertical alignments, plus the text element that carries the label. The non-generic base
 * stores the element, and the generic layer returns it as its concrete type.
 */
using System;

namespace Selvolio.Common.Document.Formular
{
    public abstract class CheckBoxBase : IElement
    {
        public bool IsChecked { get; set; }

        public Core.Length CheckSize { get; set; }

        public Core.Length CheckLineThickness { get; set; }

        public Core.Color CheckColor { get; set; }

        public Core.Margins CheckPadding { get; } = new Core.Margins();

        public Core.Margins TextElementPadding { get; } = new Core.Margins();

        public Core.Alignment CheckVerticalAlignment { get; set; }

        public Core.Alignment TextElementVerticalAlignment { get; set; }


        public TextElement TextElement { get; }

        /// <summary>
        /// Forwards to the text element, so the check box holds no text of its own.
        /// </summary>
        public string Text
        {
            get { return this.TextElement.Text; }
            set { this.TextElement.Text = value; }
        }

        protected CheckBoxBase(TextElement textElement)
        {
            // Null is rejected here, so Text and TypedTextElement can use the element without
            // checks.
            this.TextElement = textElement ?? throw new System.ArgumentNullException(nameof(textElement));
        }
    }

    public abstract class CheckBoxBase<TTextElement> : CheckBoxBase
        where TTextElement : TextElement
    {
        public TTextElement TypedTextElement
        {
            // The constructor accepts only a TTextElement, so this cast finds the stored type.
            get { return this.TextElement as TTextElement; }
        }

        protected CheckBoxBase(TTextElement textElement)
            : base(textElement)
        {
        }
    }
}
