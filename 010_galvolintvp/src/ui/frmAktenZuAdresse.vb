' Looks up the files (Akten) linked to one address number and lets the user pick one, exposing the
' chosen file number through AktennummerAusAktensuche. The value -1 in iAnzahlGefunden marks "not
' yet searched", so the search runs either when a caller first reads AnzahlGefunden or during
' Load, but not both. Reading the property first runs ListeFuellen(False), which takes a single
' hit directly and fills the list only for several. Load instead builds the columns and runs
' ListeFuellen(True), which closes the dialog with OK on exactly one hit. Selecting a row stores
' that row's file number, and the OK and cancel buttons then set DialogResult.
Option Strict On
Option Explicit On

Namespace ui
Public Class frmAktenZuAdresse

#Region "Instanzdeklarationen"
    Private iAdressnummerFuerAktensuche As Integer
    ''' <summary>
    ''' The placeholder "ßß" stays unless a single hit or a row selection overwrites it, and
    ''' cancelling restores it.
    ''' </summary>
    Private sAktennummerAusAktensuche As String = "ßß"

    Private sAufrufer As String

    Private oXPTrace As common.xptrace.XPTrace

    ''' <summary>
    ''' Holds -1 until a search has run; both AnzahlGefunden and Load test for -1 so ListeFuellen
    ''' and InitListView run only once.
    ''' </summary>
    Private iAnzahlGefunden As Integer
#End Region

#Region "Eigenschaften"
    Public ReadOnly Property AktennummerAusAktensuche() As String
        Get
            Return Me.sAktennummerAusAktensuche
        End Get
    End Property

    Public ReadOnly Property AnzahlGefunden() As Integer
        Get
            ' A read before the form loads runs the search without auto-closing, and Load then
            ' sees a count other than -1 and skips its own search.
            If Me.iAnzahlGefunden = -1 Then
                Me.iAnzahlGefunden = Me.ListeFuellen(False)
            End If
            Return Me.iAnzahlGefunden
        End Get
    End Property
#End Region

#Region "Konstruktor-Destruktor"
    Public Sub New(ByVal iAdrNr As Int32, Optional ByVal sAufrufInstanz As String = Nothing)
        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Me.iAdressnummerFuerAktensuche = iAdrNr
        Me.iAnzahlGefunden = -1

        If Not sAufrufInstanz Is Nothing Then
            Me.sAufrufer = sAufrufInstanz
        End If

        Me.oXPTrace = New common.xptrace.XPTrace(Me.Name, common.contracts.XPtraceAssemblyDebug.Start)
        If Me.oXPTrace.RADebugFlag(common.contracts.XPtraceSysDebug.Konstruktoron) Then
            Me.oXPTrace.Monitor("New", Me.sAufrufer)
        End If
    End Sub
#End Region

