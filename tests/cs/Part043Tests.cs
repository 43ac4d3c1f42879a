/*
 * Checks how a typed case file number is normalised to number/year, with an optional sub-file
 * after a dash, and that input the corrector can't read is passed through.
 */
using Selvolio.MasterData.View.Helpers;
using Xunit;

namespace Tests.Cs
{
    public class Part043Tests
    {
        private readonly CaseFileNrCorrector _corrector = new CaseFileNrCorrector();

        [Fact]
        public void PutsTheMissingSlashBeforeTheYear()
        {
            // Trimmed, and the last two digits become the year: 12345 becomes 123/45.
            var result = _corrector.Correct(" 12345 ");
            Assert.True(result.NeededFixing);
            Assert.Equal("123/45", result.FixedCaseFileNr);
            // Two digits alone get no slash.
            Assert.False(_corrector.Correct("99").NeededFixing);
        }

        [Fact]
        public void TurnsDashesIntoTheSlashAndDropsSubFilesWithLeadingZero()
        {
            Assert.Equal("123/4", _corrector.Correct("123-4").FixedCaseFileNr);
            Assert.Equal("123/4-5", _corrector.Correct("123-4-5").FixedCaseFileNr);
            // A sub-file with a leading zero is dropped, whether the separator was a slash or a
            // dash.
            Assert.Equal("123/4", _corrector.Correct("123/4-05").FixedCaseFileNr);
            Assert.Equal("123/4", _corrector.Correct("123-4-05").FixedCaseFileNr);
        }

        [Fact]
        public void LeavesValidAndUnknownInputAsGiven()
        {
            Assert.False(_corrector.Correct("123/45-1").NeededFixing);
            // Letters are returned unchanged.
            Assert.Equal("Meier", _corrector.Correct("Meier").FixedCaseFileNr);
            Assert.False(_corrector.Correct(string.Empty).NeededFixing);
        }
    }
}
