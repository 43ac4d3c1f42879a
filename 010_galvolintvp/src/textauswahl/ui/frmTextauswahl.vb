' Declares, for the Windows Forms form frmTextauswahl, its disposal, the menu items, toolbar
' buttons, timers and text control it exposes as event-bound fields, and the constants and state
' fields shared across the class. Disposal releases the component container before the base form,
' and the fields carry form state between event handlers. Option Strict On forbids implicit
' narrowing conversions and late binding, so every value read from these fields must be converted
' explicitly. Reference fields start as Nothing until assigned, and the Protected and Friend ones
' can also be reached from derived classes or the same assembly.
Option Explicit On
Option Strict On

Imports System.Windows.Forms
Imports System.Drawing


Imports Selvolio.Central.Help
Imports Selvolio.Central.MenuUtility

Imports galvolin.tvp.ui
Imports galvolin.common.ui
Imports galvolin.tvp.global
Imports XPTrace = galvolin.common.xptrace
Imports System.Threading
Imports galvolin.tvp.textbaustein.routines
Imports galvolin.tvp.Datenexport.pdf
Imports galvolin.textauswahl.navigation
Imports galvolin.stm.ui
Imports galvolin.tvp.base
Imports TXTextControl
Imports galvolin.tvp.starttextverarbeitung.ViewModel
Imports galvolin.business.documentmanager

Namespace textauswahl.ui
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Friend Class frmTextauswahl
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes the base form dispose its handle and child controls even when
        ' releasing the component container throws.
        Try
            ' When disposing is False the call comes from finalization, so managed components are
            ' left alone; components is Nothing when no component was registered with the
            ' container.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets methods declared with Handles on these fields receive their events;
    ''' assigning a new control to a field moves those handlers to the new instance.
    ''' </summary>
    Friend WithEvents EinfügenToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NeuerBaumeintragToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents TextbausteinBearbeitenToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TextbausteinNeuErstellenToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MaskeImportierenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents TextbausteinEditorToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripButton4 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton5 As System.Windows.Forms.ToolStripButton
    ''' <summary>
    ''' Windows Forms timers raise Tick on the UI thread, so handlers may touch controls directly
    ''' but block the form while they run.
    ''' </summary>
    Friend WithEvents Timer3 As System.Windows.Forms.Timer
    Friend WithEvents UmbenennenToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents UmbenennenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents UmbenennenToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LöschenToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripButton7 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton6 As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents EBuchStandardToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EBuchTextformularbuchToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents KopierenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents KopierenToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tmrNotariatImport As System.Windows.Forms.Timer
    Friend WithEvents lblWait As System.Windows.Forms.Label
    Friend WithEvents TextControl1 As TXTextControl.TextControl
    Friend WithEvents ToolStripButton8 As System.Windows.Forms.ToolStripButton
    Friend WithEvents RaHelpProvider1 As Selvolio.Central.Help.RAHelpProvider

#Region "Constants"
    ''' <summary>
    ''' Constants are substituted at compile time, so a changed value takes effect at every use
    ''' without further edits.
    ''' </summary>
    Private Const LEEREINTRAG As String = "#Leereintrag#"
    Private Const LEERINITIALISIERT As Integer = -1
    Private Const COPYINDICATOR As String = "billigkopie"
    Private Const KENNZEICHEN_ID As String = "IDKennzn"

    Private Const EFORMULAR_ID As String = "AT"
    Private Const EMPTY_ID As String = "<EF>"

    'Standardtexte
    Private Const STANDARDTEXTE_ID As String = "STNDRD"
    Private Const STANDARDTEXTE_BEZ As String = "Standardtexte"

    'Icons
    Private Const IMAGE_LEAF As String = "leaf"
    Private Const IMAGE_CLOSED As String = "clos"
    Private Const IMAGE_OPEN As String = "open"
    Private Const IMAGE_INFO As String = "info"
    Private Const IMAGE_STANDARD As String = "stnd"


#End Region

#Region "Properties"
#Region "unsere Datentabellen"
    Protected oStructurTable As DataTable

#End Region
#End Region

#Region "Formularliste"


    Protected sSelStructurID As String

    Protected gsLetzterStand As String

#End Region

#Region "StructurenBearbeitung"


    Protected myCutEntry As TreeNode
    Protected oChangedNode As TreeNode

#End Region

#Region "Trace"
    Private oXPTrace As XPTrace.XPTrace
#End Region


#Region "Konstanten für Verzeichnisse und Registries"
    Protected Const gksLiefertexte As String = "Lieferordner für Textbausteine"
    Protected Const mksTitel As String = "Textbausteinverwaltung"
    Protected Const mksRegKey As String = "SELVOLIO E-Formularhandbuch"
    Protected Const mklMaxUnter As Integer = 9

    'Standardtexte
    Friend Const mks_OrdnerInfoText As String = "Ordnerinhalt"
    Friend Const gksLiefertextOrdner As String = "Lieferordner neue Textbausteine"
    ''' <summary>
    ''' The message is built from three constant pieces joined by carriage returns, which is allowed
    ''' in a Const because every part is itself constant.
    ''' </summary>
    Friend Const mskKennzeichenHinweis As String = "Im Ordner Kennzeichen können keine" & vbCr & _
                                                "Anpassungen vorgenommen werden, da diese" & vbCr & _
                                                "Einträge über das Datenupdate aktualisiert werden."
#End Region

#Region "Textbyteanzeige"
    Protected msDateiZumEinfuegen As String
#End Region

#Region "Statuslabels der Anzeige"
    ''' <summary>
    ''' The array stays Nothing until assigned, so reading its Length or elements before that throws
    ''' a NullReferenceException.
    ''' </summary>
    Protected marrListTBs() As String
    Protected msLabelEdit As String
    ''' <summary>
    ''' Holds a reference to a worker thread; a Thread object cannot be started a second time, so
    ''' each run needs a new instance.
    ''' </summary>
    Protected oTestThread As System.Threading.Thread
    Protected iTestProcID As Integer

#End Region

#Region "Status und Funktionalität Form"
    Protected mlSTATUS As Integer
    Protected msSuchbegriff As String
    Protected dtStruktur As DateTime

#End Region

#Region "Merker für Notariat"
    Protected msAngezeigteDatei As String

    Protected mMerkwerte As MerkWerteNeu
    ''' <summary>
    ''' Defaults to TimeSpan.Zero, and the Boolean below to False, until code assigns them.
    ''' </summary>
    Private mZeitspanne As TimeSpan
    Private mbUseAktuelleKennzeichen As Boolean
    ''' <summary>
    ''' Defaults to FormWindowState.Normal, the zero value of that enum.
    ''' </summary>
    Private miWindowsState As System.Windows.Forms.FormWindowState

    ''' <summary>
    ''' Not declared WithEvents, so handlers for this label must be attached with AddHandler rather
    ''' than a Handles clause.
    ''' </summary>
    Private lblPositionInsertFile As Label
#End Region

#Region "Events"
    ''' <summary>
    ''' RaiseEvent on this event does nothing when no handler is subscribed, so the raising code
    ''' needs no null check.
    ''' </summary>
    Public Event OnCenterForm As CenterFormEventHandler
#End Region
End Class
End Namespace
