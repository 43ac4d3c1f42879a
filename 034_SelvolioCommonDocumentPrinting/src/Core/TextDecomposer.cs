/*
 * Splits a string into Word, Whitespace, Tabulator and Newline elements with one regex and drops
 * zero-width spaces. The class is marked obsolete with error set to true, so any reference to it
 * fails to compile. Elements are yielded lazily while the matches are walked, and each is tagged
 * with the given document part.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;
using Selvolio.Common.Document.Document;

namespace Selvolio.Common.Document.Printing.Core
{
#pragma warning disable CS0618 // Type or member is obsolete
    [Obsolete("use concrete class TextComposerEx", true)]
    internal static class TextDecomposer
    {
        /// <summary>
        /// A word is an optional leading hyphen, then a run free of space, zero-width space, tab,
        /// CR, LF and hyphen, then at most one trailing hyphen, or a lone hyphen. So "well-known"
        /// yields "well-" and "known". CRLF and LFCR each count as one newline.
        /// </summary>
        private static readonly Regex _decompositionRegex = new Regex("(?<word>-?[^ \u200B\t\r\n-]+((?<!-)-)?|-)|(?<newline>\\r\\n|\\n\\r|\\r|\\n)|(?<space> )|(?<tab>\\t)|(?<remove>[\u200B])", RegexOptions.Multiline);
        private const String _groupWord = "word";
        private const String _groupNewline = "newline";
        private const String _groupSpace = "space";
        private const String _groupTabulator = "tab";
        private const String _groupRemove = "remove";

        public static IEnumerable<ITextElement> DecomposeText(IText text)
        {
            if (text == null)
            {
                throw new ArgumentNullException(nameof(text));
            }
            return DecomposeText(text.Content, text);
        }

        public static IEnumerable<ITextElement> DecomposeText(String text, IDocumentPartBase documentPart)
        {
            if (documentPart == null)
            {
                throw new ArgumentNullException(nameof(documentPart));
            }

            // A null text makes Regex.Matches throw ArgumentNullException.
            var matches = _decompositionRegex.Matches(text);
            return TextElementsFromMatchCollection(matches, documentPart);
        }

        private static IEnumerable<ITextElement> TextElementsFromMatchCollection(MatchCollection matches, IDocumentPartBase documentPart)
        {
            foreach (var match in matches.Cast<Match>())
            {
                // Groups are tested in a fixed order, and exactly one alternative matches each
                // time, so every match maps to at most one element.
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
                    // Simply disregard
                }
            }
        }
    }
#pragma warning restore CS0618 // Type or member is obsolete
}
