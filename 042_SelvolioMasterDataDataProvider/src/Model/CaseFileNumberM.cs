using System.Text.RegularExpressions;

namespace Selvolio.MasterData.DataProvider.Model
{
    /// <summary>
    /// Case-file numbers "number/year" with an optional sub-file "-n", and their numeric form
    /// number * 100 + two-digit year (so "123/45" is 12345).
    /// </summary>
    public static class CaseFileNumberM
    {
        /// <summary>Groups: 1 number, 2 slash, 3 year, 4 sub-file with its dash.</summary>
        public static readonly Regex PatternRegex = new Regex(@"^(\d{1,6})(/)(\d{1,2})(-\d{1,3})?$");

        /// <summary>0 when the text is no case-file number; a sub-file is left out.</summary>
        public static int ToNumber(string caseFileNumber)
        {
            var match = PatternRegex.Match((caseFileNumber ?? string.Empty).Trim());
            if (!match.Success) return 0;
            return int.Parse(match.Groups[1].Value) * 100 + int.Parse(match.Groups[3].Value);
        }

        public static string ToText(int caseFileNumber)
        {
            return (caseFileNumber / 100) + "/" + (caseFileNumber % 100).ToString("00");
        }
    }
}
