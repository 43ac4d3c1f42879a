' Shows a modal dialog where the user picks one entry in each of two checked lists and returns the
' picks as 1-based numbers through Aktiv and Passiv, with 0 meaning nothing is checked. The
' constructor can preselect entries, and the two SelectedIndexChanged handlers clear the other
' checks when the selection moves. The OK and Abort buttons close the dialog by setting
' DialogResult, and Escape and Enter are routed to buttons of XpsAbschluss1. Creation and closing
' are reported through an XPTrace instance when its debug flags allow it.
#Region "NAMESPACES"
Imports Selvolio4
Imports Selvolio.Office.Controls
Imports galvolin.common.xptrace
Imports galvolin.common.contracts
Imports galvolin.tvp.contract
Imports galvolin.common.ramain
Imports galvolin.ui
Imports galvolin.common.stammdaten
Imports galvolin.common
Imports System.ComponentModel
Imports System.Array
Imports System.Threading
#End Region


Namespace ui

    Public Class frmParteirolle

#Region "PUBLIC PROPERTIES"

        ''' <summary>
        ''' Returns the index of the first checked item plus one, so checking the top item gives 1;
        ''' with nothing checked the result is 0.
        ''' </summary>
        Public ReadOnly Property Aktiv() As Integer
            Get
                Dim iReturn As Integer = 0
                If CheckedListBox1.CheckedIndices.Count > 0 Then
                    iReturn = CheckedListBox1.CheckedIndices.Item(0) + 1
                End If

                Return iReturn
            End Get
        End Property

        ''' <summary>
        ''' Same mapping as Aktiv, applied to CheckedListBox2.
        ''' </summary>
        Public ReadOnly Property Passiv() As Integer
            Get
                Dim iReturn As Integer = 0
                If CheckedListBox2.CheckedIndices.Count > 0 Then
                    iReturn = CheckedListBox2.CheckedIndices.Item(0) + 1
                End If

                Return iReturn

            End Get
        End Property

#End Region


#Region "MODULE LEVEL VARIABLES"

        ''' <summary>
        ''' Caller name taken from the constructor and passed to the trace monitor on closing; stays
        ''' empty when no caller is given.
        ''' </summary>
        Dim sAufruferInstanz As String = String.Empty
        Dim oXPTrace As XPTrace

#End Region

#Region "PRIVATE UI EVENTS"

        Private Sub XpsAbschluss1_ButtonAbbruchClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonAbbruchClick
            Me.DialogResult = Windows.Forms.DialogResult.Abort
        End Sub

        Private Sub XpsAbschluss1_ButtonOKClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonOKClick
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End Sub


        Private Sub frmParteirolle_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
            ' Reports the close only if the trace object exists and its CLOSED debug flag is set.
            If Not oXPTrace Is Nothing Then If Me.oXPTrace.RADebugFlag(XPtraceSysDebug.CLOSED) Then Me.oXPTrace.Monitor("FormClosed", sAufruferInstanz)
        End Sub

        Private Sub frmParteirolle_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
            If e.KeyCode = Keys.Escape Then
                ' Escape and Enter press buttons 6 and 7 of XpsAbschluss1, so the key runs through
                ' that control's click handling.
                CType(Me.XpsAbschluss1.Button(6), Button).PerformClick()
            ElseIf e.KeyCode = 13 Then
                CType(Me.XpsAbschluss1.Button(7), Button).PerformClick()
            End If

        End Sub

        Private Sub frmParteirolle_Load(sender As Object, e As EventArgs) Handles MyBase.Load
            Me.Icon = Helper.GetActualIconWord(True)
            ' With the Abbruch button set as CancelButton, Escape also reaches it through the
            ' standard form mechanism.
            Me.CancelButton = Me.XpsAbschluss1.Button(XPSAbschluss.btnIds.idAbbruch)
        End Sub

        Private Sub CheckedListBox1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckedListBox1.SelectedIndexChanged
            ' Every check is cleared before the selected row is checked, so a new selection is
            ' left as the only checked item. For example, selecting row 2 after row 0 leaves only
            ' row 2 checked, and Aktiv then returns 3.
            For i As Integer = 0 To CheckedListBox1.Items.Count - 1
                CheckedListBox1.SetItemChecked(i, False)
            Next
            CheckedListBox1.SetItemChecked(CheckedListBox1.SelectedIndex, True)
        End Sub


        ''' <summary>
        ''' Same single-check rule as the first list, backing Passiv.
        ''' </summary>
        Private Sub CheckedListBox2_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckedListBox2.SelectedIndexChanged
            For i As Integer = 0 To CheckedListBox2.Items.Count - 1
                CheckedListBox2.SetItemChecked(i, False)
            Next
            CheckedListBox2.SetItemChecked(CheckedListBox2.SelectedIndex, True)
        End Sub


#End Region

        ''' <summary>
        ''' iAktiv and iPassiv use the same 1-based numbers the properties return. Only values 1 to
        ''' 4 are applied, so the default of -1, or 0, leaves a list unchecked, and 3 checks index
        ''' 2.
        ''' </summary>
        Public Sub New(Optional sAufrufer As String = Nothing, Optional iAktiv As Int32 = -1, Optional iPassiv As Int32 = -1)
            ' Dieser Aufruf ist für den Designer erforderlich.
            InitializeComponent()
            ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
            If Not sAufrufer Is Nothing Then Me.sAufruferInstanz = sAufrufer
            oXPTrace = New XPTrace(Me.Name, XPtraceAssemblyDebug.FORM)
            If Not oXPTrace Is Nothing Then If Me.oXPTrace.RADebugFlag(XPtraceSysDebug.CREATION) Then Me.oXPTrace.Monitor("New", sAufrufer)
            If iAktiv > 0 And iAktiv < 5 Then
                CheckedListBox1.SetItemChecked(iAktiv - 1, True)
            End If
            If iPassiv > 0 And iPassiv < 5 Then
                CheckedListBox2.SetItemChecked(iPassiv - 1, True)
            End If
        End Sub

        ''' <summary>
        ''' Raising and activating the dialog once it is shown gives it focus, so key presses reach
        ''' the KeyDown handler.
        ''' </summary>
        Private Sub frmParteirolle_Shown(sender As Object, e As EventArgs) Handles Me.Shown
            Me.BringToFront()
            Me.Activate()
            Me.Focus()
        End Sub

        Private Sub XpToolBar1_ButtonInfoClick(sender As Object, e As EventArgs) Handles XpToolBar1.ButtonInfoClick
            ' The Ctrl+Alt+F1 event is forwarded to RA_Keys only after the main menu has been
            ' started; otherwise the info button does nothing.
            If Helper.HauptmenueGestartet Then
                Dim o32RA As New RAclsRAKeys
                Dim sAnzeigename As String = "32word"
                o32RA.RA_Keys(False, New KeyEventArgs(Keys.Control Or Keys.Alt Or Keys.F1), sAnzeigename) '///F1-Taste
            End If
        End Sub
    End Class

End Namespace
