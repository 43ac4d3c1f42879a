/*
 * Keeps a check box's total width as a sum of the check size, both paddings' horizontal parts and
 * the text element's width, so that setting the total resizes only the text element.
 */
namespace Selvolio.Common.Document.Formular
{
    public abstract class CheckBox<TTextElement> : CheckBoxBase<TTextElement>, IWidth
        where TTextElement : FlexibleHeightTextElemet
    {
        protected CheckBox(TTextElement textElement) : base(textElement)
        {
        }

        public void SetTotalWidth(Core.Length length)
        {
            // Example: a total of 5 cm, a check of 0.5 cm and paddings summing to 0.5 cm give the
            // text element 4 cm. Width then reads back 5 cm.
            TypedTextElement.Width = length - LengthWithoutTextElement;
        }

        Core.Length LengthWithoutTextElement
        {
            get { return CheckSize + CheckPadding.Horizontal + TextElementPadding.Horizontal; }
        }

        public Core.Length Width
        {
            get { return LengthWithoutTextElement + TypedTextElement.Width; }
        }
    }
}
