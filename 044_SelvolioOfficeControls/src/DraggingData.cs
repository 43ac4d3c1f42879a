/*
 * Carries the dragged items, a list of lists and a source property name as plain settable
 * properties, with no logic of its own.
 */
using Selvolio.Central.Documents.Channels;
using System.Collections;
using System.Collections.Generic;

namespace Selvolio.Office.Controls
{
    public class DraggingData
    {
        public IList Items { get; set; }
        public IList<IList> Lists { get; set; }
        public string SourceProperty { get; set; }
    }
}
