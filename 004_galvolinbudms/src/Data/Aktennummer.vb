' Wraps the shared DMSData.Aktennummer in a serializable case-number type for this assembly. Every
' constructor passes its arguments unchanged to the base class. The base DataChanged event is
' raised again as the Friend Changed event, and the base hook for user messages is sent to the
' runtime message box.
Imports galvolin.bu.dms.DMSData

Namespace Data
    <Serializable>
    Public Class Aktennummer
        Inherits DMSData.Aktennummer

#Region "Events"

        Friend Event Changed As EventHandler

        ''' <summary>
        ''' Raises Changed again with Me as sender, so listeners inside the assembly see the derived
        ''' instance; the event arguments pass through untouched.
        ''' </summary>
        Private Sub Aktennummer_DataChanged(sender As Object, e As EventArgs) Handles MyBase.DataChanged
            RaiseEvent Changed(Me, e)
        End Sub

#End Region

#Region "Contructors"

        Public Sub New(iNummer As Integer, shJahgang As Short, yUnterAkte As Byte)
            MyBase.New(iNummer, shJahgang, yUnterAkte)
        End Sub

        Public Sub New(poolpath As String, iNummer As Integer, shJahgang As Short, yUnterAkte As Byte)
            MyBase.New(poolpath, iNummer, shJahgang, yUnterAkte)
        End Sub

        Public Sub New(cAktennummer As Aktennummer)
            MyBase.New(cAktennummer)
        End Sub

        Public Sub New(sAktennummer As String)
            MyBase.New(sAktennummer)
        End Sub

        Public Sub New(poolpath As String, sAktennummer As String)
            MyBase.New(poolpath, sAktennummer)
        End Sub

        ''' <summary>
        ''' Leaves all state to the base default constructor; DMSCryptFileInfo and ELO use this form
        ''' for their empty starting values.
        ''' </summary>
        Public Sub New()
        End Sub

#End Region

#Region "Private methods"

        Protected Overrides Sub showVSXMessage(sAkte As String, sPoolpath As String, sMsg2Show As String)
            Dim sTitle As String = "E-Akte" 'Default
            Dim oActivForm As Form = Nothing
            ' The title falls back to "E-Akte" when no form is active or reading the active form
            ' throws; the exception is swallowed so the message is still shown.
            Try
                oActivForm = Form.ActiveForm
                If oActivForm IsNot Nothing Then
                    sTitle = oActivForm.Text
                End If
            Catch ex As Exception
            End Try

            RARuntime.Instance.RAMsgBoxEx(sMsg2Show, sTitle, MessageBoxButtons.OK)
        End Sub

#End Region

    End Class
End Namespace
