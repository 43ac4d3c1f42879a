/*
 * Locates a tab-separated mask file by name or by numeric id, reads its first line as a
 * semicolon-separated meta line, and turns the remaining rows into objects of T through
 * caller-supplied delegates. Each constructor resolves the path at once, trying the pool "mas"
 * directory, then the dat "mas" directory, and caches the path in _maskFile and the first line in
 * _metaLine. Properties come from two sources: the mask's own meta line and the third tab column
 * of the matching row in the dat directory's masken.dat. SaveMask rebuilds the meta line with
 * ZWahl and Default entries and overwrites the file in the pool directory.
 */
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using galvolin.common.ramain;

namespace Selvolio.Common.Settings.IO
{
    /// <summary>
    /// MaskLoader for loading masks. We read the masks via the MaskName or the MaskId.
    /// If the maskId is set we need to determine the mask which has the matching masId property
    /// </summary>
    /// <typeparam name="T">Datasoruce Objectclass</typeparam>
    public class MaskLoader<T>
    {
        public MaskLoader(string maskName)
        {
            if (string.IsNullOrWhiteSpace(maskName))
                throw new System.ArgumentException("maskName");
            MaskName = maskName;
            // Resolution runs in the constructor, so a mask missing from both directories throws
            // here rather than in Load.
            SetMaskFileAndMetaLine();
        }
        /// <summary>
        /// With createFile true, a mask found in neither directory is created as an empty file in
        /// the pool directory instead of throwing.
        /// </summary>
        public MaskLoader(string maskName, bool createFile)
        {
            if (string.IsNullOrWhiteSpace(maskName))
                throw new System.ArgumentException("maskName");
            MaskName = maskName;
            _createFile = createFile;
            SetMaskFileAndMetaLine();
        }

        /// <summary>
        /// MaskName stays null here, which makes GetMaskFile(string) look the id up in masken.dat
        /// instead of building "&lt;name&gt;.msk".
        /// </summary>
        public MaskLoader(int maskId)
        {
            MaskId = maskId;
            SetMaskFileAndMetaLine();
        }
        
        /// <summary>
        /// The constructor has already read the meta line with the default value, so a different
        /// Encoding set afterwards only affects that line after UpdateMetaLine is called again.
        /// </summary>
        public System.Text.Encoding Encoding { get; set; } = System.Text.Encoding.Default;

        /// <summary>
        /// Null when constructed by name; GetMaskDatMetaLine and GetMaskFile(string) choose their
        /// matching mode from this.
        /// </summary>
        public System.Nullable<int> MaskId { get; }

        public string MaskName { get; }
        
        /// <summary>
        /// Optional filter applied in Load before conversion; when null every row is converted.
        /// </summary>
        public System.Predicate<string[]> IsRowValid { get; set; }
        
        /// <summary>
        /// Must be set before Load is enumerated over a non-empty mask, since Load calls it for
        /// each row.
        /// </summary>
        public System.Func<string[], T> MakeUsefulObject { get; set; }

        private bool _createFile { get; }

        /// <summary>
        /// Set once by the constructor; SaveMask throws when it is null.
        /// </summary>
        private string _maskFile { get; set; }

        /// <summary>
        /// First line of the mask file, or "" when the file is empty; SaveMask replaces it with the
        /// rebuilt line.
        /// </summary>
        private string _metaLine { get; set; }

        /// <summary>
        /// Matches a line whose first tab field is the file name and whose second field has an '='
        /// followed by exactly the id and a tab. For id 12, "abc.msk\tId=12\t..." yields "abc.msk",
        /// while "Id=123\t" does not match. Returns "" when no line matches.
        /// </summary>
        private string FindMask(int maskId, string maskDatFile)
        {
            Regex regex = new Regex($@"^(?<file>[^\t]+)\t[^=]+=(?<id>{maskId})\t");
            string[] tmp = AbstractFileSystem.FileSystem.File.ReadAllLines(maskDatFile);
            foreach (string line in tmp)
            {
                Match m = regex.Match(line);
                if (m.Success) return m.Groups["file"].Value;
            }
            return "";
        }
        
