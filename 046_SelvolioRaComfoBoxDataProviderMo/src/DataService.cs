/*
 * Reads the mask list from masken.dat and reads and writes each mask's tab-separated data file,
 * whose first line carries format settings. Masks loads the list once and caches it. GetMask looks
 * items up in that cache, and ReadMaskData, CheckData and WriteMaskData all work from the cached
 * item and its Format. Writing goes through CheckData and then replaces the data file after moving
 * the previous one aside. Per-user options live in a Masken.ini under the pool path: LoadOptions
 * copies them into the cached format while reading data, and SaveOptions stores them and rewrites
 * the data file's first line.
 */
using galvolin.common.ramain;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;

namespace Selvolio.RaComfoBox.DataProvider.Model
{
#pragma warning disable CS1591 // Kommentar für öffentlich sichtbaren Typ oder Element fehlt

    internal class DataService
    {
        private const int DefaultCodePage = 1252;
        private const string DefaultEncoding = "iso-8859-1";
        /// <summary>
        /// Filled on first access to Masks and never reloaded, so later edits to masken.dat are not
        /// seen by this instance.
        /// </summary>
        private IList<MaskItem> _masks;

        internal IList<MaskItem> Masks
        {
            get
            {
                if (_masks == null)
                    _masks = GetMasksInternal();
                return _masks;
            }
        }

        public DataService()
        {
        }

        public IList<MaskItem> GetMasks()
        {
            return Masks;
        }

        /// <summary>
        /// The first line of masken.dat is skipped; lines that are comments or do not match the
        /// mask pattern give invalid items and are dropped.
        /// </summary>
        private IList<MaskItem> GetMasksInternal()
        {
            var lines = ReadMaskDefinitions();
            List<MaskItem> masks = new List<MaskItem>();
            bool isFirst = true;
            foreach (var line in lines)
            {
                if (isFirst)
                    isFirst = false;
                else
                {
                    MaskItem m = new MaskItem(line);
                    if(m.Valid)
                        masks.Add(m);
                }
            }
            return masks;
        }

        private string[] ReadMaskDefinitions()
        {
            RARuntime R = RARuntime.Instance;
            string sPath = Path.Combine(R.RAPlatz.sDatPath, "mas", "masken.dat");
            // File.ReadAllLines throws if masken.dat is missing, and that exception reaches the
            // first caller of Masks.
            return File.ReadAllLines(sPath, Encoding.GetEncoding(DefaultCodePage));
        }

        public MaskItem GetMask(int id)
        {
            // Returns the first item with that id, or null; with duplicate ids, later items are
            // never returned.
            return Masks.FirstOrDefault(m => m.Id == id);
        }

        /// <summary>
        /// Ließt die Daten der Maske aus. Die erste Zeile mit den Metadaten ist nicht enthalten.
        /// Um die Metadaten zu erhalten, ist GetMask verwenden.
        /// </summary>
        /// <param name="id">ID der Maske</param>
        /// <param name="formatUpdate">Hier werden Änderungen an der Konfiguration der Maske übergeben.</param>
        public IList<string[]> ReadMaskData(int id, out ColumnFormat formatUpdate)
        {
            formatUpdate = null;
            var maskItem = GetMask(id);
            if (maskItem == null)
                return null;

            string file = maskItem.FullpathReadOnly;
            // A missing data file is created with one empty line and an empty row list is
            // returned; formatUpdate stays null and user options are not loaded in this case.
            if (!File.Exists(file))
            {
                using (StreamWriter sw = new StreamWriter(file, true, Encoding.Default))
                {
                    sw.WriteLine("");
                }
                return new List<string[]>();
            }

            var contents = File.ReadAllLines(file, Encoding.GetEncoding(DefaultCodePage));
            var values = new List<string[]>();

            if (contents.Length == 0)
                return values;

            // The first line holds the data file's own format settings and becomes formatUpdate;
            // it is not among the returned rows.
            if( !string.IsNullOrEmpty(contents[0]))
                formatUpdate = new ColumnFormat(contents[0]);

            var feldvawe = new List<string>();
            //erste Zeile ignorieren, wegen Format.
            for (int r = 1; r < contents.Length; r++)
            {
                feldvawe.Clear();
                foreach (var value in contents[r].Split(new[] { "\t" }, StringSplitOptions.None).Select(x=>x.Trim()))
                {
                    feldvawe.Add(value);
                }

                // Short rows are padded with empty cells up to the mask's Cols (1 when unset), and
                // longer rows are kept as they are; with Cols 3, the trimmed cells of "a\t b"
                // become ["a","b",""].
                int cols = maskItem.Format.Cols ?? 1;
                for (int c = feldvawe.Count; c < cols; c++)
                {
                    feldvawe.Add("");
                }
                // ToArray copies the cells, so clearing the reused list for the next row leaves
                // this row intact.
                values.Add(feldvawe.ToArray());
            }

            //Speicherdialog bietet die Option die letzte Eingabe als Vorgabewert zu übernehmen. 
            LoadOptions(ref maskItem, ref formatUpdate);

            return values;
        }

