/*
 * Reads and writes INI values through the runtime's IniReader, behind private helpers shaped like
 * the Win32 profile functions. Each helper opens the file, does one operation and disposes the
 * reader. The typed writeValue overloads format with ToString in the current culture. The typed
 * readValue overloads read the string with the default's text as fallback, then parse it.
 * readSection lists a section's keys as a NUL-separated byte buffer that is split again.
 */
using System;
using System.Text;
using System.Runtime.InteropServices;
using System.Linq;
using galvolin.common.ramain;

namespace talrevik.business.epostfach.core.Framework.Helper
{
  // -------------------------------------------------------------------------------------------------------
  //
  // CIniFile
  //
  //  Beschreibung:
  //  Class for writing/reading INI-Files
  //
  //WritePrivateProfileString()
  //GetPrivateProfileString()
  //http://www.vbarchiv.net/api/kernel32-dll/writeprivateprofilestring.html
  //http://www.vbarchiv.net/api/kernel32-dll/getprivateprofilestring.html
  // -------------------------------------------------------------------------------------------------------
  public class CIniFile
  {
    // The profile functions of Windows, read and written through the runtime's IniReader (no kernel32 here).
    private static long WritePrivateProfileString(string section, string key, string val, string filePath)
    {
      // Each write opens the file and saves it whole. The 1/0 save result is ignored by
      // writeValue.
      using (IniReader ini = new IniReader(filePath))
      {
        ini.SetEntry(section, key, val);
        return ini.Save() ? 1 : 0;
      }
    }

    private static int GetPrivateProfileString(string section, string key, string def, System.Text.StringBuilder retVal, int size, string filePath)
    {
      using (IniReader ini = new IniReader(filePath))
      {
        // A null value becomes "".
        string s = ini.get_Entry(section, key, def).Value ?? "";
        // Values of size characters or more are cut to size−1. Example: with size 1024, a
        // 2000-character value returns its first 1023 characters.
        retVal.Append(s.Length < size ? s : s.Substring(0, size - 1));
        return retVal.Length;
      }
    }

    // key null: the keys of the section, each ended by \0
    private static int GetPrivateProfileString(string section, string key, string def, byte[] retVal, int size, string filePath)
    {
      using (IniReader ini = new IniReader(filePath))
      {
        // With key null, the section's keys are joined, each followed by \0, e.g. "a\0b\0";
        // otherwise the single value is returned.
        string s = key == null ? string.Concat(ini.GetEntries(section).Keys.Select(k => k + "\0")) : ini.get_Entry(section, key, def).Value;
        // ASCII encoding turns every non-ASCII character into '?'.
        byte[] b = System.Text.Encoding.ASCII.GetBytes(s ?? "");
        // The copy stops at the buffer size, so a cut result carries no final \0.
        int n = Math.Min(b.Length, size);
        Array.Copy(b, retVal, n);
        return n;
      }
    }

    public string IniPath { get; set;  }
    public int MaxValueLen { get; set; }

    //! -------------------------------------------------------------------------------
    //!  con-/destruction
    //! 
    public CIniFile(string INIPath, int iMaxLen = 1024)
    {
      IniPath = INIPath;
      // The default 1024 limits value reads; readSection uses 100 times that.
      MaxValueLen = iMaxLen;
    }
    //! -------------------------------------------------------------------------------------------------------
    //!
    //! CIniFile::writeValue()
    //!  Beschreibung:
    //!   speichert einen Wert für eine Section und einen Key in einer INI-Datei.
    //! 
    //!
    //! -------------------------------------------------------------------------------------------------------
    public void writeValue(string Section, string Key, string Value)
    {
      WritePrivateProfileString(Section, Key, Value, IniPath);
    }

    public void writeValue(string Section, string Key, int Value)
    {
      // Numbers, bools and dates are written with ToString in the current culture, e.g. 1.5 as
      // "1,5" under a German culture; the readValue overloads parse in that same culture.
      writeValue(Section, Key, Value.ToString());
    }

    public void writeValue(string Section, string Key, double Value)
    {
      writeValue(Section, Key, Value.ToString());
    }

    public void writeValue(string Section, string Key, bool Value)
    {
      writeValue(Section, Key, Value.ToString());
    }

    public void writeValue(string Section, string Key, DateTime Value)
    {
      writeValue(Section, Key, Value.ToString());
    }


    //! -------------------------------------------------------------------------------------------------------
    //!
    //! CIniFile::readValue()
    //!  Beschreibung:
    //!   liest einen Wert für eine Section und einen Key in einer INI-Datei aus.
    //! 
    //!
    //! -------------------------------------------------------------------------------------------------------
    public string readValue(string Section, string Key, string sDefault)
    {
      System.Text.StringBuilder temp = new System.Text.StringBuilder(MaxValueLen);
      GetPrivateProfileString(Section, Key, sDefault, temp, MaxValueLen, IniPath);
      return (temp.ToString());

    }

    public int readValue(string Section, string Key, int iDefault)
    {
      string temp = readValue(Section, Key, iDefault.ToString());
      int iRes = iDefault;
      // A missing key returns the default's text, which parses back to iDefault. A present but
      // non-numeric value makes TryParse store 0, so 0 is returned, not iDefault.
      int.TryParse(temp, out iRes);
      return (iRes);
    }

    public double readValue(string Section, string Key, double dDefault)
    {
      string temp = readValue(Section, Key, dDefault.ToString());
      double dRes = dDefault;
      // As for int: an unparsable value returns 0.0, not dDefault.
      double.TryParse(temp, out dRes);
      return (dRes);
    }

    public bool readValue(string Section, string Key, bool bDefault)
    {
      string temp = readValue(Section, Key, bDefault.ToString());
      bool bRes = bDefault;
      // Only "True"/"False" in any case parse; any other stored text returns false.
      bool.TryParse(temp, out bRes);
      return (bRes);
    }

    public DateTime readValue(string Section, string Key, DateTime dtDefault)
    {
      string temp = readValue(Section, Key, dtDefault.ToString());
      DateTime dtRes = dtDefault;
      // An empty stored value keeps dtDefault.
      if (!String.IsNullOrEmpty(temp))
      {
        DateTime.TryParse(temp, out dtRes); // sets dtRes to DateTime.MinValue if parsing fails
      }
      return (dtRes);
    }


    //! -------------------------------------------------------------------------------------------------------
    //!
    //! CIniFile::readSection()
    //!  Beschreibung:
    //!   liest aus einer Section eines INI-Datei die enthaltenen Keys aus.
    //! 
    //!
    public string[] readSection(string Section)
    {
      int iMaxLen = MaxValueLen * 100;
      // The default MaxValueLen of 1024 gives 102400 bytes; a longer key list is cut.
      byte[] temp = new Byte[iMaxLen] as byte[];
      GetPrivateProfileString(Section, null, "", temp, iMaxLen, IniPath);
      // Trailing padding zeros are trimmed before splitting; an empty section yields an array with
      // one empty string.
      return (System.Text.Encoding.ASCII.GetString(temp).Trim('\0').Split('\0'));
    }
    //! -------------------------------------------------------------------------------------------------------

  }

}
