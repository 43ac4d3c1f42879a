/*
 * Names the external dialogs and applications that can be called by string, and builds the list of
 * names registered as defined external calls once, in the static constructor. Only six of the
 * twelve names are added to that list: EAktenViewerApp, EPostkorbApp, RAPop3AccountManDlg,
 * FristenDlg, WiedervorlageDlg and openDocumentExtern.
 */
using System.Windows.Forms;
using System.Xml.Serialization;
using talrevik.business.epostfach.core.Framework;
using talrevik.business.epostfach.core.Framework.Helper;
using talrevik.business.epostfach.core.Framework.Interfaces;
using talrevik.business.epostfach.core.UILayer.Interfaces;
using talrevik.business.epostfach.core.UILayer;
using talrevik.business.epostfach.core.ServiceProvider.Interfaces;
using talrevik.business.epostfach.core.ServiceProvider.DataService;
using talrevik.business.epostfach.core.ApplicationLayer.Interfaces;
using talrevik.central.global.definitions;
using System.Collections.Generic;

namespace talrevik.business.epostfach.core.UILayer.Interfaces {
  public class IUIEPFExternalDialogDef {
    public const string ClassID = "UIEPFExternalDialog";

    public const string RAEAktenViewerApp = "EAktenViewerApp";
    public const string RAEPostkorbApp = "EPostkorbApp";
    public const string RAPop3AccountManDlg = "RAPop3AccountManDlg";
    public const string RAFristenDlg = "FristenDlg";
    public const string RAWiedervorlageDlg = "WiedervorlageDlg";
    public const string RATagesuebersichtDlg = "TagesübersichtDlg";
    public const string RANotizDlg = "NotizDlg";
    public const string RAEingangsrechnungDlg = "EingangsrechnungDlg";
    public const string RAVerfügungDlg = "VerfügungDlg";
    public const string RAGetWV = "GetWV";
    public const string RANeuDlg = "NeuDlg";
    public const string RAOpenDocExtern = "openDocumentExtern";

    /// <summary>
    /// Points to the same list object as _lstDefinedExternalCall, so a change made through either
    /// name is seen through both; it is a public field that code can also reassign.
    /// </summary>
    public static List<string> DefinedExternalCallList;
    private static List<string> _lstDefinedExternalCall;
    static IUIEPFExternalDialogDef() {
      if (_lstDefinedExternalCall == null) _lstDefinedExternalCall = new List<string>();
      _lstDefinedExternalCall.Add(RAEAktenViewerApp);
      _lstDefinedExternalCall.Add(RAEPostkorbApp);
      _lstDefinedExternalCall.Add(RAPop3AccountManDlg);
      _lstDefinedExternalCall.Add(RAFristenDlg);
      _lstDefinedExternalCall.Add(RAWiedervorlageDlg);
      _lstDefinedExternalCall.Add(RAOpenDocExtern);

      DefinedExternalCallList = _lstDefinedExternalCall;
    }
  }
}