        public void WriteMaskData(int id, IList<string[]> data)
        {
            // Throws a plain Exception carrying CheckData's message before any file is touched.
            if (!CheckData(id, data, out string errorText))
                throw new Exception(errorText);

            MaskItem m = GetMask(id);
            //in der 1.Zeile sind die Konfig. Werten, die nicht geändert wurden.
            List<string> content = new List<string>(data.Count);
            // The first line is taken unchanged from the read-only path, so the format settings
            // survive while only the data rows are replaced.
            content.Add(GetFirstLine(m));
            foreach (var row in data)
            {
                content.Add(string.Join("\t", row));
            }

            WriteMaskDataInternal(m, content.ToArray());
        }

        /// <summary>
        /// Keeps the data rows of the read-only file, replaces its first line with ZWahl, Drop and
        /// Default, and writes the result to the writable path. Only the text before the first tab
        /// of Default is kept: ZWahl 2, AutomatischAusklappen true and Default "a,b\tc" give
        /// "ZWahl=2;Drop=1;Default=a,b". A null ZWahl gives "ZWahl=;".
        /// </summary>
        private void UpdateFirstLine(MaskItem m)
        {
            var encoding = Encoding.GetEncoding(DefaultCodePage);
            string fileReadOnly = m.FullpathReadOnly;

            var contents = File.ReadAllLines(fileReadOnly, encoding);
            if (contents.Length == 0)
                contents = new string[1];

            contents[0] = "ZWahl=" + m.Format.ZWahl.ToString()+";";
            contents[0] += "Drop=" + (m.Format.AutomatischAusklappen ? "1;" : "0;");
            contents[0] += "Default=" + m.Format.Default.Split(new[] { "\t" }, StringSplitOptions.None)[0];

            WriteMaskDataInternal(m, contents);
        }

        private void WriteMaskDataInternal(MaskItem m, string[] contents)
        {
            var encoding = Encoding.GetEncoding(DefaultCodePage);

            string file = m.Fullpath;
            // The backup sits next to the data file, e.g. "x.msk" gets "x.msk.old".
            string oldFile = Path.ChangeExtension(file, "msk.old");

            try
            {
                //Sichern der alten Maske und Schreiben der neuen
                if (file.TryGetAccess().Item1 && oldFile.TryGetAccess().Item1)
                {
                    // The previous backup is deleted and the current file is moved into its place
                    // before writing, so at most one backup exists.
                    File.Delete(oldFile);
                    File.Move(file, oldFile);

                    File.WriteAllLines(file, contents, encoding);
                }
            }
            catch //ignore
            {
                // If any step above threw, the backup is moved back over the data file; the
                // original exception is not passed on.
                if (file.TryGetAccess().Item1 && oldFile.TryGetAccess().Item1)
                {
                    File.Delete(file);
                    File.Move(oldFile, file);
                }
            }
            finally
            {
            }
        }

