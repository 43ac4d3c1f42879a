#Region " Imports "
Imports galvolin.common.xptrace
Imports galvolin.tvp.MSWord
Imports galvolin.tvp.ProjectEvents
Imports galvolin.tvp.Smarttext

Imports RA.Workflow.DocumentManager.Interfaces.ClassInterfaces
Imports DocMan = RA.Workflow.DocumentManager
#End Region
Namespace ui
''' <summary>Druckschema zur Ansteuerung der Drucker und Druckschächte in OO3 
''' </summary>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmDrucken
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Components added to this container are disposed when the container is disposed, so anything
    ''' registered here shares the form's lifetime.
    ''' </summary>
    Private components As System.ComponentModel.IContainer
    Friend WithEvents DruckerlisteaktualisierenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnRefreshPrinterList As System.Windows.Forms.LinkLabel
    Friend WithEvents lblStatus2 As System.Windows.Forms.Label
    Friend WithEvents lblStatus1 As System.Windows.Forms.Label

    ''' <summary>
    ''' RaiseEvent does nothing while no handler is attached, so this event has no effect unless the
    ''' host subscribes.
    ''' </summary>
    Public Event OnCenterDialog As OnCenterDialogEventHandler

#Region "Deklarationen"

    ''' <summary>
    ''' Being a Const, this text is fixed at compile time and substituted wherever this class uses
    ''' it.
    ''' </summary>
    Private Const ksSchemaIndividuell As String = "Individuell"
    ''' <summary>
    ''' The array is Nothing until assigned, and For Each or Length on it then throws
    ''' NullReferenceException.
    ''' </summary>
    Private oControls() As Control

    ' Zusätzliche Parameter 
    Private sAnlagedateien As String
    ''' <summary>
    ''' String fields start as Nothing, not an empty string. VB string functions treat Nothing like
    ''' an empty string, but calling a .NET String method on it throws NullReferenceException.
    ''' </summary>
    Private sIniFile As String
    Private sBKDrkSchema As String

    ''' <summary>
    ''' Nothing until assigned, so calls through it before then throw.
    ''' </summary>
    Private oXPTrace As galvolin.common.xptrace.XPTrace
    Private clsTVFunktionen As tvp.ITVFunktionen
    Private sHelpfile As String

    'Liste aller verfügbaren Drucker
    Private lAvailablePrinters As List(Of String)

    'Informationen zum aktuellen Standardrucker
    Private sDefaultPrinter As String

    'Cache für die Drucker: Eigenschaftsdialog sollte nur einmal geöffnet werden.
    Public PrinterCache As Dictionary(Of String, PrinterInfo)

    ' Zwischenspeicher für den Dialog
    Private oStampitParams As clsWordGEs.StampITParams

    'Analog VBVisual7, Member hinzugefügt 24.10.2013
    Private iBtnDrucker, iBtnEAkte As Integer
    ''' <summary>
    ''' Both names share the CheckBox type. Without WithEvents, Handles clauses cannot bind to them,
    ''' and their events need AddHandler.
    ''' </summary>
    Private BtnDrucker, BtnEAkte As CheckBox

    ' Anzahl eingebundener Textbaustein

    ' eingebundener Textbaustein

    'Rechte-Bündel
    Private mRechtebuendel As clsRechte
    ''' <summary>
    ''' Stays 0 until assigned, so 0 means no version has been set yet.
    ''' </summary>
    Private miWordVersion As Integer

    Private miID_Button_EBrief As Integer 'Für RNUM 671180  
    Private bDruckerOriMitLokEinstellung As Boolean
    Private bDruckerAbMitLoE As Boolean
    Private bDruckerLAbMitLoE As Boolean
    Private bOnlyPrinterSettings As Boolean
#End Region
End Class
End Namespace
