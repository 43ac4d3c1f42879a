/*
 * Takes a caseFileNr string and returns a CaseFileNrFormatFixResult for its correction.
 */
using Selvolio.MasterData.View.ViewModels.ERP;

namespace Selvolio.MasterData.View.Helpers
{
    internal interface ICaseFileNrCorrector
    {
        CaseFileNrFormatFixResult Correct(string caseFileNr);
    }
}
