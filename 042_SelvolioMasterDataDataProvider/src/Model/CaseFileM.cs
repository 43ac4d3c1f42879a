using System;
using galvolin.stm;

namespace Selvolio.MasterData.DataProvider.Model
{
    /// <summary>
    /// One case file as the look-up controls show it: number, descriptions, case handler,
    /// section, sign, note and whether it is archived.
    /// </summary>
    public class CaseFileM
    {
        public string Number { get; set; } = string.Empty;
        public string ShortDescription { get; set; } = string.Empty;
        public string Description { get; set; } = string.Empty;
        public string CaseOwner { get; set; } = string.Empty;
        public string Section { get; set; } = string.Empty;
        public string Sign { get; set; } = string.Empty;
        public string Note { get; set; } = string.Empty;
        public bool IsAbgelegt { get; set; }

        /// <summary>The text the number box shows for this case file.</summary>
        public string DisplayValue => Number;

        public CaseFileM()
        {
        }

        public CaseFileM(clsAkte akte)
        {
            if (akte != null) Assign(akte);
        }

        /// <summary>
        /// A row in the column order of the SELECT of tblAkten: sAktenNummer, sAktenKurzBezeichnung,
        /// sAktenBezeichnung, sAktenSachbearbeiter, iReferat, sAktenKennzeichen, iAblageNummer, sAktennotiz.
        /// </summary>
        public CaseFileM(object[] values)
        {
            Number = Text(values, 0).Trim();
            ShortDescription = Text(values, 1);
            Description = Text(values, 2);
            CaseOwner = Text(values, 3);
            Section = SectionText(Text(values, 4));
            Sign = Text(values, 5);
            IsAbgelegt = int.TryParse(Text(values, 6), out var ablage) && ablage != 0;
            Note = Text(values, 7);
        }

        public void Assign(clsAkte akte)
        {
            Number = (akte.sAktennummer ?? string.Empty).Trim();
            ShortDescription = akte.sAktenkurzbezeichnung ?? string.Empty;
            Description = akte.sAktenlangbezeichnung ?? string.Empty;
            CaseOwner = akte.sAktensachbearbeiter ?? string.Empty;
            Section = SectionText(akte.lReferat.ToString());
            Sign = akte.sAktenkennzeichen ?? string.Empty;
            Note = akte.sAktenNotiz ?? string.Empty;
            IsAbgelegt = akte.bAkteIstAbgelegt;
        }

        static string Text(object[] values, int index)
        {
            return values != null && index < values.Length ? Convert.ToString(values[index]) ?? string.Empty : string.Empty;
        }

        static string SectionText(string referat)
        {
            return referat == "0" ? string.Empty : referat;
        }
    }
}
