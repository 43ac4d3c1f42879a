namespace Selvolio.MasterData.DataProvider.Model
{
    /// <summary>
    /// A case handler: token and description.
    /// </summary>
    public class CaseOwnerM
    {
        public string Token { get; set; }
        public string Description { get; set; }
    }

    /// <summary>
    /// A user of the program: number and name.
    /// </summary>
    public class AppUserM
    {
        public int Number { get; set; }
        public string Name { get; set; }
    }
}
