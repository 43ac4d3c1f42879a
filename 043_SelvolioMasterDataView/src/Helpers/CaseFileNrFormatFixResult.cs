namespace Selvolio.MasterData.View.Helpers
{
    /// <summary>
    ///     Represents information about whether a fix occurred or not.
    ///     Combined with the value of FixedCaseFileNr.
    /// </summary>
    internal class CaseFileNrFormatFixResult
    {
        /// <summary>
        ///     When true, Fixing the casefilenr was needed.
        /// </summary>
        public bool NeededFixing { get; set; }

        /// <summary>
        ///     Contains the fixed casefilenr. 
        /// </summary>
        public string FixedCaseFileNr { get; set; }
    }
}
