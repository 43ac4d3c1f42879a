' Declares the controls and state for a print-settings form that has three parallel groups of
' controls: Original, Abschrift and LAbschrift. Each group has a printer combo box, two tray combo
' boxes with their labels, and duplex and signet check buttons. Zoom, save and print-scheme
' controls sit alongside these groups. Callers pass values in through write-only properties, and
' the constructor sets the page count to 1. Option Explicit On makes every variable need a
' declaration, so a misspelled field name fails to compile.
Option Explicit On
Imports galvolin.common.xptrace
Imports galvolin.business.Stammdaten.ra7DataTypes
Imports System.Windows.Forms

Partial Public Class frmDruck3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every control is declared WithEvents, so handlers in this class can attach to it with a
    ''' Handles clause, and assigning a new control to the field moves those handlers with it.
    ''' </summary>
    Public WithEvents chkOperFax As galvolin.ui.XPCheckButton
    Public WithEvents chkFaxZusaetzlich As galvolin.ui.XPCheckButton
    Public WithEvents chkOriginalDuplex As galvolin.ui.XPCheckButton
    Public WithEvents chkSignetOriginal As galvolin.ui.XPCheckButton
    Public WithEvents chkOriginalDuplexF As galvolin.ui.XPCheckButton
    Public WithEvents chkOriginalDuplexS1 As galvolin.ui.XPCheckButton
    Public WithEvents Label14 As Label
    ''' <summary>
    ''' The three groups follow the same naming pattern, so code that handles one group usually has
    ''' a matching counterpart in the other two.
    ''' </summary>
    Public WithEvents cmbSchachtFolgeOriginal As ComboBox
    Public WithEvents cmbSchachtS1Original As ComboBox
    Public WithEvents lblOriginalSchachtF As Label
    Public WithEvents lblOriginalSchachtS1 As Label
    Public WithEvents cmbDruckerOriginal As ComboBox
    Public WithEvents Label11 As Label
    Public WithEvents Label10 As Label
    Public WithEvents chkAbschriftDuplex As galvolin.ui.XPCheckButton
    Public WithEvents chkSignetAbschrift As galvolin.ui.XPCheckButton
    Public WithEvents chkAbschriftDuplexF As galvolin.ui.XPCheckButton
    Public WithEvents chkAbschriftDuplexS1 As galvolin.ui.XPCheckButton
    Public WithEvents cmbSchachtFolgeAbschrift As ComboBox
    Public WithEvents cmbSchachtS1Abschrift As ComboBox
    Public WithEvents lblAbschriftSchachtF As Label
    Public WithEvents lblAbschriftSchachtS1 As Label
    Public WithEvents cmbDruckerAbschrift As ComboBox
    Public WithEvents Label17 As Label
    Public WithEvents Label18 As Label
    Public WithEvents Label15 As Label
    Public WithEvents Label16 As Label
    Public WithEvents chkLAbschriftDuplex As galvolin.ui.XPCheckButton
    Public WithEvents chkMarkLAbschrift As galvolin.ui.XPCheckButton
    Public WithEvents chkSignetLAbschrift As galvolin.ui.XPCheckButton
    Public WithEvents chkLAbschriftDuplexF As galvolin.ui.XPCheckButton
    Public WithEvents chkLAbschriftDuplexS1 As galvolin.ui.XPCheckButton
    Public WithEvents cmbSchachtFolgeLAbschrift As ComboBox
    Public WithEvents cmbSchachtS1LAbschrift As ComboBox
    Public WithEvents lblLAbschriftSchachtF As Label
    Public WithEvents lblLAbschriftSchachtS1 As Label
    Public WithEvents cmbDruckerLAbschrift As ComboBox
    Public WithEvents Label25 As Label
    Public WithEvents Label26 As Label
    ''' <summary>
    ''' The four zoom check buttons are separate from the printer groups.
    ''' </summary>
    Public WithEvents chkZoomA4 As galvolin.ui.XPCheckButton
    Public WithEvents chkZoomA2 As galvolin.ui.XPCheckButton
    Public WithEvents chkZoomO4 As galvolin.ui.XPCheckButton
    Public WithEvents chkZoomO2 As galvolin.ui.XPCheckButton
    ''' <summary>
    ''' The save check buttons and the separate chkDokumentSpeichern button are declared here
    ''' together.
    ''' </summary>
    Public WithEvents chkSaveOrdner As galvolin.ui.XPCheckButton
    Public WithEvents chkSaveDruckdatei As galvolin.ui.XPCheckButton
    Public WithEvents chkSaveEAkte As galvolin.ui.XPCheckButton
    Public WithEvents chkDokumentSpeichern As galvolin.ui.XPCheckButton
    ''' <summary>
    ''' The print-scheme buttons and combo box work beside the oDruckschemen field declared below.
    ''' </summary>
    Public WithEvents btnDruckschemaSpeichern As galvolin.ui.XPButton
    Public WithEvents btnDruckschemaNeu As galvolin.ui.XPButton
    Public WithEvents cmbDruckschema As ComboBox

