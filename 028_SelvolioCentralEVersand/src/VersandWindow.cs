/*
 * Drives the E-Versand dialog. Init builds a VersandWindowViewModel from aktenNr, adressNr,
 * gerichtskennzeichen and the attachment list, then trims the channel list by runtime settings.
 * Each grid row's combo filters its own channel list and preselects one, and its SelectionChanged
 * turns the chosen label into the Adressat's channel flags. CheckBeaVisibility enables or dims the
 * beA-only controls and the letter-module combos after selection, channel and attachment changes.
 * The OK handler checks and prepares the attachments, builds a body from RTF modules when none was
 * given, sends the selected addressees through one Send instance, optionally deletes the files and
 * closes with DialogResult true.
 */
using Infragistics.Controls.Editors;
using Infragistics.Windows;
using Infragistics.Windows.DataPresenter;
using Infragistics.Windows.DataPresenter.Events;
using Selvolio.beA.Export;
// galvolin.tvp declares an Absender and an Empfaenger of its own (xdomea); the beA ones are meant here.
using Absender = Selvolio.beA.Export.Absender;
using Empfaenger = Selvolio.beA.Export.Empfaenger;
using Selvolio.Central.Ui.Dialogs;
using Selvolio.Common.AssemblyResolveHelper;
// 031 (Selvolio.Central.Ui.Dialogs) has an AssemblyResolver too; the program's one is meant.
using AssemblyResolver = Selvolio.Common.AssemblyResolveHelper.AssemblyResolver;
// Refresh of a grid, from the office dialogs (044).
using ExtensionMethods = Selvolio.Office.Controls.ExtensionMethods;
using Selvolio.EAkte.Shared.Views.Controls;
using Selvolio.EAkte.Shared.Views.Model;
using Selvolio.RaComfoBox.View.Controls;
using Selvolio.Shared.View.Controls;
using galvolin.bu.dms.Data;
using galvolin.common.@out;
using galvolin.common.contracts;
using galvolin.common.ramain;
using galvolin.common.xptrace;
using galvolin.tvp;
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using System.Windows.Navigation;

namespace Selvolio.Central.EVersand
{
  public partial class VersandWindow : RaWindow
  {
    /// <summary>
    /// Trace channel for the dialog. Every Monitor call in this class sits behind a RADebugFlag
    /// check, so nothing is written unless debugging is switched on.
    /// </summary>
    private XPTrace xpTrace = new XPTrace("EVersandWindowViewModel", XPtraceAssemblyDebug.EVersand);
    /// <summary>
    /// BtnRefresh_Click replaces this model with a new instance, so handlers read it through the
    /// field each time rather than keeping their own reference.
    /// </summary>
    private VersandWindowViewModel vm;
    /// <summary>
    /// Subject passed in by the caller. When it is empty, the E-Brief, E-Mail and WebAkte sends
    /// fall back to each addressee's own Betreff.
    /// </summary>
    private string betreff = string.Empty;
    /// <summary>
    /// True when no body text was passed in. The OK handler then assembles the body from the
    /// Kurzbrief and Grussformel RTF modules and prefixes each addressee's Anrede. If that produces
    /// nothing, the OK handler sets it back to false.
    /// </summary>
    private bool createBodyText;
    /// <summary>
    /// Plain-text body. It is either the caller's text or the text assembled from the RTF modules
    /// on OK.
    /// </summary>
    private string bodyText = string.Empty;
    /// <summary>
    /// HTML form of the assembled body. It is filled only when the eMailHtmlBody profile flag is
    /// set and is used only for E-Mail and Mein Recht App.
    /// </summary>
    private string bodyHTML = string.Empty;
    /// <summary>
    /// Set by each row combo's Loaded handler and cleared once the last row has loaded. While it is
    /// true, SelectionChanged neither ticks the row's Selected box nor calls CheckBeaVisibility, so
    /// preselection during loading does not count as a user choice.
    /// </summary>
    private bool firstLoad;
    /// <summary>
    /// Counts row-combo Loaded events and starts at 1. With three records, the first two loads
    /// raise it to 2 and then 3, and the third load sees 3 &gt;= 3 and runs CheckBeaVisibility. It
    /// is never reset, so any later Loaded event runs the check at once.
    /// </summary>
    private int LoadCounter = 1;
    /// <summary>
    /// Read once in Init, and only when setting 695 contains "D". It decides whether the Online
    /// Mandantenkonto or the WebAkte channel is offered.
    /// </summary>
    private bool isOnlineMandantenkonto;
    /// <summary>
    /// Stays null when the nine-argument constructor is used. For that reason Init tests it for
    /// null and CheckBeaVisibility reads Priority through ?.
    /// </summary>
    private StartParams startParams;

    /// <summary>
    /// Entry point driven by a StartParams object. The body may come from a file, and the
    /// parameters are kept before Init runs so that Init can apply LockRecipient and Priority.
    /// </summary>
    public VersandWindow(StartParams startParameter)
    {
      this.startParams = startParameter;
      // An existing BodyFile wins over any BodyText already in the parameters. Its content is
      // written back into the same StartParams object.
      if (!string.IsNullOrEmpty(this.startParams.BodyFile) && File.Exists(this.startParams.BodyFile))
        this.startParams.BodyText = File.ReadAllText(this.startParams.BodyFile);
      // Only the two exact spellings "##br##" and "##BR##" become line breaks. For example,
      // "Hallo##br##Gruß" turns into two lines, while a mixed-case marker stays in the text.
      if (!string.IsNullOrEmpty(this.startParams.BodyText))
        this.startParams.BodyText = this.startParams.BodyText.Replace("##br##", Environment.NewLine).Replace("##BR##", Environment.NewLine);
      this.Init(this.startParams.AktenNr, this.startParams.AdressNr, this.startParams.Gerichtskennzeichen, this.startParams.DocumentList, this.startParams.DeleteFiles, this.startParams.Subject, this.startParams.BodyText, this.startParams.Title, this.startParams.AnspList);
    }

    /// <summary>
    /// Leaves startParams null, so Init skips recipient locking and fixed priority, and the
    /// priority combo follows CheckBeaVisibility alone.
    /// </summary>
    public VersandWindow(
      string aktenNr,
      int adressNr,
      string gerichtskennzeichen,
      List<Anlage> fileList,
      bool deleteFiles,
      string subject,
      string bodyText,
      string title,
      List<int> anspList)
    {
      this.Init(aktenNr, adressNr, gerichtskennzeichen, fileList, deleteFiles, subject, bodyText, title, anspList);
    }

    /// <summary>
    /// The explicit arguments supply the data. The StartParams object is used only for
    /// LockRecipient and Priority in Init and Priority in CheckBeaVisibility; its BodyFile and
    /// BodyText are not read here.
    /// </summary>
    public VersandWindow(
      string aktenNr,
      int adressNr,
      string gerichtskennzeichen,
      List<Anlage> fileList,
      bool deleteFiles,
      string subject,
      string bodyText,
      string title,
      List<int> anspList,
      StartParams startParameter)
    {
      this.startParams = startParameter;
      this.Init(aktenNr, adressNr, gerichtskennzeichen, fileList, deleteFiles, subject, bodyText, title, anspList);
    }

    /// <summary>
    /// Shared setup for all constructors. InitializeComponent must run before any named control is
    /// touched, the view model must exist before its lists are checked, and DataContext is assigned
    /// only after the addressee and channel lists have been trimmed.
    /// </summary>
    private void Init(
      string aktenNr,
      int adressNr,
      string gerichtskennzeichen,
      List<Anlage> fileList,
      bool deleteFiles,
      string subject,
      string bodyText,
      string title,
      List<int> anspList)
    {
      // The wait cursor covers the whole setup. The missing-sender message box below does not
      // abort Init.
      this.Cursor = Cursors.Wait;
      this.InitializeComponent();
      AssemblyResolver.Init();
      this.WindowStartupLocation = WindowStartupLocation.CenterOwner;
      // The view model builds the addressee, sender, priority and channel lists from these
      // arguments.
      this.vm = new VersandWindowViewModel(aktenNr, adressNr, gerichtskennzeichen, fileList, anspList);
      // With no beA sender available, the Bea flag is cleared on every addressee so none starts on
      // beA. The row combos also drop "beA" from their lists in this case.
      if (this.vm.Absenderliste.Count == 0)
      {
        RARuntime.Instance.RAMsgBoxEx("Es ist noch kein beA Benutzer mit dem Anredeschlüssel \"Rechtsanwalt\", \"Rechtsanwältin\" bzw. \"Anwaltskanzlei\" hinterlegt.", "Hinweis", System.Windows.Forms.MessageBoxButtons.OK);
        this.vm.AdressatenListe.ForEach((Action<Adressat>) (x => x.Bea = false));
      }
      if (this.startParams != null)
      {
        // Reduces the grid to at most one addressee: the last selected one, otherwise the last one
        // whose Adressnummer equals adressNr. If neither exists, the list is left empty.
        if (this.startParams.LockRecipient)
        {
          Adressat adressat = this.vm.AdressatenListe.Where<Adressat>((Func<Adressat, bool>) (x => x.IsSelected)).LastOrDefault<Adressat>();
          if (adressat == null)
            adressat = this.vm.AdressatenListe.Where<Adressat>((Func<Adressat, bool>) (x => x.Adressnummer == adressNr)).LastOrDefault<Adressat>();
          this.vm.AdressatenListe.Clear();
          if (adressat != null)
            this.vm.AdressatenListe.Add(adressat);
        }
        // A fixed priority selects the matching key's position in Prioritaetenliste and locks the
        // combo. A key that is not in the list gives index -1, so nothing is selected.
        // CheckBeaVisibility checks Priority again so that it does not re-enable the combo.
        if (!string.IsNullOrEmpty(this.startParams.Priority))
        {
          this.cmbBeaEilt.IsEditable = false;
          this.cmbBeaEilt.SelectedIndex = this.vm.Prioritaetenliste.Keys.ToList<string>().IndexOf(this.startParams.Priority);
          ((Control) this.cmbBeaEilt).IsEnabled = false;
        }
      }
      // Binding happens after the trimming above, so the grid never shows the removed addressees.
      this.DataContext = (object) this.vm;
      this.vm.DeleteFiles = deleteFiles;
      this.bodyText = bodyText;
      // Null and empty are treated alike: either one means the body is assembled from modules on
      // OK.
      this.createBodyText = string.IsNullOrEmpty(bodyText);
      this.betreff = subject;
      if (!string.IsNullOrEmpty(title))
        this.Title = "E-Versand (" + title + ")";
      // A caller-supplied body makes the letter modules pointless, so their combos are disabled
      // and dimmed. CheckBeaVisibility re-enables them only while createBodyText is true.
      if (!this.createBodyText)
      {
        ((UIElement) this.cmbKurzbriefnummer).IsEnabled = false;
        this.lblKurzbriefNr.Opacity = 0.2;
        ((UIElement) this.cmbGrussformel).IsEnabled = false;
        this.lblGrussformel.Opacity = 0.2;
      }
      if (this.vm.Anlagenliste != null)
        this.lblAttachmentCount.Text = this.vm.Anlagenliste.Count<Anlage>().ToString();
      // When setting 695 contains "D", the Global.ini key E-Workflow/Mandantenkonto equal to "J"
      // (compared after ToUpper) keeps "Online Mandantenkonto" and drops "WebAkte"; otherwise the
      // reverse applies. Without "D", "Online Mandantenkonto" is always removed.
      if (RARuntime.Instance.RADatDollar(695).Contains("D"))
      {
        this.isOnlineMandantenkonto = RARuntime.Instance.RAGetProfile("E-Workflow", "Mandantenkonto", "N", RARuntime.Instance.RAPlatz.sPoolPath + "\\Benutzer\\Global.ini").ToUpper() == "J";
        if (this.isOnlineMandantenkonto)
          this.vm.VersandwegList.Remove("WebAkte");
        else
          this.vm.VersandwegList.Remove("Online Mandantenkonto");
      }
      else
        this.vm.VersandwegList.Remove("Online Mandantenkonto");
      // "OfA" stays in the channel list only while setting 693 contains "M".
      if (!RARuntime.Instance.RADatDollar(693).Contains("M"))
        this.vm.VersandwegList.Remove("OfA");
      // The suggestion combo gets its own List copy of the trimmed channel labels. The string
      // instances are the same ones that the row combos use.
      this.cmbVorschlagsliste.ItemsSource = this.vm.VersandwegList.ToList<string>();
      // UseSubdirs in 32eloakt.ini.neu defaults to the opposite of CheckSelvolio1. When it is
      // false, the subfolder row is hidden and the window shrinks by 25 units to close the gap.
      string str = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath) + "benutzer\\32eloakt.ini.neu";
      if (!RARuntime.Instance.RAGetProfileBoolean("Allgemein", "UseSubdirs", !this.CheckSelvolio1(), str))
      {
        this.BeaUnterordnerStackpanel.Visibility = Visibility.Collapsed;
        this.Height -= 25.0;
      }
      this.Cursor = Cursors.Arrow;
      if (!this.xpTrace.RADebugFlag())
        return;
      this.xpTrace.Monitor("EVersand", "Laden beendet");
    }

