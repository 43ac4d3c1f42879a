/*
 * Binds a check box to an AutoSizeLabel, with no total-width setting.
 */
namespace Selvolio.Common.Document.Formular
{
    public class CheckBoxAutoLabel : CheckBoxBase<AutoSizeLabel>
    {
        public CheckBoxAutoLabel(AutoSizeLabel textElement) : base(textElement)
        {
        }
    }
}
