' Declares the controls and instance state of a Windows Forms dialog class. This partial part has
' no methods, so the class's other partial parts set and read every field here. The
' DesignerGenerated attribute marks the class for the forms designer. The WithEvents fields let
' handlers attach to these controls' events through Handles clauses.
Imports System.ComponentModel
Imports System.Windows.Forms.Screen
Imports tessnet2_32
Imports galvolin.common
Imports galvolin.common.common
Imports galvolin.common.routines
Imports galvolin.common.xptrace
Imports talrevik.central.global.definitions
Imports galvolin.business.starttextverarbeitung
Imports galvolin.tvp.helper
Imports galvolin.tvp.saveword
Imports Selvolio.Office.Controls
Imports Selvolio.Office.Controls.ConnectorControls
Imports Selvolio.Office.Controls.AttachmentControl
Imports Selvolio.Office.Controls.AttachmentControl.AttachmentItem
Imports System.Threading
Imports Selvolio.Office.Controls.SelectionDialog
Imports talrevik.central.user.interface.components.EbBoxInterface
Imports Selvolio.Office.Controls.Templates
Imports Selvolio.Office.Controls.Templates.UserControls
Imports Selvolio.Office.Controls.CommonDefinitions
Imports Common.tvp.EBriefFreigabeInterface
Imports Common

#Region " Klasse: frmDrucken "

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmDrucken2017
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The forms designer uses this container for non-visual components.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    Private WithEvents Label12 As System.Windows.Forms.Label

    ''' <summary>
    ''' These four buttons are Public, so code outside the form can reach and change them, unlike
    ''' the Private panel, picture box and combo box fields.
    ''' </summary>
    Public WithEvents btnMarkLA As NoFocusCueButton
    Public WithEvents btnSignLA As NoFocusCueButton
    Public WithEvents btnSignA As NoFocusCueButton
    Public WithEvents btnSignO As NoFocusCueButton
    Friend WithEvents lblSpeichern As Label
    Friend WithEvents picAddAttachment As NoFocusCueButton
    Friend WithEvents cmbKurzbrief As galvolin.ui.XPComfo
    Friend WithEvents cmbGrussformel As galvolin.ui.XPComfo
    Private WithEvents panbeA As System.Windows.Forms.Panel
    Private WithEvents picLupe As System.Windows.Forms.PictureBox
    Private WithEvents picBEA As System.Windows.Forms.PictureBox
    Private WithEvents lblBEAan As System.Windows.Forms.Label
    Private WithEvents cmbBEAan As System.Windows.Forms.ComboBox
    Private WithEvents cmbBEAvon As System.Windows.Forms.ComboBox
    Private WithEvents chkBEANew As galvolin.ui.XPCheckButton
    Private WithEvents lblBEAvon As System.Windows.Forms.Label
    Private WithEvents chkEVersand As galvolin.ui.XPCheckButton
    Friend WithEvents ToolTip3 As ToolTip
    Public WithEvents btnWiedervorlagen As galvolin.ui.XPButton
    Public WithEvents btnVerfuegung As galvolin.ui.XPButton
    Public WithEvents btnNotiz As galvolin.ui.XPButton
    Friend WithEvents pbSofortnachricht As PictureBox

#Region " Instance Variables "

    ''' <summary>
    ''' Public, so code outside the form can read, fill or replace it directly. It stays Nothing
    ''' until something assigns it.
    ''' </summary>
    Public PrinterCache As Dictionary(Of String, PrinterInfo)
    Private oXPTrace As XPTrace
    Private msAktennummer As String
    Private MoeglicheSpeichereien As Verwaltung_SpeicherOptionenUndModi
    Private bNeuesDruckschema As Boolean

#Region " Events "

#End Region


#Region " Properties "

#Region " TVPrintMode "

#End Region


#End Region

    Private sIniFile As String
    Private sAnlagedateien As String
    Private listAnlagen As List(Of EGVPDocumentsItem)
    Private sHelpfile As String
    ''' <summary>
    ''' The two lines are joined with vbCrLf so the text shows as two rows. It says that a left
    ''' click adds one copy and a right click removes one.
    ''' </summary>
    Private Const stETB As String = "+1 Exemplar = Klick linke Maustaste" & vbCrLf & " -1 Exemplar = Klick rechte Maustaste"
    ''' <summary>
    ''' Fixed display text kept in one constant, so every use shares the same literal.
    ''' </summary>
    Private Const mksOhneAufdruck As String = "(ohne)"
    Private Const UNGUELTIGER_STATUS As Integer = 12345
    Private bAltGrFkt As Boolean
    Private sAdressNummer As String
    Private oDruckerInfo As printword.PrinterInfoCache
    Private oZusatzschreiben As printword.Zusatzschreiben
    Private msSchemaAngewendet As String
    Private msSclipFileName As String
    Private iXstart As Integer
    Private iYstart As Integer
    Private oSpeicherformat As clsSpeicherformat
    Private oDDSpWerteVerwaltung As WerteVW_DDSpeichern
    Private msBemerkung As String
    Private accentColor As Color
    Private oDMSDocFlds As galvolin.bu.dms.Data.DMSDocumentFields
    Private mPostkorbRecht As PostkorbRechte
    Private useSortFunction As Boolean
    Private startSortWithZero As Boolean
    ''' <summary>
    ''' Public counterpart to the private attachment fields above. Because it is a plain field and
    ''' not a property, setting it runs no code.
    ''' </summary>
    Public AnlagedateienString As String
    ''' <summary>
    ''' Public, so callers can set or read a Screen reference directly. It stays Nothing until
    ''' assigned.
    ''' </summary>
    Public CurrentScreen As System.Windows.Forms.Screen

#End Region

End Class
#End Region