        /// <summary>
        /// Reads only the masken.dat row; returns default(TProp) when the row or the key is absent.
        /// </summary>
        public TProp GetMaskDatProperty<TProp>(string key)
        {
            TProp retVal = default(TProp);
            string metaLine = GetMaskDatMetaLine();
            if (metaLine != null)
            {
                string metaProperty = GetMetaProperty(metaLine, key);
                retVal = metaProperty != null ? GetPropertyFromMetaLine<TProp>(metaProperty) : retVal;
            }
            return retVal;
        }
        
        /// <summary>
        /// Collects property keys from the masken.dat column first, then adds meta line entries
        /// whose whole "key=value" text is not already present, and finally strips the values and
        /// drops "Name" and blanks. For dat "Name=X;ZWahl=1" and meta "ZWahl=1;Default=2" the
        /// result is "ZWahl", "Default"; a meta "ZWahl=-1" would add a second "ZWahl".
        /// </summary>
        public System.Collections.Generic.IEnumerable<string> GetMaskProperties()
        {
            string dat = GetMaskDatMetaLine();
            string[] dataLine = !string.IsNullOrWhiteSpace(dat) ? dat.Split(';') : new[] { "" };
            string[] metaLine = !string.IsNullOrWhiteSpace(_metaLine) ? _metaLine.Split(';') : new[] { "" };
            
            return dataLine.Concat(metaLine.Where(m => !dataLine.Contains(m)))
                .ToArray()
                .Select(prop => prop.Split('=')[0])
                .Where(p => p != "Name" && !string.IsNullOrWhiteSpace(p));
        }
        
        /// <summary>
        /// True when either masken.dat or the mask's own meta line has an entry starting with
        /// "key=".
        /// </summary>
        public bool MaskHasProperty(string key)
        {
            string value = GetMaskDatMetaLine();
            if (value != null && GetMetaProperty(value, key) != null) return true;
            return GetMetaProperty(_metaLine, key) != null;
        }
        
        /// <summary>
        /// The mask's own meta line wins; masken.dat is consulted only when the meta line has no
        /// entry for the key.
        /// </summary>
        public TProp GetMaskProperty<TProp>(string key)
        {
            string metaProperty = !string.IsNullOrWhiteSpace(_metaLine) ? GetMetaProperty(_metaLine, key) : null;

            if (!string.IsNullOrWhiteSpace(metaProperty))
            {
                return GetPropertyFromMetaLine<TProp>(metaProperty);
            }

            return GetMaskDatProperty<TProp>(key);
        }
        
        /// <summary>
        /// Always reads masken.dat from the dat directory and throws when it is missing. Lines with
        /// fewer than three tab fields are skipped. By name, the first field must equal MaskName +
        /// ".msk" ignoring case; by id, the second field must split on '=' into exactly two parts
        /// whose second part equals the id. Returns the third field of the first match, or null.
        /// </summary>
        private string GetMaskDatMetaLine()
        {
            string path = AbstractFileSystem.FileSystem.Path.Combine(RARuntime.Instance.RAPlatz.sDatPath, "mas");
            string maskNamePath = AbstractFileSystem.FileSystem.Path.Combine(path, "masken.dat");

            if (!AbstractFileSystem.FileSystem.File.Exists(maskNamePath)) throw new System.InvalidOperationException("masken.dat not found");
            foreach (string line in AbstractFileSystem.FileSystem.File.ReadAllLines(maskNamePath, Encoding))
            {
                string[] split = line.Split('\t');
                bool loadById = MaskId.HasValue;
                if (split.Length < 3) continue;
                
                if (!loadById && split[0].Equals(MaskName + ".msk", System.StringComparison.OrdinalIgnoreCase))
                {
                    return split[2];
                }
                else if (loadById && split[1].Split('=').Length == 2)
                {
                    if(split[1].Split('=')[1] != $"{MaskId.Value}") continue;
                    return split[2];
                }
            }
            return null;
        }
        
