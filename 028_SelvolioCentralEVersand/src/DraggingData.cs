/*
 * Carries a drag operation's payload: the dragged items, the lists involved and the name of the
 * source property, all filled in by the caller.
 */
using System.Collections;
using System.Collections.Generic;

namespace Selvolio.Central.EVersand
{
    public class DraggingData
    {
        public IList Items
        {
            get;
            set;
        }

        public IList<IList> Lists
        {
            get;
            set;
        }

        public string SourceProperty
        {
            get;
            set;
        }

        public DraggingData()
        {
            
        }
    }
}
