' Builds an e-mail subject from file data (number, short and long description) and up to three
' subject lines, in an order taken from a settings file or a built-in default. The constructor
' fills the slot array marrPart and derives the flag set meUsed. Callers read the Is...Needed
' properties to learn which data to supply, then pass values in through SetAkte, SetAktendaten and
' SetBeteiligtenbetreff. Reading EMailBetreff builds the text once, loading missing file data
' through ReadAkte, and caches the result.
Imports galvolin.common.ramain

Imports galvolin.common.xptrace
Imports galvolin.common.contracts
Imports PDFLibNet
Imports galvolin.common

Public Class EMailBetreffProvider
    Private Const MAX_ANZAHL_ZEICHEN As Integer = 0
    Private Const MAX_INDEX As Integer = 3
    ''' <summary>
    ''' Slot values for marrPart; the numbers are the ones written in the settings order string, so
    ''' "3,1,4,0" means Aktennummer, Kurzbezeichnung, Betreff1, none.
    ''' </summary>
    Private Enum BetreffPart
        none = 0
        Aktennummer = 3
        Kurzbezeichnung = 1
        Langbezeichnung = 2
        Betreff1 = 4
        Betreff2 = 5
        Betreff3 = 6
        KurzUndLangBezeichnung = 7
    End Enum
    ''' <summary>
    ''' Bit flags ORed together in ReadDefinedOption; the two negative values are states, not flags,
    ''' and must be tested for before any bit test.
    ''' </summary>
    Private Enum UsedParts
        NOTAVAILABLE = -2
        NONREAD = -1
        none = 0
        Aktennummer = 1 'Nur Aktennummer
        Aktendaten = 1 * 2 'Akten-Kurz-und Langbezeichnung
        Betreff = 1 * 4 'Laufender Betreff (aus beteiligten)
    End Enum
    Private msAktennummer As String = Nothing
    Private msAktenkurzbezeichnung As String = Nothing
    Private msAktenlangbezeichnung As String = Nothing
    Private msBetreffzeile1 As String = Nothing
    Private msBetreffzeile2 As String = Nothing
    Private msBetreffzeile3 As String = Nothing
    Private moAkte As galvolin.stm.clsAkte = Nothing
    Private msEMailBetreff As String = Nothing
    ''' <summary>
    ''' Declared with upper bound MAX_INDEX, so it holds four slots, indices 0 to 3, and each one is
    ''' filled in order into the subject.
    ''' </summary>
    Private marrPart(MAX_INDEX) As BetreffPart
    ''' <summary>
    ''' Stays NONREAD until the constructor runs ReadDefinedOption, which replaces it with
    ''' NOTAVAILABLE or a flag combination.
    ''' </summary>
    Private meUsed As UsedParts = UsedParts.NONREAD

    Private mbGekuerzt As Boolean = False '#13860

    ''' <summary>
    ''' Built on first read and then cached, so setter calls made after the first read do not change
    ''' the returned text; NOTAVAILABLE always yields an empty string.
    ''' </summary>
    Public ReadOnly Property EMailBetreff As String
        Get
            If msEMailBetreff Is Nothing AndAlso meUsed <> UsedParts.NOTAVAILABLE Then
                Me.CreateEMailBetreff()
            End If
            If msEMailBetreff Is Nothing Then
                Return String.Empty
            Else
                Return msEMailBetreff
            End If
        End Get
    End Property
    Public ReadOnly Property UseUserdefined As Boolean
        Get
            Return (meUsed <> UsedParts.NOTAVAILABLE)
        End Get
    End Property
    Public ReadOnly Property IsBeteiligtenbetreffNeeded As Boolean
        Get
            ' This check is required: NOTAVAILABLE is -2, whose bits include 2 and 4, so without
            ' it the bit tests for Aktendaten and Betreff would return True.
            If meUsed = UsedParts.NOTAVAILABLE Then
                Return False
            End If
            Return ((meUsed And UsedParts.Betreff) = UsedParts.Betreff)
        End Get
    End Property
    Public ReadOnly Property IsAktenNummerNeeded As Boolean
        Get
            If meUsed = UsedParts.NOTAVAILABLE Then
                Return False
            End If
            Return ((meUsed And UsedParts.Aktennummer) = UsedParts.Aktennummer)
        End Get
    End Property
    Public ReadOnly Property IsAktendatenNeeded As Boolean
        Get
            If meUsed = UsedParts.NOTAVAILABLE Then
                Return False
            End If
            Return ((meUsed And UsedParts.Aktendaten) = UsedParts.Aktendaten)
        End Get
    End Property
    Public Sub SetAkte(oAkte As galvolin.stm.clsAkte)
        moAkte = oAkte
        ' An Aktennummer already given through SetAktendaten wins over the one held by the passed
        ' file object.
        If moAkte IsNot Nothing AndAlso String.IsNullOrEmpty(msAktennummer) Then
            msAktennummer = moAkte.sAktennummer
        End If
    End Sub
    ''' <summary>
    ''' An empty Aktennummer is ignored, and a Nothing description keeps the old value. An empty
    ''' string, however, is stored and also stops InitKurzbezeichnung and InitLangbezeichnung from
    ''' loading it from the file.
    ''' </summary>
    Public Sub SetAktendaten(sAktenNr As String, Optional sKurzbez As String = Nothing, Optional sLangbez As String = Nothing)
        If Not String.IsNullOrEmpty(sAktenNr) Then
            msAktennummer = sAktenNr
        End If
        If sKurzbez IsNot Nothing Then
            msAktenkurzbezeichnung = sKurzbez
        End If
        If sLangbez IsNot Nothing Then
            msAktenlangbezeichnung = sLangbez
        End If
    End Sub
    Public Sub SetBeteiligtenbetreff(sBetreffzeile1 As String, Optional sBetreffz2 As String = "", Optional sBetreffz3 As String = "")
        Dim pcArr() As String

        If String.IsNullOrEmpty(sBetreffz2) AndAlso String.IsNullOrEmpty(sBetreffz3) AndAlso sBetreffzeile1.Contains("#W#") Then
            pcArr = Split(sBetreffzeile1, "#W#")
            If UBound(pcArr) = 2 Then
                sBetreffz3 = pcArr(2)
                sBetreffz2 = pcArr(1)
                sBetreffzeile1 = pcArr(0)
            End If
        End If

        Dim b1 As Boolean
        Dim b2 As Boolean
        Dim b3 As Boolean
        msBetreffzeile1 = sBetreffzeile1
        b1 = FiltereTextbausteinAufrufeUndPruefeAufPlatzhalter(msBetreffzeile1)
        msBetreffzeile2 = sBetreffz2
        b2 = FiltereTextbausteinAufrufeUndPruefeAufPlatzhalter(msBetreffzeile2)
        msBetreffzeile3 = sBetreffz3
        b3 = FiltereTextbausteinAufrufeUndPruefeAufPlatzhalter(msBetreffzeile3)
        ' Placeholder replacement happens only if some line still looks like it has a placeholder,
        ' and only once a file object can be loaded, which needs an Aktennummer or SetAkte.
        If b1 OrElse b2 OrElse b3 Then
            ReadAkte()
            If moAkte IsNot Nothing Then
                Dim sLine As String
                ' The three lines are joined with ChrW(1) so that one replacement call handles
                ' them all; splitting back relies on the separator surviving the replacement,
                ' giving three parts.
                sLine = msBetreffzeile1 & ChrW(1) & msBetreffzeile2 & ChrW(1) & msBetreffzeile3
                Using oPlatzhalter As New bu.wdm.XPlatzhalter(False, "EMailBetreffProvider")
                    oPlatzhalter.xmodus = bu.wdm.XPlatzhalter.XPLATZHALTER_BETRIEBSMODUS.REPORTING_TEXTVERARBEITUNG
                    sLine = oPlatzhalter.ReplaceRubrumWDM(moAkte, msAktennummer, sLine, "")
                End Using
                pcArr = Split(sLine, ChrW(1))
                msBetreffzeile1 = pcArr(0)
                msBetreffzeile2 = pcArr(1)
                msBetreffzeile3 = pcArr(2)
            End If

        End If
    End Sub
    ''' <summary>
    ''' Clears a line that starts with "*" and reports True when the remaining text contains both
    ''' "&lt;" and "&gt;", taken as a sign of placeholders; Nothing or empty reports False.
    ''' </summary>
    Private Function FiltereTextbausteinAufrufeUndPruefeAufPlatzhalter(ByRef Betreffzeile As String) As Boolean
        Dim bMitPlatzhalter As Boolean = False

        If Not String.IsNullOrEmpty(Betreffzeile) Then
            If Betreffzeile.StartsWith("*") Then
                Betreffzeile = String.Empty
            Else
                If Betreffzeile.Contains("<") AndAlso Betreffzeile.Contains(">") Then
                    bMitPlatzhalter = True
                End If
            End If
        End If

        Return bMitPlatzhalter
    End Function

    Public Sub New(Optional WhenOffUseDefault As Boolean = True)
        'EMailBetreff muss später explizit geholt werden, damit vorher alle Setter ggf. bereits aufgerufen werden können.
        Dim i As Integer
        For i = 0 To MAX_INDEX
            marrPart(i) = BetreffPart.none
        Next

        ReadDefinedOption(WhenOffUseDefault)

        ' When no slot yields a part, the subject is fixed as empty here, so EMailBetreff never
        ' builds it.
        If meUsed = UsedParts.none Then
            msEMailBetreff = String.Empty
        End If

    End Sub
    ''' <summary>
    ''' Loads only when no file object is held and an Aktennummer is known. A parameter check
    ''' chooses between two loaders. On failure or a Nothing result an empty clsAkte is stored, so
    ''' later calls do not try again and read empty fields.
    ''' </summary>
    Private Sub ReadAkte()
        If moAkte Is Nothing AndAlso Not String.IsNullOrEmpty(msAktennummer) Then
            Try
                If Helper.AufParameterAktiv(20365, 0) Then
                    Dim oAkteImport As New AktenLesenMitVertrauensstellung
                    oAkteImport.NurAktendatenLesen = True
                    moAkte = oAkteImport.GetAkte(msAktennummer)
                Else
                    Dim oAkt As New stm.clsAktenroutinen
                    moAkte = oAkt.getakte_net(msAktennummer, stm.clsAktenroutinen.raEnumlleseart.RaAlleDatenLesen, False)
                End If
            Catch
                moAkte = Nothing
            End Try
            If moAkte Is Nothing Then
                moAkte = New stm.clsAkte
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns True only when the custom-subject switch in the settings file is on and every order
    ''' entry is a defined BetreffPart. Entries beyond four are ignored, and missing trailing slots
    ''' become none. On a bad entry such as "3,9" the function leaves early with False, although
    ''' earlier slots have already been written.
    ''' </summary>
    Private Function ReadSettingFromIni() As Boolean
        'Bricht mit exit function auch bei fehlendem IniEintrag ab
        Dim bSuccess As Boolean = False
        Try
            Const SECTION As String = "A-Postfach"
            Dim sIniPath As String = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sDatPath) & "BENUTZER\GLOBAL.INI"
            If RARuntime.Instance.RAGetProfileBoolean(SECTION, "IsCustomSubjectActive", False, sIniPath) Then
                'Manche Gegenstellen bemängeln EmailBetreffzeilen über 255 oder 256 Zeichen insbesondere mit Sonderzeichen darüber. Originalbehebung dort!
                'Imo macht es auch inhaltlich kein Sinn darüber hinaus noch mehr zu schreiben. Daher auch eine auf vier Einträge reduzierte SelectBox.
                Dim sOrder As String = RARuntime.Instance.RAGetProfile(SECTION, "SubjectPlaceholderOrder", "3,1,4,0", sIniPath).Trim
                ' A value without a comma, even a single valid number such as "3", is rejected.
                If sOrder.Contains(",") Then
                    Dim arr() As String
                    Dim iZahl As Integer
                    Dim iEnum As Integer
                    Dim i As Integer
                    arr = Split(sOrder, ",")
                    iZahl = UBound(arr)
                    If iZahl > MAX_INDEX Then
                        iZahl = MAX_INDEX
                    End If
                    For i = 0 To iZahl
                        If IsNumeric(arr(i)) Then
                            iEnum = CInt(arr(i))
                            If [Enum].IsDefined(GetType(BetreffPart), iEnum) Then
                                marrPart(i) = CType(iEnum, BetreffPart)
                            Else
                                Exit Function
                            End If
                        Else
                            Exit Function
                        End If
                    Next
                    If iZahl < MAX_INDEX Then
                        i = iZahl + 1
                        Do Until i > MAX_INDEX
                            marrPart(i) = BetreffPart.none
                            i = i + 1
                        Loop
                    End If
                    bSuccess = True
                End If
            End If
        Catch
            bSuccess = False
        End Try
        Return bSuccess
    End Function
    Public Function IsActive() As Boolean
        Return True
    End Function
    Private Sub ReadDefinedOption(UseDefault As Boolean)
        Dim bReadSetting As Boolean = False

        If meUsed = UsedParts.NONREAD Then
            If IsActive() Then
                bReadSetting = ReadSettingFromIni()
            End If
            ' Without a valid setting, UseDefault decides between the default order and
            ' NOTAVAILABLE, which turns the builder off and makes UseUserdefined False.
            If (bReadSetting OrElse UseDefault) Then
                meUsed = UsedParts.none
            Else
                meUsed = UsedParts.NOTAVAILABLE
            End If
            If meUsed <> UsedParts.NOTAVAILABLE Then
                ' The default order sets all four slots, overwriting any partial setting left by a
                ' failed read.
                If Not bReadSetting Then
                    marrPart(0) = BetreffPart.Aktennummer
                    marrPart(1) = BetreffPart.Kurzbezeichnung
                    marrPart(2) = BetreffPart.Betreff1
                    marrPart(3) = BetreffPart.none
                End If
                ' Folds the slots into flags. The default order gives Aktennummer 1 Or Aktendaten
                ' 2 Or Betreff 4, which is 7, so all three Is...Needed properties return True.
                For i As Integer = 0 To UBound(marrPart)
                    Select Case marrPart(i)
                        Case BetreffPart.Aktennummer
                            meUsed = UsedParts.Aktennummer Or meUsed
                        Case BetreffPart.Kurzbezeichnung, BetreffPart.Langbezeichnung, BetreffPart.KurzUndLangBezeichnung
                            meUsed = UsedParts.Aktendaten Or meUsed
                        Case BetreffPart.Betreff1, BetreffPart.Betreff2, BetreffPart.Betreff3
                            meUsed = UsedParts.Betreff Or meUsed
                        Case Else
                            'nichts
                    End Select
                Next
            End If
        End If

    End Sub
    Private Sub CreateEMailBetreff()
        Dim aliste As New List(Of String)
        Dim sParticularPart As String
        Dim iIndex As Integer

        ' Walks the slots in order, skips Nothing or empty parts and joins the rest with " - ".
        ' For number "12/34", short description "Meier" and an empty Betreff1 the result is "12/34
        ' - Meier". A slot repeated in the settings is added again.
        For iIndex = 0 To UBound(marrPart)
            Select Case marrPart(iIndex)
                Case BetreffPart.Aktennummer
                    If msAktennummer Is Nothing Then
                        If moAkte IsNot Nothing Then
                            msAktennummer = moAkte.sAktennummer
                        End If
                        If msAktennummer Is Nothing Then
                            msAktennummer = String.Empty
                        End If
                    End If
                    sParticularPart = msAktennummer

                Case BetreffPart.Kurzbezeichnung
                    InitKurzbezeichnung()
                    sParticularPart = msAktenkurzbezeichnung

                Case BetreffPart.Langbezeichnung
                    InitLangbezeichnung()
                    sParticularPart = msAktenlangbezeichnung

                Case BetreffPart.KurzUndLangBezeichnung
                    InitKurzbezeichnung()
                    InitLangbezeichnung()
                    ' Trim removes the lone space when either description is empty.
                    sParticularPart = (msAktenkurzbezeichnung & Space(1) & msAktenlangbezeichnung).Trim

                Case BetreffPart.Betreff1
                    sParticularPart = msBetreffzeile1
                Case BetreffPart.Betreff2
                    sParticularPart = msBetreffzeile2
                Case BetreffPart.Betreff3
                    sParticularPart = msBetreffzeile3
                Case Else
                    sParticularPart = Nothing
            End Select
            If Not String.IsNullOrEmpty(sParticularPart) Then
                aliste.Add(sParticularPart)
            End If
        Next
        If aliste.Count > 0 Then
            msEMailBetreff = Join(aliste.ToArray(), " - ")
        Else
            msEMailBetreff = String.Empty
        End If
    End Sub

    Private Sub InitKurzbezeichnung()
        If msAktenkurzbezeichnung Is Nothing Then
            ReadAkte()
            If moAkte IsNot Nothing Then
                ' While mbGekuerzt is False the _1 variant of the description is read from the
                ' file object.
                If mbGekuerzt Then '#13860
                    msAktenkurzbezeichnung = moAkte.sAktenkurzbezeichnung
                Else
                    msAktenkurzbezeichnung = moAkte.sAktenkurzbezeichnung_1
                End If
                If msAktenkurzbezeichnung Is Nothing Then
                    msAktenkurzbezeichnung = String.Empty
                End If
            Else
                msAktenkurzbezeichnung = String.Empty
                If msAktenlangbezeichnung Is Nothing Then
                    msAktenlangbezeichnung = String.Empty
                End If
            End If
        End If
    End Sub
    Private Sub InitLangbezeichnung()
        If msAktenlangbezeichnung Is Nothing Then
            ReadAkte()
            If moAkte IsNot Nothing Then
                If mbGekuerzt Then '#13860
                    msAktenlangbezeichnung = moAkte.sAktenlangbezeichnung
                Else
                    msAktenlangbezeichnung = moAkte.sAktenlangbezeichnung_1
                End If
                If msAktenlangbezeichnung Is Nothing Then
                    msAktenlangbezeichnung = String.Empty
                End If
            Else
                msAktenlangbezeichnung = String.Empty
                If msAktenkurzbezeichnung Is Nothing Then
                    msAktenkurzbezeichnung = String.Empty
                End If
            End If
        End If
    End Sub
End Class