        /// <summary>
        /// For example, a mask absent from the pool but present in the dat directory returns the
        /// dat path, so _maskFile may point outside the pool.
        /// </summary>
        private string GetMaskFile()
        {
            string poolMas = AbstractFileSystem.FileSystem.Path.Combine(RARuntime.Instance.RAPlatz.sPoolPath, "mas");
            string fileName = GetMaskFile(poolMas);
            if (!AbstractFileSystem.FileSystem.File.Exists(fileName))
            {
                string datMas = AbstractFileSystem.FileSystem.Path.Combine(RARuntime.Instance.RAPlatz.sDatPath, "mas");
                string tmpFile = GetMaskFile(datMas);
                if (AbstractFileSystem.FileSystem.File.Exists(tmpFile))
                {
                    fileName = tmpFile;
                }
                else if (!AbstractFileSystem.FileSystem.File.Exists(tmpFile) && _createFile)
                {
                    // The empty file is written at the pool path, which is then returned.
                    AbstractFileSystem.FileSystem.File.WriteAllText(fileName, string.Empty, Encoding);
                }
                else
                {
                    throw new System.InvalidOperationException("No valid mask is defined.");
                }
            }
            return fileName;
        }
        
        /// <summary>
        /// By id, the pool directory's masken.dat is used when present, otherwise the dat
        /// directory's; the found file name is then combined with maskDir, not with the directory
        /// the list came from.
        /// </summary>
        private string GetMaskFile(string maskDir)
        {
            string fileName;
            if (MaskName != null)
            {
                fileName = AbstractFileSystem.FileSystem.Path.Combine(maskDir, MaskName + ".msk");
                return fileName;
            }

            string maskNamePath = AbstractFileSystem.FileSystem.Path.Combine(maskDir, "masken.dat");
            if (!AbstractFileSystem.FileSystem.File.Exists(maskNamePath))
            {
                string datMas = AbstractFileSystem.FileSystem.Path.Combine(RARuntime.Instance.RAPlatz.sDatPath, "mas");
                maskNamePath = AbstractFileSystem.FileSystem.Path.Combine(datMas, "masken.dat");
            }
            string maskName = FindMask(MaskId.Value, maskNamePath);
            
            fileName = AbstractFileSystem.FileSystem.Path.Combine(maskDir, maskName);
            return fileName;
        }
        
        private System.Collections.Generic.IEnumerable<string[]> LoadFromMask()
        {
            // The path is resolved again here rather than taken from _maskFile, so a mask placed
            // in the pool after construction is picked up.
            string maskFile = GetMaskFile();
            if (!AbstractFileSystem.FileSystem.File.Exists(maskFile))
            {
                throw new System.InvalidOperationException("No valid mask is defined.");
            }
            // Skip(1) drops the meta line; each remaining line becomes its tab-separated fields.
            return File.ReadAllLines(maskFile, Encoding)
                .Skip(1)
                .Select(x => x.Split('\t'));
        }
        
        /// <summary>
        /// Uses only the text between the first and second '='. Array types split that text on '#'
        /// and convert each element, so "Cols=1#2#3" read as int[] gives {1, 2, 3}; other types
        /// convert the text directly with Convert.ChangeType.
        /// </summary>
        private TProp GetPropertyFromMetaLine<TProp>(string metaProperty)
        {
            if(typeof(TProp).IsArray)
            {
                object[] tmp = metaProperty.Split('=')[1].Split('#')
                    .Select(x => System.Convert.ChangeType(x, typeof(TProp).GetElementType())).ToArray();
                System.Array copy = System.Array.CreateInstance(typeof(TProp).GetElementType(), tmp.Length);
                System.Array.Copy(tmp, copy, tmp.Length);
                return (TProp) System.Convert.ChangeType(copy, typeof(TProp));
            }
            return (TProp) System.Convert.ChangeType(metaProperty.Split('=')[1], typeof(TProp));
        }
        
