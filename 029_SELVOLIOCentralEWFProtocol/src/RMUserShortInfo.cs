/*
 * Plain field container filled by MiniRMHelper.GetRMUserShortInfoList; fields it doesn't assign
 * stay empty rather than null.
 */
namespace SELVOLIO.Central.EWF.Protocol
{
  public class RMUserShortInfo
  {
    public string ShortCut = "";
    public string FirstName = "";
    public string LastName = "";
    public string Name = "";
    public string EName = "";
    public int Number = 0;
    public string PictureFile = "";
    public string Path = "";
    // Für Reporting
    //119170 OnlineIDs eintragen
    public string OnlineID = "";
    public string RAOnlineID = "";
    public string OPC101PCP = "";
  }
}
