using System;
using System.Collections.Generic;
using System.IO;

namespace SELVOLIO.SA.Core
{
	/// <summary>
	/// Contains functionality to convert invalid path chars in strings 
	/// and path chars in strings to invalid path chars
	/// </summary>
	public class InvalidPathChars
	{
		/// <summary>
		/// Invalid path chars
		/// </summary>
		private static char[] _invalidChars;

		/// <summary>
		/// Converts invalid path chars in string to '%nnn' (e.g. 'A&lt;' -> 'A%060')
		/// </summary>
		/// <param name="path">string containing invalid path chars</param>
		/// <returns>converted string</returns>
		public static string ConvertFromInvalidPathChars(string path)
		{
			// The set is built on first use and shared by all three conversions, so encoding and
			// decoding use the same characters.
			if (_invalidChars == null) _invalidChars = GetMyInvalidPathChars();

			string s = path;
			string invalidChar = "";
			if (!string.IsNullOrEmpty(s))
			{
				foreach(char c in _invalidChars)
				{
					invalidChar = c.ToString();
					// Each character becomes '%' plus its code as three decimal digits. For
					// example, '<' (60) becomes "%060", and a control character with code 9
					// becomes "%009".
					s = s.Replace(invalidChar, "%" + ((int)c).ToString("000"));
				}
			}
			return s;
		}

		/// <summary>
		/// Converts string with path containing '%nnn' to path containing invalid path chars
		/// </summary>
		/// <param name="path"></param>
		/// <returns></returns>
		public static string ConvertToInvalidPathChars(string path)
		{
			if (_invalidChars == null) _invalidChars = GetMyInvalidPathChars();

			string s = path;
			string invalidChar = "";
			if (!string.IsNullOrEmpty(s))
			{
				foreach(char c in _invalidChars)
				{
					invalidChar = c.ToString();
					// This is the exact reverse of the three-digit codes written by
					// ConvertFromInvalidPathChars.
					s = s.Replace("%" + ((int)c).ToString("000"), invalidChar);
				}
				s = ConvertInvalidPathCharsSpecialCases(s);
			}
			return s;
		}

		/// <summary>
		/// Replaces each invalid path char in the string with the given value
		/// </summary>
		/// <param name="path"></param>
		/// <returns></returns>
		public static string ConvertInvalidPathCharsTo(string path, string value)
		{
			if (_invalidChars == null) _invalidChars = GetMyInvalidPathChars();

			string s = path;
			string invalidChar = "";
			if (!string.IsNullOrEmpty(s))
			{
				foreach(char c in _invalidChars)
				{
					invalidChar = c.ToString();
					// Every invalid character is replaced by the same value, so the result can't
					// be converted back.
					s = s.Replace(invalidChar, value);
				}
				s = ConvertInvalidPathCharsSpecialCasesTo(s, value);
			}
			return s;
		}

		/// <summary>
		/// Converts special cases of invalid path chars
		/// </summary>
		/// <param name="path"></param>
		/// <returns></returns>
		private static string ConvertInvalidPathCharsSpecialCases(string path)
		{
			return ConvertInvalidPathCharsSpecialCasesTo(path, "%");
		}

		/// <summary>
		/// Converts special cases of invalid path chars
		/// </summary>
		/// <param name="path"></param>
		/// <returns></returns>
		private static string ConvertInvalidPathCharsSpecialCasesTo(string path, string value)
		{
			string s = Util.AddBS(path);
			if (!string.IsNullOrEmpty(s))
			{
				if (value == "%")
				{
					// Only a space directly before a backslash is affected; other spaces stay.
					// With "%" the space becomes "%032", so "a \b" becomes "a%032\b".
					s = s.Replace(" \\", "%" + ((int)32).ToString("000") + "\\");
				}
				else
				{
					s = s.Replace(" \\", value + "\\");
				}
				// This checks the caller's original path, not s, so it sees the input's real
				// ending.
				if (!path.EndsWith(@"\")) //hat der Pfad am Ende ein '\' dann nicht wegnehmen
				{
					s = Util.RemoveBS(s);
				}
			}
			return s;
		}

		/// <summary>
		/// Returns the invalid path chars
		/// </summary>
		/// <returns></returns>
		public static char[] GetMyInvalidPathChars()
		{
			// The two sets overlap. Duplicates are skipped, so each character appears once and the
			// path characters come first.
			char[] first = Path.GetInvalidPathChars();
			char[] second = Path.GetInvalidFileNameChars();
			List<char> chars = new List<char>();
			chars.AddRange(first);
			foreach(char c in second)
			{
				if (!chars.Contains(c)) chars.Add(c);
			}
			return chars.ToArray();
		}
	}
}
