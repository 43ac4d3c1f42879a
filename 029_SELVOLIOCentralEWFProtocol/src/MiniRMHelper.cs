/*
 * Reads the installed state once in the static constructor and answers data-path, current-user and
 * user-list queries from it. Every public query checks that cached flag first, so without an
 * installation they return an empty path, user number 0 or an empty list instead of touching the
 * runtime. The user list object is created on first use and kept for the process, and the picture
 * lookup reuses that same list.
 */
using System.Collections.Generic;
using System;
using galvolin.common.ramain;
using Microsoft.Win32;
using System.IO;

namespace SELVOLIO.Central.EWF.Protocol
{

  /// <summary>
  /// Zugriff auf Installation und Benutzerverwaltung
  /// </summary>
  internal static class MiniRMHelper
  {
    /// <summary>
    /// Set once by the static constructor; a registry change later in the process is not seen.
    /// </summary>
    private static bool _isSELVOLIOInstalled = false;

    private static RARuntime _rmRuntime = null;
    private static RABenutzerListe _rmUsers = null;

    static MiniRMHelper()
    {
      _isSELVOLIOInstalled = IsSELVOLIOInstalled();

      if (_isSELVOLIOInstalled)
        _rmRuntime = RARuntime.Instance;
    }

    public static string GetDatPath()
    {
      string datPath = "";

      try
      {
        if (_isSELVOLIOInstalled)
        {
          // AddBS leaves exactly one trailing backslash so callers can append "Benutzer\\"
          // directly; on any failure the empty result makes user paths relative.
          datPath = MiniUtil.AddBS(_rmRuntime.RAPlatz.sDatPath);  // muss mit \ enden
        }
      }
      catch
      {
      }

      return datPath;
    }

    public static int GetRMCurrentUserNumber()
    {
      int number = 0;

      try
      {
        if (_isSELVOLIOInstalled)
        {
          // Stays 0 when not installed or the read throws; GetRMUserPath maps 0 to the common
          // Benutzer folder.
          number = _rmRuntime.RABenutzer.lNummer;
        }
      }
      catch { }

      return number;
    }

    public static List<RMUserShortInfo> GetRMUserShortInfoList()
    {
      List<RMUserShortInfo> list = new List<RMUserShortInfo>();

      if (_isSELVOLIOInstalled)
      {
        RABenutzerListe rmUsers = GetRABenutzerliste();

        if (rmUsers != null && rmUsers.Count > 0)
        {
          foreach (galvolin.common.ramain.IRABenutzer user in rmUsers)
          {
            RMUserShortInfo info = new RMUserShortInfo();
            // Null strings from the user record become empty so consumers can compare without null
            // checks.
            info.EName = user.EName ?? "";
            info.FirstName = user.Vorname ?? "";
            info.LastName = user.Nachname ?? "";
            info.Name = user.SName ?? "";
            info.Number = user.Benutzernummer;
            info.Path = user.BenutzerPfad ?? "";
            // Looked up through the same cached list, so each user costs an extra lookup and up to
            // two file checks.
            info.PictureFile = GetRMUserPictureFile(rmUsers, user.Benutzernummer);
            info.ShortCut = user.BenutzerKuerzel ?? "";
            //119170 OnlineIDs
            info.OnlineID = user.OKennung;
            info.OPC101PCP = user._OCP101PCP;
            info.RAOnlineID = user.RAOKennung;

            list.Add(info);
          }
        }
      }

      return list;
    }

    public static bool IsSELVOLIOInstalled()
    {
      // Prüfung lt. PI91520: Existenz Pfad "Netrapath"
      string pathRoot = "SOFTWARE\\SELVOLIO\\SELVOLIO\\Global";
      string keyNetrapath = "Netrapath";
      string valueNetrapath = "";

      bool result = false;

      try
      {
        if (keyNetrapath != null && keyNetrapath.Length > 0)
        {
          // Opened under HKEY_CURRENT_USER, so the result depends on the Windows account the
          // process runs as.
          RegistryKey rk = Registry.CurrentUser.OpenSubKey(pathRoot);
          if (rk != null)
          {
            // PI91520
            valueNetrapath = rk.GetValue(keyNetrapath, valueNetrapath).ToString();

            // Needs both a non-empty value and an existing directory; any exception also counts as
            // not installed.
            if (!string.IsNullOrEmpty(valueNetrapath) && Directory.Exists(MiniUtil.AddBS(valueNetrapath)))
              result = true;
          }
        }
      }
      catch
      {
        // Keine Exceptions im Testlauf etc ...
      }

      return result;
    }

    private static RABenutzerListe GetRABenutzerliste()
    {
      if (_rmUsers == null)
      {
        // Built on first call and cached; later calls see the list as it was then.
        _rmUsers = new RABenutzerListe(false, false);
      }

      return _rmUsers;
    }

    private static string GetRMUserPictureFile(RABenutzerListe rmUsers, int userNumber)
    {
      string picFile = "";

      try
      {
        if (_isSELVOLIOInstalled)
        {
          if (rmUsers != null && rmUsers.Count > 0)
          {
            if (rmUsers.Exists(userNumber))
            {
              galvolin.common.ramain.IRABenutzer info = (galvolin.common.ramain.IRABenutzer)rmUsers.get_ItemBenutzerNummer(userNumber);
              if (info != null)
              {
                if (!string.IsNullOrEmpty(info.BenutzerPfad))
                {
                  string file = MiniUtil.AddBS(info.BenutzerPfad) + "foto";
                  // A .bmp file wins over .jpg; with neither, or on any exception, the result is
                  // empty.
                  if (File.Exists(file + ".bmp")) picFile = file + ".bmp";
                  else if (File.Exists(file + ".jpg")) picFile = file + ".jpg";
                }
              }
            }
          }
        }
      }
      catch (Exception)
      { }

      return picFile;
    }
  }
}
