/*
 * Holds one discovered box: its names, source path, drive mapping, license text and status flags.
 * Every constructor first runs the parameterless one, so all fields start as empty strings or
 * false before the given values override them. IsValid is only ever set to false in this class.
 */
using System.IO;

namespace ra.business.cloudbox.Model
{
    public class CloudBox
    {
        private string mapping = string.Empty;

        public string Name { get; set; }

        public string SourcePath { get; set; }

        public string FolderName { get; set; }

        public string Lizenz { get; set; }

        public string RaPath { get; set; }

        public bool IsExternalDatenpool { get; set; }

        public bool IsCloudBox { get; set; }

        public bool IsMobileBox { get; set; }

        public bool IsReady { get; set; }

        public bool IsValid { get; set; }

        public bool UsesBoxCryptor { get; set; }

        /// <summary>
        /// Setting Mapping also sets RaPath: E:\ gives E:\ra, and null or empty clears RaPath to an
        /// empty string. RaPath has its own public setter, so a later assignment to it can differ
        /// from Mapping.
        /// </summary>
        public string Mapping 
        { 
            get 
            { 
                return mapping; 
            } 
            set 
            {
                mapping = value;
                if (!string.IsNullOrEmpty(value))
                {
                    RaPath = Path.Combine(mapping, "ra");
                }
                else
                {
                    RaPath = string.Empty;
                }
            }
        }

        public CloudBox()
        {
            initWithDefaultValues();
        }

        public CloudBox(string name, string sourcePath, string folderName) : this()
        {
            Name = name;
            SourcePath = sourcePath;
            FolderName = folderName;
        }

        public CloudBox(string name, string sourcePath, string folderName, bool isCloudBox, bool usesBoxCryptor) : this(name, sourcePath, folderName)
        {
            IsCloudBox = isCloudBox;
            UsesBoxCryptor = usesBoxCryptor;
        }

        public CloudBox(string name, string sourcePath, string lizenz, bool isCloudBox, bool isMobileBox, string folderName) : this(name, sourcePath, folderName)
        {
            Lizenz = lizenz;
            IsCloudBox = isCloudBox;
            IsMobileBox = isMobileBox;
        }

        /// <summary>
        /// Mapping is assigned through its property so that RaPath is derived from it.
        /// </summary>
        public CloudBox(string name, string sourcePath, string mapping, string folderName, string lizenz, bool isReady, bool isExternalDatenpool) : this(name, sourcePath, folderName)
        {
            Mapping = mapping;
            Lizenz = lizenz;
            IsReady = isReady;
            IsExternalDatenpool = isExternalDatenpool;
        }

        /// <summary>
        /// Assigning Mapping here runs its setter, so RaPath starts empty too.
        /// </summary>
        private void initWithDefaultValues()
        {
            Name = string.Empty;
            SourcePath = string.Empty;
            FolderName = string.Empty;
            Lizenz = string.Empty;
            Mapping = string.Empty;
            IsExternalDatenpool = false;
            IsCloudBox = false;
            IsMobileBox = false;
            IsReady = false;
            UsesBoxCryptor = false;
            IsValid = false;
        }
    }
}
