using System;
using System.Text;
using System.Runtime.InteropServices;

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
    [DllImport("kernel32")]  //Importing DLL FILE TO WRITE TO INI FILE  
    private static extern long WritePrivateProfileString(string section, string key, string val, string filePath);

    [DllImport("kernel32")]  //Importing DLL FILE TO READ FROM INI FILE  (for retval being a StringBuilder type)
    private static extern int GetPrivateProfileString(string section, string key, string def, System.Text.StringBuilder retVal, int size, string filePath);

    [DllImport("kernel32")]  //Importing DLL FILE TO READ FROM INI FILE (for retVal being an array of bytes)
    private static extern int GetPrivateProfileString(string section, string key, string def, byte[] retVal, int size, string filePath);

    public string IniPath { get; set;  }
    public int MaxValueLen { get; set; }

    //! -------------------------------------------------------------------------------
    //!  con-/destruction
    //! 
    public CIniFile(string INIPath, int iMaxLen = 1024)
    {
      IniPath = INIPath;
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
      int.TryParse(temp, out iRes);
      return (iRes);
    }

    public double readValue(string Section, string Key, double dDefault)
    {
      string temp = readValue(Section, Key, dDefault.ToString());
      double dRes = dDefault;
      double.TryParse(temp, out dRes);
      return (dRes);
    }

    public bool readValue(string Section, string Key, bool bDefault)
    {
      string temp = readValue(Section, Key, bDefault.ToString());
      bool bRes = bDefault;
      bool.TryParse(temp, out bRes);
      return (bRes);
    }

    public DateTime readValue(string Section, string Key, DateTime dtDefault)
    {
      string temp = readValue(Section, Key, dtDefault.ToString());
      DateTime dtRes = dtDefault;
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
      byte[] temp = new Byte[iMaxLen] as byte[];
      GetPrivateProfileString(Section, null, "", temp, iMaxLen, IniPath);
      return (System.Text.Encoding.ASCII.GetString(temp).Trim('\0').Split('\0'));
    }
    //! -------------------------------------------------------------------------------------------------------

  }

}