        /// <summary>
        /// Returns the whole "key=value" entry, not just the value, or null; the "key=" prefix
        /// keeps "Default" from matching "DefaultX=".
        /// </summary>
        private string GetMetaProperty(string metaLine, string key)
        {
            return metaLine.Split(';')
                .Where(x => x.StartsWith($"{key}="))
                .FirstOrDefault();
        }
        
        /// <summary>
        /// Returns the dat "mas" directory, throwing DirectoryNotFoundException when it does not
        /// exist.
        /// </summary>
        private string GetMaskFilePath()
        {
            string path = AbstractFileSystem.FileSystem.Path.Combine(RARuntime.Instance.RAPlatz.sDatPath, "mas");
            
            if (AbstractFileSystem.FileSystem.Directory.Exists(path))
            {
                return path;
            }
            else
            {
                throw new DirectoryNotFoundException();
            }
        }
        
        /// <summary>
        /// loads an object list from the set mask file and parses them into an object list
        /// </summary>
        /// <returns>a collection of objects fitting for the usages of the mask</returns>
        public System.Collections.Generic.IEnumerable<T> Load()
        {
            IEnumerable<string[]> maskEntries = LoadFromMask();
            if (IsRowValid != null) maskEntries = maskEntries.Where(s => IsRowValid(s));
            // ToList forces the file read and every conversion to happen during this call instead
            // of on later enumeration.
            return maskEntries
                .Select(s => MakeUsefulObject(s))
                .ToList();
        }
        
        /// <summary>
        /// Save the edited/newly added entries of the datatable to the mask, especially
        /// the ziffernwahl
        /// </summary>
        public void SaveMask(IEnumerable<DynamicMaskEntry> tableEntries, IEditMaskDialogMeta meta)
        {
            string maskFile = _maskFile ?? throw new System.InvalidOperationException("No valid mask is defined.");
            
            var maskfileLocPath = AbstractFileSystem.FileSystem.Path.Combine(RARuntime.Instance.RAPlatz.sPoolPath, "mas");
            
            // Writing always targets the pool copy: when the resolved file came from the dat
            // directory, the same mask's pool path is used, so the dat copy stays unchanged.
            string maskPoolPath = GetMaskFile(maskfileLocPath);
            if (!maskPoolPath.Equals(maskFile)) // Mask must be "Vorlagenmaske because of the mask is not in the MAS.SRC -> Copy the Mask to the sPoolPath(target)!
            {
                maskFile = maskPoolPath;
            }
            
            // The rebuilt line also replaces the cached _metaLine, so later property reads see the
            // new values without rereading the file.
            _metaLine = GetNewMetaLine(meta.Ziffernwahl, meta.SelectedIndexDefault);
            
            StringBuilder maskContent = new StringBuilder();

            if (!string.IsNullOrWhiteSpace(_metaLine))
            {
                maskContent.AppendLine(_metaLine);
            }

            // When editing is disabled the file is rewritten with only the meta line and no rows.
            if (meta.EditEnabled)
            {
                maskContent = AddMaskEntries(tableEntries, maskContent, meta.Columns);
            }

            // Overwrites the whole file with the new content.
            AbstractFileSystem.FileSystem.File.WriteAllText(maskFile, maskContent.ToString(), Encoding);
        }
        
        /// <summary>
        /// Returns the trimmed value of the entry's "Col{n}" field, "" when the entry has no such
        /// field, and null when the stored value is null.
        /// </summary>
        private string GetEntryValue(DynamicMaskEntry entry, int colIndex)
        {
            object entryObject = string.Empty;
            if (entry.GetEntry($"Col{colIndex}", ref entryObject))
            {
                return entryObject?.ToString().Trim();
            }
            else
            {
                return string.Empty;
            }
        }