    /// <summary>
    /// Restores the last used Grussformel from the user's RAWORD.INI. The OK handler stores the
    /// second tab-separated part of the combo's SelectedValue, and this handler picks the first row
    /// whose column 3 ends with that text. A selection that already exists is kept.
    /// </summary>
    private void cmbGrussformel_Loaded(object sender, RoutedEventArgs e)
    {
      try
      {
        if (this.cmbGrussformel.SelectedIndex >= 0)
          return;
        string iniPath = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath) + "Benutzer\\" + RARuntime.Instance.RABenutzer.lNummer.ToString() + "\\RAWORD.INI";
        string dummy = RARuntime.Instance.RAGetProfile("E-Versand", "Grussformel", "", iniPath);
        if (string.IsNullOrEmpty(dummy))
          return;
        // FirstOrDefault returns null when no row matches, which leaves the combo without a
        // selection. Errors here are only traced.
        this.cmbGrussformel.SelectedItem = this.cmbGrussformel.DisplayEntries.DefaultView.Cast<DataRowView>().FirstOrDefault<DataRowView>((Func<DataRowView, bool>) (a => a.Row.ItemArray[3].ToString().EndsWith(dummy)));
      }
      catch (Exception ex)
      {
        if (!this.xpTrace.RADebugFlag())
          return;
        this.xpTrace.Monitor("EVersand", "GrussformelLoaded", ex.Message);
      }
    }

    /// <summary>
    /// Any click in the grid hides the error banner that the OK handler shows.
    /// </summary>
    private void Grid_MouseDown(object sender, MouseButtonEventArgs e)
    {
      this.lblFehlermeldung.Visibility = Visibility.Collapsed;
    }

    /// <summary>
    /// Shared click handler for the grid's check boxes, told apart by control Name. It walks up to
    /// the CellValuePresenter to reach the row's Adressat. Only a change in selection re-runs
    /// CheckBeaVisibility; the beA box only sets the flag, and other names are ignored.
    /// </summary>
    private void RaCheckBox_Click_1(object sender, RoutedEventArgs e)
    {
      RaCheckBox ichecked = sender as RaCheckBox;
      Adressat adressat = ((CellValuePresenter) Utilities.GetAncestorFromType((DependencyObject) ichecked, typeof (CellValuePresenter), false)).Record.DataItem as Adressat;
      switch (((FrameworkElement) ichecked).Name)
      {
        case "chkSelected":
          // Reads IsChecked.Value, so the box must be two-state; a null IsChecked would throw.
          adressat.IsSelected = ichecked.IsChecked.Value;
          this.CheckBeaVisibility();
          break;
        case "chkbeA":
          adressat.Bea = ichecked.IsChecked.Value;
          break;
      }
    }

    /// <summary>
    /// Turns the label chosen in a row's channel combo into the Adressat's flags and the lock icon.
    /// The Selected check box and the lock image are both found inside the row's first cell.
    /// Outside the initial load, choosing a known label ticks the row and an unknown or empty one
    /// unticks it.
    /// </summary>
    private void RaComboBoxExVersandweg_SelectionChanged(object sender, Infragistics.Controls.Editors.SelectionChangedEventArgs e)
    {
      try
      {
        RaComboBoxEx combobox = sender as RaComboBoxEx;
        DataRecord record = ((CellValuePresenter) Utilities.GetAncestorFromType((DependencyObject) combobox, typeof (CellValuePresenter), false)).Record;
        Adressat dataItem = record.DataItem as Adressat;
        RaCheckBox selectedCheckBox = Utilities.GetDescendantFromType((DependencyObject) CellValuePresenter.FromCell(record.Cells[0]), typeof (RaCheckBox), true) as RaCheckBox;
        Image lockImage = Utilities.GetDescendantFromType((DependencyObject) CellValuePresenter.FromCell(record.Cells[0]), typeof (Image), true) as Image;
        if (!this.firstLoad)
          selectedCheckBox.IsChecked = new bool?(true);
        // The listed channel flags are cleared first so that exactly one is set from the combo
        // text below.
        dataItem.EMail = false;
        dataItem.EMailPDF = false;
        dataItem.EMailOriginal = false;
        dataItem.EBrief = false;
        dataItem.EBriefPDF = false;
        dataItem.EBriefOriginal = false;
        dataItem.Bea = false;
        dataItem.Webakte = false;
        dataItem.RaApp = false;
        dataItem.EGVP = false;
        dataItem.EMandantenAkte = false;
        dataItem.MeinRechtApp = false;
        switch (combobox.Text)
        {
          case "E-Brief":
            dataItem.EBrief = true;
            break;
          case "E-Mail":
            dataItem.EMail = true;
            break;
          case "beA":
            dataItem.Bea = true;
            break;
          case "EGVP":
            dataItem.EGVP = true;
            break;
          case "WebAkte":
            dataItem.Webakte = true;
            break;
          case "OfA":
            dataItem.OfficeApp = true;
            break;
          case "Online Mandantenkonto":
            dataItem.EMandantenAkte = true;
            break;
          case "Mein Recht App":
            dataItem.MeinRechtApp = true;
            break;
          default:
            if (!this.firstLoad)
              selectedCheckBox.IsChecked = new bool?(false);
            break;
        }
        // Only the channel that was preselected at load (stored in Versandweg) inherits the
        // addressee's stored encryption. For example, an addressee with Channel
        // EMailPasswordEncryption and Versandweg "E-Mail" gets a closed lock and Encrypted true
        // for "E-Mail", and an open lock with Encrypted false after switching to "beA". Empty text
        // removes the icon.
        if (combobox.Text == dataItem.Versandweg)
        {
          switch (dataItem.Channel)
          {
            case CommunicationChannel.ChannelType.EMailStandardEncryption:
            case CommunicationChannel.ChannelType.EMailPasswordEncryption:
            case CommunicationChannel.ChannelType.EBriefStandardEncryption:
            case CommunicationChannel.ChannelType.EBriefPasswordEncryption:
            case CommunicationChannel.ChannelType.EMailAdobeEncryption:
            case CommunicationChannel.ChannelType.EBriefAdobeEncryption:
            case CommunicationChannel.ChannelType.MeinRechtAppStandardEncryption:
            case CommunicationChannel.ChannelType.MeinRechtAppPasswordEncryption:
            case CommunicationChannel.ChannelType.MeinRechtAppAdobeEncryption:
              lockImage.Source = (ImageSource) new BitmapImage(new Uri("../Resources/Schloss_zu.png", UriKind.Relative));
              dataItem.Encrypted = true;
              break;
            default:
              lockImage.Source = (ImageSource) new BitmapImage(new Uri("../Resources/Schloss_auf.png", UriKind.Relative));
              dataItem.Encrypted = false;
              break;
          }
        }
        else if (string.IsNullOrEmpty(combobox.Text))
          lockImage.Source = (ImageSource) null;
        else
        {
          lockImage.Source = (ImageSource) new BitmapImage(new Uri("../Resources/Schloss_auf.png", UriKind.Relative));
          dataItem.Encrypted = false;
        }
        // During the initial load the visibility check is deferred. The Loaded handler runs it
        // once the counter reaches the record count.
        if (this.firstLoad)
          return;
        this.CheckBeaVisibility();
      }
      catch (Exception ex)
      {
        if (!this.xpTrace.RADebugFlag())
          return;
        this.xpTrace.Monitor("EVersand", "VersandwegChanged", ex.Message);
      }
    }

    /// <summary>
    /// Runs once for each row's channel combo. It builds that row's choice list from
    /// vm.VersandwegList minus the channels this addressee cannot use, then preselects a channel
    /// from the addressee's flags and records the label in Versandweg.
    /// </summary>
    private void XamComboEditorVersandweg_Loaded(object sender, RoutedEventArgs e)
    {
      try
      {
        // Raised before SelectedIndex is set below, so the SelectionChanged this triggers does not
        // tick the row or run the visibility check.
        this.firstLoad = true;
        RaComboBoxEx raComboBoxEx = sender as RaComboBoxEx;
        CellValuePresenter cellValuePresenter = (CellValuePresenter) Utilities.GetAncestorFromType((DependencyObject) raComboBoxEx, typeof (CellValuePresenter), false);
        Adressat dataItem = cellValuePresenter.Record.DataItem as Adressat;
        // Returning here also skips the LoadCounter increment for this row.
        if (this.vm.VersandwegList == null)
          return;
        List<string> list = this.vm.VersandwegList.ToList<string>();
        if (dataItem != null)
        {
          // Basic filters: with no sender list there is no "beA". Without BeaId there is no "beA"
          // or "EGVP". Without EMailAdresse there is no "E-Mail" or "E-Brief".
          if (this.vm.Absenderliste.Count == 0)
            list = list.Where<string>((Func<string, bool>) (s => s != "beA")).ToList<string>();
          if (string.IsNullOrEmpty(dataItem.BeaId))
            list = list.Where<string>((Func<string, bool>) (s => s != "beA" && s != "EGVP")).ToList<string>();
          if (string.IsNullOrEmpty(dataItem.EMailAdresse))
            list = list.Where<string>((Func<string, bool>) (s => s != "E-Mail" && s != "E-Brief")).ToList<string>();
          // "OfA" survives only when setting 693 contains "M" and the addressee's Channel is
          // OfficeApp.
          if (RARuntime.Instance.RADatDollar(693).Contains("M"))
          {
            if (dataItem.Channel != CommunicationChannel.ChannelType.OfficeApp)
              list = list.Where<string>((Func<string, bool>) (s => s != "OfA")).ToList<string>();
          }
          else
            list = list.Where<string>((Func<string, bool>) (s => s != "OfA")).ToList<string>();
          // "Online Mandantenkonto" survives only when setting 695 contains "D",
          // isOnlineMandantenkonto is true and the Channel is EMandantenAkte.
          if (RARuntime.Instance.RADatDollar(695).Contains("D"))
          {
            if (this.isOnlineMandantenkonto)
            {
              if (dataItem.Channel != CommunicationChannel.ChannelType.EMandantenAkte)
                list = list.Where<string>((Func<string, bool>) (s => s != "Online Mandantenkonto")).ToList<string>();
            }
            else
              list = list.Where<string>((Func<string, bool>) (s => s != "Online Mandantenkonto")).ToList<string>();
          }
          else
            list = list.Where<string>((Func<string, bool>) (s => s != "Online Mandantenkonto")).ToList<string>();
          // "WebAkte" is always removed in online-Mandantenkonto mode. Otherwise it is kept only
          // for addressees whose Channel is WebAkte.
          if (RARuntime.Instance.RADatDollar(695).Contains("D"))
          {
            if (this.isOnlineMandantenkonto)
              list = list.Where<string>((Func<string, bool>) (s => s != "WebAkte")).ToList<string>();
            else if (dataItem.Channel != CommunicationChannel.ChannelType.WebAkte)
              list = list.Where<string>((Func<string, bool>) (s => s != "WebAkte")).ToList<string>();
          }
          else if (dataItem.Channel != CommunicationChannel.ChannelType.WebAkte)
            list = list.Where<string>((Func<string, bool>) (s => s != "WebAkte")).ToList<string>();
          // "Mein Recht App" is kept only for the four MeinRechtApp channel types. For example, an
          // addressee with an e-mail address, no BeaId and Channel WebAkte, with setting 695
          // lacking "D", keeps only E-Brief, E-Mail and WebAkte among the labels handled here.
          if (dataItem.Channel != CommunicationChannel.ChannelType.MeinRechtAppAdobeEncryption && dataItem.Channel != CommunicationChannel.ChannelType.MeinRechtAppNoEncryption && (dataItem.Channel != CommunicationChannel.ChannelType.MeinRechtAppPasswordEncryption && dataItem.Channel != CommunicationChannel.ChannelType.MeinRechtAppStandardEncryption))
            list = list.Where<string>((Func<string, bool>) (s => s != "Mein Recht App")).ToList<string>();
          raComboBoxEx.ItemsSource = list;
          // Preselection follows a fixed order: E-Brief, E-Mail, beA, OfA, Online Mandantenkonto,
          // Mein Recht App, WebAkte, EGVP. The first, second and sixth also need an e-mail
          // address. If the label was filtered out above, IndexOf yields -1 and nothing is
          // selected, but Versandweg still records the label. With no flag set, Versandweg keeps
          // its earlier value.
          if (dataItem.EBrief && !string.IsNullOrEmpty(dataItem.EMailAdresse))
          {
            raComboBoxEx.SelectedIndex = list.IndexOf("E-Brief");
            dataItem.Versandweg = "E-Brief";
          }
          else if (dataItem.EMail && !string.IsNullOrEmpty(dataItem.EMailAdresse))
          {
            raComboBoxEx.SelectedIndex = list.IndexOf("E-Mail");
            dataItem.Versandweg = "E-Mail";
          }
          else if (dataItem.Bea)
          {
            raComboBoxEx.SelectedIndex = list.IndexOf("beA");
            dataItem.Versandweg = "beA";
          }
          else if (dataItem.OfficeApp)
          {
            raComboBoxEx.SelectedIndex = list.IndexOf("OfA");
            dataItem.Versandweg = "OfA";
          }
          else if (dataItem.EMandantenAkte)
          {
            raComboBoxEx.SelectedIndex = list.IndexOf("Online Mandantenkonto");
            dataItem.Versandweg = "Online Mandantenkonto";
          }
          else if (dataItem.MeinRechtApp && !string.IsNullOrEmpty(dataItem.EMailAdresse))
          {
            raComboBoxEx.SelectedIndex = list.IndexOf("Mein Recht App");
            dataItem.Versandweg = "Mein Recht App";
          }
          else if (dataItem.Webakte)
          {
            raComboBoxEx.SelectedIndex = list.IndexOf("WebAkte");
            dataItem.Versandweg = "WebAkte";
          }
          else if (dataItem.EGVP)
          {
            raComboBoxEx.SelectedIndex = list.IndexOf("EGVP");
            dataItem.Versandweg = "EGVP";
          }
          // Disabled addressees keep their preselection but cannot change channel.
          if (!dataItem.IsEnabled)
            ((UIElement) raComboBoxEx).IsEnabled = false;
        }
        // The last row's Loaded event finishes the load phase. Later changes then tick rows and
        // refresh the beA controls at once.
        if (this.LoadCounter >= ((DataPresenterBase) this.XamDataGridMandanten).Records.Count)
        {
          this.CheckBeaVisibility();
          this.firstLoad = false;
        }
        else
          ++this.LoadCounter;
      }
      catch (Exception ex)
      {
        if (!this.xpTrace.RADebugFlag())
          return;
        this.xpTrace.Monitor("EVersand", "VersandwegLoaded", ex.Message);
      }
    }

    /// <summary>
    /// Gives attachments the name the user assigned, which is Dateiname or otherwise Bemerkung.
    /// When that name differs from the file's base name, the file is copied into one new temp
    /// folder under the name passed through AdjustPath plus the original extension, and Dateipfad
    /// is switched to the copy. The source file stays where it was.
    /// </summary>
    private void RenameAttachments()
    {
      // One GUID-named folder serves every copy made in this call. It is created only when the
      // first copy is needed.
      string path2 = Path.GetTempPath() + "\\" + Guid.NewGuid().ToString("N").ToUpper();
      foreach (Anlage anlage in this.vm.Anlagenliste)
      {
        if (!string.IsNullOrEmpty(anlage.Dateiname))
        {
          if (Path.GetFileNameWithoutExtension(anlage.Dateipfad) != anlage.Dateiname)
          {
            Directory.CreateDirectory(path2);
            string path = Path.Combine(path2, Helper.AdjustPath(anlage.Dateiname) + Path.GetExtension(anlage.Dateipfad));
            int num = 0;
            // Clashes get a numbered suffix. For example, two attachments both named "Klage" from
            // .docx files become Klage.docx and Klage_1.docx.
            while (File.Exists(path))
            {
              ++num;
              path = Path.Combine(path2, Helper.AdjustPath(anlage.Dateiname) + "_" + num.ToString() + Path.GetExtension(anlage.Dateipfad));
            }
            File.Copy(anlage.Dateipfad, path);
            anlage.Dateipfad = path;
          }
        }
        else if (!string.IsNullOrEmpty(anlage.Bemerkung) && Path.GetFileNameWithoutExtension(anlage.Dateipfad) != anlage.Bemerkung)
        {
          Directory.CreateDirectory(path2);
          string path = Path.Combine(path2, Helper.AdjustPath(anlage.Bemerkung) + Path.GetExtension(anlage.Dateipfad));
          int num = 0;
          while (File.Exists(path))
          {
            ++num;
            path = Path.Combine(path2, Helper.AdjustPath(anlage.Bemerkung) + "_" + num.ToString() + Path.GetExtension(anlage.Dateipfad));
          }
          File.Copy(anlage.Dateipfad, path);
          anlage.Dateipfad = path;
        }
      }
    }

    /// <summary>
    /// Runs only when Anlagenstempel is set. Each non-PDF that the converter supports is turned
    /// into a PDF with the same base name in the same folder, which is the temp folder for renamed
    /// attachments. Every PDF is then stamped with its Bemerkung using 32WWDRCK.INI from the data
    /// path. Failures are only traced, and the attachment is sent as it is.
    /// </summary>
    private void ConvertAttachments()
    {
      string resultPath = Path.Combine(RARuntime.Instance.RAPlatz.sDatPath, "Benutzer", "32WWDRCK.INI");
      foreach (Anlage anlage in this.vm.Anlagenliste)
      {
        if (Path.GetExtension(anlage.Dateipfad).ToUpper() != ".PDF")
        {
          if (FileConversion.ConversionSupported(anlage.Dateipfad, PreviewType.PDF))
          {
            using (FileConversion fileConversion = new FileConversion())
            {
              fileConversion.PDFSpecification = PDFSpecification.Default;
              // A non-empty return from Convert counts as success. Only then does Dateipfad move
              // to the new .PDF, so unsupported or failed files keep their original format.
              if (!string.IsNullOrEmpty(fileConversion.Convert(anlage.Dateipfad, Path.Combine(Path.GetDirectoryName(anlage.Dateipfad), Path.GetFileNameWithoutExtension(anlage.Dateipfad) + ".PDF"), PreviewType.PDF)))
                anlage.Dateipfad = Path.Combine(Path.GetDirectoryName(anlage.Dateipfad), Path.GetFileNameWithoutExtension(anlage.Dateipfad) + ".PDF");
              else if (this.xpTrace.RADebugFlag(XPtraceSysDebug.Error))
                this.xpTrace.Monitor("EVersand", "ConvertToPDF", "failed");
            }
          }
          else if (this.xpTrace.RADebugFlag())
            this.xpTrace.Monitor("EVersand", "ConvertToPDF", "not supported: " + Path.GetExtension(anlage.Dateipfad));
        }
        // Stamping covers both converted and original PDFs. A false result from StampIt leaves the
        // file unstamped and is traced only at error level.
        if (Path.GetExtension(anlage.Dateipfad).ToUpper() == ".PDF" && (!galvolin.tvp.Helper.StampIt(anlage.Dateipfad, resultPath, anlage.Bemerkung) && this.xpTrace.RADebugFlag(XPtraceSysDebug.Error)))
          this.xpTrace.Monitor("EVersand", "CreateStamp", "failed");
      }
    }

    /// <summary>
    /// Builds a separate list of Anlage objects for beA, leaving vm.Anlagenliste untouched. When
    /// stamping is on, a PDF is replaced by a sibling file with the same base name and one of the
    /// DoNotConvertBeaExt extensions. So a file that ConvertAttachments turned into a PDF reaches
    /// beA in its original form.
    /// </summary>
    private List<Anlage> GetBeaAttachmentList(bool createStamp)
    {
      string str1 = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath);
      string str2 = "Benutzer\\";
      int lnummer = RARuntime.Instance.RABenutzer.lNummer;
      string iniPath = str1 + str2 + lnummer.ToString() + "\\RAWORD.INI";
      // The extension list defaults to ".tif;.tiff;.xml;.json;.pkcs7" and can be overridden per
      // user in RAWORD.INI.
      string extensions = RARuntime.Instance.RAGetProfile("E-Versand", "DoNotConvertBeaExt", ".tif;.tiff;.xml;.json;.pkcs7", iniPath);
      List<Anlage> anlageList = new List<Anlage>();
      foreach (Anlage anlage in this.vm.Anlagenliste)
      {
        Anlage beaAnlage = new Anlage(anlage.Dateipfad, anlage.Dateiname, anlage.Bemerkung, anlage.Typ);
        if (createStamp && Path.GetExtension(anlage.Dateipfad).ToLower() == ".pdf")
        {
          // The loop does not stop at the first hit. For example, if both Bescheid.tif and
          // Bescheid.xml sit next to Bescheid.pdf, the later extension in the list wins and
          // Bescheid.xml is sent.
          foreach (string extension in extensions.Split(';'))
          {
            string originalPath = Path.Combine(Path.GetDirectoryName(anlage.Dateipfad), Path.GetFileNameWithoutExtension(anlage.Dateipfad) + extension);
            if (File.Exists(originalPath))
              beaAnlage.Dateipfad = originalPath;
          }
        }
        anlageList.Add(beaAnlage);
      }
      return anlageList;
    }

    /// <summary>
    /// OK handler. The order matters: it checks that the files exist, renames, optionally converts
    /// and stamps, checks the Online-Mandantenkonto limits, assembles the body, then sends each
    /// selected addressee, deletes files if requested and closes. Each early return leaves the
    /// dialog open with a message, but sends already made to earlier addressees stay done.
    /// </summary>
    private void RaWindowFooter_ButtonOkClick(object sender, EventArgs e)
    {
      try
      {
        List<Anlage> anlagen = this.vm.Anlagenliste;
        Func<Anlage, bool> predicate1 = (Func<Anlage, bool>) (x => !File.Exists(x.Dateipfad));
        // The first missing file shows an error and stops. Nothing has been renamed, converted or
        // sent at this point.
        foreach (Anlage anlage in anlagen.Where<Anlage>(predicate1))
        {
          this.Cursor = Cursors.Arrow;
          this.lblFehlermeldung.Visibility = Visibility.Visible;
          this.lblFehlermeldungWT.Text = "Die Datei '" + anlage.Dateipfad + "' konnte nicht gefunden werden.";
          return;
        }
        // Renaming runs before conversion, so converted PDFs are created next to the renamed
        // copies and carry the user's name.
        this.RenameAttachments();
        if (this.vm.Anlagenstempel)
          this.ConvertAttachments();
        foreach (Record record in (IEnumerable<Record>) ((DataPresenterBase) this.XamDataGridMandanten).Records)
        {
          Adressat dataItem = (Adressat) ((DataRecord) record).DataItem;
          // Online Mandantenkonto accepts only PDFs under 52428800 bytes (50 × 1024 × 1024). If
          // any attachment breaks that rule and a selected addressee's stored Channel is
          // EMandantenAkte, the whole send is stopped. The test uses the path containing ".pdf",
          // not its extension.
          if (this.vm.Anlagenliste.Count<Anlage>((Func<Anlage, bool>) (x => !x.Dateipfad.ToLower().Contains(".pdf") || new FileInfo(x.Dateipfad).Length >= 52428800L)) >= 1 && dataItem.IsSelected && dataItem.Channel == CommunicationChannel.ChannelType.EMandantenAkte)
          {
            string str = "<p>Für den Empfänger (" + dataItem.Anzeigename + ") wurde das Online-Mandantenkonto hinterlegt. Es können ausschließlich Dokumente im PDF-Format mit einer Größe von maximal 50 MB versandt werden. Die ausgewählten Anlagen entsprechen nicht diesen Vorgaben.</p>";
            Selvolio.Central.Ui.Dialogs.MessageDialog.Show("<html><head><meta http-equiv='content-type' content='text/html; charset=utf-8'><body style=\"font-family:Verdana;font-size:13pt;\">" + str + "</body><head></html>", "E-Versand Hinweis");
            return;
          }
        }
        // Per-user mail formatting from RAWORD.INI: whether to send HTML (default off), the font
        // name (default Arial) and the size in points (default 12).
        string iniPath = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath) + "Benutzer\\" + RARuntime.Instance.RABenutzer.lNummer.ToString() + "\\RAWORD.INI";
        bool profileBoolean = RARuntime.Instance.RAGetProfileBoolean("E-Versand", "eMailHtmlBody", false, iniPath);
        string profile1 = RARuntime.Instance.RAGetProfile("E-Versand", "eMailFontName", "Arial", iniPath);
        int profileInteger = RARuntime.Instance.RAGetProfileInteger("E-Versand", "eMailFontSize", 12, iniPath);
        // Assembles the body only when the caller supplied none. A single TextControl converts
        // both RTF modules into plain text and, if HTML mail is on, into HTML.
        if (this.createBodyText)
        {
          TXTextControl.TextControl textControl = new TXTextControl.TextControl();
          textControl.CreateControl();
          List<string> stringList = new List<string>();
          if (this.cmbKurzbriefnummer.SelectedItem != null)
          {
            string str1 = this.cmbKurzbriefnummer.SelectedItem.Row.ItemArray[2].ToString();
            string str2 = string.Empty;
            if (str1 != string.Empty)
            {
              // The module name comes from column 2 of the selected Kurzbrief row. It is looked
              // for in six places: the folder given by setting 236, TEXT and STANDARD under the
              // pool path, then the same three under the data path. The first existing file wins.
              stringList.Clear();
              stringList.Add(RARuntime.Instance.RAPlatz.sPoolPath.ToUpper() + "\\" + RARuntime.Instance.RAAddBackSlash((RARuntime.Instance.get_RADat(236) + str1 + ".rtf")));
              stringList.Add(RARuntime.Instance.RAPlatz.sPoolPath.ToUpper() + "\\TEXT\\" + str1 + ".rtf");
              stringList.Add(RARuntime.Instance.RAPlatz.sPoolPath.ToUpper() + "\\STANDARD\\" + str1 + ".rtf");
              stringList.Add(RARuntime.Instance.RAPlatz.sDatPath.ToUpper() + "\\" + RARuntime.Instance.RAAddBackSlash((RARuntime.Instance.get_RADat(236) + str1 + ".rtf")));
              stringList.Add(RARuntime.Instance.RAPlatz.sDatPath.ToUpper() + "\\TEXT\\" + str1 + ".rtf");
              stringList.Add(RARuntime.Instance.RAPlatz.sDatPath.ToUpper() + "\\STANDARD\\" + str1 + ".rtf");
              foreach (string source in stringList)
              {
                if (File.Exists(source))
                {
                  str2 = source;
                  break;
                }
              }
              if (!string.IsNullOrEmpty(str2))
              {
                // The Kurzbrief text starts the body after a leading newline and replaces whatever
                // bodyText held. The HTML version is produced from the same loaded document.
                FileStream fileStream = new FileStream(str2, FileMode.OpenOrCreate);
                textControl.Load((Stream) fileStream, TXTextControl.StreamType.RichTextFormat);
                string text1 = string.Empty;
                textControl.Save(out text1, TXTextControl.StringStreamType.PlainText);
                this.bodyText = Environment.NewLine + text1;
                if (profileBoolean)
                {
                  textControl.Save(out text1, TXTextControl.StringStreamType.HTMLFormat);
                  this.bodyHTML = text1;
                }
                fileStream.Close();
              }
              else if (this.xpTrace.RADebugFlag())
                this.xpTrace.Monitor("EVersand", "Kurzbrief", "RTF-Datei in keinem Verzeichnis gefunden");
            }
          }
          if (this.cmbGrussformel.SelectedItem != null)
          {
            // The Grussformel follows the same six-folder lookup as the Kurzbrief.
            string str1 = this.cmbGrussformel.SelectedItem.Row.ItemArray[2].ToString();
            string str2 = string.Empty;
            if (str1 != string.Empty)
            {
              stringList.Clear();
              stringList.Add(RARuntime.Instance.RAPlatz.sPoolPath.ToUpper() + "\\" + RARuntime.Instance.RAAddBackSlash((RARuntime.Instance.get_RADat(236) + str1 + ".rtf")));
              stringList.Add(RARuntime.Instance.RAPlatz.sPoolPath.ToUpper() + "\\TEXT\\" + str1 + ".rtf");
              stringList.Add(RARuntime.Instance.RAPlatz.sPoolPath.ToUpper() + "\\STANDARD\\" + str1 + ".rtf");
              stringList.Add(RARuntime.Instance.RAPlatz.sDatPath.ToUpper() + "\\" + RARuntime.Instance.RAAddBackSlash((RARuntime.Instance.get_RADat(236) + str1 + ".rtf")));
              stringList.Add(RARuntime.Instance.RAPlatz.sDatPath.ToUpper() + "\\TEXT\\" + str1 + ".rtf");
              stringList.Add(RARuntime.Instance.RAPlatz.sDatPath.ToUpper() + "\\STANDARD\\" + str1 + ".rtf");
              foreach (string source in stringList)
              {
                if (File.Exists(source))
                {
                  str2 = source;
                  break;
                }
              }
              if (!string.IsNullOrEmpty(str2))
              {
                FileStream fileStream = new FileStream(str2, FileMode.OpenOrCreate);
                textControl.Load((Stream) fileStream, TXTextControl.StreamType.RichTextFormat);
                string text1 = string.Empty;
                textControl.Save(out text1, TXTextControl.StringStreamType.PlainText);
                // The Grussformel is appended after a newline in plain text and after "<br>" in
                // HTML. If no Kurzbrief was found, the greeting alone forms the body.
                this.bodyText = this.bodyText + Environment.NewLine + text1;
                if (profileBoolean)
                {
                  textControl.Save(out text1, TXTextControl.StringStreamType.HTMLFormat);
                  this.bodyHTML = this.bodyHTML + "<br>" + text1;
                }
                fileStream.Close();
              }
              else if (this.xpTrace.RADebugFlag())
                this.xpTrace.Monitor("EVersand", "Grussformel", "RTF-Datei in keinem Verzeichnis gefunden");
            }
          }
          textControl.Dispose();
          // Remembers the choices for the next dialog. The part after the first tab of
          // SelectedValue is stored, for example "A\tB" stores "B", and the Loaded handlers match
          // it with EndsWith on column 3. No selection or no tab stores an empty value.
          if (this.cmbKurzbriefnummer.SelectedValue != null)
          {
            string[] strArray = Regex.Split(this.cmbKurzbriefnummer.SelectedValue.ToString(), "\\t");
            if (strArray.Count<string>() > 1)
              RARuntime.Instance.RAPutProfile("E-Versand", "Kurzbriefbaustein", strArray[1], iniPath);
            else
              RARuntime.Instance.RAPutProfile("E-Versand", "Kurzbriefbaustein", "", iniPath);
          }
          else
            RARuntime.Instance.RAPutProfile("E-Versand", "Kurzbriefbaustein", "", iniPath);
          if (this.cmbGrussformel.SelectedValue != null)
          {
            string[] strArray = Regex.Split(this.cmbGrussformel.SelectedValue.ToString(), "\\t");
            if (strArray.Count<string>() > 1)
              RARuntime.Instance.RAPutProfile("E-Versand", "Grussformel", strArray[1], iniPath);
            else
              RARuntime.Instance.RAPutProfile("E-Versand", "Grussformel", "", iniPath);
          }
          else
            RARuntime.Instance.RAPutProfile("E-Versand", "Grussformel", "", iniPath);
          // If neither module produced text, createBodyText is switched off, so mail bodies are
          // sent without an Anrede prefix.
          if (string.IsNullOrEmpty(this.bodyText))
            this.createBodyText = false;
        }
        // adressatList gathers the addressees handled without error; an empty list means no
        // recipient was selected. flag turns true after the first successful WebAkte upload, which
        // is then not repeated for later addressees.
        List<Adressat> adressatList = new List<Adressat>();
        Send eVersandSender = new Send();
        bool flag = false;
        // Each selected addressee runs through every channel branch below; normally exactly one
        // flag is set. An exception for one addressee shows its message and stops the loop.
        // Earlier sends stay done, the files are not deleted and the dialog remains open.
        foreach (DataRecord dataRecord in (IEnumerable<Record>) ((DataPresenterBase) this.XamDataGridMandanten).Records)
        {
          this.Cursor = Cursors.Wait;
          Adressat adressat = (Adressat) dataRecord.DataItem;
          if (adressat.IsSelected)
          {
            try
            {
              // With an empty sender list the beA branch is skipped without a message.
              if (adressat.Bea && this.vm.Absenderliste.Count > 0)
              {
                if (this.cmbAbsender.SelectedValue == null)
                {
                  this.lblFehlermeldung.Visibility = Visibility.Visible;
                  this.lblFehlermeldungWT.Text = "Kein beA Absender ausgewählt";
                  return;
                }
                // Writes an ExcludeFromOCR tag into each PDF bound for beA: "0" when OCR is
                // chosen, otherwise "1".
                List<Anlage> anlagen1 = this.GetBeaAttachmentList(this.vm.Anlagenstempel);
                foreach (Anlage anlage in anlagen1)
                {
                  if (Path.GetExtension(anlage.Dateipfad).ToLower() == ".pdf")
                    FileConversion.SetStringTagIntoFile(anlage.Dateipfad, "ExcludeFromOCR", this.rbOCR.IsChecked.Value ? "0" : "1");
                }
                // The sender is matched by BEAID against the combo's SelectedValue. First throws
                // when nothing matches, and the catch below shows that as the error text.
                Absender absender = this.vm.Absenderliste.Where<Absender>((Func<Absender, bool>) (x => x.BEAID == this.cmbAbsender.SelectedValue.ToString())).First<Absender>();
                Empfaenger empfaenger = new Empfaenger(adressat.Adressnummer, adressat.Anzeigename, adressat.EMailAdresse, adressat.BeaId, adressat.Betreff, adressat.Beteiligtenkuerzel, adressat.IsEnabled, adressat.IsSelected);
                // Recipients whose Beteiligtenkuerzel is "I" followed by a digit, or starts with
                // "GE" or "VG", or whose upper-cased name contains FINANZAMT, BUNDESAMT,
                // BUNDESFINANZHOF, GRUNDBUCH, GERICHT or STAATSANWALTSCHAFT, get no EEB but the
                // chosen priority key. All others get the EEB box value and no priority. For
                // example, "Amtsgericht X" matches through GERICHT.
                if (adressat.Beteiligtenkuerzel.StartsWith("I") && adressat.Beteiligtenkuerzel.Length > 1 && char.IsNumber(adressat.Beteiligtenkuerzel, 1) || adressat.Beteiligtenkuerzel.StartsWith("GE") || (adressat.Beteiligtenkuerzel.StartsWith("VG") || adressat.Anzeigename.ToUpper().Contains("FINANZAMT")) || (adressat.Anzeigename.ToUpper().Contains("BUNDESAMT") || adressat.Anzeigename.ToUpper().Contains("BUNDESFINANZHOF") || (adressat.Anzeigename.ToUpper().Contains("GRUNDBUCH") || adressat.Anzeigename.ToUpper().Contains("GERICHT"))) || adressat.Anzeigename.ToUpper().Contains("STAATSANWALTSCHAFT"))
                {
                  empfaenger.EEB = false;
                  if (this.cmbBeaEilt.SelectedItem != null)
                    empfaenger.Prioritaet = ((KeyValuePair<string, string>) this.cmbBeaEilt.SelectedItem).Key.ToString();
                }
                else
                {
                  empfaenger.EEB = this.chkEEB.IsChecked.Value;
                  empfaenger.Prioritaet = string.Empty;
                }
                // Vertraulich applies only to AnredeSchluessel "3", "5", "6", "7" or "10", the
                // same list that CheckBeaVisibility uses to enable the box.
                if (new List<string>()
                {
                  "3",
                  "5",
                  "6",
                  "7",
                  "10"
                }.Contains(adressat.AnredeSchluessel))
                  empfaenger.Vertraulich = this.chkVertraulich.IsChecked.Value;
                else
                  empfaenger.Vertraulich = false;
                if (!string.IsNullOrEmpty(this.cmbBeaBetreff.Text))
                  empfaenger.Bemerkung = this.cmbBeaBetreff.Text;
                // The chosen subfolder's Id is passed along; root folders cannot be chosen,
                // because the tree handlers reset such a selection.
                if (this.cmbUnterordnerTree.SelectedItem != null)
                {
                  Folder selectedItem = this.cmbUnterordnerTree.SelectedItem as Folder;
                  empfaenger.Ordner = selectedItem.Id;
                }
                // The overload with subject and body is used when either one is present; otherwise
                // the shorter overload is used.
                if (!string.IsNullOrEmpty(this.bodyText) || !string.IsNullOrEmpty(this.betreff))
                  eVersandSender.BeA(this.vm.Aktennummer, this.vm.Aktenbezeichnung, absender, empfaenger, anlagen1, this.betreff, this.bodyText, this.chkSignatur.IsChecked.Value);
                else
                  eVersandSender.BeA(this.vm.Aktennummer, this.vm.Aktenbezeichnung, absender, empfaenger, anlagen1, this.chkSignatur.IsChecked.Value);
              }
              // For an addressee whose Channel is EMailAdobeEncryption, any non-PDF attachment
              // triggers a warning, worded in plural for more than one. Any answer other than Yes
              // cancels the rest of the OK run.
              if (adressat.EBrief)
              {
                if (this.vm.Anlagenliste.Count<Anlage>((Func<Anlage, bool>) (x => !x.Dateipfad.ToLower().Contains(".pdf"))) > 1 && adressat.Channel == CommunicationChannel.ChannelType.EMailAdobeEncryption)
                {
                  this.Cursor = Cursors.Arrow;
                  string str = "<p>Für den Empfänger (" + adressat.Anzeigename + ") wurde die Adobe-Verschlüsselung hinterlegt. Es können ausschließlich Dokumente im PDF-Format mit Adobe-Verschlüsselung versandt werden. Die ausgewählten Anlagen, die nicht im PDF-Format vorliegen, werden unverschlüsselt versandt.</p>";
                  if (QuestionDialog.Show("<html><head><meta http-equiv='content-type' content='text/html; charset=utf-8'><body style=\"font-family:Verdana;font-size:13pt;\">" + str + "</body><head></html>", "E-Versand Hinweis") != DialogButtons.Yes)
                    return;
                }
                else if (this.vm.Anlagenliste.Count<Anlage>((Func<Anlage, bool>) (x => !x.Dateipfad.ToLower().Contains(".pdf"))) == 1 && adressat.Channel == CommunicationChannel.ChannelType.EMailAdobeEncryption)
                {
                  this.Cursor = Cursors.Arrow;
                  string str = "<p>Für den Empfänger (" + adressat.Anzeigename + ") wurde die Adobe-Verschlüsselung hinterlegt. Es können ausschließlich Dokumente im PDF-Format mit Adobe-Verschlüsselung versandt werden. Die ausgewählte Anlage, die nicht im PDF-Format vorliegt, wird unverschlüsselt versandt.</p>";
                  if (QuestionDialog.Show("<html><head><meta http-equiv='content-type' content='text/html; charset=utf-8'><body style=\"font-family:Verdana;font-size:13pt;\">" + str + "</body><head></html>", "E-Versand Hinweis") != DialogButtons.Yes)
                    return;
                }
                // With an assembled body, the E-Brief goes out directly with Anrede plus body
                // converted to HTML. With a body passed in, or no body at all, EBriefWithDialog
                // runs on a worker thread while the UI thread blocks in Wait until it returns.
                if (this.bodyText != string.Empty)
                {
                  if (this.createBodyText)
                    eVersandSender.EBrief(this.vm.Aktennummer, this.vm.Aktenbezeichnung, adressat.Adressnummer, this.betreff == string.Empty ? adressat.Betreff : this.betreff, this.vm.Anlagenliste, adressat.EMailAdresse, adressat.Encrypted, Helper.TextToHtml(adressat.Anrede + Environment.NewLine + this.bodyText), adressat.BeaId);
                  else
                    Task.Run((Action) (() => eVersandSender.EBriefWithDialog(this.vm.Aktennummer, this.vm.Aktenbezeichnung, adressat.Adressnummer, this.betreff == string.Empty ? adressat.Betreff : this.betreff, this.vm.Anlagenliste, this.bodyText))).Wait();
                }
                else
                  Task.Run((Action) (() => eVersandSender.EBriefWithDialog(this.vm.Aktennummer, this.vm.Aktenbezeichnung, adressat.Adressnummer, this.betreff == string.Empty ? adressat.Betreff : this.betreff, this.vm.Anlagenliste, this.bodyText))).Wait();
              }
              // E-Mail uses the same Adobe warning as E-Brief.
              if (adressat.EMail)
              {
                if (this.vm.Anlagenliste.Count<Anlage>((Func<Anlage, bool>) (x => !x.Dateipfad.ToLower().Contains(".pdf"))) > 1 && adressat.Channel == CommunicationChannel.ChannelType.EMailAdobeEncryption)
                {
                  this.Cursor = Cursors.Arrow;
                  string str = "<p>Für den Empfänger (" + adressat.Anzeigename + ") wurde die Adobe-Verschlüsselung hinterlegt. Es können ausschließlich Dokumente im PDF-Format mit Adobe-Verschlüsselung versandt werden. Die ausgewählten Anlagen, die nicht im PDF-Format vorliegen, werden unverschlüsselt versandt.</p>";
                  if (QuestionDialog.Show("<html><head><meta http-equiv='content-type' content='text/html; charset=utf-8'><body style=\"font-family:Verdana;font-size:13pt;\">" + str + "</body><head></html>", "E-Versand Hinweis") != DialogButtons.Yes)
                    return;
                }
                else if (this.vm.Anlagenliste.Count<Anlage>((Func<Anlage, bool>) (x => !x.Dateipfad.ToLower().Contains(".pdf"))) == 1 && adressat.Channel == CommunicationChannel.ChannelType.EMailAdobeEncryption)
                {
                  this.Cursor = Cursors.Arrow;
                  string str = "<p>Für den Empfänger (" + adressat.Anzeigename + ") wurde die Adobe-Verschlüsselung hinterlegt. Es können ausschließlich Dokumente im PDF-Format mit Adobe-Verschlüsselung versandt werden. Die ausgewählte Anlage, die nicht im PDF-Format vorliegt, wird unverschlüsselt versandt.</p>";
                  if (QuestionDialog.Show("<html><head><meta http-equiv='content-type' content='text/html; charset=utf-8'><body style=\"font-family:Verdana;font-size:13pt;\">" + str + "</body><head></html>", "E-Versand Hinweis") != DialogButtons.Yes)
                    return;
                }
                // The body format depends on its source. An assembled body with HTML on becomes an
                // HTML document with the configured font, for example font-family:Arial;
                // font-size:12pt, holding Anrede, two breaks and bodyHTML. An assembled body
                // without HTML becomes Anrede, newline and text. A caller-supplied body is sent
                // unchanged.
                if (this.createBodyText)
                {
                  if (profileBoolean)
                  {
                    string mailBody = "<html><head><meta http-equiv='content-type' content='text/html; charset=utf-8'>" + "<body style=\"font-family:" + profile1 + "; font-size:" + profileInteger.ToString() + "pt;\">" + adressat.Anrede + "<br><br>" + this.bodyHTML + "</body><head></html>";
                    eVersandSender.EMail(this.vm.Aktennummer, this.vm.Aktenbezeichnung, adressat.Adressnummer, this.betreff == string.Empty ? adressat.Betreff : this.betreff, this.vm.Anlagenliste, adressat.EMailAdresse, adressat.Encrypted, mailBody);
                  }
                  else
                    eVersandSender.EMail(this.vm.Aktennummer, this.vm.Aktenbezeichnung, adressat.Adressnummer, this.betreff == string.Empty ? adressat.Betreff : this.betreff, this.vm.Anlagenliste, adressat.EMailAdresse, adressat.Encrypted, adressat.Anrede + Environment.NewLine + this.bodyText);
                }
                else
                  eVersandSender.EMail(this.vm.Aktennummer, this.vm.Aktenbezeichnung, adressat.Adressnummer, this.betreff == string.Empty ? adressat.Betreff : this.betreff, this.vm.Anlagenliste, adressat.EMailAdresse, adressat.Encrypted, this.bodyText);
              }
              // Mein Recht App is sent as e-mail with the fixed subject "Aktennummer -
              // Aktenbezeichnung", ignoring betreff. Its Adobe warning applies to
              // MeinRechtAppAdobeEncryption.
              if (adressat.MeinRechtApp)
              {
                string subject = this.vm.Aktennummer + " - " + this.vm.Aktenbezeichnung;
                if (this.vm.Anlagenliste.Count<Anlage>((Func<Anlage, bool>) (x => !x.Dateipfad.ToLower().Contains(".pdf"))) > 1 && adressat.Channel == CommunicationChannel.ChannelType.MeinRechtAppAdobeEncryption)
                {
                  this.Cursor = Cursors.Arrow;
                  string str = "<p>Für den Empfänger (" + adressat.Anzeigename + ") wurde die Adobe-Verschlüsselung hinterlegt. Es können ausschließlich Dokumente im PDF-Format mit Adobe-Verschlüsselung versandt werden. Die ausgewählten Anlagen, die nicht im PDF-Format vorliegen, werden unverschlüsselt versandt.</p>";
                  if (QuestionDialog.Show("<html><head><meta http-equiv='content-type' content='text/html; charset=utf-8'><body style=\"font-family:Verdana;font-size:13pt;\">" + str + "</body><head></html>", "E-Versand Hinweis") != DialogButtons.Yes)
                    return;
                }
                else if (this.vm.Anlagenliste.Count<Anlage>((Func<Anlage, bool>) (x => !x.Dateipfad.ToLower().Contains(".pdf"))) == 1 && adressat.Channel == CommunicationChannel.ChannelType.MeinRechtAppAdobeEncryption)
                {
                  this.Cursor = Cursors.Arrow;
                  string str = "<p>Für den Empfänger (" + adressat.Anzeigename + ") wurde die Adobe-Verschlüsselung hinterlegt. Es können ausschließlich Dokumente im PDF-Format mit Adobe-Verschlüsselung versandt werden. Die ausgewählte Anlage, die nicht im PDF-Format vorliegt, wird unverschlüsselt versandt.</p>";
                  if (QuestionDialog.Show("<html><head><meta http-equiv='content-type' content='text/html; charset=utf-8'><body style=\"font-family:Verdana;font-size:13pt;\">" + str + "</body><head></html>", "E-Versand Hinweis") != DialogButtons.Yes)
                    return;
                }
                if (this.createBodyText)
                {
                  if (profileBoolean)
                  {
                    string mailBody = "<html><head><meta http-equiv='content-type' content='text/html; charset=utf-8'>" + "<body style=\"font-family:" + profile1 + "; font-size:" + profileInteger.ToString() + "pt;\">" + adressat.Anrede + "<br><br>" + this.bodyHTML + "</body><head></html>";
                    eVersandSender.EMail(this.vm.Aktennummer, this.vm.Aktenbezeichnung, adressat.Adressnummer, subject, this.vm.Anlagenliste, adressat.EMailAdresse, adressat.Encrypted, mailBody);
                  }
                  else
                    eVersandSender.EMail(this.vm.Aktennummer, this.vm.Aktenbezeichnung, adressat.Adressnummer, subject, this.vm.Anlagenliste, adressat.EMailAdresse, adressat.Encrypted, adressat.Anrede + Environment.NewLine + this.bodyText);
                }
                else
                  eVersandSender.EMail(this.vm.Aktennummer, this.vm.Aktenbezeichnung, adressat.Adressnummer, subject, this.vm.Anlagenliste, adressat.EMailAdresse, adressat.Encrypted, this.bodyText);
              }
              // EGVP builds its own Empfaenger with both enabled and selected set to true. The
              // subject falls back to Aktenbezeichnung, and the reference falls back from
              // Gerichtskennzeichen to the addressee's Betreff.
              if (adressat.EGVP)
              {
                Empfaenger empfaenger = new Empfaenger(adressat.Adressnummer, adressat.Anzeigename, adressat.EMailAdresse, adressat.BeaId, adressat.Betreff, adressat.Beteiligtenkuerzel, true, true);
                eVersandSender.EGVP(this.vm.Aktennummer, this.vm.Aktenbezeichnung, this.vm.Akte.sAktensachbearbeiter, string.IsNullOrEmpty(this.betreff) ? this.vm.Aktenbezeichnung : this.betreff, string.IsNullOrEmpty(this.vm.Gerichtskennzeichen) ? adressat.Betreff : this.vm.Gerichtskennzeichen, this.vm.Anlagenliste, empfaenger);
              }
              if (adressat.RaApp)
                eVersandSender.GoMailer(this.vm.Aktennummer, adressat.Adressnummer, this.vm.Anlagenliste, false);
              // OfA and the OMA app report their success or failure in a message box; both send
              // the full attachment list.
              if (adressat.OfficeApp)
              {
                if (eVersandSender.OfficeApp(this.vm.Aktennummer, adressat.Adressnummer, this.vm.Anlagenliste))
                  RARuntime.Instance.RAMsgBoxEx("Dokumente wurden in den OfA-Versandordner übertragen", "Hinweis", System.Windows.Forms.MessageBoxButtons.OK);
                else
                  RARuntime.Instance.RAMsgBoxEx("Dokumente konnten nicht in den OfA-Versandordner übertragen werden", "Hinweis", System.Windows.Forms.MessageBoxButtons.OK);
              }
              // The OMA message body is a fixed notice stamped with the current local time.
              if (adressat.OMAApp)
              {
                StringBuilder stringBuilder = new StringBuilder();
                stringBuilder.AppendLine("Hinweis: Diese E-Mail wurde automatisch am " + DateTime.Now.ToString() + " durch den SELVOLIO E-Versand erzeugt.");
                stringBuilder.AppendLine("");
                stringBuilder.AppendLine("Ihr SELVOLIO Team");
                if (eVersandSender.OmaApp(this.vm.Aktennummer, adressat.Adressnummer, this.vm.Anlagenliste, "SelvoLio OMA-App Nachricht", stringBuilder.ToString()))
                  RARuntime.Instance.RAMsgBoxEx("Dokumente wurden an die OMA-App übertragen", "Hinweis", System.Windows.Forms.MessageBoxButtons.OK);
                else
                  RARuntime.Instance.RAMsgBoxEx("Dokumente konnten nicht an die OMA-App übertragen werden", "Hinweis", System.Windows.Forms.MessageBoxButtons.OK);
              }
              // EMandantenAkte returns one entry per attachment with an error text, where an empty
              // string means success, or null when nothing could be sent.
              if (adressat.EMandantenAkte)
              {
                Dictionary<Anlage, string> dictionary = eVersandSender.EMandantenAkte(this.vm.Aktennummer, adressat.Adressnummer, this.vm.Anlagenliste, adressat);
                if (dictionary != null)
                {
                  // For example, three documents with one error give the message "2/3 Dokumente
                  // ...". A single attachment that fails gets its own wording.
                  int num = dictionary.Where<KeyValuePair<Anlage, string>>((Func<KeyValuePair<Anlage, string>, bool>) (x => x.Value != string.Empty)).Count<KeyValuePair<Anlage, string>>();
                  if (num > 0)
                  {
                    if (this.xpTrace.RADebugFlag())
                    {
                      foreach (KeyValuePair<Anlage, string> keyValuePair in dictionary.Where<KeyValuePair<Anlage, string>>((Func<KeyValuePair<Anlage, string>, bool>) (x => x.Value != string.Empty)).ToList<KeyValuePair<Anlage, string>>())
                        this.xpTrace.Monitor("EVersand", "EmandantenAkte", keyValuePair.Value);
                    }
                    if (dictionary.Count<KeyValuePair<Anlage, string>>() == 1)
                    {
                      RARuntime.Instance.RAMsgBoxEx("Das Dokument konnte nicht in das Online Mandantenkonto übertragen werden.", "Hinweis", System.Windows.Forms.MessageBoxButtons.OK);
                    }
                    else
                    {
                      RARuntime.Instance.RAMsgBoxEx((dictionary.Count<KeyValuePair<Anlage, string>>() - num).ToString() + "/" + dictionary.Count<KeyValuePair<Anlage, string>>().ToString() + " Dokumente wurden in das Online Mandantenkonto übertragen.", "Hinweis", System.Windows.Forms.MessageBoxButtons.OK);
                    }
                  }
                  else if (dictionary.Count<KeyValuePair<Anlage, string>>() == 1)
                    RARuntime.Instance.RAMsgBoxEx("1 Dokument wurde in das Online Mandantenkonto übertragen.", "Hinweis", System.Windows.Forms.MessageBoxButtons.OK);
                  else
                    RARuntime.Instance.RAMsgBoxEx(dictionary.Count<KeyValuePair<Anlage, string>>().ToString() + " Dokumente wurden in das Online Mandantenkonto übertragen.", "Hinweis", System.Windows.Forms.MessageBoxButtons.OK);
                }
                else
                  RARuntime.Instance.RAMsgBoxEx("Dokumente konnten nicht in das Online Mandantenkonto übertragen werden.", "Hinweis", System.Windows.Forms.MessageBoxButtons.OK);
              }
              // WebAkte is uploaded once per OK run. After the first successful upload later
              // addressees are skipped, while a failed upload lets the next addressee try again. A
              // missing WebAkte is created only if the user agrees; answering No skips the upload
              // without an error.
              if (adressat.Webakte && !flag)
              {
                galvolin.bu.dms.Data.Aktennummer akz = new galvolin.bu.dms.Data.Aktennummer(this.vm.Aktennummer);
                bool flag1 = false;
                using (WebAkte webAkte = new WebAkte(akz))
                {
                  if (webAkte.WebAkteID.IsValid)
                    flag1 = true;
                  else if (MessageBox.Show("Soll für die Akte " + this.vm.Aktennummer + " eine WebAkte angelegt werden?", "WebAkte nicht angelegt", MessageBoxButton.YesNo) == MessageBoxResult.Yes)
                    flag1 = true;
                }
                if (flag1)
                  flag = eVersandSender.WebAkte(this.vm.Aktennummer, adressat.Anzeigename, this.betreff == string.Empty ? adressat.Betreff : this.betreff, this.vm.Anlagenliste);
              }
              // A selected addressee without any channel flag stops the run with an error naming
              // that addressee. Addressees before it have already been sent.
              if (!adressat.Bea && !adressat.EBrief && (!adressat.EMail && !adressat.RaApp) && (!adressat.Webakte && !adressat.EGVP && (!adressat.OfficeApp && !adressat.EMandantenAkte && !adressat.OMAApp)) && !adressat.MeinRechtApp)
              {
                this.Cursor = Cursors.Arrow;
                this.lblFehlermeldung.Visibility = Visibility.Visible;
                this.lblFehlermeldungWT.Text = "Für Empfänger " + adressat.Anzeigename + " wurde kein Versandweg ausgewählt";
                return;
              }
            }
            catch (Exception ex)
            {
              this.Cursor = Cursors.Arrow;
              this.lblFehlermeldung.Visibility = Visibility.Visible;
              this.lblFehlermeldungWT.Text = ex.Message;
              return;
            }
            // Only addressees whose branches ran without exception count toward the recipient
            // check below.
            adressatList.Add(adressat);
          }
          this.Cursor = Cursors.Arrow;
        }
        // Deletes the files at their current paths. For renamed or converted attachments these are
        // the temp copies or new PDFs, not the files passed in. This runs even when no recipient
        // was selected.
        if (this.vm.DeleteFiles)
        {
          foreach (Anlage anlage in this.vm.Anlagenliste)
            File.Delete(anlage.Dateipfad);
        }
        // Nothing sent keeps the dialog open; otherwise the dialog reports success to the caller
        // and closes.
        if (adressatList.Count == 0)
        {
          this.lblFehlermeldung.Visibility = Visibility.Visible;
          this.lblFehlermeldungWT.Text = "Es wurde kein Empfänger ausgewählt.";
        }
        else
        {
          this.DialogResult = new bool?(true);
          this.Close();
        }
      }
      catch (Exception ex)
      {
        // Anything that escapes the per-addressee catch is shown as an unexpected error and, when
        // debugging, traced.
        this.Cursor = Cursors.Arrow;
        this.lblFehlermeldung.Visibility = Visibility.Visible;
        this.lblFehlermeldungWT.Text = "Unerwarteter Fehler - " + ex.Message;
        if (!this.xpTrace.RADebugFlag())
          return;
        this.xpTrace.Monitor("EVersand", "OK", ex.Message);
      }
    }

    /// <summary>
    /// Cancel removes the attachment files only when DeleteFiles is set, then closes without
    /// setting DialogResult.
    /// </summary>
    private void RaWindowFooter_ButtonCancelClick(object sender, EventArgs e)
    {
      if (this.vm.DeleteFiles)
      {
        foreach (Anlage anlage in this.vm.Anlagenliste)
          File.Delete(anlage.Dateipfad);
      }
      this.Close();
    }

    /// <summary>
    /// Applies the suggested channel to every row still marked "nicht zugeordnet". The row's
    /// selection is cleared first, and the suggestion is set only if that row's filtered list
    /// contains it; otherwise the row stays empty. Setting SelectedItem raises the row's
    /// SelectionChanged, which sets the flags and ticks the row.
    /// </summary>
    private void cmbVorschlagsliste_SelectionChanged(object sender, Infragistics.Controls.Editors.SelectionChangedEventArgs e)
    {
      try
      {
        RaComboBoxEx vorschlagComboBox = sender as RaComboBoxEx;
        foreach (Record record in (IEnumerable<Record>) ((DataPresenterBase) this.XamDataGridMandanten).Records)
        {
          // The channel combo sits in the record's second cell.
          RaComboBoxEx versandwegComboBox = Utilities.GetDescendantFromType((DependencyObject) CellValuePresenter.FromCell(((DataRecord) record).Cells[1]), typeof (RaComboBoxEx), true) as RaComboBoxEx;
          Adressat dataItem = ((DataItemPresenter) CellValuePresenter.FromCell(((DataRecord) record).Cells[1])).Record.DataItem as Adressat;
          if (versandwegComboBox != null && dataItem.Versandweg == "nicht zugeordnet")
          {
            versandwegComboBox.SelectedItem = (object) "";
            foreach (ComboEditorItem comboEditorItem in versandwegComboBox.Items)
            {
              // The comparison uses object ==, which is reference equality. Both lists hold the
              // same string instances taken from vm.VersandwegList, so matching labels compare
              // equal.
              if (comboEditorItem.Data == vorschlagComboBox.SelectedItem)
              {
                versandwegComboBox.SelectedItem = vorschlagComboBox.SelectedItem;
                break;
              }
            }
          }
        }
      }
      catch (Exception ex)
      {
        if (!this.xpTrace.RADebugFlag())
          return;
        this.xpTrace.Monitor("EVersand", "VorschlagChanged", ex.Message);
      }
    }

    /// <summary>
    /// The grid is kept selection-free: every selection is cleared and the active record reset, so
    /// rows change only through their check boxes and combos.
    /// </summary>
    private void XamDataGridMandanten_SelectedItemsChanged(
      object sender,
      SelectedItemsChangedEventArgs e)
    {
      try
      {
        ((DataPresenterBase) this.XamDataGridMandanten).SelectedItems.Records.Clear();
        ((DataPresenterBase) this.XamDataGridMandanten).SelectedItems.Cells.Clear();
        ((DataPresenterBase) this.XamDataGridMandanten).ActiveRecord = (Record) null;
      }
      catch (Exception ex)
      {
        if (!this.xpTrace.RADebugFlag())
          return;
        this.xpTrace.Monitor("EVersand", "GridMandantenChanged", ex.Message);
      }
    }

    /// <summary>
    /// Scrolls the first selected addressee into view. It assumes the grid's records appear in the
    /// same order as AdressatenListe.
    /// </summary>
    private void XamDataGridMandanten_Loaded(object sender, RoutedEventArgs e)
    {
      try
      {
        int index = 0;
        foreach (Adressat adressat in this.vm.AdressatenListe)
        {
          if (adressat.IsSelected)
          {
            Cell cell = ((DataRecord) ((DataPresenterBase) this.XamDataGridMandanten).Records[index]).Cells[1];
            ((DataPresenterBase) this.XamDataGridMandanten).BringCellIntoView(cell);
            break;
          }
          ++index;
        }
      }
      catch (Exception ex)
      {
        if (!this.xpTrace.RADebugFlag())
          return;
        this.xpTrace.Monitor("EVersand", "GridMandantenLoaded", ex.Message);
      }
    }

    /// <summary>
    /// After a sender is picked, focus moves on to the next control; clearing the selection does
    /// not move focus.
    /// </summary>
    private void cmbAbsender_SelectionChanged(object sender, Infragistics.Controls.Editors.SelectionChangedEventArgs e)
    {
      if (this.cmbAbsender.SelectedItem == null)
        return;
      this.MoveFocus(new TraversalRequest(FocusNavigationDirection.Next));
    }

    /// <summary>
    /// Restores the last Kurzbrief choice in the same way as the Grussformel: the stored
    /// Kurzbriefbaustein value is matched with EndsWith on column 3, and a selection that already
    /// exists is kept.
    /// </summary>
    private void cmbKurzbriefnummer_Loaded(object sender, RoutedEventArgs e)
    {
      try
      {
        if (this.cmbKurzbriefnummer.SelectedIndex >= 0)
          return;
        string iniPath = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath) + "Benutzer\\" + RARuntime.Instance.RABenutzer.lNummer.ToString() + "\\RAWORD.INI";
        string dummy = RARuntime.Instance.RAGetProfile("E-Versand", "Kurzbriefbaustein", "", iniPath);
        if (string.IsNullOrEmpty(dummy))
          return;
        this.cmbKurzbriefnummer.SelectedItem = this.cmbKurzbriefnummer.DisplayEntries.DefaultView.Cast<DataRowView>().FirstOrDefault<DataRowView>((Func<DataRowView, bool>) (a => a.Row.ItemArray[3].ToString().EndsWith(dummy)));
      }
      catch (Exception ex)
      {
        if (!this.xpTrace.RADebugFlag())
          return;
        this.xpTrace.Monitor("EVersand", "KurzbriefLoaded", ex.Message);
      }
    }

    /// <summary>
    /// The attachment dialog edits copies. Only on OK are the list, the sort flag and the stamp
    /// flag taken back and the count updated. CheckBeaVisibility runs either way, since OCR and
    /// signature depend on the PDFs present.
    /// </summary>
    private void btnAttachment_Click(object sender, RoutedEventArgs e)
    {
      AttachmentDialog attachmentDialog = new AttachmentDialog(this.vm.Anlagenliste, this.vm.UseSortFunkction, this.vm.Anlagenstempel);
      if (((Window) attachmentDialog).ShowDialog().Value)
      {
        this.vm.Anlagenliste = attachmentDialog.vm.Anlagenliste.ToList<Anlage>();
        this.vm.UseSortFunkction = attachmentDialog.vm.UseSortFunction;
        this.vm.Anlagenstempel = attachmentDialog.vm.Anlagenstempel;
        this.lblAttachmentCount.Text = this.vm.Anlagenliste.Count<Anlage>().ToString();
      }
      this.CheckBeaVisibility();
    }

    /// <summary>
    /// Any key hides the error banner. Alt+Enter, with exactly the Alt modifier, triggers the OK
    /// handler.
    /// </summary>
    private void WordEVersand_KeyDown(object sender, KeyEventArgs e)
    {
      if (this.lblFehlermeldung.Visibility == Visibility.Visible)
        this.lblFehlermeldung.Visibility = Visibility.Collapsed;
      if (!Keyboard.IsKeyDown(Key.Return) || Keyboard.Modifiers != ModifierKeys.Alt)
        return;
      this.RaWindowFooter_ButtonOkClick(sender, (EventArgs) e);
    }

    /// <summary>
    /// Sends a command with this window's handle as eight hex digits. A CommandParameter such as
    /// "123/4" with handle 0x1A2B yields "HWND00001A2B/A:123/AnspNr:4". Without a parameter, the
    /// Tag value alone follows "/A:".
    /// </summary>
    private void Hyperlink_RequestNavigate(object sender, RequestNavigateEventArgs e)
    {
      Hyperlink hyperlink = sender as Hyperlink;
      if (hyperlink.CommandParameter.ToString() != string.Empty)
        RARuntime.Instance.RASendTo32RA(string.Empty, "ALTGRA", "HWND" + this.HwndSource.Handle.ToString("X8") + "/A:" + hyperlink.CommandParameter.ToString().Split('/')[0] + "/AnspNr:" + hyperlink.CommandParameter.ToString().Split('/')[1]);
      else if (hyperlink.Tag != null)
        RARuntime.Instance.RASendTo32RA(string.Empty, "ALTGRA", "HWND" + this.HwndSource.Handle.ToString("X8") + "/A:" + hyperlink.Tag.ToString());
    }

    /// <summary>
    /// Rebuilds the view model from the current Aktennummer, Adressennummer, Gerichtskennzeichen
    /// and attachments, with an empty contact list. Selection is cleared and DataContext detached
    /// first so the grid drops its old rows before rebinding.
    /// </summary>
    private void BtnRefresh_Click(object sender, RoutedEventArgs e)
    {
      ((DataPresenterBase) this.XamDataGridMandanten).SelectedItems.Records.Clear();
      ((DataPresenterBase) this.XamDataGridMandanten).SelectedItems.Cells.Clear();
      ((DataPresenterBase) this.XamDataGridMandanten).ActiveRecord = (Record) null;
      this.DataContext = (object) null;
      ExtensionMethods.Refresh(this.XamDataGridMandanten);
      this.vm = new VersandWindowViewModel(this.vm.Aktennummer, this.vm.Adressennummer, this.vm.Gerichtskennzeichen, this.vm.Anlagenliste, new List<int>());
      this.DataContext = (object) this.vm;
      ExtensionMethods.Refresh(this.XamDataGridMandanten);
    }

    /// <summary>
    /// Enables the beA section only when at least one selected addressee is on beA and a sender
    /// exists. Inside it, the subfolder tree, OCR, EEB, Vertraulich and priority each follow their
    /// own sub-rule. At the end the letter-module combos are switched by whether any non-beA
    /// addressee is selected.
    /// </summary>
    private void CheckBeaVisibility()
    {
      if (this.vm.AdressatenListe.Where<Adressat>((Func<Adressat, bool>) (x => x.Bea && x.IsSelected)).Count<Adressat>() > 0 && this.vm.Absenderliste.Count > 0)
      {
        ((UIElement) this.cmbAbsender).IsEnabled = true;
        ((UIElement) this.cmbBeaBetreff).IsEnabled = true;
        // A fixed priority from StartParams keeps the priority combo locked here and in the rules
        // below.
        if (string.IsNullOrEmpty(this.startParams?.Priority))
          ((UIElement) this.cmbBeaEilt).IsEnabled = true;
        ((UIElement) this.chkEEB).IsEnabled = true;
        this.lblEEB.Opacity = 1.0;
        this.lblBeaVon.Opacity = 1.0;
        this.lblBeaEilt.Opacity = 1.0;
        ((UIElement) this.ttEilt).Opacity = 1.0;
        ((UIElement) this.ttVertraulich).Opacity = 1.0;
        this.tbBea.Opacity = 1.0;
        this.lblBeaBetreff1.Opacity = 1.0;
        this.tbBeaBetr.Opacity = 1.0;
        this.lblBeaBetreff2.Opacity = 1.0;
        this.lblBeaUnterordner.Opacity = 1.0;
        ((UIElement) this.chkSignatur).IsEnabled = true;
        ((UIElement) this.chkVertraulich).IsEnabled = true;
        // Without an Aktennummer there are no subfolders. Otherwise the tree is loaded for the
        // case whenever it is visible and enabled only if it has at least one folder.
        if (string.IsNullOrEmpty(this.vm.Aktennummer))
        {
          this.BeaUnterordnerStackpanel.IsEnabled = false;
        }
        else if (this.cmbUnterordnerTree.IsVisible)
        {
          this.cmbUnterordnerTree.Pool = RARuntime.Instance.RAPlatz.sPoolPath;
          this.cmbUnterordnerTree.Akte = this.vm.Aktennummer;
          this.cmbUnterordnerTree.UpdateUnterordnerList(false);
          if (this.cmbUnterordnerTree.UnterordnerTreeItems.Count<Folder>() > 0)
          {
            this.BeaUnterordnerStackpanel.IsEnabled = true;
            this.lblBeaUnterordner.Opacity = 1.0;
          }
          else
          {
            this.BeaUnterordnerStackpanel.IsEnabled = false;
            this.lblBeaUnterordner.Opacity = 0.3;
          }
        }
        // OCR defaults to off and is proposed only when a PDF attachment needs it.
        this.rbOCR.IsChecked = new bool?(false);
        this.rbNoOCR.IsChecked = new bool?(true);
        bool flag = false;
        foreach (Anlage anlage in this.vm.Anlagenliste.Where<Anlage>((Func<Anlage, bool>) (x => Path.GetExtension(x.Dateipfad).ToLower() == ".pdf")))
        {
          flag = true;
          // Each PDF is checked until the first one reports either of the two OCR-recommended
          // conformance codes.
          CbeAConformance.EnumbeAConformanceFlags pdfPure = CbeAConformance.checkPDFPure(anlage.Dateipfad, "");
          if (EnumExtensions.Contains(pdfPure, CbeAConformance.EnumbeAConformanceFlags.e009_2_1_0_Das_Dokument_im_Textspeicher_ist_nicht_OCR_konform_Erkennung_wird_empfohlen) || EnumExtensions.Contains(pdfPure, CbeAConformance.EnumbeAConformanceFlags.e018_2_1_5_1_1_Das_Dokument_im_Textspeicher_ist_nicht_OCR_konform_Erkennung_wird_empfohlen))
          {
            this.rbOCR.IsChecked = new bool?(true);
            this.rbNoOCR.IsChecked = new bool?(true);
            break;
          }
        }
        // Signing and OCR apply only to PDFs. With no PDF attachment both are disabled and OCR is
        // forced off.
        if (flag)
        {
          ((UIElement) this.chkSignatur).IsEnabled = true;
          this.tbOCR.Opacity = 1.0;
          this.ttOCR.Opacity = 1.0;
          ((UIElement) this.rbOCR).IsEnabled = true;
          ((UIElement) this.rbNoOCR).IsEnabled = true;
          // If OCR is checked at this point, it is replaced by the Global.ini SaveToBeaOutbox
          // setting, so an OCR proposal never survives when that setting is zero.
          if (this.rbOCR.IsChecked.Value)
            this.rbOCR.IsChecked = new bool?(this.IsOCRCheckEnabled());
        }
        else
        {
          ((UIElement) this.chkSignatur).IsEnabled = false;
          this.tbOCR.Opacity = 0.3;
          this.ttOCR.Opacity = 0.3;
          ((UIElement) this.rbOCR).IsEnabled = false;
          this.rbOCR.IsChecked = new bool?(false);
          ((UIElement) this.rbNoOCR).IsEnabled = false;
          this.rbNoOCR.IsChecked = new bool?(true);
        }
        // EEB stays available only if some selected beA addressee is outside the "I"+digit, "GE"
        // or "VG" group. This test uses Beteiligtenkuerzel only, unlike the name checks in the OK
        // handler.
        if (this.vm.AdressatenListe.Where<Adressat>((Func<Adressat, bool>) (x =>
        {
          if (x.IsSelected && x.Bea && ((!x.Beteiligtenkuerzel.StartsWith("I") || x.Beteiligtenkuerzel.Length <= 1 || !char.IsNumber(x.Beteiligtenkuerzel, 1)) && !x.Beteiligtenkuerzel.StartsWith("GE")))
            return !x.Beteiligtenkuerzel.StartsWith("VG");
          return false;
        })).Count<Adressat>() == 0)
        {
          this.chkEEB.IsChecked = new bool?(false);
          ((UIElement) this.chkEEB).IsEnabled = false;
          this.lblEEB.Opacity = 0.3;
        }
        List<string> anredeSchluesselList = new List<string>()
        {
          "3",
          "5",
          "6",
          "7",
          "10"
        };
        // Vertraulich is enabled only for selected beA addressees with one of these
        // AnredeSchluessel values. Otherwise it is unticked and dimmed.
        if (this.vm.AdressatenListe.Where<Adressat>((Func<Adressat, bool>) (x =>
        {
          if (x.IsSelected && x.Bea)
            return anredeSchluesselList.Contains(x.AnredeSchluessel);
          return false;
        })).Count<Adressat>() != 0)
        {
          ((UIElement) this.chkVertraulich).IsEnabled = true;
          ((UIElement) this.ttVertraulich).Opacity = 1.0;
        }
        else
        {
          ((UIElement) this.chkVertraulich).IsEnabled = false;
          this.chkVertraulich.IsChecked = new bool?(false);
          ((UIElement) this.ttVertraulich).Opacity = 0.3;
        }
        // The priority combo is enabled when any selected beA addressee falls into the same group
        // that the OK handler gives a priority: "I"+digit, "GE", "VG" or one of the authority
        // names. For example, "M1" named "Landgericht" qualifies, while "M1" named "Meier" does
        // not.
        if (this.vm.AdressatenListe.Where<Adressat>((Func<Adressat, bool>) (x =>
        {
          if (x.IsSelected && x.Bea)
          {
            if ((!x.Beteiligtenkuerzel.StartsWith("I") || x.Beteiligtenkuerzel.Length <= 1 || !char.IsNumber(x.Beteiligtenkuerzel, 1)) && (!x.Beteiligtenkuerzel.StartsWith("GE") && !x.Beteiligtenkuerzel.StartsWith("VG") && !x.Anzeigename.ToUpper().Contains("FINANZAMT")) && (!x.Anzeigename.ToUpper().Contains("BUNDESAMT") && !x.Anzeigename.ToUpper().Contains("BUNDESFINANZHOF") && (!x.Anzeigename.ToUpper().Contains("GRUNDBUCH") && !x.Anzeigename.ToUpper().Contains("GERICHT"))))
              return x.Anzeigename.ToUpper().Contains("STAATSANWALTSCHAFT");
            return true;
          }
          return false;
        })).Count<Adressat>() != 0)
        {
          if (string.IsNullOrEmpty(this.startParams?.Priority))
            ((UIElement) this.cmbBeaEilt).IsEnabled = true;
          this.lblBeaEilt.Opacity = 1.0;
          ((UIElement) this.ttEilt).Opacity = 1.0;
        }
        else
        {
          // Without a fixed priority, the combo is disabled and its text cleared, so no stale
          // priority is sent.
          if (string.IsNullOrEmpty(this.startParams?.Priority))
          {
            ((UIElement) this.cmbBeaEilt).IsEnabled = false;
            this.cmbBeaEilt.Text = "";
          }
          this.lblBeaEilt.Opacity = 0.3;
          ((UIElement) this.ttEilt).Opacity = 0.3;
        }
      }
      else
      {
        ((UIElement) this.cmbAbsender).IsEnabled = false;
        ((UIElement) this.cmbBeaBetreff).IsEnabled = false;
        ((UIElement) this.cmbBeaEilt).IsEnabled = false;
        ((UIElement) this.chkEEB).IsEnabled = false;
        // The rest of the beA area is dimmed, signing and Vertraulich are disabled, and OCR is
        // reset to off. Unlike the branch above, the priority combo is disabled here even when a
        // priority was fixed.
        this.lblEEB.Opacity = 0.3;
        this.lblBeaVon.Opacity = 0.3;
        this.lblBeaEilt.Opacity = 0.3;
        ((UIElement) this.ttEilt).Opacity = 0.3;
        ((UIElement) this.ttVertraulich).Opacity = 0.3;
        this.lblBeaUnterordner.Opacity = 0.3;
        this.tbBea.Opacity = 0.3;
        this.lblBeaBetreff1.Opacity = 0.3;
        this.tbBeaBetr.Opacity = 0.3;
        this.lblBeaBetreff2.Opacity = 0.3;
        ((UIElement) this.chkSignatur).IsEnabled = false;
        ((UIElement) this.chkVertraulich).IsEnabled = false;
        this.BeaUnterordnerStackpanel.IsEnabled = false;
        this.tbOCR.Opacity = 0.3;
        this.ttOCR.Opacity = 0.3;
        ((UIElement) this.rbOCR).IsEnabled = false;
        this.rbOCR.IsChecked = new bool?(false);
        ((UIElement) this.rbNoOCR).IsEnabled = false;
        this.rbNoOCR.IsChecked = new bool?(true);
      }
      // If no selected addressee uses a channel other than beA, the letter modules are disabled.
      // Otherwise they are enabled only when the body is to be assembled, and stay as Init left
      // them when a body was passed in.
      if (this.vm.AdressatenListe.Where<Adressat>((Func<Adressat, bool>) (x => !x.Bea && x.IsSelected)).Count<Adressat>() == 0)
      {
        this.lblKurzbriefNr.Opacity = 0.3;
        ((UIElement) this.cmbKurzbriefnummer).IsEnabled = false;
        this.lblGrussformel.Opacity = 0.3;
        ((UIElement) this.cmbGrussformel).IsEnabled = false;
      }
      else
      {
        if (!this.createBodyText)
          return;
        this.lblKurzbriefNr.Opacity = 1.0;
        ((UIElement) this.cmbKurzbriefnummer).IsEnabled = true;
        this.lblGrussformel.Opacity = 1.0;
        ((UIElement) this.cmbGrussformel).IsEnabled = true;
      }
    }

    /// <summary>
    /// True when bit 512 (0x200) of RARMXStatus is set or setting 659 contains "ra1" in any case.
    /// For example, a status of 0x201 gives 0x201 &amp; 0x200 = 0x200, which is true.
    /// </summary>
    private bool CheckSelvolio1()
    {
      return (((int) RARuntime.Instance.RARMXStatus) & 512) == 512 || RARuntime.Instance.get_RADat(659).ToLower().Contains("ra1");
    }

    /// <summary>
    /// Reads E-Akte/SaveToBeaOutbox from Global.ini with default 1. Convert.ToBoolean maps 0 to
    /// false and any other integer to true.
    /// </summary>
    private bool IsOCRCheckEnabled()
    {
      string iniPath = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath) + "Benutzer\\Global.ini";
      return Convert.ToBoolean(RARuntime.Instance.RAGetProfileInteger("E-Akte", "SaveToBeaOutbox", 1, iniPath));
    }

    /// <summary>
    /// True for Beteiligtenkuerzel starting with "GE" or "VG", or "I" followed by a digit, or for
    /// AnredeSchluessel "9".
    /// </summary>
    private bool CheckEGVPVisibility(Adressat adressat)
    {
      return adressat.Beteiligtenkuerzel.StartsWith("GE") || adressat.Beteiligtenkuerzel.StartsWith("VG") || adressat.Beteiligtenkuerzel.StartsWith("I") && adressat.Beteiligtenkuerzel.Length > 1 && char.IsNumber(adressat.Beteiligtenkuerzel, 1) || adressat.AnredeSchluessel == "9";
    }

    /// <summary>
    /// Shows the OCR hint. DateTime.Now.Year chooses between the two texts.
    /// </summary>
    private void ttOCR_Click(object sender, RoutedEventArgs e)
    {
      string message = !(DateTime.Now.Year <= 2021) ? "Dieses Dokument im Textspeicher enthält Grafiken, die möglicherweise Textzeichen enthalten. " + Environment.NewLine + Environment.NewLine + "Eine OCR Erkennung einer durch Word gespeicherten PDF Datei vermindert i.d.R. deren grafische Textqualität, kann das Schriftbild verändern, und kann die Durchsuchbarkeit verschlechtern. Die OCR Behandlung entfernt die in das PDF Dokument eingebetteten Schriften, so dass im Postausgang nach der OCR Speicherung von SELVOLIO durch eine Fremdkomponente „PDF Tron“ versucht werden muss, die Schriften einzubetten. Dazu müssen alle Schriften des Dokumentes, auch die aus den Grafiken extrahierten, auf dem PC des Postausganges im Zugriff sein und es müssen dort die Urheberrechte für das Einbetten der Schriften gegeben sein. Es kann sich daher empfehlen, bei für das beA bestimmten Texten die Einfügung von Grafiken mit enthaltenen Textzeichen (auch Fotos) zu unterlassen, um die problematische OCR Bearbeitung im Postausgang zu vermeiden. " : "Dieses Dokument im Textspeicher enthält Grafiken, die möglicherweise Textzeichen enthalten, und daher möglicherweise gemäß ERVV durch eine OCR Erkennung durchsuchbar gemacht werden müssen (nicht durchsuchbar gemacht werden müssen, z.B. Logos und künstlerisch gestaltete Buchstaben). Daher wird die Checkbox: Postausgang OCR aktiv gesetzt als Vorschlag, der geändert werden kann. " + Environment.NewLine + Environment.NewLine + "Eine OCR Erkennung einer durch Word gespeicherten PDF Datei vermindert i.d.R. deren grafische Textqualität, kann das Schriftbild verändern, und kann die Durchsuchbarkeit verschlechtern. Die OCR Behandlung entfernt die in das PDF Dokument eingebetteten Schriften, so dass im Postausgang nach der OCR Speicherung von SELVOLIO durch eine Fremdkomponente „PDF Tron“ versucht werden muss, die Schriften einzubetten. Dazu müssen alle Schriften des Dokumentes, auch die aus den Grafiken extrahierten, auf dem PC des Postausganges im Zugriff sein und es müssen dort die Urheberrechte für das Einbetten der Schriften gegeben sein. Es kann sich daher empfehlen, bei für das beA bestimmten Texten die Einfügung von Grafiken mit enthaltenen Textzeichen (auch Fotos) zu unterlassen, um die problematische OCR Bearbeitung im Postausgang zu vermeiden. " + Environment.NewLine + Environment.NewLine + "Es ist auch möglich, durch das Programm Adobe Acrobat DC manuell am Schreibarbeitsplatz die OCR Bearbeitung manuell durchzuführen und dann eine nachfolgende erneute OCR Bearbeitung im Postausgang durch abhaken der Checkbox: Postausgang OCR auszuschließen. ";
      HintDialog.Show(message, "OCR Konformität", "");
    }

    /// <summary>
    /// If OCR is switched off in the settings, ticking OCR shows a notice and falls back to no OCR.
    /// Unticking is always allowed.
    /// </summary>
    private void chkOCR_Click(object sender, RoutedEventArgs e)
    {
      if (this.IsOCRCheckEnabled())
        return;
      bool? isChecked = this.rbOCR.IsChecked;
      if (!(isChecked.GetValueOrDefault() == true & isChecked.HasValue))
        return;
      MessageDialog.Show("Die OCR Option \"OCR Erkennung für beA Postausgang\" ist in den \"Einstellungen E-Workflow\" unter \"Kanzlei/Modul Einstellungen/E-Workflow/E-Akte/OCR\" deaktiviert.", "OCR Konformität");
      this.rbOCR.IsChecked = new bool?(false);
      this.rbNoOCR.IsChecked = new bool?(true);
    }

    /// <summary>
    /// Root folders (Parent null) cannot be chosen, so clicking one clears the selection. The
    /// dropdown closes after every click.
    /// </summary>
    private void cmbUnterordnerTree_MouseLeftButtonUp(object sender, MouseButtonEventArgs e)
    {
      if (this.cmbUnterordnerTree.SelectedItem != null && (this.cmbUnterordnerTree.SelectedItem as Folder).Parent == null)
        this.cmbUnterordnerTree.SelectedIndex = -1;
      this.cmbUnterordnerTree.IsDropDownOpen = false;
    }

    private void cmbUnterordnerTree_KeyUp(object sender, KeyEventArgs e)
    {
      // Enter on a root folder clears the selection in the same way as a click.
      if (e.Key != Key.Return || this.cmbUnterordnerTree.SelectedItem == null || (this.cmbUnterordnerTree.SelectedItem as Folder).Parent != null)
        return;
      this.cmbUnterordnerTree.SelectedIndex = -1;
    }
  }
}
