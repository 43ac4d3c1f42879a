''' <summary>
''' Klasse für die Unterakten einer Akte 
''' </summary>
<Serializable()> Public Class colUnterakten
    Inherits List(Of clsUnterakte)

    Public Sub New()
    End Sub
End Class


<Serializable()> Public Class clsUnterakte
    Public Sub New()
    End Sub
    Private mvarlLaufendenummer As Integer
    ''' <summary>
    ''' Read-only; only the sAktenNr setter sets it.
    ''' </summary>
    Public ReadOnly Property llaufendeNummer() As Integer
        Get
            llaufendeNummer = mvarlLaufendenummer
        End Get
    End Property
    Private mvarlAktenJahrgang As Integer
    Public ReadOnly Property lAktenJahrgang() As Integer
        Get
            lAktenJahrgang = mvarlAktenJahrgang
        End Get
    End Property
    Private mvarsAktenNr As String
    Public Property sAktenNr() As String
        Get
            sAktenNr = mvarsAktenNr
        End Get

        Set(ByVal Value As String)
            ' Prüfen, ob gültige Akten-Nr benutzt
            If AktenNummerPrüfen(Value) = False Then
                ' bei ungültiger Aktennummer
                mvarlAktenJahrgang = 0
                mvarlLaufendenummer = 0
                mvarsAktenNr = ""
            Else
                ' nur bei gültiger Aktennummer
                ' Jahrgang und Lfd. Nr abtrennen, die Unterakte wird hier ignoriert
                modMain_akten.trenneAkte(Value, mvarlLaufendenummer, mvarlAktenJahrgang, 0, False, True)
                mvarsAktenNr = Value
            End If
        End Set
    End Property

    Friend Shared Function AktenNummerPrüfen(ByVal sAktenNr As String) As Boolean
        Try
            ' Wenn nach dem Schrägstrich folgende Zeichen sind
            ' ist es eine Aktennummer
            Dim i As Integer
            ' A valid number needs a "/" at position 2 or later, a non-zero number before it
            ' as read by Val, and at least one non-blank among the two characters after it.
            ' For example, "12/24" passes, while "/24", "0/24" and "12/" fail.
            i = InStr(sAktenNr, "/")

            ' Wenn kein Schrägstrich vorhanden, ist es auch keine A-Nr
            If i < 2 Then
                Return False
            End If
            ' wenn vor dem Schrägstrich keine Zeichen kommen, ist
            ' es auch keine gültige Nummer
            If CInt(Val(sAktenNr)) = 0 Then
                AktenNummerPrüfen = False
                Exit Function
            End If

            ' wenn hinter dem Schrägstrich keine Zeichen kommen,
            ' ist es auch keine gültige Nummer
            If Len(Trim(Mid(sAktenNr, i + 1, 2))) = 0 Then
                ' Aktennummer sicher ungültig, weil letzter char = /
                AktenNummerPrüfen = False
            Else
                ' Nummer ist gültig
                AktenNummerPrüfen = True
            End If
            Exit Try
        Catch exc As Exception
            ' Any exception, such as a leading number too large for CInt, shows a modal
            ' message box and counts as invalid. The setter then clears all three values.
            MsgBox(exc.Message.ToString & vbNewLine & _
                   exc.StackTrace.ToString, _
                   MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.SystemModal, _
                   "Aktennummerprüfen")
            Return False
        End Try

    End Function
End Class
