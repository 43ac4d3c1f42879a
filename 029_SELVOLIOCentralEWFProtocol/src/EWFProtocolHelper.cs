/*
 * Turns the user list from MiniRMHelper into UserShortInfo number/name pairs for lookup and
 * selection, and passes on the current user number. Each call fetches the user list again through
 * MiniRMHelper, so results follow its installed check: without an installation the lookup yields
 * null and the list holds only the general entry.
 */
using System.Collections.Generic;

namespace SELVOLIO.Central.EWF.Protocol
{
  /// <summary>
  /// Hilfsfunktionen für Benutzerinformationen
  /// </summary>
  public class EWFProtocolHelper
  {
    /// <summary>
    /// Linear search over the whole list; returns null when no user has that number or the list is
    /// empty.
    /// </summary>
    public static UserShortInfo GetRMUserShortInfo(int rmUserNumber)
    {
      UserShortInfo userInfo = null;
      List<RMUserShortInfo> rmUserInfoList = MiniRMHelper.GetRMUserShortInfoList();

      if (rmUserInfoList != null)
      {
        foreach (RMUserShortInfo rmUserInfo in rmUserInfoList)
        {
          if (rmUserInfo.Number == rmUserNumber)
          {
            userInfo = new UserShortInfo(rmUserNumber, rmUserInfo.Name);
            break; // Gibt nur einen in der RM-Benutzerverwaltung
          }
        }
      }
      return userInfo;
    }

    public static List<UserShortInfo> GetRMUserShortInfos()
    {
      List<UserShortInfo> rmUserInfoList = new List<UserShortInfo>();

      List<RMUserShortInfo> rmUserInfos = MiniRMHelper.GetRMUserShortInfoList();

      if (rmUserInfos != null)
      {
        foreach (RMUserShortInfo rmUserInfo in rmUserInfos)
        {
          rmUserInfoList.Add(new UserShortInfo(rmUserInfo.Number, rmUserInfo.Name));
        }
      }

      bool useEWFProtocolUserAll = true;

      // Protokoll-Benutzer für allgemeine Protokolleinträge hinzufügen
      if (useEWFProtocolUserAll)
      {
        // Number 0 is placed first so general entries can be chosen; GetRMUserPath maps numbers <=
        // 0 to the common Benutzer folder.
        rmUserInfoList.Insert(0, new UserShortInfo(0, "<ALLGEMEIN>"));
      }

      return rmUserInfoList;
    }

    // Erfasst die aktuelle Benutzernummer
    public static int GetRMCurrentUserNumber()
    {
      // Yields 0 when nothing is installed or the read fails.
      return MiniRMHelper.GetRMCurrentUserNumber();
    }
  }
}
