' Declares the fields of a Windows Forms dialog class: designer-marked controls held as WithEvents
' fields, an event that reports the dialog status, and private state for printer data, file names
' and attachments. Being Partial, it merges with any other declarations of frmDrucken5 into one
' form type.
Imports galvolin.common
Imports galvolin.tvp.printword
Imports Selvolio.Central.Help
Imports System.Runtime.InteropServices
Imports galvolin.common.xptrace

Imports galvolin.bu.dms.business.swcore.dataclass


Imports galvolin.central.global.definitions
Imports galvolin.central.user.interface.components
Imports galvolin.business.stammdaten
Imports System.Security.Principal

Imports Infragistics.Win.ToolTip
Imports Selvolio.Central.Documents.Channels




<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmDrucken5
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Controls are Friend WithEvents fields, so any method with a Handles clause naming one of
    ''' them stays attached even when the field is given a new control instance.
    ''' </summary>
    Friend WithEvents cboBemerkung As galvolin.ui.XPComfo
    Friend WithEvents lblRubrik As System.Windows.Forms.Label
    Friend WithEvents lblSchlagwort As System.Windows.Forms.Label
    Friend WithEvents lblBemerkung As System.Windows.Forms.Label
    Friend WithEvents lblEmpfänger As System.Windows.Forms.Label
    Friend WithEvents CmbDKSWeg2 As galvolin.bu.dms.ui.cmbDKSWeg
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents XpComfo1 As galvolin.ui.XPComfo
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents XPchkDDspeichern As galvolin.ui.XPCheckButton
    Friend WithEvents lblDatum As System.Windows.Forms.Label
    Friend WithEvents lblOrderDateiname As System.Windows.Forms.Label
    Friend WithEvents XPchkVerzeichnis As galvolin.ui.XPCheckButton
    Friend WithEvents lblDruckdateinummer As System.Windows.Forms.Label
    Friend WithEvents picEndfass As System.Windows.Forms.PictureBox
    Friend WithEvents lblSpeicherformat As System.Windows.Forms.Label
    Friend WithEvents Label31 As System.Windows.Forms.Label
    Friend WithEvents XPchkEakte As galvolin.ui.XPCheckButton
    Friend WithEvents CmbDKSWeg3 As galvolin.bu.dms.ui.cmbDKSWeg
    Friend WithEvents lblWeb As System.Windows.Forms.Label
    Friend WithEvents XPchkWebakte2 As galvolin.ui.XPCheckButton
    Friend WithEvents lblPosteingang As System.Windows.Forms.Label
    Friend WithEvents chkPosteingang As galvolin.ui.XPCheckButton
    Friend WithEvents CmbDKSWeg5 As galvolin.bu.dms.ui.cmbDKSWeg
    Friend WithEvents CmbDKSWeg4 As galvolin.bu.dms.ui.cmbDKSWeg
    Friend WithEvents XpComfo2 As galvolin.ui.XPComfo
    Friend WithEvents DateTimePicker1 As System.Windows.Forms.DateTimePicker
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents RaHelpProvider1 As Selvolio.Central.Help.RAHelpProvider

    ''' <summary>
    ''' Subscribers attach with AddHandler or through a WithEvents variable. A RaiseEvent with no
    ''' subscribers does nothing.
    ''' </summary>
    Public Event OnCenterDialog As OnCenterDialogEventHandler     'Rückgabe des Dialog-Status (OK oder Abbr)


    Private oXPTrace As XPTrace


    ''' <summary>
    ''' These object fields start as Nothing, so they must be assigned before any member is used on
    ''' them, or a NullReferenceException follows.
    ''' </summary>
    Private oDruckerInfo As printword.PrinterInfoCache
    Private PrinterCache As Dictionary(Of String, PrinterInfo)
    Private oZusatzschreiben As printword.Zusatzschreiben
    Private sAktennummer As String
    Private msSchemaAngewendet As String
    Private bNeuesDruckschema As Boolean
    Private sIniFile As String
    Private sAnlagedateien As String
    Private sHelpfile As String
    ''' <summary>
    ''' The two sentences are joined by Chr(13) &amp; Chr(10) (CR LF), so the text shows on two
    ''' lines. It says that a left click adds one copy and a right click removes one.
    ''' </summary>
    Private Const stETB As String = "+1 Exemplar = Klick linke Maustaste" & Chr(13) & Chr(10) & " -1 Exemplar = Klick rechte Maustaste"
    Private Const mksOhneAufdruck As String = "(ohne)"
    ''' <summary>
    ''' Boolean fields start False until set.
    ''' </summary>
    Private bAltGrFkt As Boolean
    Private mbAbschriftPHvorhanden As Boolean
    Private sAdressNummer As String

    ''' <summary>
    ''' Dim at class level declares Private fields, so these start at 0.
    ''' </summary>
    Dim iXstart As Integer
    Dim iYstart As Integer

    ''' <summary>
    ''' The attachment list starts as Nothing and is stored apart from its string field and from
    ''' sAnlagedateien, so each must be set on its own.
    ''' </summary>
    Private _Anlagedateien As List(Of EGVPDocumentsItem)
    Private _AnlagedateienString As String


End Class
