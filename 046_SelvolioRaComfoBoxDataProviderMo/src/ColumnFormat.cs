/*
 * Holds a mask's worksheet format as a string-keyed property bag parsed from text such as
 * "Cols=3;MaxLength=10#20". ParseFormat fills the dictionary from key=value matches. The typed
 * properties read and write that same dictionary, converting '#'-separated lists and numbers on
 * each access, and ToString writes the dictionary back out as key=value; pairs. InputPattern
 * builds a regular expression for matching file names from Search, Search2, the '?' placeholder
 * groups and Ext/Ext2, and builds it only once. AutomatischAusklappen is kept outside the
 * dictionary, so parsing and ToString leave it out.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;

namespace Selvolio.RaComfoBox.DataProvider.Model
{
#pragma warning disable CS1591 // Kommentar für öffentlich sichtbaren Typ oder Element fehlt

    /// <summary>
    /// Repräsentiert das Arbeitsblattformat einer Maske.
    /// </summary>
    internal class ColumnFormat
    {
        /// <summary>
        /// A key is a run of word characters or a single '?', followed by '=' and a value made only
        /// of the characters listed in the second class; the first character outside that class
        /// ends the value, and that is how neighbouring pairs are separated.
        /// </summary>
        private static readonly Regex _formatPattern = new Regex(@"(\w*|\?)=([\w\s-\?\*\.\+\=\\/#,!$]*)");
        /// <summary>
        /// Raw text of every parsed or assigned setting; absent keys read back as "" for strings
        /// and null for numbers.
        /// </summary>
        private IDictionary<string,string> _properties;
        /// <summary>
        /// Cached result of CreateInputPattern; it is null until InputPattern is first read and is
        /// never reset, so later changes to Search, Ext or Platzhalter do not reach it.
        /// </summary>
        private string _inputPattern;

        /// <summary>
        /// True only when the string constructor's ParseFormat found at least one key=value pair;
        /// the parameterless constructor leaves it false.
        /// </summary>
        internal bool Valid
        {
            get;
            private set;
        }

        public string Name
        {
            get { return GetStringProperty("Name"); }
            set { SetProperty("Name", value); }
        }

        public string Description
        {
            get { return GetStringProperty("Description"); }
            set { SetProperty("Description", value); }
        }

        public string[] ColCaptions
        {
            get 
            {
                // An absent or empty value gives null, otherwise the '#'-separated captions, e.g.
                // "A#B" gives ["A","B"]; assigning null stores "", which reads back as null.
                string colCaption = GetStringProperty("ColCaptions");
                if (string.IsNullOrEmpty(colCaption))
                    return null;
                return colCaption.Split('#');
            }
            set
            {
                string prop = null;
                if (value != null)
                    prop = string.Join("#", value);
                SetProperty("ColCaptions", prop);
            }
        }

        /// <summary>
        /// Kommaseparierte Platzhalterzeichen von denen ausgewählt werden kann.
        /// </summary>
        public string Platzhalter
        {
            get { return GetStringProperty("?"); }
            set { SetProperty("?", value); }
        }

        /// <summary>
        /// Maske und Option die sich identifizieren. Diese werden bei der Suche mit '*' und '?' ersetzt.
        /// </summary>
        public string Search
        {
            get { return GetStringProperty("Search"); }
            set { SetProperty("Search", value); }
        }

        public string Search2
        {
            get { return GetStringProperty("Search2"); }
            set { SetProperty("Search2", value); }
        }

        public string Ext
        {
            get {
                // A leading dot is dropped on reading, so ".txt" and "txt" both give "txt"; an
                // absent key gives "".
                string ext = GetStringProperty("Ext");
                if (ext.StartsWith("."))
                    ext = ext.Remove(0, 1);
                return ext;
            }
            set { SetProperty("Ext", value); }
        }
        public string Ext2
        {
            get { 
                // Same leading-dot removal as Ext.
                string ext = GetStringProperty("Ext2");
                if (ext.StartsWith("."))
                    ext = ext.Remove(0, 1);
                return ext;
            }
            set { SetProperty("Ext2", value); }
        }

        /// <summary>
        /// Anzuzeigende unveränderliche Spalten.
        /// </summary>
        public string View
        {
            get { return GetStringProperty("View"); }
            set { SetProperty("View", value); }
        }

        /// <summary>
        /// Durch '#' getrennte Liste von Zeilen, in denen die Felder editiert werden können.
        /// </summary>
        public int[] EditRowRanges
        {
            get {
                // A leading '#' stands for a range starting at row 0, empty segments are dropped,
                // and a single number is paired with int.MaxValue as an open end: "#5#10" gives
                // [0,5,10], "7" gives [7,int.MaxValue], "#" gives [0,int.MaxValue]. A non-numeric
                // segment makes int.Parse throw.
                string editRowConf = GetStringProperty("EditRowRanges");
                if (string.IsNullOrEmpty(editRowConf))
                    return null;

                List<int> editRows = new List<int>();
                if (editRowConf.StartsWith("#"))
                    editRows.Add(0);
                foreach (string row in editRowConf.Split(new string[] { "#"}, StringSplitOptions.RemoveEmptyEntries))
                {
                    editRows.Add(int.Parse(row));
                }

                if (editRows.Count == 1)
                    editRows.Add(int.MaxValue);

                return editRows.ToArray();
            }
            set {
                // Writing joins with '#', so [0,5] is stored as "0#5" rather than in the
                // leading-'#' form, and reads back unchanged.
                string prop = null;
                if (value != null)
                    prop = string.Join("#", value);
                SetProperty("EditRowRanges", prop);
            }
        }

        /// <summary>
        /// Array der Parameter die in die Maske eingesetzt werden sollen.
        /// Jeder Parameter besteht aus einem String mit kommaseparierten Werten. 
        /// Ist der Wert leer werden die Parametereinträge verwendet, die als Wert leer gekennzeichnet sind. 
        /// Bei erstmaliger Verwendung durch die Maske wird nach dem '?' der erste Wert verwendet.
        /// '??' wird mit der kompletten Feldauswahl ersetzt.
        /// </summary>
        public string Default
        {
            get { return GetStringProperty("Default"); }
            set { SetProperty("Default", value); }
        }

        public string ValidChars
        {
            get { return GetStringProperty("ValidChars"); }
            set { SetProperty("ValidChars", value); }
        }

        /// <summary>
        /// Auswahl der Suchpfade.
        /// </summary>
        public string[] Sources
        {
            get { 
                string propval = GetStringProperty("Sources"); 
                if( string.IsNullOrEmpty(propval))
                    return null;
                // Unlike EditRowRanges, empty segments are kept, so "a##b" yields three entries
                // with an empty middle one.
                return propval.Split(new string[] { "#" }, StringSplitOptions.None);
            }
            set {
                string prop = null;
                if (value != null)
                    prop = string.Join("#", value);
                SetProperty("Sources", prop); 
            }
        }

        /// <summary>
        /// These flags are stored as integer text; reading throws if the stored text is not a valid
        /// int, and assigning null removes the key.
        /// </summary>
        public int? AllowEmptyRows
        {
            get { return GetIntProperty("AllowEmptyRows"); }
            set { SetProperty("AllowEmptyRows", value); }
        }
        public int? NotEdit
        {
            get { return GetIntProperty("NotEdit"); }
            set { SetProperty("NotEdit", value); }
        }
        public int? NotMove
        {
            get { return GetIntProperty("NotMove"); }
            set { SetProperty("NotMove", value); }
        }
        public int? NotDel
        {
            get { return GetIntProperty("NotDel"); }
            set { SetProperty("NotDel", value); }
        }

        public int? NotInsert
        {
            get { return GetIntProperty("NotInsert"); }
            set { SetProperty("NotInsert", value); }
        }

        /// <summary>
        /// FÜr jede Spalte kann zusätzliche Konfigurationsinformation durch '#' getrennt
        /// kodiert werden. Mit 'Locked' wird die Spalte gesperrt. 
        /// <example>87=Temp1##ColAttrib=####Locked; 87=Temp2####ColAttrib=#Locked</example>
        /// </summary>
        public string ColAttrib
        {
            get { return GetStringProperty("ColAttrib"); }
            set { SetProperty("ColAttrib", value); }
        }

        /// <summary>
        /// die Spalte in der die hexadezimalen RGB-Farben zu finden sind.
        /// </summary>
        public int? ColorCol
        {
            get { return GetIntProperty("ColorCol"); }
            set { SetProperty("ColorCol", value); }
        }

        /// <summary>
        /// die Spalte, die angezeigt werden soll.
        /// </summary>
        public int? TextCol
        {
            get { return GetIntProperty("TextCol"); }
            set { SetProperty("TextCol", value); }
        }

        /// <summary>
        /// die Spalte, in der gesucht werden soll.
        /// </summary>
        public int? SearchCol
        {
            get {
                // Falls back to TextCol when SearchCol is absent, so it is null only when both are
                // missing.
                int? searchCol = GetIntProperty("SearchCol");
                if (searchCol == null)
                    searchCol = searchCol = GetIntProperty("TextCol");
                return searchCol;
            }
            set { SetProperty("SearchCol", value); }
        }

        /// <summary>
        /// die Anzahl der Spalten - Ncols.
        /// </summary>
        public int? Cols
        {
            get { return GetIntProperty("Cols"); }
            set { SetProperty("Cols", value); }
        }

        /// <summary>
        /// Die maximalen Zeichenlängen der Spalten. 
        /// <example>87=Temp1####MaxLength=100#30#50#6</example>
        /// </summary>
        public int[] MaxLength
        {
            get {
                // Each '#'-separated segment is parsed as a length and empty segments are kept:
                // "100#30" gives [100,30], while "100##50" makes int.Parse throw on the empty
                // segment.
                string prop = GetStringProperty("MaxLength");
                if (string.IsNullOrEmpty(prop))
                    return null;
                List<int> maxLengths = new List<int>();
                foreach (var split in prop.Split(new string[] { "#" }, StringSplitOptions.None))
                {
                    maxLengths.Add(int.Parse(split));
                }
                return maxLengths.ToArray();
            }
            set {
                string prop = null;
                if (value != null)
                    prop = string.Join("#", value);
                SetProperty("MaxLength", prop);
            }
        }

        /// <summary>
        /// die maximale Anzahl von Zeilen, die zur Suche benutzt werden soll.
        /// </summary>
        public int? MaxRows
        {
            get { return GetIntProperty("MaxRows"); }
            set { SetProperty("MaxRows", value); }
        }

        /// <summary>
        /// der Zeiger auf die vorausgewählte Zeile.
        /// </summary>
        public int? ZWahl
        {
            get { return GetIntProperty("ZWahl"); }
            set { SetProperty("ZWahl", value); }
        }

        /// <summary>
        /// true, wenn die Auswahlobjekte autom. aufklappen sollen, false, wenn nicht.
        /// </summary>
        public bool AutomatischAusklappen
        {
            get;
            set;
        }

        public string InputPattern
        {
            get
            {
                // An empty result means neither Search nor Search2 is set.
                if (_inputPattern == null)
                    _inputPattern = CreateInputPattern();
                return _inputPattern;
            }
        }

        public ColumnFormat()
        {
            this._properties = new Dictionary<string, string>();
            this._inputPattern = null;
        }

        internal ColumnFormat(string format):this()
        {
            // Valid records whether any pairs were found; the instance still holds whatever was
            // read either way.
            Valid = ParseFormat(format);
        }

        /// <summary>
        /// Builds "^(" + name alternatives + ")(" + extension alternatives + ")$", replaces '?'
        /// placeholders with character classes, escapes dots and turns '*' into ".*".
        /// </summary>
        private string CreateInputPattern()
        {
            if( string.IsNullOrEmpty(this.Search) && string.IsNullOrEmpty(this.Search2))
                return "";

            string pattern = "^(";
            bool orSearch = false;

            if (!string.IsNullOrEmpty(Search))
            {
                // Only the file-name part of Search is used; any directory in it is dropped.
                string search = Path.GetFileName(Search);
                pattern += search;
                orSearch = true;
            }

            if (!string.IsNullOrEmpty(Search2))
            {
                string search2 = Path.GetFileName(Search2);
                if(orSearch)
                    pattern += "|";
                
                pattern += search2;
            }
            pattern += ")";
            // Each '#'-separated Platzhalter group becomes one character class, and a group with
            // an empty entry (a trailing comma) becomes optional: "1,2#x," gives "[12][x]?".
            var patterns = Platzhalter.Split(new string[] { "#" }, StringSplitOptions.None);
            string repl = "";
            foreach (var item in patterns)
            {
                var args = item.Split(',');
                repl += string.Format("[{0}]", string.Join("", args));
                if (args.Contains(""))
                    repl += "?";
            }
            // When "??" occurs, only the double marks are replaced; otherwise every single '?' is.
            // Search "ab??" with the groups above gives "^(ab[12][x]?)".
            if (pattern.Contains("??"))
                pattern = pattern.Replace("??", repl);
            else if (pattern.Contains("?"))
                pattern = pattern.Replace("?", repl);

            // The extension group follows the name group directly, with no separator between them:
            // with Ext ".txt" the example ends as "^(ab[12][x]?)(txt)$".
            string extensions = "(";
            orSearch = false;
            if (!string.IsNullOrEmpty(this.Ext))
            {
                extensions += this.Ext;
                orSearch = true;
            }
            if (!string.IsNullOrEmpty(Ext2))
            {
                if (orSearch)
                    extensions += "|";
                
                extensions += Ext2;
            }
            extensions += ")";
            pattern += extensions;
            pattern += "$";
            // Dots are escaped before '*' becomes ".*", so the dot added for a wildcard stays a
            // regex wildcard.
            pattern = pattern.Replace(".", @"\.");
            pattern = pattern.Replace("*", ".*");
            
            return pattern;
        }

        /// <summary>
        /// Adds to the existing dictionary without clearing it, so parsing a second text overwrites
        /// matching keys and keeps the rest; within one text a repeated key keeps its last value.
        /// Returns false for null or empty text, or when no pair matches.
        /// </summary>
        internal bool ParseFormat(string format)
        {
            if (string.IsNullOrEmpty(format))
                return false;

            //Störung, wenn Kennwort Zahlenfolge bis zum ersten '=' enthält.
            int index = format.IndexOf(";");
            // Text before the first ';' becomes Name only when no '=' comes earlier, so
            // "Temp1;Cols=3" sets Name "Temp1" while "Cols=3;x" does not; a later Name= pair still
            // overwrites it.
            int firstSep = format.IndexOf("=");
            if( index > -1 && (firstSep<0 || firstSep > index )) 
                Name = format.Substring(0, index);

            var matches = _formatPattern.Matches(format);
            if (matches.Count == 0)
                return false;

            for (int i = 0; i < matches.Count; i++)
            {
                Match m = matches[i];
                //Name darf auch Kommentar enthalten (wichtige Angaben). Diese müssen dann ausgeschnitten werden.
                if (m.Groups[1].Value == "Name" && m.Groups[2].Value.Contains("/"))
                {
                    _properties[m.Groups[1].Value] = m.Groups[2].Value.Replace("/", "");
                    _properties["Description"] = m.Groups[2].Value;
                }
                else
                {
                    _properties[m.Groups[1].Value] = m.Groups[2].Value;
                }
            }
            return true;
        }

        public override string ToString()
        {
            // Each dictionary entry is written as key=value; in enumeration order; a string
            // property set to null appears as "Key=;".
            StringBuilder sb = new StringBuilder();
            foreach (var item in _properties)
            {
                sb.AppendFormat("{0}={1};", item.Key, item.Value);
            }
            return sb.ToString();
        }

        private string GetStringProperty(string key)
        {
            // Missing keys read as an empty string, never null.
            return (_properties.ContainsKey(key)) ? _properties[key] : "";
        }

        private bool? GetBoolProperty(string key)
        {
            return (_properties.ContainsKey(key)) ? bool.Parse(_properties[key]) : (bool?)null;
        }

        private int? GetIntProperty(string key)
        {
            // Null when the key is absent; present but non-numeric text makes int.Parse throw.
            return (_properties.ContainsKey(key)) ? int.Parse(_properties[key]) : (int?)null;
        }

        private void SetProperty<T>(string key, T? value) where T : struct
        {
            // Null removes the key, so a cleared number disappears from ToString, unlike a cleared
            // string.
            if (value.HasValue)
                this._properties[key] = value.Value.ToString();
            else
                this._properties.Remove(key);
        }

        private void SetProperty(string key, string value)
        {
            // Null is stored as "", so the key stays present.
            this._properties[key] = value ?? "";
        }
    }
}
