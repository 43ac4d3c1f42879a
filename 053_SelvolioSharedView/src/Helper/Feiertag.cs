/*
 * Holds a named date flagged as fixed or not; instances sort by calendar day alone, ignoring the
 * time of day.
 */
using System;


namespace Selvolio.Shared.View.Helper
{
  internal class Feiertag : IComparable<Feiertag>
  {
    public bool IsFix;
    public DateTime Date;
    public string Name;

    public Feiertag(bool isFix, DateTime date, string name)
    {
      IsFix = isFix;
      Date = date;
      Name = name;
    }

    public int CompareTo(Feiertag other)
    {
      return Date.Date.CompareTo(other.Date.Date);
    }
  }
}
