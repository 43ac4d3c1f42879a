/*
 * Turns a box-name pattern with placeholder tokens into an ordered list of atoms, which are
 * literal strings and Placeholder values, and renders that list as a regex or a file-system
 * wildcard. The constructor splits the specification once per Placeholder value. Each pass splits
 * only the string atoms left by earlier passes and keeps placeholder atoms as they are. The
 * rendering methods replace every placeholder atom with .* or *, and getPlaceholderValue reverses
 * a match to recover the text one placeholder stood for.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Text.RegularExpressions;

namespace ra.business.cloudbox.Model
{
    internal class CBoxPattern
    {
        /// <summary>
        /// Tokens are found in the specification by their enum name as ToString returns it, e.g.
        /// NAME, not by the Description text.
        /// </summary>
        public enum Placeholder
        {
            [Description("<Name/>")]
            NAME,
            [Description("<Lizenz/>")]
            LIZENZ,
            [Description("<rmo/>")]
            RMO,
            [Description("<Benutzer/>")]
            BENUTZER
        }

        public string patternSpecification { get; private set; }

        /// <summary>
        /// Literal strings and boxed Placeholder values in specification order; getPlaceholderValue
        /// relies on this order to index the matched pieces.
        /// </summary>
        private List<object> patternAtoms;

        public CBoxPattern(string patternSpecification)
        {
            this.patternSpecification = patternSpecification;
            patternAtoms = new List<object>();
            patternAtoms.Add(patternSpecification);
            foreach (Placeholder placeholder in Enum.GetValues(typeof(Placeholder)))
            {
                patternAtoms = splitKeepDelimiter(patternAtoms, placeholder);
            }
        }

        private List<object> splitKeepDelimiter(List<object> strings2split, Placeholder delimiter)
        {
            List<object> splitted = new List<object>();
            foreach (var str in strings2split)
            {
                if (str is string)
                {
                    splitted.AddRange(splitKeepDelimiter((str as string), delimiter));
                }
                else
                {
                    splitted.Add(str);
                }
            }
            return splitted;
        }

        /// <summary>
        /// Example: ANAMEB split on NAME gives [A, NAME, B], and NAMEx gives [NAME, x]. Because
        /// empty pieces are dropped, NAMENAME between two literals yields a single placeholder, and
        /// a string that is only NAME returns [NAME] through the early return.
        /// </summary>
        private List<object> splitKeepDelimiter(string string2split, Placeholder delimiter)
        {
            List<object> splitHere = new List<object>();
            string[] str = string2split.Split(new string[] { delimiter.ToString() }, StringSplitOptions.RemoveEmptyEntries);
            if (string2split.StartsWith(delimiter.ToString()))
            {
                splitHere.Add(delimiter);
            }
            if (str.Length == 0)
            {
                return splitHere;
            }
            splitHere.Add(str[0]);
            for (int i = 1; i < str.Length; i++)
            {
                splitHere.Add(delimiter);
                splitHere.Add(str[i]);
            }
            if (string2split.EndsWith(delimiter.ToString()))
            {
                splitHere.Add(delimiter);
            }
            return splitHere;
        }

        public Regex toRegex()
        {
            return new Regex(getPattern(".*"));
        }

        /// <summary>
        /// Anchored with ^ and $ so the whole input must match, unlike toRegex, which finds the
        /// pattern anywhere in the input.
        /// </summary>
        public Regex toRegexFinalized()
        {
            return new Regex("^" + getPattern(".*") + "$");
        }

        /// <summary>
        /// Placeholders become * so the result can serve as a Directory.GetDirectories search
        /// pattern.
        /// </summary>
        public string toWildcardString()
        {
            return getPattern("*");
        }

        private string getPatternEscaped(string placeholderReplace)
        {
            return Regex.Escape(getPattern(placeholderReplace));
        }

        private string getPattern(string placeholderReplace)
        {
            string pattern = "";
            foreach (var atom in patternAtoms)
            {
                if (atom is string)
                {
                    pattern += (atom as string);
                }
                else
                {
                    pattern += placeholderReplace;
                }
            }
            return pattern;
        }

        /// <summary>
        /// Walks the literal atoms through the matched text with IndexOf, adding any skipped text
        /// as the value for the gap before each literal, so mergedAtoms lines up with patternAtoms.
        /// Example: atoms [A, NAME, B] and AxyzB give [A, xyz, B], and NAME's index 1 returns xyz.
        /// A placeholder that matched nothing adds no entry and shifts later indices.
        /// </summary>
        internal string getPlaceholderValue(Placeholder placeholder, string matchedString)
        {
            if (toRegexFinalized().IsMatch(matchedString))
            {
                List<string> mergedAtoms = new List<string>();
                int current_pos_in_matchedString = 0;
                foreach (var patternAtom in patternAtoms)
                {
                    if (patternAtom is string)
                    {
                        string v = patternAtom as string;
                        int pos_next = matchedString.IndexOf(v, current_pos_in_matchedString);
                        if (pos_next > current_pos_in_matchedString)
                        {
                            // hole den fehlenden Teil vor diesem Atom
                            mergedAtoms.Add(matchedString.Substring(current_pos_in_matchedString, pos_next - current_pos_in_matchedString));
                            current_pos_in_matchedString = pos_next;
                        }
                        mergedAtoms.Add(v);
                        current_pos_in_matchedString += (patternAtom as string).Length;
                    }
                }
                // Text after the last literal belongs to a trailing placeholder.
                if (current_pos_in_matchedString != matchedString.Length)
                {
                    // hole den fehlenden Teil am Ende
                    mergedAtoms.Add(matchedString.Substring(current_pos_in_matchedString));
                }
                return mergedAtoms.ElementAt(patternAtoms.IndexOf(placeholder));
            }
            // Input that the anchored regex rejects ends here with an exception instead of a
            // value.
            throw new NotImplementedException();
        }
    }
}
