/*
 * Holds a holiday entry with its date, name and fixed flag, ordered by calendar day.
 */
using System;

namespace galvolin.ui
{
    internal class Feiertag
        : IComparable<Feiertag>
    {
        public bool IsFix;
        public DateTime Date;
        public string Name;

        public Feiertag(bool isFix, DateTime date, string name)
        {
            this.IsFix = isFix;
            this.Date = date;
            this.Name = name;
        }

        /// <summary>
        /// Ignores the time of day, so two entries on the same day compare as equal.
        /// </summary>
        public int CompareTo(Feiertag other)
        {
            return this.Date.Date.CompareTo(other.Date.Date);
        }
    }
}
