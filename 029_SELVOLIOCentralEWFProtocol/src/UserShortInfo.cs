/*
 * Number/name pair handed out by EWFProtocolHelper; DisplayText returns the same text as ToString,
 * so a list bound to it shows for example "0 - <ALLGEMEIN>" for the general entry.
 */
namespace SELVOLIO.Central.EWF.Protocol
{
  /// <summary>
  /// Benutzerinformation
  /// </summary>
  public class UserShortInfo
  {
    private int _rmUserNumber = 0;
    private string _rmUserName = "";

    public UserShortInfo(int rmUserNumber, string rmUserName)
    {
      _rmUserNumber = rmUserNumber;
      _rmUserName = rmUserName;
    }

    public string DisplayText
    {
      get { return this.ToString(); }
    }

    /// <summary>
    /// RM-Benutzernummer
    /// </summary>
    public int RMUserNumber
    {
      get { return _rmUserNumber; }
      set { _rmUserNumber = value; }
    }

    /// <summary>
    /// RM-Benutzername
    /// </summary>
    public string RMUserName
    {
      get { return _rmUserName; }
      set { _rmUserName = value; }
    }

    /// <summary>
    /// Anzeigetext "Nummer - Name"
    /// </summary>
    /// <returns></returns>
    public override string ToString()
    {
      // Number, then name, joined by " - "; a null name formats as empty, giving e.g. "5 - ".
      return string.Format("{0} - {1}", _rmUserNumber, _rmUserName);
    }
  }
}
