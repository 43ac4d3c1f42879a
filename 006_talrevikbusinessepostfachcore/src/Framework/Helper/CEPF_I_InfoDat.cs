using System;
using System.IO;

namespace talrevik.business.epostfach.core.Framework.Helper
{
  // ---------------------------------------------------------------------------------------------------------------
  //
  //  class CEPF_I_InfoDat
  //
  //  Beschreibung:
  //   Liest eine unvollständige XML-Infodatei ein und ergänzt sie zu einem gültigen XML-Dokument.
  //
  // ---------------------------------------------------------------------------------------------------------------
  public class CEPF_I_InfoDat: CXMLTag
  {
    // ---------------------------------------------------------------------------------------------------------------
    //  public methods
    // ---------------------------------------------------------------------------------------------------------------
    public CEPF_I_InfoDat(string sEPF_I_InfoFile)
    {
      fromEPF_I_InfoFile(sEPF_I_InfoFile);
    }

    public CEPF_I_InfoDat()
    {
    }

    
    //
    // instance methods
    //
    public void fromEPF_I_InfoFile(string sEPF_I_InfoFile)
    {
      // Stays empty when the file is missing, so an empty root is still built.
      string rawContent = "";
      try
      {
        if (File.Exists(sEPF_I_InfoFile))
        {
          rawContent = File.ReadAllText(sEPF_I_InfoFile);
        }

        fromUncompleteXmlString(rawContent);
      }
      catch (Exception)
      {
      }
    }

    public void fromUncompleteXmlString(string sXml)
    {
      try
      {
        // the xml-tag is missing, even more the '<' couldnt be first. So we have to correct this.
        int index = sXml.IndexOf('<');
        string uxml;
        if(index >= 0)
          uxml = "<?xml version=\"1.0\" encoding=\"iso-8859-1\"?>"
                + "<file type=\"CXMLTag\">"
                + sXml.Substring(index)
                + "</file>";
        else
          uxml = "<?xml version=\"1.0\" encoding=\"iso-8859-1\"?>"
                + "<file type=\"CXMLTag\">"
                + "</file>";
        // Malformed fragments make this throw; the exception is swallowed.
        setXMLFromString(uxml);
      }
      catch (System.Exception )
      {
      }
    }

  }
}