#Region "Load-Shown-OpenNew"
    Private Sub frmAktenZuAdresse_Load(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles Me.Load

        Try
            If Me.oXPTrace.RADebugFlag() Then
                Me.oXPTrace.Monitor("Form_Load")
            End If

            Me.Icon = Helper.GetActualIconWord(True)
            ' Appends the address number to the caption, so a caption "Akten" with address 4711
            ' becomes "Akten 4711".
            Me.Text = Me.Text & Space(1) & Me.iAdressnummerFuerAktensuche.ToString

            If Me.iAnzahlGefunden = -1 Then

                Me.InitListView()
                Me.iAnzahlGefunden = Me.ListeFuellen(True)

            End If
            Me.lvResult.Visible = True
        Catch ex As Exception
            MsgBox("Fehler beim Einlesen der Daten.", MsgBoxStyle.Exclamation, "SELVOLIO Datenschnittstelle - Hinweis")
        End Try

    End Sub

    Private Sub frmAktenZuAdresse_Shown(sender As Object, e As EventArgs) Handles Me.Shown

        Me.BringToFront()
        Me.Activate()
        Me.Focus()
        ' The list is disabled when Load found no files, so focus is only moved to it when it has
        ' entries.
        If Me.lvResult.Enabled Then
            Me.lvResult.Focus()
        End If

    End Sub
#End Region

    Private Sub InitListView()

        Me.lvResult.Items.Clear()

        ' Widths derive from the list width: at 510 pixels, CInt(510 / 3) = 170 and CInt(510 /
        ' 1.7) = 300.
        Me.lvResult.Columns.Add("Aktennummer", CInt(Me.lvResult.Width / 3))
        Me.lvResult.Columns.Add("Aktenbezeichnung", CInt(Me.lvResult.Width / 1.7))

    End Sub

    ''' <summary>
    ''' Returns the number of files found, and 0 for an address number out of range; any exception
    ''' is swallowed and the count reached so far is returned.
    ''' </summary>
    Private Function ListeFuellen(ByVal bFromLoad As Boolean) As Integer
        Dim iAnzahl As Integer = 0
        Dim oAdrInAkte As galvolin.stm.AdrInAkte
        Dim i As Integer

        Try
            ' Accepts 1 to 9999999; 0, negative numbers and 10000000 take the invalid-number
            ' branch.
            If Me.iAdressnummerFuerAktensuche < 10000000 And Me.iAdressnummerFuerAktensuche > 0 Then

                oAdrInAkte = New stm.AdrInAkte
                If Me.oXPTrace.RADebugFlag Then
                    Me.oXPTrace.Monitor("lies Akten")
                End If

                oAdrInAkte.Get_Akten(CLng(Me.iAdressnummerFuerAktensuche))

                If bFromLoad = False Then

                    ' In this mode the count comes from the collection, because the list is filled
                    ' only when there are several hits.
                    iAnzahl = oAdrInAkte.colAkten.Count

                    If Me.oXPTrace.RADebugFlag Then
                        Me.oXPTrace.Monitor("Gefunden: " & iAnzahl.ToString)
                    End If

                    If iAnzahl = 0 Then

                        MsgBox("Zu dieser Adresse wurden keine Akten gefunden.", MsgBoxStyle.Information, "SELVOLIO Datenschnittstelle - Suchergebnis")

                    ElseIf iAnzahl = 1 Then

                        ' A single hit is taken directly, with no list entries created.
                        Me.sAktennummerAusAktensuche = oAdrInAkte.colAkten(0).Akte

                    Else

                        ' InitListView clears the items and adds the columns here, before Load;
                        ' Load then skips its own call because the count is no longer -1.
                        Me.InitListView()

                        If Me.oXPTrace.RADebugFlag Then
                            Me.oXPTrace.Monitor("übertrage Daten")
                        End If

                        For i = 0 To oAdrInAkte.colAkten.Count - 1

                            With Me.lvResult.Items.Add(String.Empty)

                                ' The Tag carries the file number behind an "ID" prefix, which
                                ' Mid(..., 3) later strips, e.g. "ID123" gives "123"; the leading
                                ' spaces in Text are only for display.
                                .Tag = "ID" & oAdrInAkte.colAkten(i).Akte
                                .Text = "  " & oAdrInAkte.colAkten(i).Akte
                                .SubItems.Add(" " & oAdrInAkte.colAkten(i).Aktenkurzbezeichnung)

                            End With

                        Next

                    End If

                Else

                    If Me.oXPTrace.RADebugFlag Then
                        Me.oXPTrace.Monitor("übertrage Daten")
                    End If

                    For i = 0 To oAdrInAkte.colAkten.Count - 1

                        With Me.lvResult.Items.Add(String.Empty)

                            .Tag = "ID" & oAdrInAkte.colAkten(i).Akte
                            .Text = "  " & oAdrInAkte.colAkten(i).Akte
                            .SubItems.Add(" " & oAdrInAkte.colAkten(i).Aktenkurzbezeichnung)

                        End With

                    Next

                    iAnzahl = Me.lvResult.Items.Count

                    If Me.oXPTrace.RADebugFlag Then
                        Me.oXPTrace.Monitor("Gefunden: " & iAnzahl.ToString)
                    End If

                    If iAnzahl = 0 Then

                        ' Disabling the empty list also stops the Shown handler from focusing it.
                        Me.lvResult.Enabled = False
                        MsgBox("Zu dieser Adresse wurden keine Akten gefunden.", MsgBoxStyle.Information, "SELVOLIO Datenschnittstelle - Suchergebnis")

                    ElseIf iAnzahl = 1 Then

                        Me.sAktennummerAusAktensuche = Mid(Me.lvResult.Items(0).Tag.ToString, 3)

                        If bFromLoad = True Then
                            ' With exactly one hit during Load, the dialog ends with OK without
                            ' the user choosing.
                            Me.DialogResult = DialogResult.OK
                        End If

                    End If

                End If

            Else

                If bFromLoad = True Then
                    ' For an invalid number during Load, the form is hidden before the message box
                    ' is shown.
                    Me.Visible = False
                End If
                MsgBox(Me.iAdressnummerFuerAktensuche.ToString & " ist keine gültige Adressnummer.", MsgBoxStyle.Information, "SELVOLIO Datenschnittstelle - Falsche Eingabe")

            End If

        Catch ex As Exception

        End Try

        ListeFuellen = iAnzahl

    End Function

    Private Sub XpsAbschluss1_ButtonAbbruchClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonAbbruchClick
        ' Resets to the placeholder so that cancelling does not hand back a row selected earlier.
        Me.sAktennummerAusAktensuche = "ßß"
        If Me.oXPTrace.RADebugFlag Then
            Me.oXPTrace.Monitor("ButtonAbbruchClick", Me.sAktennummerAusAktensuche)
        End If
        Me.DialogResult = DialogResult.Abort
    End Sub

    Private Sub XpsAbschluss1_ButtonOKClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonOKClick
        If Me.oXPTrace.RADebugFlag Then
            Me.oXPTrace.Monitor("ButtonOKClick", Me.sAktennummerAusAktensuche)
        End If
        ' OK returns the current value, which is still the placeholder if neither a single hit nor
        ' a selection set it.
        Me.DialogResult = DialogResult.OK
    End Sub

    ''' <summary>
    ''' Runs on SelectedIndexChanged; when the selection is cleared, Count is 0 and the previously
    ''' stored number is kept.
    ''' </summary>
    Private Sub lvResult_Click(sender As Object, e As EventArgs) Handles lvResult.SelectedIndexChanged

        If Me.lvResult.SelectedItems.Count > 0 Then

            If Not (Me.lvResult.SelectedItems(0).Tag Is Nothing) Then
                Me.sAktennummerAusAktensuche = Mid(Me.lvResult.SelectedItems(0).Tag.ToString, 3)
            Else
                ' A row without a Tag yields an empty string, which differs from the cancel
                ' placeholder.
                Me.sAktennummerAusAktensuche = String.Empty
            End If

        End If

    End Sub

    Private Sub XpToolBar1_ButtonInfoClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpToolBar1.ButtonInfoClick

        Dim sHilfeBeschreibung As String
        ' Help is only shown when the main menu is running; it passes Ctrl+Alt+F1 together with a
        ' fixed help identifier.
        If Helper.HauptmenueGestartet() Then
            Dim RAclsRAKeys As New common.ramain.RAclsRAKeys
            sHilfeBeschreibung = "32word"
            RAclsRAKeys.RA_Keys(False, New KeyEventArgs(Keys.F1 Or Keys.Control Or Keys.Alt), sHilfeBeschreibung)
        End If

    End Sub

End Class
End Namespace
