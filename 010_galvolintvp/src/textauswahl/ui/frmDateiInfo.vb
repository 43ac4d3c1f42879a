' Shows a read-only summary of one file: its name, size, creation time, last access time and
' read-only flag, in a white borderless text box. The caller sets DateiName before showing the
' form, because the text is built only once, on Load. The window icon comes from the constructor
' argument or from Helper.GetActualIconWord. The hidden Button1 and the OK button of XpsAbschluss1
' both close the form.
Option Explicit On
Option Strict On

Imports System.IO
Imports System.Windows.Forms.Control
Imports galvolin.tvp.textauswahl.ui

Namespace textauswahl.ui
Public Class frmDateiInfo

    Private sDateiName As String = String.Empty
    Private AufruferIcon As Icon = Nothing

    Public Property DateiName() As String
        Get
            Return sDateiName
        End Get
        Set(value As String)
            ' A Nothing value is ignored and the previous name is kept, so GetDateiInfo never gets
            ' a null path.
            If value IsNot Nothing Then sDateiName = value
        End Set
    End Property

    ''' <summary>
    ''' Standard-Konstruktor.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Public Sub New()
        InitializeComponent()
        AufruferIcon = Helper.GetActualIconWord(True)
    End Sub

    ''' <summary>
    ''' Paramerterisierter Konstruktor.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Public Sub New(CalllerIcon As Icon)
        InitializeComponent()
        AufruferIcon = CalllerIcon
    End Sub

    Private Sub frmDateiInfo_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Shown
        'HACK: Focus auf Schaltfläche OK setzen ...
        With XpsAbschluss1.Button(galvolin.ui.XPSAbschluss.btnIds.OK)
            ' Shown fires after Load, once the form is visible, so the OK button can take the
            ' focus here.
            If .CanFocus Then .Focus()
        End With
    End Sub

    Private Sub frmDateiInfo_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' A null caller icon keeps the icon set in the designer.
        If AufruferIcon IsNot Nothing Then Me.Icon = AufruferIcon
        Button1.Visible = False
        Me.BackColor = Color.White
        TextBox1.BackColor = Color.White
        TextBox1.BorderStyle = BorderStyle.None
        TextBox1.Font = New System.Drawing.Font("Segoe UI", 10)

        Call GetDateiInfo()
    End Sub

    ''' <summary>
    ''' Alle Nötigen Infos zur Datei eintragen ...
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Private Sub GetDateiInfo()
        Try
            ' Building the FileInfo or reading its properties can throw, for example on an invalid
            ' path or denied access. The Catch writes the message into the text box instead of
            ' failing the Load.
            Dim fInfo As New System.IO.FileInfo(sDateiName)
            If fInfo.Exists Then
                TextBox1.Text = "Dateiname: " & sDateiName & ControlChars.CrLf & ControlChars.CrLf & _
                                "Größe: " & FormatFileSize(fInfo.Length) & ControlChars.CrLf & ControlChars.CrLf & _
                                "Erstelldatum: " & fInfo.CreationTime.ToString & ControlChars.CrLf & ControlChars.CrLf & _
                                "Letzter Zugriff: " & fInfo.LastAccessTime.ToString & ControlChars.CrLf & ControlChars.CrLf & _
                                "Schreibgeschützt: " & IIf(fInfo.IsReadOnly, "Ja", "Nein").ToString
            Else
                TextBox1.Text = "Datei <" & sDateiName & "> nicht gefunden."
            End If
        Catch ex As Exception
            TextBox1.Text = "Fehler beim Zugriff auf Datei:" & ControlChars.CrLf & ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Entsprechende Größenangabe formatieren ...
    ''' </summary>
    ''' <param name="lFileSize">Größe der Datei ...</param>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    Private Function FormatFileSize(ByVal lFileSize As Long) As String
        ' For 1536 bytes, this gives "1,536 Bytes" in en-US formatting. Since 1536 < 1048576, the
        ' result is "1.50 KB (1,536 Bytes)".
        Dim sDummy As String = lFileSize.ToString("###,###,###,##0") & " Bytes"
        If lFileSize < 1024 Then
            'Bytes und der Originalstring
            Return sDummy
        ElseIf (lFileSize < 1048576) Then
            'KBytes
            Return (lFileSize / 1024).ToString("F2") & " KB (" & sDummy & ")"
        Else
            'MBytes
            Return (lFileSize / 1024 / 1024).ToString("F2") & " MB (" & sDummy & ")"
        End If
    End Function

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click, XpsAbschluss1.ButtonOKClick
        Me.Close()
    End Sub
End Class
End Namespace
