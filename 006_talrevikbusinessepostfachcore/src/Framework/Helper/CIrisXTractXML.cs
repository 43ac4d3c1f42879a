using System;
using System.Collections.Generic;
using System.Xml;

namespace talrevik.business.epostfach.core.Framework.Helper
{
  // ------------------------------------------------------------------
  //
  // CIrisXTractXML
  //
  // Beschreibung:
  //  kapselt das Lesen von IrisXTract-XML-Dateien in einem bestimmten Format.
  //
  // ------------------------------------------------------------------
  public class CIrisXTractXML : IDisposable
  {
    // ----------------------------------------------------------------------------------------------------------------------------
    //
    // Konstanten
    //  Beschreibung:
    //    Eine Menge von verschiedenen wichitgen Konstanten für die korrekten Tagbezeichnungen etc.
    //
    //
    // ----------------------------------------------------------------------------------------------------------------------------
    //
    // ROOT-Tag
    //
    private const string C_ROOT_TAG = "Root";

    //
    // REGIONS-Tag
    //    (enthält alle Regionen mit ihren Werten)
    //
    private const string C_REGIONS_TAG = "REGIONS";

    //
    // AZ-Tag
    //    (liefert die Aktenbezeichnung)
    //
    public const string C_AKTE_TAG = "AZ";

    // 
    // AZGegner-Tag
    //    (liefert die Gegneraktenbezeichnung)
    //
    public const string C_GEGNER_AKTE_TAG = "AZGegner";

    //
    // Datum-Tag
    //    (liefert das Datum einer Nachricht)
    //
    public const string C_DATUM_TAG = "Datum";


    //
    // BelegDatum-Tag
    //    (liefert das Datum des Posteingangs einer Nachricht, ausgenommen emai)
    //
    public const string C_BELEG_DATUM_TAG = "BelegDatum";

    //
    // Datei-Tag
    //    (liefert den Dateinamen)
    //
    public const string C_FILE_TAG = "Datei";

    //
    // Bemerkung-Tag
    //    (liefert die Bemerkung, hier wird auch das CC-Prefix abgelegt)
    //

    public const string C_BEMERKUNG_TAG = "Bemerkung";

    //
    // emailEmpfaenger-Tag
    //    (liefert ggf. die Empfängeradresse einer Email)
    //
    public const string C_EMPFAENGER_TAG = "emailEmpfaenger";

    //
    // emailSender-Tag
    //    (liefert ggf. die Absenderadresse einer Email)
    //
    public const string C_ABSENDER_TAG = "emailSender";

    //
    // Quelle-Tag
    //    (liefert ggf. die Quelle einer Nachricht)
    //

    public const string C_QUELLE_TAG = "Quelle";

    //
    // Schlagwort-Tag
    //    (liefert ggf. die Schlagwörter einer Nachricht)
    //

    public const string C_SCHLAGWORT_TAG = "Schlagwort";

    //
    // Rechnung-Tag
    //    (liefert ggf. die Rechnungsparameter)
    //
    public const string C_RECHNUNG_TAG = "Rechnung";

    //
    //
    // public members
    //
    //
    #region public
    public CIrisXTractXML()
    {
      // create members
      _mainXML = new CXMLTag();
      _dicValues = new Dictionary<string, string>();
    }

    //
    // loadFile()
    //
    //  Beschreibung:
    //   Lädt die übergebene Datei als IrisXTract-XML-Datei.
    //
    //  Parameter:
    //   1.) sFilename, der zu ladene Dateiname (mit Pfad)
    //
    // Bedeutung
    //  der Rückgabewert (BOOL):
    //     true     = Datei geladen und Werte übernommen
    //     false    = Datei konnte nicht geladen werden oder
    //                hat kein gültiges Root-Tag
    //
    public bool loadFile(string sFilename)
    {
      bool bResult = false;
      try
      {
        // bisherige Daten wegwerfen
        _mainXML.Dispose();
        _dicValues.Clear();

        // neue Daten einlesen
        _mainXML.loadFromFile(sFilename);

        // .. und verarbeiten
        if (_mainXML.TheContextNode.Name == C_ROOT_TAG)
        {
          remapValues(); // remap values in _dicValues
          bResult = true;
        }
        else
        {
          _mainXML.Dispose();
        }
      }
      catch (System.Exception)
      {
        _mainXML.Dispose();
        bResult = false;
      }
      return (bResult);
    }

    //
    // getValue()
    //
    //  Beschreibung:
    //   Ermöglicht das Lesen der zu den Feldern gehörenden Inhalte.
    //
    //  Parameter:
    //   1.) sKey, der Feldname als Schlüssel
    //   2.) sDefault, der Defaultwert
    //
    //  Rückgabewert:
    //   der Wert des Feldes angegebenen Feldes oder der Defaultwert
    //
    //
    public string getValue(string sKey, string sDefault = "")
    {
      string value = sDefault;
      try
      {
        if (_dicValues.ContainsKey(sKey))
        {
          value = _dicValues[sKey];
        }
      }
      catch (Exception)
      {
      }
      return (value);
    }
    #endregion

    //
    // private members
    //
    #region private
    // 
    // remapValues
    //
    // Beschreibung:
    //  definiert die interne Zuordnung der Regionen im IrisXTract einzelnen
    //  Schüsselpositionen im _dicValue.
    //
    private void remapValues()
    {
      foreach (XmlNode aXmlNode in _mainXML.TheContextNode.SelectSingleNode(C_REGIONS_TAG).ChildNodes)
      {
        string sKey = aXmlNode.Attributes["NAME"].Value;  // get the KEY-Value as given
        if (!_dicValues.ContainsKey(sKey))
        {
          XmlNode valueNode = aXmlNode.SelectSingleNode("VALUE"); // it is a child node: <Value>...</Value>
          if ((valueNode != null) && (valueNode.ChildNodes != null) && (valueNode.ChildNodes.Count > 0))
          {
            XmlNode textNode = valueNode.SelectSingleNode("TEXT"); // it is a child node: <Text>...</Text>
            if (textNode != null)
            {
              _dicValues.Add(sKey, textNode.InnerText.Trim());
            }
          }
        }
      }
    }

    //
    // Dispose
    //
    public void Dispose()
    {
      if (_mainXML != null)
        _mainXML.Dispose();
      _mainXML = null;
      if (_dicValues != null)
        _dicValues.Clear();
      _dicValues = null;
    }

    #endregion
    //
    // private members
    //
    //

    CXMLTag _mainXML;
    Dictionary<string, string> _dicValues;
  }
}
