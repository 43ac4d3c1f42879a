/*
 * Splits a string into word, space, tab and newline elements for layout, each bound to the style
 * of a given document part. The regular expression runs once per distinct text, and its matches
 * are cached per instance. An iterator then turns each match into a text element lazily.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;
using Selvolio.Common.Document.Document;
using Selvolio.Common.Document.Printing.Core;

namespace Selvolio.Common.Document.Printing
{
    /// <summary>
    /// Expanded universal class for decomposing text into word chunks.
    /// </summary>
    class TextDecomposerEx
    {
        const string _groupWord = "word";
        const string _groupNewline = "newline";
        const string _groupSpace = "space";
        const string _groupTabulator = "tab";
        const string _groupRemove = "remove";
        /// <summary>
        /// Each character falls into exactly one group. A word is an optional leading hyphen, then
        /// a run of characters other than space, tab, CR, LF, zero-width space and hyphen, then an
        /// optional trailing hyphen; a lone hyphen is also a word. So "well-known" gives "well-"
        /// and "known", "a--b" gives "a-" and "-b", and a CR LF or LF CR pair counts as one
        /// newline.
        /// </summary>
        static readonly Regex _decompositionRegex = new Regex(@"(?<" + _groupWord + @">-?[^ \u200B\t\r\n-]+((?<!-)-)?|-)"+
                                                              @"|(?<"+_groupNewline+">\r\n|\n\r|\r|\n)"+
                                                              @"|(?<" + _groupSpace + @">\ )" +
                                                              @"|(?<" + _groupTabulator + @">\t)" +
                                                              @"|(?<" + _groupRemove + @">[\u200B])",
                                                              RegexOptions.Multiline);

        /// <summary>
        /// Keyed by the full text, and entries are never removed. A null text makes the dictionary
        /// lookup throw ArgumentNullException.
        /// </summary>
        readonly Dictionary<string, MatchCollection> _matchingCache = new Dictionary<string, MatchCollection>();


        /// <summary>
        /// Returns the text elements of the given text.
        /// </summary>
        /// <param name="text">Text to split into chunks of words.</param>
        /// <param name="documentPart">Document part containing appropriate style and font information.</param>
        /// <returns>IEnumerable of ITextElement containing the available text elements.</returns>
        public IEnumerable<ITextElement> DecomposeText(string text, IDocumentPartBase documentPart)
        {


            // DecomposeText is not an iterator, so this check and the regex matching run at call
            // time, while element creation is deferred.
            if (documentPart == null)
            {
                throw new ArgumentNullException(nameof(documentPart));
            }

            MatchCollection matches;
            if (!_matchingCache.TryGetValue(text, out matches))
            {
                matches = _decompositionRegex.Matches(text);
                _matchingCache.Add(text, matches);
            }

            return TextElementsFromMatchCollection(matches, documentPart);
        }

        /// <summary>
        /// Each enumeration of the result creates new element objects from the cached matches.
        /// </summary>
        IEnumerable<ITextElement> TextElementsFromMatchCollection(MatchCollection matches, IDocumentPartBase documentPart)
        {
            foreach (var match in matches.Cast<Match>())
            {
                if (match.Groups[_groupWord].Success)
                {
                    yield return new Word(documentPart, match.Groups[_groupWord].Value);
                }
                else if (match.Groups[_groupSpace].Success)
                {
                    yield return new Whitespace(documentPart);
                }
                else if (match.Groups[_groupTabulator].Success)
                {
                    yield return new Tabulator(documentPart);
                }
                else if (match.Groups[_groupNewline].Success)
                {
                    yield return new Newline(documentPart);
                }
                else if (match.Groups[_groupRemove].Success)
                {
                    // no actual text element - will be removed from the text
                }
            }
        }
    }
}