        /// <summary>
        /// Adds new mask entries to the mask.
        /// </summary>
        private StringBuilder AddMaskEntries(IEnumerable<DynamicMaskEntry> tableEntries, StringBuilder builder, int numberOfCols)
        {
            try
            {
                // One line per entry, in enumeration order, after the meta line.
                foreach (var entry in tableEntries)
                {
                    string row = GetNewRow(entry, numberOfCols);
                    builder.AppendLine(row);
                }
            }
            catch (System.Exception ex)
            {
                throw ex;
            }

            return builder;
        }

        /// <summary>
        /// Gets the new row, where the number of columns of the dynamic entry are unknown.
        /// </summary>
        private string GetNewRow(DynamicMaskEntry entry, int numberOfCols)
        {
            // Joins numberOfCols values with tabs and no trailing tab: "a", "b", "c" give
            // "a\tb\tc"; zero columns give "".
            string section = "";
            for (int i = 0; i < numberOfCols; i++)
            {
                string value = GetEntryValue(entry, i);
                section += i >= numberOfCols - 1 ? $"{value}" : $"{value}\t";
            }
            return section;
        }

        /// <summary>
        /// Sets/Creates an entry into the mask's metaline. Sets the ZiffernWahl, Default Index,
        /// or creates a metaline and entries. 
        /// </summary>
        /// <param name="ziffernWahl">if true, set Ziffernwahl=1</param>
        /// <param name="defaultIndex">sets or creates default value</param>
        /// <returns>new metaline</returns>
        private string GetNewMetaLine(bool? ziffernWahl, int? defaultIndex)
        {
            // Starts from the current meta line with a trailing ';' ensured. ZWahl becomes "1" for
            // true and "-1" for false; an existing differing entry is replaced by text
            // substitution and a missing one is appended, and Default is handled the same way.
            // Example: "Name=X;ZWahl=-1" with true and 2 becomes "Name=X;ZWahl=1;Default=2;". A
            // null argument leaves that entry as it is.
            string[] metaLineEntries = _metaLine.Split(';');
            string newLine = "";
            if (_metaLine.Length > 0) 
                newLine += _metaLine[_metaLine.Length - 1] == ';' ? _metaLine : _metaLine + ";";
            if (ziffernWahl != null)
            {
                string ziffernWahlIdentifier = ziffernWahl.Value ? "1" : "-1";
                string zwPattern = metaLineEntries.Where(p => p.Contains("ZWahl=")).FirstOrDefault();
                if (!string.IsNullOrWhiteSpace(zwPattern) && zwPattern != $"ZWahl={ziffernWahlIdentifier}")
                {
                    newLine = newLine.Replace(zwPattern, $"ZWahl={ziffernWahlIdentifier}");
                }
                else if (string.IsNullOrWhiteSpace(zwPattern))
                {
                    newLine += $"ZWahl={ziffernWahlIdentifier};";
                }
            }
            if (defaultIndex != null)
            {
                string defaultPattern = metaLineEntries.Where(p => p.Contains("Default=")).FirstOrDefault();
                if (!string.IsNullOrWhiteSpace(defaultPattern) && defaultPattern != $"Default={defaultIndex.Value}")
                {
                    newLine = newLine.Replace(defaultPattern, $"Default={defaultIndex.Value}");
                }
                else if (string.IsNullOrWhiteSpace(defaultPattern))
                {
                    newLine += $"Default={defaultIndex.Value};";
                }
            }
            return newLine;

        }

        /// <summary>
        /// The path must be stored before UpdateMetaLine runs, because that method reads _maskFile.
        /// </summary>
        private void SetMaskFileAndMetaLine()
        {
            string maskFile = GetMaskFile();
            _maskFile = maskFile;
            UpdateMetaLine();
        }
        
        /// <summary>
        /// Updates a mask meta line, if structure has changed by the user.
        /// </summary>
        public void UpdateMetaLine()
        {
            // Only the first line is read; the loop returns on it.
            foreach (var line in AbstractFileSystem.FileSystem.File.ReadLines(_maskFile, Encoding))
            {
                _metaLine = line;
                return;
            }

            // Reached only for an empty file, where an earlier value is kept and null becomes "".
            _metaLine = _metaLine ?? "";
        }
    }
}
