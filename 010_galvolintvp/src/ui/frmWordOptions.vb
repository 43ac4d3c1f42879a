' Declares the controls and private state of the options dialog frmWordOptions, a Friend partial
' class derived from System.Windows.Forms.Form and tagged DesignerGenerated so the Visual Studio
' Forms designer treats it as designer-managed. Every control field is declared WithEvents, so
' methods of the class can attach to its events with Handles clauses, and those handlers follow
' the field when it is reassigned. The Memberliste region holds the non-visual state: a trace
' object, path strings, Boolean flags, a checksum field and two object references. None of these
' fields has an initializer, so each starts at its type's default value.
Imports Selvolio.Central.Help
Imports System.Drawing
Imports System.IO.Path
Imports System.Math
Imports System.Windows.Forms
Imports galvolin.tvp.XP_Print
Imports galvolin.tvp.MSWord
Imports galvolin.common.Enumclasses
Imports galvolin.common.Routinen
Imports galvolin.ui
Imports galvolin.tvp.MSWord.clsWordGEs
Imports galvolin.common.xptrace
Imports System.Windows


Namespace ui
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class frmWordOptions
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    Friend WithEvents optFaxT As XPRadioButton
    Friend WithEvents optFaxK As XPRadioButton
    Friend WithEvents chkTextbausteinVW As XPCheckButton
    Friend WithEvents chkDDNonlyLast As XPCheckButton
    Friend WithEvents chkAutoSpeich As XPCheckButton
    Friend WithEvents chkFaxClipbrd As XPCheckButton
    Friend WithEvents GroupBox16 As System.Windows.Forms.GroupBox
    Friend WithEvents chkLeerzeichenErsetzen As XPCheckButton
    Friend WithEvents GroupBox17 As System.Windows.Forms.GroupBox
    Friend WithEvents chkFehlerDetailliert As XPCheckButton
    Friend WithEvents chkFehlerHinweis As XPCheckButton
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents XPchkERV As XPCheckButton
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents lblVersion As System.Windows.Forms.Label
    ''' <summary>
    ''' Typed XPComfo, while cmbPrinterFaxN1 further down is a plain ComboBox, so the two
    ''' printer-fax selectors are different control types.
    ''' </summary>
    Friend WithEvents cmbPrinterFaxN55 As XPComfo
    Friend WithEvents TabPage7 As System.Windows.Forms.TabPage
    Friend WithEvents chkTextspeicherLöschen As XPCheckButton
    Friend WithEvents XpPrintProcessor As System.Windows.Forms.Panel
    Friend WithEvents XpOptRAPrint As XPRadioButton
    Friend WithEvents XpOptWordPrint As XPRadioButton
    Friend WithEvents chkTxtBaustein As XPCheckButton
    Friend WithEvents cmbDollar74 As XPComfo
    Friend WithEvents EPorto As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents XPcmbEPostAuslagen As XPComfo
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents chkEPortoAuslagen As XPCheckButton
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' Despite the lbl prefix, the lblEPorto fields are TextBox controls, not Labels; the set
    ''' declared is 0, 2, 3, 4, 5 and 6.
    ''' </summary>
    Friend WithEvents lblEPorto4 As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents lblEPorto3 As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents lblEPorto2 As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents lblEPorto0 As System.Windows.Forms.TextBox
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents XpCmbEPortoStd As XPComboSimple
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents lblEPorto5 As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents XpChkEPortoAktiv As XPCheckButton
    Friend WithEvents XpTxtEKennwort As XPTextBox
    Friend WithEvents XpTxtEBenutzer As XPTextBox
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents chkDNAutor As XPCheckButton
    Friend WithEvents lblEPorto6 As System.Windows.Forms.TextBox
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents XpChkPDFSeitenbereich As XPCheckButton
    Friend WithEvents GrpBarcode As System.Windows.Forms.GroupBox
    Friend WithEvents xpCode128 As XPRadioButton
    Friend WithEvents xpCode39 As XPRadioButton
    Friend WithEvents btnEPortTestLogin As System.Windows.Forms.Button
    Friend WithEvents GrpPrintProcessor As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' These standard RadioButtons, like radGhostlib, radXPDF and radPDFExchange below, use Windows
    ''' Forms auto-check, so checking one clears the others placed in the same container.
    ''' </summary>
    Friend WithEvents radStandardPrintProcessor As System.Windows.Forms.RadioButton
    Friend WithEvents radExtendedPrintProcessor As System.Windows.Forms.RadioButton
    Friend WithEvents GrpPDFAusgabe As System.Windows.Forms.GroupBox
    Friend WithEvents radGhostlib As System.Windows.Forms.RadioButton
    Friend WithEvents radXPDF As System.Windows.Forms.RadioButton
    Friend WithEvents radPDFExchange As System.Windows.Forms.RadioButton
    Friend WithEvents cboEBriefkopf As System.Windows.Forms.ComboBox
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents chkDruckerCache As XPCheckButton
    Friend WithEvents PictureBox3 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox4 As System.Windows.Forms.PictureBox
    Friend WithEvents XPcmdAnlage As System.Windows.Forms.Button
    Friend WithEvents chkBMandantenbetreff As XPCheckButton
    Friend WithEvents chkInSachen0 As XPCheckButton
    Friend WithEvents chkInSachen1 As XPCheckButton
    Friend WithEvents chkJURAemailMitAkte As XPCheckButton
    Friend WithEvents chkLeerePlatzhalter As XPCheckButton
    Friend WithEvents chkLeereBetreffzeilen As XPCheckButton
    Friend WithEvents chkGerichtsanrede As XPCheckButton
    Friend WithEvents chkZuHänden As XPCheckButton
    Friend WithEvents btnLegend As System.Windows.Forms.Button
    ''' <summary>
    ''' A second ToolTip component beside ToolTip1 and ToolTip3; each keeps its own per-control
    ''' texts and delay settings.
    ''' </summary>
    Friend WithEvents ToolTip2 As System.Windows.Forms.ToolTip
    Friend WithEvents cmbPrinterFaxN1 As System.Windows.Forms.ComboBox
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents picInfo As System.Windows.Forms.PictureBox
    Friend WithEvents optPDF1 As galvolin.ui.XPRadioButton
    Friend WithEvents optPDF0 As galvolin.ui.XPRadioButton
    Friend WithEvents Label14 As Label
    Friend WithEvents RaHelpProvider1 As Selvolio.Central.Help.RAHelpProvider
    Friend WithEvents grpPrintMenu As GroupBox
    Friend WithEvents chkDruckdialogEx As XPCheckButton
    Friend WithEvents chkAlwaysAskPR As XPCheckButton
    Friend WithEvents chkVorlage As XPCheckButton
    Friend WithEvents picVorlageInfo As PictureBox
    Friend WithEvents ToolTip3 As ToolTip

