// Stand-in for the PDFTron PDFNet SDK (not served by any registry): finds TrueType files in the system's font folders for PDFsharp.
using System;
using System.IO;
using System.Linq;
using PdfSharp.Fonts;

namespace pdftron.PDF
{
    /// <summary>Maps a family and style to a font file of this machine; DejaVu/Liberation Sans where the family is missing.</summary>
    sealed class SystemFonts : IFontResolver
    {
        static readonly string[] Files = new[] { Environment.GetFolderPath(Environment.SpecialFolder.Fonts), "/usr/share/fonts", "/usr/local/share/fonts",
                Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), ".fonts") }
            .Where(d => !string.IsNullOrEmpty(d) && Directory.Exists(d))
            .SelectMany(d => Directory.GetFiles(d, "*.*", SearchOption.AllDirectories))
            .Where(f => f.EndsWith(".ttf", StringComparison.OrdinalIgnoreCase)).ToArray();

        internal static void Install() { if (GlobalFontSettings.FontResolver == null) GlobalFontSettings.FontResolver = new SystemFonts(); }

        static string Find(string family, bool bold, bool italic)
        {
            string key = family.Replace(" ", "").ToLowerInvariant();
            string[] suffixes = bold && italic ? new[] { "-bolditalic", "-boldoblique", "bi", "z" } : bold ? new[] { "-bold", "bd", "b" } : italic ? new[] { "-italic", "-oblique", "i" } : new[] { "", "-regular" };
            foreach (var s in suffixes)
            {
                var hit = Files.FirstOrDefault(f => Path.GetFileNameWithoutExtension(f).Replace(" ", "").ToLowerInvariant() == key + s);
                if (hit != null) return hit;
            }
            return null;
        }

        public FontResolverInfo ResolveTypeface(string familyName, bool isBold, bool isItalic)
        {
            var file = Find(familyName, isBold, isItalic) ?? Find("DejaVuSans", isBold, isItalic) ?? Find("LiberationSans", isBold, isItalic)
                ?? Find(familyName, false, false) ?? Find("DejaVuSans", false, false) ?? Files.FirstOrDefault();
            return file == null ? null : new FontResolverInfo(file);
        }

        public byte[] GetFont(string faceName) => File.ReadAllBytes(faceName);
    }
}
