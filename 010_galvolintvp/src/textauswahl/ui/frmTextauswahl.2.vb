' Holds the settings and results of a Windows form whose callers configure it through public
' properties before showing it, each property reading or writing a protected or private backing
' field, except AktenNr, which goes straight to XpAktenNr.Aktennummer. GewaehlteTexte hands back
' the myTexte list gathered by the form. The constructor picks a trace object, runs the designer
' setup, wires the help provider, then either calls InitControls at once or starts Timer2 instead,
' depending on a parameter check.
Option Strict On
Option Explicit On
Option Infer Off

Imports galvolin.common
Imports galvolin.common.global
Imports galvolin.environment
Imports galvolin.common.ramain

Imports galvolin.global.ui.controls.components.formComponents.menu

Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports galvolin.common.xmlContracts
Imports galvolin.documents.classification.cloud
Imports galvolin.documents.classification
Imports galvolin.common.contracts
Imports galvolin.common.xptrace
Imports galvolin.common.strings
Imports galvolin.common.datetime
Imports galvolin.security

Imports galvolin.tvp.textauswahl.business
Imports galvolin.common.winforms
Imports SELVOLIO.Legacy.Interface

Namespace textauswahl.ui
Partial Friend Class frmTextauswahl
    Inherits System.Windows.Forms.Form

