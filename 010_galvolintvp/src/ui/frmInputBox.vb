' A text-input dialog: the caller builds it with a caller name, an optional help file and a
' required tracer, then sets the prompt through Meldungszeile and reads the typed text through
' Eingabe. OK and Cancel set DialogResult and only hide the form, so the caller can still read
' Eingabe afterwards. Enter in the text box acts as OK once some text is typed.
Imports galvolin.common.ramain
Imports galvolin.common.xptrace
Imports galvolin.ui

Namespace ui
''' <summary>
''' Infobox zum Löschen eines Text-Bausteins
''' </summary>
Friend Class frmInputBox

    ''' <summary>
    ''' Reads and writes the text box directly, so the value is whatever is in the box at the moment
    ''' of access.
    ''' </summary>
    Public Property Eingabe As String
        Get
            Return XpTextBox1.Text
        End Get
        Set(value As String)
            XpTextBox1.Text = value
        End Set
    End Property
    Public Property Meldungszeile As String

        Get
            Return Label1.Text

        End Get

        Set(value As String)
            Label1.Text = Value

        End Set
    End Property

    ''' <summary>
    ''' Both Show overloads have empty bodies, so calling Show through this class displays nothing.
    ''' </summary>
    Protected Overridable Overloads Sub Show(ByVal owner As IWin32Window)
    End Sub

    Protected Overridable Overloads Sub Show()
    End Sub

    ''' <summary>
    ''' Initialisierung
    ''' </summary>
    Public Sub New(ByVal sAufrufer As String, ByVal sHelpFile As String,
                   ByVal oTracer As XPTrace,
                   Optional ByVal HilfeNr As Integer = 2900)


        ' Set before the Nothing check so sAufrufinstanz is never Nothing, even when no caller is
        ' passed.
        Me.sAufrufinstanz = String.Empty

        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()


        If sAufrufer IsNot Nothing Then
            Me.sAufrufinstanz = sAufrufer
        End If

        'helpdatei bereitstellen
        If sHelpFile IsNot Nothing Then
            ' F1 on the form opens topic HilfeNr (2900 unless given) in the help file; without a
            ' file no help is wired.
            With RaHelpProvider1
                .HelpNamespace = sHelpFile
                .SetHelpNavigator(Me, HelpNavigator.TopicId)
                .SetHelpKeyword(Me, HilfeNr.ToString)
                .SetShowHelp(Me, True)
            End With
        End If

        ' A missing tracer aborts construction after the designer controls already exist.
        If oTracer Is Nothing Then
            Throw New Exception("Kein Trace-Objekt definiert")
        Else
            Me.oXPTrace = oTracer
        End If

        ' Frame 1 moves down 4 and loses 7 in height, frame 2 moves up 4.
        Me.XpFrame1.Top = Me.XpFrame1.Top + 4
        Me.XpFrame1.Height = Me.XpFrame1.Height - 7
        Me.XpFrame1.BackColor = Color.White
        Me.XpFrame1.Style = 64
        Me.BackColor = Color.White

        Me.XpFrame2.Top = Me.XpFrame2.Top - 4
        Me.XpFrame2.BackColor = Color.White
        Me.XpFrame2.Style = 64

        Me.Icon = Helper.GetActualIconWord(False)

    End Sub

    Protected sAufrufinstanz As String
    Protected oXPTrace As XPTrace


    Private Sub XpsAbschluss1_ButtonAbbruchClick(sender As Object, e As EventArgs) Handles XpsAbschluss1.ButtonAbbruchClick
        Me.DialogResult = DialogResult.Cancel
        Me.Hide()
    End Sub

    Private Sub XpsAbschluss1_ButtonOKClick(sender As Object, e As EventArgs) Handles XpsAbschluss1.ButtonOKClick
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Hide()
    End Sub

    Private Sub XpTextBox1_KeyDown(sender As Object, e As KeyEventArgs) Handles XpTextBox1.KeyDown
        If e.KeyCode = Keys.Enter AndAlso Len(XpTextBox1.Text) > 0 Then
            e.Handled = True
            ' Empty text leaves Enter unhandled.
            XpsAbschluss1_ButtonOKClick(sender, Nothing)
        End If
    End Sub

    Private Sub frmInputBox_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Dim oSubTrace As New RAclsRAKeys
        oSubTrace.RA_Keys(True, e)

    End Sub

    Private Sub frmLöschen_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown

        If XpTextBox1.Enabled Then XpTextBox1.Focus()

    End Sub

    Private Sub XpToolBar1_ButtonHilfeClick(sender As Object, e As EventArgs) Handles XpToolBar1.ButtonHilfeClick

        ' Simulating F1 reuses the help settings made in the constructor.
        SendKeys.Send("{F1}")

    End Sub

    Private Sub frmInputBox_Load(sender As Object, e As EventArgs) Handles Me.Load

    End Sub
End Class
End Namespace
