/*
 * A tab position with its alignment style. The setter throws ArgumentException for a negative
 * location, and the constructor goes through it, so a negative stop is never created; zero is
 * accepted.
 */
using System;

namespace Selvolio.Common.Document.Core
{
    public class TabStop
    {
        private Length _location;

        public Length Location
        {
            get { return _location; }
            set
            {
                if (value < Length.Zero)
                {
                    throw new ArgumentException("Location cannot be negative.");
                }
                _location = value;
            }
        }

        public TabulatorStyle Style { get; set; }

        public TabStop(Length location, TabulatorStyle style)
        {
            Location = location;
            Style = style;
        }
    }
}
