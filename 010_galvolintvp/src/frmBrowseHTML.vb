' Shows a local HTML file in an embedded browser control and lets the user print it, close the
' form, or store the file in an electronic record through a toolbar button. Callers pass the file
' path and record details through write-only properties. Setting the path navigates the browser at
' once. The stored values are read later by the Activated handler and the toolbar handler.
' Keyboard shortcuts go to the same OK and cancel handlers as the buttons, and both of those close
' the form.
Option Strict Off
Option Explicit On
Imports galvolin.common.ramain
Imports Microsoft.VisualBasic.Compatibility
Friend Class frmBrowseHTML
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Only the length of this path decides whether OK is enabled, even when the file could not be
    ''' loaded.
    ''' </summary>
    Private msFileAddress As String
    ''' <summary>
    ''' msAktenNummer, msAktenSB, msNotarName and msUrkunde are only stored here and handed
    ''' unchanged to modHRA.bSaveFileInEAkte, so they must be set before the toolbar save runs.
    ''' </summary>
    Private msAktenNummer As String
    Private msAktenSB As String
    Private msNotarName As String
    Private msUrkunde As String

    Private Const M_SLASH As String = "/"
    Private Const M_BACKSLASH As String = "\"
    Private lIDEloAkte As Integer
    Public WriteOnly Property sFileAddress() As String
        Set(Value As String)
            msFileAddress = Value
            If RARuntime.Instance.RAFileSize(msFileAddress) > 0 Then
                webInfo.Navigate(New System.Uri("file:///" & Replace(msFileAddress, "\", "/")))
            End If
        End Set
    End Property
    Public WriteOnly Property sAktenNummer() As String
        Set(Value As String)
            msAktenNummer = Value
        End Set
    End Property
    Public WriteOnly Property sUrkundemNummer() As String
        Set(Value As String)
            msUrkunde = Value
        End Set
    End Property

    Public WriteOnly Property sNotarName() As String
        Set(Value As String)
            msNotarName = Value
        End Set
    End Property

    Public WriteOnly Property sAktenSB() As String
        Set(Value As String)
            msAktenSB = Value
        End Set
    End Property

    Private Sub IECommandPrint()
        Dim sError As String
        Dim KeysClass As New RAclsRAKeys
        ' Print errors are trapped, and a message appears only if an error occurred and
        ' RADebugMessages is true.
        On Error Resume Next
        Err.Clear()
        webInfo.Print()
        If Err.Number <> 0 And KeysClass.RADebugMessages Then
            sError = "Fehler: "
            ' Negative numbers are shown as eight hex digits: Hex(-1) gives FFFFFFFF, padded with
            ' zeros and cut to the last eight characters. Positive numbers stay decimal.
            If Err.Number < 0 Then
                sError = sError & Microsoft.VisualBasic.Right(StrDup(8, "0") & Hex(Err.Number), 8)
            Else
                sError = sError & Err.Number
            End If
            sError = sError & vbCr & Err.Description & vbCr & "Zeile: " & Erl()
            MsgBox(sError, MsgBoxStyle.Information, Me.Text)
        End If
        On Error GoTo 0
    End Sub
    Private Sub frmBrowseHTML_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Activated
        ' This is checked again on every activation.
        XPSAbschluss1.Button(XPSAbschluss1.btnIds.idOK).Enabled = Len(msFileAddress) > 0
    End Sub

    Private Sub frmBrowseHTML_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode
        ' Integer division by &H10000 moves the modifier bits down to Shift 1, Control 2 and Alt
        ' 4, so Ctrl+Enter (KeyData &H2000D) gives 2.
        Dim shift As Short = eventArgs.KeyData \ &H10000
        Dim KeysClass As New RAclsRAKeys
        ' Any result other than 1 or 2 is ignored.
        Select Case KeysClass.RA_Keys(True, KeyCode, shift)
            Case 1
                XPSAbschluss1_ButtonOKClick(XPSAbschluss1, New System.EventArgs())
            Case 2
                XPSAbschluss1_ButtonAbbruchClick(XPSAbschluss1, New System.EventArgs())
        End Select
    End Sub

    Private Sub frmBrowseHTML_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim lret As Integer
        lret = CheckEloDrive()
        If lret > 0 Then
            With XPToolBar1
            End With
        End If
    End Sub

    Private Sub frmBrowseHTML_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Resize
        With webInfo
            ' Sizes are computed in twips to leave a 60-twip margin, which is 4 pixels at 96 DPI.
            ' The height also subtracts the browser's top offset and the button bar's height, so
            ' the browser ends above the buttons.
            .Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(Me.ClientRectangle.Width) - 60)
            .Height = VB6.TwipsToPixelsY(VB6.PixelsToTwipsY(Me.ClientRectangle.Height) - VB6.PixelsToTwipsY(.Top) - VB6.PixelsToTwipsY(XPSAbschluss1.Height) - 60)
        End With
    End Sub
    Private Sub XPSAbschluss1_ButtonAbbruchClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles XPSAbschluss1.ButtonAbbruchClick
        Me.Close()
    End Sub

    Private Sub XPSAbschluss1_ButtonDruckerClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles XPSAbschluss1.ButtonDruckerClick
        IECommandPrint()
        Me.BringToFront()
    End Sub

    Private Sub XPSAbschluss1_ButtonOKClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles XPSAbschluss1.ButtonOKClick
        Me.Close()
    End Sub

    Private Sub XPToolBar1_ButtonClick(ByVal eventSender As System.Object, ByVal eventArgs As galvolin.ui.XPToolBar.XPToolBarClickEventArgs) Handles XPToolBar1.ButtonClick
        ' The save runs only for the tool whose ID equals a positive lIDEloAkte. The description
        ' is appended with no space, so deed 123 gives "Handelsregisteranmeldung für UR-Nr.123".
        If lIDEloAkte > 0 And eventArgs.iToolID = lIDEloAkte Then
            modHRA.bSaveFileInEAkte(msAktenNummer, _
                                            msNotarName, _
                                            "Handelsregisteranmeldung für UR-Nr." & msUrkunde, _
                                            msAktenSB, _
                                            msFileAddress)
        End If
    End Sub
End Class
