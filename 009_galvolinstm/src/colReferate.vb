' Reads account labels and suggested VAT rates from a pool file into a list of Referate keyed
' "01", "02" and so on, and looks up single entries by that key. referate_lesen runs from the
' constructor, from each option setter, and before every lookup. It chooses one of two formats:
' fixed 30-character records in the file named by RABildeReferateName, or a file named Einnahme
' with 26-character slots split at an asterisk. Referat scans the list and caches its last match
' in mclsReferat, which the sAlternativerPath setter clears before rereading.
Imports System.IO
Imports System.Text
Imports galvolin.common
Imports galvolin.common.ramain


''' <summary>
''' One entry: Referat is the two-digit key, mehrwertsteuervorschlag is the rate text as read (with
''' " %" unless suppressed), and dblmehrwertsteuervorschlag is its numeric value, or -1 when the
''' rate is blank.
''' </summary>
Public Class Referate

    Private m_Referat As String
    Private m_jahresanfangsbestand As String
    Private m_kontobezeichnung As String
    Private m_mehrwertsteuervorschlag As String
    Private m_dblMehrwertsteuervorschlag As Double

    Public Property Referat() As String
        Get
            Return m_Referat
        End Get
        Set(ByVal _Referat As String)
            m_Referat = _Referat
        End Set
    End Property

    Public Property jahresanfangsbestand() As String
        Get
            Return m_jahresanfangsbestand
        End Get
        Set(ByVal _jahresanfangsbestand As String)
            m_jahresanfangsbestand = _jahresanfangsbestand
        End Set
    End Property

    Public Property Kontobezeichnung() As String
        Get
            Return m_kontobezeichnung
        End Get
        Set(ByVal _Kontobezeichnung As String)
            m_kontobezeichnung = _Kontobezeichnung
        End Set
    End Property

    Public Property mehrwertsteuervorschlag() As String
        Get
            Return m_mehrwertsteuervorschlag
        End Get
        Set(ByVal _mehrwertsteuervorschlag As String)
            m_mehrwertsteuervorschlag = _mehrwertsteuervorschlag
        End Set
    End Property


    Public Property dblmehrwertsteuervorschlag() As Double
        Get
            Return m_dblMehrwertsteuervorschlag
        End Get
        Set(ByVal _dblMehrwertsteuervorschlag As Double)
            m_dblMehrwertsteuervorschlag = _dblMehrwertsteuervorschlag
        End Set
    End Property

End Class

Public Class colReferate
    Inherits List(Of Referate)

    Private mclsReferat As Referate

    Private msAlternativerPath As String
    Private mbNeueDatenstruktur As Boolean
    Private mbKeinProzentzeichenAnfügen As Boolean
    Private mdtGelesenAm As Date
    Private msPath As String
    Private mdtAktZeit As Double

#Region "Eigenschaften und Methoden"

    ''' <summary>
    ''' Setting the flag calls referate_lesen at once, and that is the only place the flag affects
    ''' how rate text is built.
    ''' </summary>
    Public Property bKeinProzentzeichenAnfügen() As Boolean
        Get
            Return mbKeinProzentzeichenAnfügen
        End Get
        Set(ByVal bWert As Boolean)

            mbKeinProzentzeichenAnfügen = bWert

            Call referate_lesen()

        End Set
    End Property

    Public Property bNeueDatenstruktur() As Boolean
        Get
            Return mbNeueDatenstruktur
        End Get
        Set(ByVal Value As Boolean)
            mbNeueDatenstruktur = Value
            Call referate_lesen()
        End Set
    End Property

    ''' <summary>
    ''' A non-empty path clears the cached lookup and rereads from that directory instead of the
    ''' pool path. An empty value is stored without a read, and later reads then use the pool path.
    ''' </summary>
    Friend Property sAlternativerPath() As String


        Get
            Return msAlternativerPath
        End Get

        Set(ByVal sValue As String)


            'Lade alle Referate anderen Pfad neu
            msAlternativerPath = sValue

            '## RECHNUNGS-PLUS BILD-WESEN
            If Len(msAlternativerPath) > 0 Then

                'Alle gelesenen Referate leeren
                mclsReferat = Nothing

                'Alternative MWSt-Sätze und Buchungskonten einlesen
                Call Me.referate_lesen()

            End If

        End Set

    End Property

#End Region


    ''' <summary>
    ''' Rereads the file, then returns the cached entry if its key equals ReferatKürzel. Otherwise
    ''' it returns the first list entry with that key and caches it. An unknown key yields a new
    ''' empty Referate, never Nothing, and leaves the cache unchanged.
    ''' </summary>
    Public Function Referat(ByRef ReferatKürzel As String) As Referate

        Dim clsReferat As Referate

        ' Kontobezeichnung einlesen
        Call Me.referate_lesen()

        If Not (mclsReferat Is Nothing) AndAlso ReferatKürzel = mclsReferat.Referat Then

            Return mclsReferat

        Else

            clsReferat = New Referate

            'Referate durchsuchen
            For Each loopclsReferat As Referate In Me.ToList()

                If ReferatKürzel = loopclsReferat.Referat Then
                    clsReferat = loopclsReferat
                    mclsReferat = loopclsReferat
                    Exit For
                End If

            Next

        End If


        Return clsReferat

    End Function

    Private Sub referate_lesen()


        Dim Kontobez As String = String.Empty
        Dim MehrwertSt As String = String.Empty
        Dim sPathSatz As String = String.Empty
        ' The Einnahme branch is taken only when RADat(23) contains a certain company name and the
        ' data path contains JURA, both compared in upper case.
        Dim bEinnahmenReferate As Boolean = (InStr(UCase(RARuntime.Instance.RADat(23)), UCase("Fa. Jaldelia")) > 0 And (InStr(UCase(RAPLATZ.sDatPath), "JURA") > 0))

        ' The workstation settings are read when the pool path is still unset, so the path joins
        ' below have a value.
        If RAPLATZ.sPoolPath Is Nothing Then
            Call RARuntime.Instance.RAReadPlatz_Benutzerini()
        End If

        If Not bEinnahmenReferate Then

            Dim sEinnName As String = RARuntime.Instance.RABildeReferateName()
            Dim sEinnPfad As String = Nothing

            'Wenn sAlternativePath gefüllt ist, dann für Rechnungs-plus den alternativen PATH verwenden
            If Len(msAlternativerPath) > 0 Then
                sEinnPfad = String.Concat(RARuntime.Instance.RAAddBackSlash(msAlternativerPath), sEinnName)
            Else
                sEinnPfad = String.Concat(RARuntime.Instance.RAAddBackSlash(RAPLATZ.sPoolPath), sEinnName)
            End If

            'Eventuell doppelte Backslashes verhindern
            If sEinnPfad.Contains("\\") Then
                sEinnPfad = sEinnPfad.Replace("\\", "\")
            End If

            'Exisitiert die Datei?
            If RARuntime.Instance.RAFileExist(sEinnPfad) = 0 Then
                MsgBox("Datei: " & sEinnPfad & " ist nicht vorhanden.", MsgBoxStyle.Information, "Information")
                Exit Sub
            End If

            Dim einns As String = String.Empty
            ' 0 Versuchsdurchgänge
            Dim x As Integer = Nothing


            'Warten, bis der Lesezugriff auf die Datei erfolgreich ist
            While (x < 10)
                ' Up to ten read attempts are made while x runs from 0 to 9, with RABSleep(100)
                ' after each of the first nine failures. The tenth failure shows the error and
                ' returns without adding entries. Setting x to 10 ends the loop after a successful
                ' read.
                Try
                    einns = System.IO.File.ReadAllText(sEinnPfad, System.Text.Encoding.GetEncoding(850))
                    x = 10
                Catch ex As Exception
                    If x < 9 Then
                        x = x + 1
                        Call RARuntime.Instance.RABSleep(100)
                    Else
                        'NUR BEI FEHLER
                        Dim StackT As String = String.Empty
                        Dim InnerEx As String = String.Empty

                        If ex.InnerException IsNot Nothing Then
                            InnerEx = ex.InnerException.ToString
                        End If

                        If ex.StackTrace IsNot Nothing Then
                            StackT = ex.StackTrace.ToString
                        End If

                        MsgBox(ex.Message & vbNewLine & StackT & vbNewLine & InnerEx, MsgBoxStyle.Information, "sub referate_lesen")
                        Exit Sub

                    End If

                End Try

            End While

            Dim i As Integer = 0
            ' Each 30-character record holds a 24-character label and a 6-character rate. The
            ' bound uses floating division, so a 95-character text gives 95 / 30 - 1 ≈ 2.17,
            ' reading records 0 to 2 and ignoring the last 5 characters.
            While i <= (einns.Length / 30) - 1

                Kontobez = Trim$(Mid$(einns, i * 30 + 1, 24))
                Dim objReferate As New Referate()

                With objReferate

                    .Kontobezeichnung = Kontobez
                    .mehrwertsteuervorschlag = Mid$(einns, i * 30 + 25, 6).Trim

                    ' Val takes the leading number, so "16" gives 16.0 and the stored text becomes
                    ' "16 %" unless mbKeinProzentzeichenAnfügen is set. A blank field gives -1,
                    ' which stays distinct from an entered 0.
                    If Len(.mehrwertsteuervorschlag) > 0 Then
                        .dblmehrwertsteuervorschlag = Val(.mehrwertsteuervorschlag)
                        If mbKeinProzentzeichenAnfügen = False Then
                            .mehrwertsteuervorschlag = .mehrwertsteuervorschlag & " %"
                        End If
                    Else
                        .dblmehrwertsteuervorschlag = -1
                    End If

                    ' Keys follow file order: record 0 becomes "01" and record 9 becomes "10".
                    .Referat = (i + 1).ToString("00")

                    Call Me.Add(objReferate)

                End With

                i = i + 1

            End While

        Else

            'Wenn sPoolPath gefüllt ist, dann für ra-Bild den Pool-Pfad verwenden
            If Len(RAPLATZ.sPoolPath) > 0 Then

                ' The pool path takes precedence over the data path for the Einnahme file.
                sPathSatz = String.Concat(RARuntime.Instance.RAAddBackSlash(RAPLATZ.sPoolPath), "Einnahme")

            Else

                sPathSatz = String.Concat(RARuntime.Instance.RAAddBackSlash(RAPLATZ.sDatPath), "Einnahme")

            End If


            'Exisitiert die Datei?
            If RARuntime.Instance.RAFileExist(sPathSatz) = 0 Then
                MsgBox(String.Concat("Datei: ", sPathSatz, "ist nicht vorhanden."), MsgBoxStyle.Information, "Information")
            Else

                Dim sFoxProSatz As String = System.IO.File.ReadAllText(sPathSatz, System.Text.Encoding.GetEncoding(850))

                ' Chr(160) characters are turned into blanks and the whole text is trimmed before
                ' slicing.
                sFoxProSatz = Trim(Replace(sFoxProSatz, Chr(160), " "))

                Dim i As Integer = 0
                ' This branch always adds exactly 99 entries, "01" to "99", one per 26-character
                ' slot. Mid returns an empty string past the end, so slots beyond a short file
                ' become entries with empty labels and rate -1.
                While i <= (99 - 1)


                    Kontobez = Mid(sFoxProSatz, (i * 26) + 1, 26)

                    Dim objReferate As New Referate()

                    With objReferate

                        ' Text after the first asterisk is the rate and text before it is the
                        ' label. For example, "Honorar*19" gives label "Honorar", value 19 and
                        ' text "19 %". Without an asterisk the rate stays Nothing, so Len gives 0
                        ' and the value is -1.
                        Dim longpos As Integer = InStr(Kontobez, "*")
                        If longpos > 0 Then
                            .mehrwertsteuervorschlag = Mid(Kontobez, (longpos + 1)).Trim
                            .Kontobezeichnung = Mid(Kontobez, 1, longpos - 1).Trim
                        Else
                            .Kontobezeichnung = Kontobez.Trim
                        End If

                        If Len(.mehrwertsteuervorschlag) > 0 Then
                            .dblmehrwertsteuervorschlag = Val(.mehrwertsteuervorschlag)
                            If mbKeinProzentzeichenAnfügen = False Then
                                .mehrwertsteuervorschlag = .mehrwertsteuervorschlag & " %"
                            End If
                        Else
                            .dblmehrwertsteuervorschlag = -1
                        End If

                        ' Gesucht wird die Kennung "01" bis "99"
                        .Referat = (i + 1).ToString("00")

                        Call Me.Add(objReferate)

                    End With

                    i = i + 1

                End While


            End If

        End If


    End Sub


    ''' <summary>
    ''' The list is filled right away, so a new instance already holds the current pool's entries,
    ''' or none if the file is missing or unreadable.
    ''' </summary>
    Public Sub New()

        Call Me.referate_lesen()

    End Sub


End Class
