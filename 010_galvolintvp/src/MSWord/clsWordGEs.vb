' Wraps the modal Word settings dialog frmWordOptions and passes its results back through
' properties that read and write module-level globals from modMain. The constructor resets the
' shared OK and dictation-mark flags. Show then builds the dialog and relays its centering and
' login-test events through this class's own events. It shows the dialog modally, copies the stamp
' parameters back to the caller, and detaches the handlers before disposing.
Imports galvolin.tvp.ui
Imports galvolin.tvp.ui.frmWordOptions
Imports galvolin.tvp.MSWord.modMain
'------------------------------------------------------------------------------------------
'beinhaltet alle Funktionen für die Dialoge für WORD-Vorlagen
'------------------------------------------------------------------------------------------
Imports galvolin.common
Imports galvolin.common.contracts
Imports galvolin.common.xptrace
Imports System.Windows.Forms
Namespace MSWord
Public Class clsWordGEs

    Public Delegate Sub CenterDialog(ByVal sender As Object, ByVal e As CenterDialogEventArgs)
    Public Delegate Sub EPortLoginTestEventHandler(ByVal sender As Object, ByVal e As LoginTestEventParam)

    Public Event OnCenterDialog As CenterDialog
    Public Event OnEPortLoginTest As EPortLoginTestEventHandler

    Public Function Show(ByVal gbWordDOCX As Boolean,
                         ByVal gbWord2007 As Boolean,
                         ByVal gbAusVB6pd8 As Boolean,
                         ByRef StampParams As StampITParams) As Integer

        Try

            ' The third argument is False only when sAufrufer equals "exe" ignoring case. The
            ' constructor parameter of the same name goes into sAufrufInstanz, so this field keeps
            ' "2007" unless a caller assigns it directly.
            Dim oDialog As New frmWordOptions(gbWordDOCX, gbWord2007, sAufrufer.ToLower <> "exe", StampParams, gbAusVB6pd8, Me.GetType.ToString)
            With oDialog
                AddHandler .OnCenterDialog, AddressOf Zentrierung
                AddHandler .OnLoginTest, AddressOf TestLogin
                ' This comparison is case-sensitive, unlike the one above. "EXE" therefore changes
                ' the dialog argument but leaves the title unchanged.
                If sAufrufer = "Exe" Then
                    .Text = "Einstellungen Textverarbeitung MS-Word"
                End If
                'Zentrierung des Dialogs anpassen
                RaiseEvent OnCenterDialog(Me, New CenterDialogEventArgs(oDialog))

                If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("Show", "Rufe Einstellungsdialog auf")
                .ShowDialog()
                ' Copied back whenever ShowDialog returns, whichever button closed the dialog.
                StampParams = .StampITParameter
                ' The handlers are detached before Dispose so the dialog keeps no references to
                ' this instance.
                RemoveHandler .OnCenterDialog, AddressOf Zentrierung
                RemoveHandler .OnLoginTest, AddressOf TestLogin
                .Close()
                .Dispose()
            End With
        Catch ex As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.DEBUG_TOOL_MESSAGE) Then oXPTrace.Monitor("Show", "Fehler", ex.Message)
            GenerateError("clsWordGEs.Show")
        End Try
    End Function
    Private Sub TestLogin(sender As Object, e As LoginTestEventParam)
        RaiseEvent OnEPortLoginTest(sender, e)
    End Sub
    ''' <summary>
    ''' Re-wraps the dialog's own event args in this class's CenterDialogEventArgs, so outside
    ''' listeners deal with a single args type.
    ''' </summary>
    Private Sub Zentrierung(ByVal sender As Object, ByVal e As frmWordOptions.CenterDialogEventArgs)
        'Zentrierung des Dialogs anpassen
        RaiseEvent OnCenterDialog(sender, New CenterDialogEventArgs(e.Dialog))
    End Sub

    Private xBenutzerDZ As String = Nothing
    Private xEinstellungenRegister As Integer = 0
    Private oXPTrace As XPTrace
    Private sAufrufInstanz As String = String.Empty
    Public sAufrufer As String = "2007"

    Public Sub New(Optional ByVal sAufrufer As String = Nothing)
        ' These flags are module-level and shared, so resetting them here stops a previous
        ' instance's OK state from leaking into this one.
        gbBenutzerDZvonAussen = False
        xEinstellungenRegister = 0
        gbOKausgefuehrt = False
        If Not sAufrufer Is Nothing Then
            sAufrufInstanz = sAufrufer
        End If
        oXPTrace = New XPTrace("clsWordGEs", XPtraceAssemblyDebug.DEBUG_TVP)
        If Not oXPTrace Is Nothing Then
            If oXPTrace.RADebugFlag(XPtraceSysDebug.DEBUG_DEBUG_MESSAGE) Then
                oXPTrace.Monitor("New", sAufrufInstanz)
            End If
        End If
    End Sub

    Public ReadOnly Property OKgeklickt() As Boolean
        Get
            OKgeklickt = gbOKausgefuehrt
        End Get
    End Property

    ''' <summary>
    ''' After OK, the getter returns the global dictation mark. Otherwise it returns whatever was
    ''' last set here, or Nothing.
    ''' </summary>
    Public Property BenutzerDZ() As String
        Get
            If gbOKausgefuehrt = True Then xBenutzerDZ = gsBenutzerDiktatzeichen
            Return xBenutzerDZ
        End Get

        Set(ByVal Value As String)
            xBenutzerDZ = Value
            gsBenutzerDiktatzeichen = xBenutzerDZ
            ' Marks the dictation mark as supplied by the caller instead of loaded elsewhere.
            gbBenutzerDZvonAussen = True
        End Set
    End Property
    Public Property AuftraegeKomplett() As Integer
        Get
            AuftraegeKomplett = glAuftraegeKomplett
        End Get

        Set(ByVal Value As Integer)
            glAuftraegeKomplett = Value
        End Set
    End Property
    Public WriteOnly Property EinstellungenRegister() As Integer
        Set(ByVal Value As Integer)
            xEinstellungenRegister = Value
            ' Mirrored into the global, because the local field has no getter.
            glEinstellungenRegister = xEinstellungenRegister
        End Set
    End Property

    Public Class CenterDialogEventArgs
        Inherits EventArgs
        Private oForm As Form

        Public ReadOnly Property Form() As Form
            Get
                Return oForm
            End Get
        End Property

        Public Sub New(ByVal oDialog As Form)
            oForm = oDialog
        End Sub
    End Class

    ''' <summary>
    ''' Carries the stamp product data into the dialog and back out through the ByRef argument of
    ''' Show.
    ''' </summary>
    Public Structure StampITParams
        Dim dPreis As Double
        Dim iProduktID As Int32
        Dim sProduktinfo As String
        Dim sProduktbeschreibung As String
        Dim dDatum As Date
    End Structure

End Class
End Namespace