#Region "Properties / Variables"
    ''' <summary>
    ''' Returns the same List instance the form holds, not a copy, so a caller that changes it
    ''' changes myTexte too.
    ''' </summary>
    Public ReadOnly Property GewaehlteTexte As List(Of String)
        Get
            Return myTexte
        End Get
    End Property

    Public Property SelectedStructurID As String
        Get
            Return sSelStructurID
        End Get
        Set(ByVal value As String)
            sSelStructurID = value
        End Set
    End Property

    ''' <summary>
    ''' Write-only, so callers cannot read it back; inside the class the value lives in iAltSetting.
    ''' </summary>
    Public WriteOnly Property ALTSetting As Integer
        Set(ByVal value As Integer)
            iAltSetting = value
        End Set
    End Property

    Public Property Printable As Boolean
        Get
            Return bPrintable
        End Get
        Set(ByVal value As Boolean)
            bPrintable = value
        End Set
    End Property

    Public Property Kurzbrief As Boolean
        Get
            Return bKB
        End Get
        Set(ByVal value As Boolean)
            bKB = value
        End Set
    End Property

    Public Property Word As Boolean
        Get
            Return bWord
        End Get
        Set(ByVal value As Boolean)
            bWord = value
        End Set
    End Property

    Public Property LibreOffice As Boolean
        Get
            Return bLibre
        End Get
        Set(ByVal value As Boolean)
            bLibre = value
        End Set
    End Property

    Public Property KTV As Boolean
        Get
            Return bKTV
        End Get
        Set(ByVal value As Boolean)
            bKTV = value
        End Set
    End Property

    Public Property EXE As Boolean
        Get
            Return bEXE
        End Get
        Set(ByVal value As Boolean)
            bEXE = value
        End Set
    End Property

    Public Property WithDOCX As Boolean
        Get
            Return bDocx
        End Get
        Set(ByVal value As Boolean)
            bDocx = value
        End Set
    End Property

    Public Property AutoVollzug As Boolean
        Get
            Return bAV
        End Get
        Set(ByVal value As Boolean)
            bAV = value
        End Set
    End Property

    ''' <summary>
    ''' Stored in iRemoveRootNode despite the property name; unless set, it stays NODE_MODE.NORMAL.
    ''' </summary>
    Public Property TreeViewMode As NODE_MODE
        Get
            Return iRemoveRootNode
        End Get
        Set(ByVal value As NODE_MODE)
            iRemoveRootNode = value
        End Set
    End Property

    ''' <summary>
    ''' Keeps no field of its own on this form: both get and set pass through to
    ''' XpAktenNr.Aktennummer.
    ''' </summary>
    Public Property AktenNr As String
        Get
            Return XpAktenNr.Aktennummer
        End Get
        Set(ByVal value As String)
            XpAktenNr.Aktennummer = value
        End Set
    End Property

    Public Property Datei As String
        Get
            Return msDateiZumEinfuegen
        End Get
        Set(ByVal value As String)
            msDateiZumEinfuegen = value
        End Set
    End Property

    Protected iRemoveRootNode As NODE_MODE = NODE_MODE.NORMAL
    Protected bDocx As Boolean = False
    Protected bWord As Boolean = False
    Protected bKTV As Boolean = False
    Protected bEXE As Boolean = False
    Protected bKB As Boolean = False
    Protected bAV As Boolean = False
    Protected bLibre As Boolean = False
    Protected bPrintable As Boolean = False
    Protected bMitDateinamen As Boolean = False

    Protected bZeigeVorauswahl As Boolean = True


    Protected bInit As Boolean = True
    Protected bBusy As Boolean = False
    ''' <summary>
    ''' Keeps -1 until ALTSetting is assigned.
    ''' </summary>
    Protected iAltSetting As Int32 = -1

    Protected bRechtZumAendern As Boolean = False
    Protected myTexte As New List(Of String)
    Protected bDragDropAllowed As Boolean = False

    ''' <summary>
    ''' Name of Invoker.
    ''' </summary>
    Private sAufrufInstanz As String = String.Empty

    Protected bAutoOpen As Boolean = True

    Protected mbStrukturNichtAktuell As Boolean = False
    Protected mbStrukturWirdAktualisiert As Boolean = False

    ''' <summary>
    ''' WithEvents lets Handles clauses in this class bind to the watcher's events; it stays Nothing
    ''' until something assigns it.
    ''' </summary>
    Private WithEvents myWatcher As clsWatchXML

    ''' <summary>
    ''' Starts at -1.
    ''' </summary>
    Protected miMitGrussformeln As Integer = -1
#End Region
    ''' <summary>
    ''' Both arguments are optional; passing Nothing for sAufrufer leaves sAufrufInstanz as
    ''' String.Empty.
    ''' </summary>
    Public Sub New(Optional ByVal sAufrufer As String = Nothing, Optional ByVal MyXPTrace As XPTrace = Nothing)

        MyBase.New()

        ' A trace supplied by the caller is reused with its debug flags; otherwise a new trace is
        ' created for this form in the UserInterface debug category.
        If MyXPTrace IsNot Nothing Then
            oXPTrace = MyXPTrace
        Else
            oXPTrace = New XPTrace("frmTextauswahl", XPtraceAssemblyDebug.UserInterface)
        End If

        If sAufrufer IsNot Nothing Then
            sAufrufInstanz = sAufrufer
        End If


        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Logs creation with the invoker name only when the ObjectCreationDestruction debug flag
        ' is on; with no caller name the logged value is empty.
        If oXPTrace IsNot Nothing AndAlso oXPTrace.RADebugFlag(XPtraceSysDebug.ObjectCreationDestruction) Then
            oXPTrace.Monitor("New", sAufrufInstanz)
        End If

        ' The help file path is the configured help path with a trailing backslash ensured plus
        ' hd-wnprn.chm; F1 on the form opens topic ID 500.
        With RaHelpProvider1
            .HelpNamespace = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sHelpPath) & "hd-wnprn.chm"
            .SetHelpKeyword(Me, "500")
            .SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
            .SetShowHelp(Me, True)
        End With

        ' When the parameter check for 20373 is true, InitControls is not called here: the
        ' designer interval is kept in Timer2.Tag (as a boxed Integer), the interval becomes 6000
        ' ms, and the timer starts.
        If Helper.AufParameterAktiv(20373, 0) Then
            Timer2.Tag = Timer2.Interval
            Timer2.Interval = 6000
            Timer2.Start()
        Else
            ' Add any initialization after the InitializeComponent() call.
            InitControls()
        End If


    End Sub

    ''' <summary>
    ''' Declared after the constructor but still set before its body runs, since VB field
    ''' initializers execute right after MyBase.New(); defaults are 6 and 0.
    ''' </summary>
    Private miMaxVisible As Int32 = 6
    Private miClickWaitTime As Integer = 0



End Class
End Namespace
