/*
 * Static helpers for strings: cutting and truncating, extracting and replacing text between
 * delimiters or inside double quotes, counting words and regex matches, replacing listed or
 * control characters, trimming a prefix, suffix or list entries, and splitting key/value pairs.
 * The ExtractString and TryParseKeyValuePair overloads only fill in defaults and forward to one
 * full method each. No state is kept between calls. Null or empty input is mostly returned
 * unchanged or mapped to an empty result, but Occurrences, ReplaceChars, ReplaceNonPrintableChars
 * and ReplaceQuotedChars throw on a null text.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;

namespace SELVOLIO.SA.Core
{
    /// <summary>
    /// StringHelper
    /// </summary>
    public class StringHelper
    {
        /// <summary>
        /// CutAt
        /// </summary>
        static public string CutAt(string value, int maxLenght)
        {
            // A negative maxLenght makes Substring throw; null, empty or shorter values come back
            // unchanged.
            if (!string.IsNullOrEmpty(value) && value.Length > maxLenght)
            {
                return value.Substring(0, maxLenght);
            }
            return value;
        }

        /// <summary>
        /// Extrahiert den String zwischen den Begrenzungsstrings (ohne diese); ein leerer Begrenzer steht für Anfang bzw. Ende.
        /// </summary>
        static public string ExtractString(string value, string startDelimiter, string endDelimiter)
        {
            // This overload excludes the delimiters, whereas the four-argument overload below
            // passes true and includes them.
            return ExtractString(value, startDelimiter, endDelimiter, 0, false, false, false);
        }

        /// <summary>
        /// Extrahiert einen String anhand der übergebenen Begrenzungsstrings.
        /// </summary>
        static public string ExtractString(string value, string startDelimiter, string endDelimiter, int startIndex)
        {
            return ExtractString(value, startDelimiter, endDelimiter, startIndex, false, false, true);
        }

        /// <summary>
        /// Extrahiert einen String anhand der übergebenen Begrenzungsstrings.
        /// </summary>
        static public string ExtractString(string value, string startDelimiter, string endDelimiter, int startIndex, bool includeDelimiters)
        {
            return ExtractString(value, startDelimiter, endDelimiter, startIndex, false, false, includeDelimiters);
        }

        /// <summary>
        /// Extrahiert einen String anhand der übergebenen Begrenzungsstrings.
        /// </summary>
        static public string ExtractString(string value, string startDelimiter, string endDelimiter, int startIndex, bool lastIndexOfStartDelimiter, bool lastIndexOfEndDelimiter, bool includeDelimiters)
        {
            // Example with defaults: for "a[bc]d" with "[" and "]", the start is found at 1 and
            // the end search begins at 2, finding "]" at 4. The result is Substring(2, 2) = "bc",
            // or "[bc]" with includeDelimiters. An empty start delimiter stands for index 0 and an
            // empty end delimiter for the string's length.
            string extracted = "";
            int startIndexOf = -1;
            int endIndexOf = -1;

            try
            {
                if (!string.IsNullOrEmpty(value))
                {
                    // -1 is accepted as an alias for 0.
                    if (startIndex == -1) startIndex = 0;
                    if (lastIndexOfStartDelimiter)
                    {
                        // Searches backwards from the last character over the range from
                        // startIndex to the end, so it finds the last delimiter at or after
                        // startIndex.
                        startIndexOf = string.IsNullOrEmpty(startDelimiter) ? 0 : value.LastIndexOf(startDelimiter, (value.Length - 1), (value.Length - startIndex));
                    }
                    else
                    {
                        startIndexOf = string.IsNullOrEmpty(startDelimiter) ? 0 : value.IndexOf(startDelimiter, startIndex);
                    }

                    if (lastIndexOfEndDelimiter)
                    {
                        // The end delimiter is looked up in that same range rather than after the
                        // start delimiter; if it lies at or before the start, the check below
                        // leaves the result empty.
                        endIndexOf = string.IsNullOrEmpty(endDelimiter) ? value.Length : value.LastIndexOf(endDelimiter, (value.Length - 1), (value.Length - startIndex));
                    }
                    else
                    {
                        // Starting the end search past the start delimiter's first character stops
                        // an end delimiter equal to the start delimiter from matching the same
                        // position.
                        startIndex = Math.Max(startIndex, startIndexOf + 1);
                        endIndexOf = string.IsNullOrEmpty(endDelimiter) ? value.Length : value.IndexOf(endDelimiter, startIndex);
                    }

                    // A delimiter that was not found gives -1 and fails this check, so the result
                    // stays empty.
                    if (endIndexOf > startIndexOf && startIndexOf >= 0)
                    {
                        if (includeDelimiters)
                        {
                            extracted = value.Substring(startIndexOf, (endIndexOf + endDelimiter.Length) - startIndexOf);
                        }
                        else
                        {
                            extracted = value.Substring(startIndexOf + startDelimiter.Length, endIndexOf - startIndexOf - startDelimiter.Length);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // Any exception, such as from an out-of-range startIndex or from a null
                // endDelimiter with includeDelimiters, is caught and an empty string is returned.
                string message = ex.Message;
            }

            return extracted;
        }

        static public int GetWordCount(string text)
        {
            if (!string.IsNullOrEmpty(text))
            {
                // Counts maximal runs of non-whitespace, so "a  b\tc" gives 3.
                MatchCollection matches = Regex.Matches(text, @"[\S]+");
                return matches.Count;
            }
            else
                return 0;
        }

        static public bool IsPrintable(char c)
        {
            UnicodeCategory cat = char.GetUnicodeCategory(c);

            // A Control character cannot also be Format or a separator, so the expression is false
            // only for category Control. Everything else, including unassigned code points, counts
            // as printable.
            return !(cat == UnicodeCategory.Control &&
                     cat != UnicodeCategory.Format &&
                     cat != UnicodeCategory.LineSeparator &&
                     cat != UnicodeCategory.ParagraphSeparator) ||
                   cat == UnicodeCategory.OtherNotAssigned;
        }

        /// <summary>
        /// Occurrences
        /// </summary>
        static public int Occurrences(string text, string value)
        {
            // value is a regular expression, not literal text, so characters such as '.' or '('
            // keep their regex meaning. A null text or an invalid pattern throws.
            int occurrences = Regex.Matches(text, value, RegexOptions.Multiline).Count;
            if (occurrences < 0) occurrences = 0;
            return occurrences;
        }

        /// <summary>
        /// ReplaceChars
        /// </summary>
        static public string ReplaceChars(string text, string startDelimiter, string endDelimiter, string newValue, bool includeDelimiters)
        {
            string sResult = text;
            string sOldValue = "";
            int iStartIndex = -1;
            int iEndIndex = -1;

            while (true)
            {
                // Each pass finds the first start delimiter in the current result, cuts the
                // segment up to the following end delimiter, and replaces every occurrence of it.
                // The loop ends when there is no start delimiter, no later end delimiter, or the
                // start is at the last index of the original text. Example: "x<a>y<b>" with "<",
                // ">", "" and includeDelimiters removes "<a>", then "<b>", giving "xy".
                iStartIndex = !string.IsNullOrEmpty(startDelimiter) ? sResult.IndexOf(startDelimiter, 0) : 0;
                if (iStartIndex == -1 || iStartIndex == (text.Length - 1))
                {
                    break;
                }

                iEndIndex = string.IsNullOrEmpty(endDelimiter) ? sResult.Length : sResult.IndexOf(endDelimiter, iStartIndex);
                if (iStartIndex != -1 && iEndIndex > iStartIndex)
                {
                    if (includeDelimiters)
                    {
                        sOldValue = sResult.Substring(iStartIndex, (iEndIndex + endDelimiter.Length) - iStartIndex);
                    }
                    else
                    {
                        sOldValue = sResult.Substring(iStartIndex + startDelimiter.Length, iEndIndex - iStartIndex - startDelimiter.Length);
                    }
                    sResult = sResult.Replace(sOldValue, newValue);
                }
                else
                {
                    break;
                }
            }

            return sResult;
        }

        /// <summary>
        /// ReplaceCharAtIndex
        /// </summary>
        static public string ReplaceCharAtIndex(string text, int index, char newChar)
        {
            if (text == null) return null;

            StringBuilder sb = new StringBuilder(text);
            // An index outside the text makes the StringBuilder indexer throw.
            sb[index] = newChar;
            return sb.ToString();
        }

        /// <summary>
        /// ReplaceInvalidChars
        /// </summary>
        static public string ReplaceInvalidChars(string text, string invalidChars, char newChar)
        {
            string sResult = text;

            if (!string.IsNullOrEmpty(sResult) && !string.IsNullOrEmpty(invalidChars))
            {
                foreach (char oldChar in invalidChars)
                {
                    // Each listed character is replaced everywhere, so "a/b:c" with "/:" and '_'
                    // gives "a_b_c".
                    sResult = sResult.Replace(oldChar, newChar);
                }
            }
            return sResult;
        }

        /// <summary>
        /// ReplaceNonPrintableChars
        /// </summary>
        static public string ReplaceNonPrintableChars(string text, string replace)
        {
            // The class covers U+0000 to U+001F plus U+007F, and + makes each run count as one
            // match, so "a\r\nb" with " " becomes "a b".
            string pattern = string.Format(@"[{0}-{1}{2}]+", '\0', '\u001f', '\u007f');
            return Regex.Replace(text, pattern, replace);
        }

        /// <summary>
        /// ReplaceQuotedChars
        /// </summary>
        static public string ReplaceQuotedChars(string text, string oldValue, string newValue)
        {
            string sResult = text;
            string sOldValue = "";
            string sNewValue = "";
            int iStartIndex = -1;
            int iEndIndex = -1;

            while (true)
            {
                // Searching from one past the previous closing quote pairs quotes in order: first
                // with second, third with fourth. The segment, quotes included, has oldValue
                // replaced inside it, and then every identical segment in the string is swapped.
                // Example: a "x,y" b with "," and ";" gives a "x;y" b. The loop stops at a missing
                // or unpaired quote, or an opening quote at the original text's last index.
                iStartIndex = sResult.IndexOf("\"", iEndIndex + 1);
                if (iStartIndex == -1 || iStartIndex == (text.Length - 1))
                {
                    break;
                }

                iEndIndex = sResult.IndexOf("\"", iStartIndex + 1);
                if (iStartIndex != -1 && iEndIndex > iStartIndex)
                {
                    sOldValue = sResult.Substring(iStartIndex, (iEndIndex - iStartIndex) + 1);
                    sNewValue = sOldValue.Replace(oldValue, newValue);
                    sResult = sResult.Replace(sOldValue, sNewValue);
                }
                else
                {
                    break;
                }
            }

            return sResult;
        }

        static public List<string> TrimAllEntries(IEnumerable<string> list)
        {
            List<string> result = new List<string>();

            // A null or empty sequence yields an empty list; null entries stay null rather than
            // being dropped.
            if (list != null && list.Count() > 0)
            {
                foreach (string item in list)
                {
                    result.Add(item?.Trim());
                }
            }
            return result;
        }

        /// <summary>
        /// TrimStart
        /// </summary>
        static public string TrimStart(string text, string value)
        {
            if (string.IsNullOrEmpty(text) || string.IsNullOrEmpty(value)) return text;
            // Removes only one occurrence, compared ordinally and ignoring case.
            return text.StartsWith(value, StringComparison.OrdinalIgnoreCase) ? text.Substring(value.Length) : text;
        }

        /// <summary>
        /// TrimEnd
        /// </summary>
        static public string TrimEnd(string text, string value)
        {
            if (string.IsNullOrEmpty(text) || string.IsNullOrEmpty(value)) return text;
            // Example: TrimEnd("Report.PDF", ".pdf") gives "Report"; "a.pdf.pdf" loses only its
            // last ".pdf".
            return text.EndsWith(value, StringComparison.OrdinalIgnoreCase) ? text.Remove(text.Length - value.Length) : text;
        }

        /// <summary>
        /// Truncate
        /// </summary>
        static public string Truncate(string text, int maxLenght, string ellipsisString)
        {
            if (!string.IsNullOrEmpty(text) && text.Length > maxLenght)
            {
                // The ellipsis is added after the cut, so the result is maxLenght plus the
                // ellipsis length: "abcdef", 3, "..." gives "abc...".
                return text.Substring(0, maxLenght) + ellipsisString;
            }
            return text;
        }

        /// <summary>
        /// TryParseKeyValuePair
        /// </summary>
        static public bool TryParseKeyValuePair(string argument, out string keyWord, out string value)
        {
            return TryParseKeyValuePair(argument, "=", false, false, out keyWord, out value);
        }

        /// <summary>
        /// TryParseKeyValuePair
        /// </summary>
        static public bool TryParseKeyValuePair(string argument, bool removeSpacesInKeyWord, out string keyWord, out string value)
        {
            return TryParseKeyValuePair(argument, "=", removeSpacesInKeyWord, false, out keyWord, out value);
        }

        /// <summary>
        /// TryParseKeyValuePair
        /// </summary>
        static public bool TryParseKeyValuePair(string argument, string delimiter, out string keyWord, out string value)
        {
            // Unlike the other default overloads, this one allows an empty value.
            return TryParseKeyValuePair(argument, delimiter, false, true, out keyWord, out value);
        }

        /// <summary>
        /// TryParseKeyValuePair
        /// </summary>
        static public bool TryParseKeyValuePair(string argument, string delimiter, bool allowEmptyValue, out string keyWord, out string value)
        {
            return TryParseKeyValuePair(argument, delimiter, false, allowEmptyValue, out keyWord, out value);
        }

        /// <summary>
        /// TryParseKeyValuePair
        /// </summary>
        static public bool TryParseKeyValuePair(string argument, bool removeSpacesInKeyWord, bool allowEmptyValue, out string keyWord, out string value)
        {
            return TryParseKeyValuePair(argument, "=", removeSpacesInKeyWord, allowEmptyValue, out keyWord, out value);
        }

        /// <summary>
        /// TryParseKeyValuePair
        /// </summary>
        static public bool TryParseKeyValuePair(string argument, string delimiter, bool removeSpacesInKeyWord, bool allowEmptyValue, out string keyWord, out string value)
        {
            // Both outputs start empty, so a failed parse leaves empty strings rather than nulls.
            keyWord = "";
            value = "";

            if (!string.IsNullOrEmpty(argument) && argument.Trim().Length > 0 && !string.IsNullOrEmpty(delimiter))
            {
                argument = argument.Trim();
                // Only the first delimiter splits, and both parts are trimmed, so "Name = a=b"
                // gives key "Name" and value "a=b". Without a delimiter both stay empty and the
                // result is false.
                int index = argument.IndexOf(delimiter);
                if (index >= 0)
                {
                    keyWord = argument.Substring(0, index).Trim();
                    value = argument.Substring(index + delimiter.Length).Trim();
                    // Only space characters are removed; tabs inside the key remain.
                    if (removeSpacesInKeyWord) keyWord = keyWord.Replace(" ", "");
                }
            }

            // With allowEmptyValue, "key=" succeeds with an empty value; otherwise both key and
            // value must be non-empty.
            if (allowEmptyValue)
            {
                return !string.IsNullOrEmpty(keyWord);
            }
            else
            {
                return !string.IsNullOrEmpty(keyWord) && !string.IsNullOrEmpty(value);
            }
        }
    }
}
