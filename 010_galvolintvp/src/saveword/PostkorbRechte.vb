' Decides whether the logged-in user may send documents into another user's postbox, and shows the
' matching refusal messages. Permissions are read lazily from RECHTE.INI in the pool path. The
' result is either a right for all users or a positive list of permitted numbers.
' ExtractUserInformation can then replace that positive list with a block list keyed by postbox
' number, with display texts. Each integer IstBenutzerAddressierbar check records the tested
' number in miLastBenTested, and the message methods build their text from that entry, so a check
' must come before a message.
Imports galvolin.common.ramain

Namespace saveword
Public Class PostkorbRechte
    ''' <summary>
    ''' Stays uninitialisiert until the first HatErRechtFuerAlle call reads the rights;
    ''' GetPositivListe rereads them on every call.
    ''' </summary>
    Private mRecht As RechtGenerell
    ''' <summary>
    ''' Permitted postbox numbers 0 to 250 when the right is limited; set to Nothing by
    ''' ExtractUserInformation once the block list has taken over.
    ''' </summary>
    Private mBenutzerListe As List(Of Integer) = Nothing
    ''' <summary>
    ''' Postbox numbers the user may not send to, with their display text; when not Nothing it takes
    ''' precedence over mBenutzerListe in BenutzerInListe.
    ''' </summary>
    Private mBenutzerSperrListe As Dictionary(Of Integer, BenutzerData) = Nothing
    ''' <summary>
    ''' Display text of the logged-in user taken from the user array; while Nothing, AktiverBenutzer
    ''' builds the text from the runtime user instead.
    ''' </summary>
    Private msAktiverBenutzer As String = Nothing
    ''' <summary>
    ''' Last number passed to the integer IstBenutzerAddressierbar, -1 before any check;
    ''' GetLastBenutzerData looks this number up in the block list.
    ''' </summary>
    Private miLastBenTested As Integer = -1

    ''' <summary>
    ''' One per blocked postbox: display text plus a flag so ZeigeMeldung reports it only once.
    ''' Being a Structure, a changed copy must be written back into the dictionary.
    ''' </summary>
    Private Structure BenutzerData
        Public NummerUndName As String
        Public MeldungBereitsErfolgt As Boolean
        Sub New(sNummerUndName As String)
            Me.NummerUndName = sNummerUndName
            Me.MeldungBereitsErfolgt = False
        End Sub
    End Structure

    ''' <summary>
    ''' uninitialisiert has the value 0, which HatErRechtFuerAlle tests to decide whether the rights
    ''' still have to be read.
    ''' </summary>
    Private Enum RechtGenerell
        uninitialisiert = 0
        RechtFuerAlle = 1
        RechtFuerBestimmte = 2
    End Enum


    ''' <summary>
    ''' -1 for AktuellerBenutzer means the document lies in no postbox, which
    ''' IstInGesperrtemPostkorb treats as not blocked.
    ''' </summary>
    Sub New()
        Me.AktuellerBenutzer = -1
        mRecht = RechtGenerell.uninitialisiert
    End Sub

    ''' <summary>
    ''' Die Instanzvariable MBenutzerListe wird geliefert
    ''' </summary>
    Public Function GetPositivListe() As List(Of Integer)
        Dim listeKopie As List(Of Integer)
        ' Rereads the rights on each call. With the ALLE setting the list is not rebuilt and keeps
        ' whatever it held before. The returned list is a new copy made by ToList, so callers
        ' cannot change the internal one.
        Me.GetBerechtigteBenutzer()
        If Me.mBenutzerListe Is Nothing Then
            listeKopie = Nothing
        Else
            listeKopie = Me.mBenutzerListe.ToList
        End If

        GetPositivListe = listeKopie
    End Function

    Public Property AktuellerBenutzer() As Integer

    ''' <summary>
    ''' Without extracted text this yields "Benutzer 007 " plus the name for user number 7, the
    ''' number padded to three digits.
    ''' </summary>
    Private ReadOnly Property AktiverBenutzer As String
        Get
            Dim sAktBen As String
            If Me.msAktiverBenutzer Is Nothing Then
                With RARuntime.Instance
                    sAktBen = "Benutzer " & .RABenutzer.lNummer.ToString("000") & " " & .RABenutzer.sName
                End With
            Else
                sAktBen = Me.msAktiverBenutzer
            End If

            Return sAktBen
        End Get
    End Property

    Public Sub ExtractUserInformation(ByRef arrBenutzer As String(), sTrenner As String)
        ' With the right for all users no block list is built. HatErRechtFuerAlle also reads the
        ' rights here if not done yet, which builds mBenutzerListe for the Contains checks below.
        If Me.HatErRechtFuerAlle Then Exit Sub

        Dim iBNummer As Integer
        Dim iAktBenNummer As Integer = RARuntime.Instance.RABenutzer.lNummer
        Me.mBenutzerSperrListe = New Dictionary(Of Integer, BenutzerData)
        Dim z As BenutzerData

        ' Each entry starts with a three-digit user number; with separator "|" the entry "012|N"
        ' gets key 12 and text "012 N". Entries shorter than three characters or numbering 0 are
        ' skipped, so 0 never collides with the central postbox added below. A repeated non-zero
        ' number makes Dictionary.Add throw.
        For Each sEintrag As String In arrBenutzer
            If sEintrag.Length < 3 Then Continue For
            iBNummer = Val(sEintrag.Substring(0, 3))
            If iBNummer <> 0 Then
                ' The own entry only supplies the display text, since the own postbox is accepted
                ' by IstBenutzerAddressierbar without any list.
                If iBNummer = iAktBenNummer Then
                    msAktiverBenutzer = "Benutzer " & sEintrag.Replace(sTrenner, " ")
                Else
                    If Not mBenutzerListe.Contains(iBNummer) Then
                        z = New BenutzerData(sEintrag.Replace(sTrenner, " "))
                        mBenutzerSperrListe.Add(iBNummer, z)
                    End If
                End If
            End If
        Next

        ' Postbox 0 gets the central display text and is blocked unless 0 is in the permitted
        ' list.
        If Not Me.mBenutzerListe.Contains(0) Then
            z = New BenutzerData("000 Zentraler " & Helper.GetCurrentNameForPostkorb(False, False, False))
            mBenutzerSperrListe.Add(0, z)
        End If
        ' From here on BenutzerInListe works from the block list alone.
        If mBenutzerListe IsNot Nothing Then
            Me.mBenutzerListe.Clear()
            mBenutzerListe = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Returns a BenutzerData with NummerUndName Nothing when there is no block list or the last
    ''' tested number is not blocked; the message methods then show only the "undefiniert" box.
    ''' </summary>
    Private Function GetLastBenutzerData() As BenutzerData
        Dim BenDat As New BenutzerData(Nothing)
        If Not Me.mBenutzerSperrListe Is Nothing AndAlso mBenutzerSperrListe.ContainsKey(Me.miLastBenTested) Then
            BenDat = mBenutzerSperrListe.Item(Me.miLastBenTested)
        End If

        GetLastBenutzerData = BenDat
    End Function

    Public Sub ZeigeMeldung()
        Dim BD As BenutzerData = Me.GetLastBenutzerData()

        If BD.NummerUndName Is Nothing Then
            MsgBox("NummerUndName undefiniert", , "ZeigeMeldung")
            Exit Sub
        End If

        ' Shows the refusal once per blocked postbox. The flag is set on the local copy and
        ' written back because BenutzerData is a value type; without the write-back the message
        ' would repeat on every call.
        If Not BD.MeldungBereitsErfolgt Then
            Helper.ZeigeRAMsgBox(
                "Der angemeldete " & Me.AktiverBenutzer & " verfügt nicht über das erforderliche Recht " &
                "'Dokumente an Postkörbe anderer Benutzer senden', um Dokumente in den Postkorb " &
                "Benutzer " & BD.NummerUndName &
                " zu senden. Das Recht kann vom Verwalter in der Benutzerverwaltung / Rechteverwaltung vergeben werden.",
                False, Helper.GetCurrentNameForPostkorb(False, False, False))
            BD.MeldungBereitsErfolgt = True
            Me.mBenutzerSperrListe.Item(Me.miLastBenTested) = BD
        End If
    End Sub

    ''' <summary>
    ''' Unlike ZeigeMeldung, this method and ZeigeAndereMeldung2 show their text on every call and
    ''' leave the flag alone; both rely on a preceding check of the postbox the document lies in.
    ''' </summary>
    Public Sub ZeigeAndereMeldung()
        Dim BenDat As BenutzerData = Me.GetLastBenutzerData
        If BenDat.NummerUndName Is Nothing Then
            MsgBox("NummerUndName undefiniert", , "ZeigeAndereMeldung")
            Exit Sub
        End If
        Helper.ZeigeRAMsgBox("Dokument liegt im Postkorb " & BenDat.NummerUndName & _
                             ", an den nicht gesendet werden darf." & Chr(13) & _
                             "Auswahl Postkorb daher nicht möglich. Beim Überspeichern " &
                             "bleibt das Dokument in diesem Postkorb.", True, "Postkorb")
    End Sub

    Public Sub ZeigeAndereMeldung2()
        Dim BenDat As BenutzerData = Me.GetLastBenutzerData
        If BenDat.NummerUndName Is Nothing Then
            MsgBox("NummerUndName undefiniert", , "ZeigeAndereMeldung2")
            Exit Sub
        End If
        Helper.ZeigeRAMsgBox("Dokument liegt im Postkorb " & BenDat.NummerUndName & _
                             ", an den nicht gesendet werden darf." & Chr(13) & _
                             "Auswahl eines anderen Postkorbs daher nicht möglich.", True, "Postkorb")
    End Sub

    ''' <summary>
    ''' Goes through IstBenutzerAddressierbar, so it also sets miLastBenTested to the current
    ''' postbox, which a following ZeigeAndereMeldung then reports; -1 gives False without a check.
    ''' </summary>
    Public Function IstInGesperrtemPostkorb() As Boolean
        Dim BAddressierbar As Boolean
        If Me.AktuellerBenutzer = -1 Then
            BAddressierbar = True
        Else
            BAddressierbar = Me.IstBenutzerAddressierbar(Me.AktuellerBenutzer)
        End If
        IstInGesperrtemPostkorb = Not BAddressierbar
    End Function

    ''' <summary>
    ''' Repeats the check for the last tested number; -1, the value before any check, counts as
    ''' addressable.
    ''' </summary>
    Public Function IstBenutzerAddressierbar() As Boolean
        Return Me.IstBenutzerAddressierbar(Me.miLastBenTested)
    End Function

    ''' <summary>
    ''' Takes the number from the first three characters of a postbox text, e.g. "005 Name" gives 5.
    ''' Nothing or shorter text counts as addressable and leaves miLastBenTested unchanged.
    ''' </summary>
    Public Function IstBenutzerAddressierbar(sPKText As String) As Boolean
        Dim bEmpfaengerBen As Boolean
        If sPKText IsNot Nothing AndAlso sPKText.Length >= 3 Then
            bEmpfaengerBen = Me.IstBenutzerAddressierbar(CInt(Val(sPKText.Substring(0, 3))))
        Else
            bEmpfaengerBen = True
        End If
        Return bEmpfaengerBen
    End Function

    ''' <summary>
    ''' Prüfung, ob Postkorb <paramref name="iBenNr"/> für den aktuellen Benutzer mit dem Recht 'Dokumente an Postkörbe 
    ''' anderer Benutzer senden' erreichbar ist oder nicht.
    ''' </summary>
    ''' <param name="iBenNr">Nummer des Postkorbes, bei dem der aktuelle Benutzer gerade Parkt</param>
    ''' <returns>True falls erfüllt, und damit ein Dokument in den Postkorb des Kollegen geschickt werden darf</returns>
    Public Function IstBenutzerAddressierbar(iBenNr As Integer) As Boolean
        Dim bEmpfaengerBen As Boolean

        ' Order matters: -1 and the user's own number are accepted before any rights are read;
        ' only other numbers trigger HatErRechtFuerAlle and, if limited, the list lookup.
        If iBenNr = -1 Then
            bEmpfaengerBen = True
        ElseIf iBenNr = RARuntime.Instance.RABenutzer.lNummer Then
            bEmpfaengerBen = True
        ElseIf Me.HatErRechtFuerAlle Then
            bEmpfaengerBen = True
        Else
            bEmpfaengerBen = Me.BenutzerInListe(iBenNr)
        End If

        ' Recorded for every outcome, including accepted numbers, so a later message may find no
        ' block entry for it.
        Me.miLastBenTested = iBenNr
        
        Return bEmpfaengerBen
    End Function

    ''' <summary>
    ''' With a block list, any number not in it is allowed, including numbers that never appeared in
    ''' the user array; otherwise only numbers in the positive list are allowed.
    ''' </summary>
    Private Function BenutzerInListe(iBenNr As Integer) As Boolean
        If Not Me.mBenutzerSperrListe Is Nothing Then
            BenutzerInListe = Not mBenutzerSperrListe.ContainsKey(iBenNr)
        Else
            BenutzerInListe = Me.mBenutzerListe.Contains(iBenNr)
        End If
    End Function

    Private Function HatErRechtFuerAlle() As Boolean
        ' Recht darf nur gelesen werden, wenn noch niemals gelesen
        If CInt(Me.mRecht) = 0 Then Me.LiesRechte()
        Return Me.mRecht = RechtGenerell.RechtFuerAlle
    End Function

    Private Sub LiesRechte()
        Me.GetBerechtigteBenutzer()
    End Sub

    ''' <summary>
    ''' Einlesen und Auswerten der freigeschalteten Benutzer für den Direktpostkorb.
    ''' Ergebnis nur in MBenutzerListe vorhanden, falls nicht der Sonderfall vorlag.
    ''' </summary>
    Private Sub GetBerechtigteBenutzer()
        With RARuntime.Instance
            Dim sPostfach As String = .RAGetProfile(CStr(.RABenutzer.lNummer), "RAEAEPIIAEAR", "ALLE", _
                                                         .RAAddBackSlash(.RAPlatz.sPoolPath) & "RECHTE.INI")
            ' Only the exact setting ALLE grants the right for all; anything else is read as a
            ' comma-separated list of numbers.
            If Helper.EQ(sPostfach, "ALLE") Then
                Me.mRecht = RechtGenerell.RechtFuerAlle
            Else
                Dim iVal As Integer
                Dim iIndex As Integer
                Dim arr() As String

                Me.mRecht = RechtGenerell.RechtFuerBestimmte
                Me.mBenutzerListe = New List(Of Integer)
                ' Example: " 3,7,x,300,7" gives 3 and 7, and 0 from "x" because Val returns 0 for
                ' non-numeric text. It drops 300 as out of range and the second 7 as a duplicate,
                ' leaving 3, 7, 0. An empty value leaves an empty list, so only -1 and the own
                ' number pass.
                If Not String.IsNullOrEmpty(sPostfach) Then
                    arr = Split(sPostfach, ",")
                    For iIndex = LBound(arr) To UBound(arr)
                        If Not String.IsNullOrWhiteSpace(arr(iIndex)) Then
                            iVal = Val(arr(iIndex))
                            If iVal >= 0 And iVal <= 250 AndAlso Not Me.mBenutzerListe.Contains(iVal) Then
                                Me.mBenutzerListe.Add(iVal)
                            End If
                        End If
                    Next
                End If
            End If
        End With
    End Sub

End Class
End Namespace
