/*
 * Holds a set of placeholder variable names as public static strings, each being the field name
 * prefixed with "_BK_". The fields are static and not readonly, so every reader shares one value
 * and an assignment anywhere changes it for all.
 */
using galvolin.ui.wdm;
using galvolin.ui;

namespace galvolin.ui.wdm
{
  public class BKVar
  {
    public static string AKTENKURZBEZEICHNUNG = "_BK_AKTENKURZBEZEICHNUNG";
    public static string AKTENNUMMER = "_BK_AKTENNUMMER";
    public static string ADRESSNUMMER = "_BK_ADRESSNUMMER";
    public static string ANREDE = "_BK_ANREDE";
    public static string BETREFF = "_BK_BETREFF";
    public static string SACHBEARBEITER = "_BK_SACHBEARBEITER";
    public static string DATUM = "_BK_DATUM";
    public static string ADRESSE = "_BK_ADRESSE";
    public static string USTNR = "_BK_USTNR";
    public static string RECHNUNGSNUMMER = "_BK_RECHNUNGSNUMMER";
    public static string DURCHWAHL = "_BK_DURCHWAHL";
  }
}
