/*
 * Tries to repair common input mistakes in a case file number and reports whether anything
 * changed. Correct trims the input and first tries to insert a missing separator. If that changes
 * nothing, it replaces hyphen separators and then strips a sub number that starts with zero. Input
 * that needs no repair, empty input and any exception all return NeededFixing false with the
 * untrimmed original.
 */
using System.Text.RegularExpressions;
using Selvolio.MasterData.DataProvider.Model;

namespace Selvolio.MasterData.View.Helpers
{
    internal class CaseFileNrCorrector : ICaseFileNrCorrector
    {
        public CaseFileNrFormatFixResult Correct(string caseFileNr)
        {
            try
            {
                if (!string.IsNullOrEmpty(caseFileNr))
                {
                    var trimmedCaseFileNr = caseFileNr.Trim();
                    var correctionResult = CorrectMissingCaseFileNrSeparator(trimmedCaseFileNr);
                    // The local function captures correctionResult, so the second call compares
                    // the later corrections; trimming alone never counts as a fix.
                    bool IsCaseNrEndNeededFixing() => !string.Equals(correctionResult, trimmedCaseFileNr);
                    if (IsCaseNrEndNeededFixing())
                        return new CaseFileNrFormatFixResult
                        {
                            NeededFixing = true,
                            FixedCaseFileNr = correctionResult
                        };

                    // Runs on the trimmed input, which at this point equals the first result.
                    correctionResult = CorrectWrongCaseFileNrSeparator(trimmedCaseFileNr);
                    correctionResult = CorrectSubCaseFileNrStartingWithZero(correctionResult);
                    if (IsCaseNrEndNeededFixing())
                        return new CaseFileNrFormatFixResult
                        {
                            NeededFixing = true,
                            FixedCaseFileNr = correctionResult
                        };
                }
            }
            catch
            {
                // @ignore any error from automatic correction
            }

            return new CaseFileNrFormatFixResult
            {
                NeededFixing = false,
                FixedCaseFileNr = caseFileNr
            };
        }

        private string CorrectMissingCaseFileNrSeparator(string caseFileNr)
        {
            var caseFileNrStrim = caseFileNr.Trim();
            // Only a plain integer above 99 gets a slash before its last two digits: "12345"
            // becomes "123/45", while "99" stays unchanged.
            if (long.TryParse(caseFileNrStrim, out var caseFileNrValue) && caseFileNrValue > 99)
                return caseFileNrStrim.Insert(caseFileNrStrim.Length - 2, "/");

            return caseFileNr;
        }

        private string CorrectWrongCaseFileNrSeparator(string caseFileNr)
        {
            // Replaces hyphens after the first part with a slash: "123-4" becomes "123/4" and
            // "123-4-5" becomes "123/4-5"; anything else is returned unchanged.
            const string pattern = "^(\\d{1,5})-(\\d{1,2})(-\\d{1,2})?$";
            var inputMatch = Regex.Match(caseFileNr, pattern);
            if (inputMatch.Success) return inputMatch.Result("$1/$2$3");
            return caseFileNr;
        }

        private string CorrectSubCaseFileNrStartingWithZero(string caseFileNr)
        {
            var inputMatch = CaseFileNumberM.PatternRegex.Match(caseFileNr);
            if (inputMatch.Success && inputMatch.Groups.Count > 4)
            {
                var subCaseFileNrGroup = inputMatch.Groups[4];
                var subCaseFileNr = subCaseFileNrGroup.Value;
                // When the fourth group of the match has "0" as its second character, everything
                // from the first hyphen on is dropped.
                if (!string.IsNullOrEmpty(subCaseFileNr) && subCaseFileNr.Substring(1).StartsWith("0"))
                {
                    var caseFileNrSplit = caseFileNr.Split('-');
                    if (caseFileNrSplit.Length > 0) return caseFileNrSplit[0];
                }
            }

            return caseFileNr;
        }
    }
}
