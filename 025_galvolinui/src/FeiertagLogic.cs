/*
 * Works out Germany's nationwide public holidays for a year. Ostersonntag finds Easter Sunday by
 * arithmetic, GetHolidays adds the fixed dates and the Easter offsets and sorts them, and
 * GetHolidayDates reduces the list to bare dates.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace galvolin.ui
{
	/// <summary>
	/// The public holidays valid throughout Germany: fixed dates and those that follow Easter.
	/// </summary>
	internal static class FeiertagLogic
	{
		/// <summary>Easter Sunday (Gregorian calendar, Gauss/Meeus).</summary>
		internal static DateTime Ostersonntag(int year)
		{
			// Worked for 2024: a=10, b=20, c=24, h=4, l=5 and m=0, so h+l-7m+114=123, which gives
			// month 123/31=3 and day 123%31+1=31, that is 31 March.
			int a = year % 19, b = year / 100, c = year % 100;
			int d = b / 4, e = b % 4, f = (b + 8) / 25, g = (b - f + 1) / 3;
			int h = (19 * a + b - d - g + 15) % 30;
			int i = c / 4, k = c % 4;
			int l = (32 + 2 * e + 2 * i - h - k) % 7;
			int m = (a + 11 * h + 22 * l) / 451;
			int month = (h + l - 7 * m + 114) / 31;
			int day = (h + l - 7 * m + 114) % 31 + 1;
			return new DateTime(year, month, day);
		}

		internal static List<Feiertag> GetHolidays(int year)
		{
			DateTime easter = Ostersonntag(year);
			List<Feiertag> list = new List<Feiertag>
			{
				new Feiertag(true, new DateTime(year, 1, 1), "Neujahr"),
				new Feiertag(false, easter.AddDays(-2), "Karfreitag"),
				new Feiertag(false, easter.AddDays(1), "Ostermontag"),
				new Feiertag(true, new DateTime(year, 5, 1), "Tag der Arbeit"),
				new Feiertag(false, easter.AddDays(39), "Christi Himmelfahrt"),
				new Feiertag(false, easter.AddDays(50), "Pfingstmontag"),
				new Feiertag(true, new DateTime(year, 10, 3), "Tag der Deutschen Einheit"),
				new Feiertag(true, new DateTime(year, 12, 25), "1. Weihnachtsfeiertag"),
				new Feiertag(true, new DateTime(year, 12, 26), "2. Weihnachtsfeiertag")
			};
			// Sorting mixes the Easter-based days in among the fixed ones; the order comes from
			// Feiertag's own comparison.
			list.Sort();
			return list;
		}

		public static List<DateTime> GetHolidayDates(int year)
		{
			return GetHolidays(year).Select(f => f.Date).ToList();
		}
	}
}