        private string GetFirstLine(MaskItem m)
        {
            var encoding = Encoding.GetEncoding(DefaultCodePage);
            string file = m.FullpathReadOnly;

            string firstLine = "";
            // OpenOrCreate creates an empty file when none exists, and ReadLine then returns null.
            using (FileStream fs = File.Open(file, FileMode.OpenOrCreate, FileAccess.Read, FileShare.Read))
            {
                StreamReader sr = new StreamReader(fs, encoding);
                firstLine = sr.ReadLine();
            }
            return firstLine;
        }

        public bool CheckData(int id, IList<string[]> data, out string errorText)
        {
            MaskItem m = GetMask(id);
            if (m == null)
            {
                errorText = string.Format("Die Maske {0} ist unbekannt.", id);
                return false;
            }

            string firstLine = GetFirstLine(m);
            // The data file's first line is parsed into the cached format, so its values override
            // those from masken.dat for the checks below and for later calls.
            m.Format.ParseFormat(firstLine);

            // When MaxRows is set it limits the row count; after that each row must pass
            // MaskItem.Check, and the first failing row's message is returned.
            if (m.Format.MaxRows != null && data.Count > m.Format.MaxRows.Value)
            {
                errorText = string.Format("Die erlaubte Zeilenanzahl von {0} wurde überschritten.", m.Format.MaxRows.Value);
                return false;
            }

            foreach (var row in data)
            {
                if (!m.Check(row, out errorText))
                    return false;
            }
            errorText = "";
            return true;
        }

        public void SaveOptions(MaskItem m)
        {
            RARuntime R = RARuntime.Instance;
            string sPath = Path.Combine(R.RAPlatz.sPoolPath, "Benutzer", R.RABenutzer.lNummer.ToString(), "Masken.ini");
            // The INI file is per user, with one section per mask file name without extension. INI
            // errors are ignored, and the first-line update after this block runs either way.
            try
            {
                string fileName = Path.GetFileNameWithoutExtension(m.Filename);
                IniReader ini = new IniReader(sPath, Encoding.GetEncoding(DefaultEncoding), false, false);
                ini.SetEntry(fileName, "AutomatischAufklappen", m.Format.AutomatischAusklappen ? "J" : "N");
                // An empty Default removes the entry rather than storing an empty value.
                if (!string.IsNullOrEmpty(m.Format.Default))
                    ini.SetEntry(fileName, "Default", m.Format.Default);
                else
                    ini.DeleteEntry(fileName, "Default");
                ini.Save();
            }
            catch
	        {
                //ignore
	        }

            //Konfigurationsänderungen an Masken.dat speichern.
            UpdateFirstLine(m);
        }
        

        private void LoadOptions(ref MaskItem m, ref ColumnFormat update)
        {
            RARuntime R = RARuntime.Instance;
            string sPath = Path.Combine(R.RAPlatz.sPoolPath, "Benutzer", R.RABenutzer.lNummer.ToString(), "Masken.ini");
            try
            {
                string fileName = Path.GetFileNameWithoutExtension(m.Filename);
                IniReader ini = new IniReader(sPath, Encoding.GetEncoding(DefaultEncoding), false, false);
                // Without a section for this mask nothing changes, and formatUpdate is left as
                // ReadMaskData set it.
                if (!ini.get_SectionExists(fileName))
                    return;

                // A ColumnFormat is created when the data file had no format line, so the caller's
                // out value is non-null whenever a section exists.
                if (update == null)
                    update = new ColumnFormat();
                // Both the cached mask format and the update receive the options; only "J" turns
                // automatic expansion on.
                update.AutomatischAusklappen = m.Format.AutomatischAusklappen = ini.get_Entry(fileName, "AutomatischAufklappen", "N").Value == "J";
                m.Format.Default = update.Default = ini.get_Entry(fileName, "Default").Value;
            }
            catch
            {
                //ignore.
            }
        }
    }
}
