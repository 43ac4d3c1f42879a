/*
 * Checks whether a combo item holds a CaseFileM whose Number equals the text, either as is or with
 * all slashes removed; for example, "123/45" matches "12345".
 */
using Infragistics.Controls.Editors;
using Selvolio.MasterData.DataProvider.Model;

namespace Selvolio.MasterData.View.Extensions
{
    public static class ComboEditorItemExtension
    {
        public static bool IsMatching(this ComboEditorItem item, string text) =>
            item.Data is CaseFileM caseFileM
            && (caseFileM.Number.Equals(text) || caseFileM.Number.Replace("/", string.Empty).Equals(text));
    }
}
