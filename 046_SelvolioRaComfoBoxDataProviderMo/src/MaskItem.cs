/*
 * Represents one entry of the mask list. ParseLine splits a masken.dat line into file name, name,
 * id, format text and trailing comment, and the format text is parsed into Format. Only valid
 * items get file paths, each chosen between pool and data directories. Check validates one data
 * row against the format's Cols and MaxLength.
 */
using galvolin.common.contracts;
using galvolin.common.ramain;
using System.IO;
using System.Text.RegularExpressions;

namespace Selvolio.RaComfoBox.DataProvider.Model
{
#pragma warning disable CS1591 // Kommentar für öffentlich sichtbaren Typ oder Element fehlt

    internal class MaskItem
    {
        private static readonly Regex _commentPattern = new Regex(@"^(//.*)|(/\*.*\*/)$");
        /// <summary>
        /// Groups: 1 file name, 2 name, 3 numeric id, 4 format text up to the first tab, 5 trailing
        /// comments; e.g. "a.msk Foo=12 Cols=2" gives Filename "a.msk", Name "Foo", Id 12 and
        /// format "Cols=2".
        /// </summary>
        private static readonly Regex _maskPattern = new Regex(@"^(\w+.msk)?\s(\w+)=(\d+)\s([^\t]*)(\s//\w+)*", RegexOptions.IgnoreCase);

        public int Id { get; private set; }
        public string Filename { get; private set; }
        public string Fullpath { get; private set; }
        public string FullpathReadOnly { get; private set; }
        public string Name { get; private set; }
        public ColumnFormat Format { get; private set; }
        public string Comment { get; private set; }
        public bool Valid { get; private set; }

        public MaskItem()
        {
            this.Format = new ColumnFormat();
            this.Name = string.Empty;
            this.Filename = string.Empty;
            this.Fullpath = string.Empty;
            this.FullpathReadOnly = string.Empty;
            this.Id = -1;
        }

        internal MaskItem(string line)
            : this()
        {
            ParseLine(line);

            if (Valid)
            {
                Fullpath = GetMaskFile();
                FullpathReadOnly = GetMaskFileReadOnly();
            }
        }

        private void ParseLine(string line)
        {
            Valid = !_commentPattern.IsMatch(line.TrimEnd());
            if (!Valid)
                return;

            var match = _maskPattern.Match(line);
            Valid = match.Success;
            if (!Valid)
                return;

            Filename = match.Groups[1].Value;
            Name = match.Groups[2].Value;
            Id = int.Parse(match.Groups[3].Value);
            string formatStr = match.Groups[4].Value;
            Comment = match.Groups[5].Value;

            // Format already exists from the parameterless constructor, so the format text is
            // merged into it through ParseFormat.
            if (Format == null)
                Format = new ColumnFormat(formatStr);
            else
                Format.ParseFormat(formatStr);
        }

        private string GetMaskFile()
        {
            string pPath = Path.Combine(RARuntime.Instance.RAPlatz.sPoolPath, "mas", Filename);
            // A pool mask uses the pool directory's file when it exists there; user-defined masks,
            // and pool masks without a pool file, use the data directory.
            return (IsPoolMask(Id) && File.Exists(pPath)) ? pPath : Path.Combine(RARuntime.Instance.RAPlatz.sDatPath, "mas", Filename);
        }

        private string GetMaskFileReadOnly()
        {
            string pPath = Path.Combine(RARuntime.Instance.RAPlatz.WorkingPoolPath, "mas", Filename);
            // Same choice as GetMaskFile but between the working pool and working data
            // directories; reads use this path while writes go to Fullpath.
            return (IsPoolMask(Id) && File.Exists(pPath)) ? pPath : Path.Combine(RARuntime.Instance.RAPlatz.WorkingDatPath, "mas", Filename);
        }

        public bool Check(string[] data, out string errorText)
        {
            // When Cols is set, the column count must match it exactly.
            if (Format.Cols.HasValue && (data.Length != Format.Cols.Value))
            {
                errorText = "Die die erwartete Spaltenanzahl ist falsch.";
                return false;
            }
            if ( Format.MaxLength !=null)
            {
                // Lengths are checked only over the columns both arrays have, empty cells pass,
                // and the reported column index is zero-based: MaxLength [3] with row ["abcd"]
                // fails for column 0 with length 3.
                for (int i = 0; i < System.Math.Min(Format.MaxLength.Length, data.Length); i++)
				{
                    int maxLength = Format.MaxLength[i];
                    if (!string.IsNullOrEmpty(data[i]) && data[i].Length > maxLength)
                    {
                        errorText = string.Format("Die maximale Länge von {0} wurde für Spalte {1} überschritten.", maxLength, i);
                        return false;
                    }
			    }
            }
            errorText = "";
            return true;
        }

        private static bool IsPoolMask(int id)
        {
            // Every id is treated as a pool mask except COM_MASK_USER_DEF.
            switch ((XPMasken)id)
            {
                case XPMasken.COM_MASK_USER_DEF:
                    return false;
                default:
                    break;
            }
            return true;
        }
    }
}
