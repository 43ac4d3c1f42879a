namespace Selvolio.MasterData.DataProvider.Service
{
    /// <summary>
    /// Letters that parameter values of RADat hold as switches.
    /// </summary>
    public enum items
    {
        G
    }
}