#End Region

#Region "Memberliste"

    ''' <summary>
    ''' Nothing until assigned, so any call through it before then raises NullReferenceException.
    ''' </summary>
    Private oXPTrace As XPTrace

    ''' <summary>
    ''' IniFileTV, IniFileGlobal, IniFile and GlobalIniFile are four separate String fields, each
    ''' Nothing until set; IniFileGlobal and GlobalIniFile are distinct variables despite their
    ''' similar names.
    ''' </summary>
    Private IniFileTV As String
    Private IniFileGlobal As String

    Private sIniDruck As String

    Private mbLizenzTermineFehlt As Boolean
    ''' <summary>
    ''' Starts at 0; Visual Basic integer arithmetic is overflow-checked by default, so a sum
    ''' accumulated here throws OverflowException past Int32.MaxValue instead of wrapping.
    ''' </summary>
    Private lPruefsummeTkalk As Int32

    ''' <summary>
    ''' A Const member is implicitly Shared and fixed at compile time, so this heading text is the
    ''' same for every instance and cannot change at run time.
    ''' </summary>
    Const mksUeberschrift As String = "GE SELVOLIO Datenschnittstelle"

    ''' <summary>
    ''' mbVerwalter and mbGrund both start False.
    ''' </summary>
    Private mbVerwalter As Boolean
    Private mbGrund As Boolean
    ''' <summary>
    ''' Instance of the nested type StampITParams from clsWordGEs, whose members are also imported
    ''' directly; Nothing until assigned.
    ''' </summary>
    Private oStampITParams As clsWordGEs.StampITParams
    ''' <summary>
    ''' Holds an E_Porto.Internetmarke object; it stays Nothing until created, so it must be
    ''' assigned before any member is used.
    ''' </summary>
    Private moEPorto As E_Porto.Internetmarke

    Private IniFile As String

    ''' <summary>
    ''' Starts False; because the control fields are WithEvents, setting their values in code raises
    ''' the same events as user input, and a flag like this can tell the two apart.
    ''' </summary>
    Private mbInLoad As Boolean


    ''' <summary>
    ''' msStandardpfad and msStandarddrucker are Strings that stay Nothing until set, so string
    ''' calls on them need a prior assignment.
    ''' </summary>
    Private msStandardpfad As String
    Private GlobalIniFile As String

    Private msStandarddrucker As String

#End Region

End Class
End Namespace
