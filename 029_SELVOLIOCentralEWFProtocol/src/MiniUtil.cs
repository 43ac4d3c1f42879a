using System;

namespace SELVOLIO.Central.EWF.Protocol
{
  using System;
  using System.IO;


  // Minimalimplementierung einzelner Funktionen aus dem galvolin.common.routines.CMiniUtil
  // Warum Central.Routines verwenden, wenn nur 96 KB genutzt werden ...
  internal class MiniUtil
  {
    public static string AddBS(string path)
    {
      // Collapses any number of trailing backslashes to one, e.g. "C:\\dat\\\\" becomes
      // "C:\\dat\\"; null or empty stays empty.
      return (!String.IsNullOrEmpty(path)) ? path.TrimEnd('\u005c') + "\u005c" : ""; // 5C d.h. Backslash
    }

    /// <summary>
    /// Create SELVOLIO User Path (based on datPath)
    /// </summary>
    /// <param name="rmUserNumber"></param>
    /// <returns></returns>
    public static string GetRMUserPath(int rmUserNumber)
    {
      // Zero and negative numbers share the base user folder, which holds the general protocol.
      if( rmUserNumber <= 0 )
      {
        return $"{MiniRMHelper.GetDatPath()}Benutzer\\";
      }
      else
      {
        return $"{MiniRMHelper.GetDatPath()}Benutzer\\{rmUserNumber.ToString()}\\";
      }
    }

    public static DateTime ToDateTime(string value)
    {
      if (String.IsNullOrEmpty(value)) return DateTime.MinValue;
      DateTime result = DateTime.MinValue;
      // Parsing uses the German culture the protocol writes its dates in (dd.MM.yyyy); any
      // unparseable value yields DateTime.MinValue instead of an exception.
      if (DateTime.TryParse(value, System.Globalization.CultureInfo.GetCultureInfo("de-DE"), System.Globalization.DateTimeStyles.None, out result)) return result;
      return DateTime.MinValue;
    }

    public static int ToInt(string value)
    {
      if (String.IsNullOrEmpty(value)) return 0;
      int result = 0;
      // Invalid or out-of-range numbers give 0, which is the number of the general user.
      if (int.TryParse(value, out result)) return result;
      return 0;
    }
  }
}
