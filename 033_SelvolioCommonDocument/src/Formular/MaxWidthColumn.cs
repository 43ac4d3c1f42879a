/*
 * Column that carries an optional MaxWidth, which is null unless set.
 */
using Selvolio.Common.Document.Core;

namespace Selvolio.Common.Document.Formular
{
    public class MaxWidthColumn : Column
    {
        public Length? MaxWidth { get; set; }
    }
}