#Region "Properties"

    'Ereignistypen
    ''' <summary>
    ''' Declared WithEvents, so assigning a new object here moves every Handles-bound handler to
    ''' that object and detaches them from the old one.
    ''' </summary>
    Private WithEvents oDruckschemen As printword.DruckschemenVerwaltung

    ''' <summary>
    ''' These properties have only setters, so callers can hand values to the form, but outside code
    ''' cannot read them back through the property.
    ''' </summary>
    Public WriteOnly Property AdressNummer() As String
        Set(ByVal Value As String)
            sAdressNummer = Value
        End Set
    End Property
    Public WriteOnly Property AktenNummer() As String
        Set(ByVal Value As String)
            sAktennummer = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting this property replaces the page count of 1 that the constructor sets.
    ''' </summary>
    Public WriteOnly Property AnzahlSeiten() As Integer
        Set(ByVal Value As Integer)
            miAnzahlSeiten = Value
        End Set
    End Property

    Public WriteOnly Property AltGrFunktions() As Boolean
        Set(ByVal Value As Boolean)
            bAltGrFkt = Value
        End Set
    End Property

    Public WriteOnly Property AbschriftPHvorhanden() As Boolean
        Set(ByVal Value As Boolean)
            mbAbschriftPHvorhanden = Value
        End Set
    End Property

    ''' <summary>
    ''' These flags all start as False until code sets them.
    ''' </summary>
    Private bInit As Boolean = False
    Private bSetDuplex As Boolean = False
    Private bStandardModus As Boolean = False

    ''' <summary>
    ''' This is a public field, not a property, so any caller can change it at any time; it starts
    ''' at SaveOptions.none.
    ''' </summary>
    Public MoeglicheSpeichereien As SaveOptions = SaveOptions.none

    ''' <summary>
    ''' The print mode starts as standard no matter which mode is passed to the constructor.
    ''' </summary>
    Private iTVPrintMode As TV_PrintMode = TV_PrintMode.TV_PrintMode_Standard

    Private iAnzahltETB As Integer = 0

#End Region

#Region "Konstruktoren und Destruktoren"

    ''' <summary>
    ''' Sets the page count to 1, so it has a value even if AnzahlSeiten is never assigned.
    ''' </summary>
    Public Sub New(ByVal PrintModus As TV_PrintMode, ByVal sLocalIniFile As String, ByVal sBKDruckschema As String, ByVal oTracer As XPTrace, ByVal oTVFunc As ITVFunktionen, ByVal sHelp As String,
                   _PrinterCache As Dictionary(Of String, PrinterInfo),
                   ByVal Rechtebuendel As clsRechte)
        miAnzahlSeiten = 1
    End Sub
#End Region

    Private Sub ZeigeEinstellungenUndAktualisiere()
    End Sub

End Class
