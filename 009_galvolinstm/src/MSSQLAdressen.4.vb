' Loads one address record by its number and turns the raw stored fields into display-ready
' values. GetAdresseMSSQL takes one of two data access routes, an ADO.NET reader from a database
' manager or an ADODB recordset. It picks the GO database for numbers from 89001 to 199999 and
' fills an Adresse from the row. It then hands the Adresse to
' SetAddressPropertiesDerivedFromOtherProperties, which swaps the numeric salutation key in Code
' for its text and builds the combined name and place fields. SetBriefanrede relies on the AnrSchl
' value stored in that step to build the letter greeting, and both routes share the class's
' connections, the recordset m_rstadoGetAdressen and, through a callback, m_sAdresszeile1Merker.
Imports ADODB
Imports talrevik.central.database.tier
Imports talrevik.central.security
Imports talrevik.storage.dictionaries
Imports galvolin.common
Imports galvolin.common.contracts
Imports galvolin.common.contracts.gui
Imports galvolin.common.configuration
Imports galvolin.common.databases
Imports galvolin.common.definitions
Imports galvolin.common.ramain
Imports galvolin.common.tools

Partial Class MSSQLAdressen

#Region "Variablen"

#Region "lokale Variablen"

#End Region


#End Region

#Region "GET"

#Region "Adresse"

#Region "GetAdresseMSSQL"
    ''' <summary>
    ''' Einlesen aller Adressen aus RAMIRCO.MDB
    ''' </summary>
    ''' <param name="sAdressnummer"></param>
    ''' <param name="isPath"></param>
    ''' <param name="isDatei"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetAdresseMSSQL(ByVal sAdressnummer As String,
                                    Optional ByVal isPath As String = "",
                                    Optional ByRef isDatei As String = "",
                                    Optional ByVal bSonderfunktionAus As Boolean = False,
                                    Optional ByVal bOhneFrageAnPostfach As Boolean = True) As Adresse

        ' Delegates to the Friend overload with errors shown in a message box and swallowed, so
        ' public callers get an empty Adresse instead of an exception.
        Return GetAdresseMSSQL(sAdressnummer, Enums.ExceptionHandling.CatchWithDisplayingErrorMsg, isPath, isDatei, bSonderfunktionAus, bOhneFrageAnPostfach)

    End Function

    ''' <summary>
    ''' ExceptionHandling decides whether a failure shows a message box and returns an empty Adresse
    ''' or is rethrown. An empty input number or a number with no matching row also yields an
    ''' Adresse whose Nr is empty.
    ''' </summary>
    Friend Function GetAdresseMSSQL(sAdressnummer As String, ExceptionHandling As Enums.ExceptionHandling,
                                    Optional ByVal isPath As String = "",
                                    Optional ByRef isDatei As String = "",
                                    Optional ByVal bSonderfunktionAus As Boolean = False,
                                    Optional ByVal bOhneFrageAnPostfach As Boolean = True) As Adresse

        Dim AdrStruktur As Adresse
        Dim sGUIDAdresse As String = ""
        Dim sSQL As String
        Dim nVal As Integer
        Dim bAdresseVorhanden As Boolean = False
        Dim bDoSearchFilter As Boolean = False

        ' Starts as the address connection; the GO connection replaces it on the legacy route for
        ' numbers in the 89001 to 199999 range.
        Dim connection = m_adoconAdressen

        If G.IsNewDataAccessHandler() Then
            Try
                AdrStruktur = New Adresse
                ' An empty number returns a blank Adresse without touching any database.
                If sAdressnummer.Length = 0 Then GoTo Verlasser
                ' Normalizes the number through Val, so " 00123" becomes "123" and "12abc" becomes
                ' "12". The normalized string is then concatenated into the SQL text.
                sAdressnummer = CStr(Val(sAdressnummer))
                ' And binds tighter than OrElse, so the test reads (number between 89001 and
                ' 199999) OrElse isPath equals the data path. Either case reads from the GO
                ' database through the C_DATABASE manager.
                If Val(sAdressnummer) > 89000 And Val(sAdressnummer) < 200000 OrElse isPath = modmain_adressen.RAPLATZ.sDatPath Then
                    DBOpen(m_adoconGOAdressen, "")
                    dbManager = dbManagerList.Item(C_DATABASE)
                Else
                    ' The address database is reopened only when the active pool differs from the
                    ' configured pool path and no alternative pool path is set. Otherwise the
                    ' existing connection is kept.
                    If m_sAktiverPool <> RAPLATZ.sPoolPath.ToUpper And m_sAlternativerPoolpath.Length = 0 _
                    Then
                        DBOpen(m_adoconAdressen, DBGetName)
                        connection = m_adoconAdressen
                    End If
                    dbManager = dbManagerList.Item(DBGetName)
                End If
                Dim dbConnection As IDbConnection = Nothing
                Dim reader As IDataReader = Nothing
                Try

                    AdrStruktur.Nr = ""
                    ' TOP 1 limits the result to one row, so the loop runs at most once.
                    ' dbConnection starts as Nothing and is closed in Finally only if it is set
                    ' after this call.
                    reader = dbManager.GetDataReader("SELECT TOP 1 * FROM tblAdressen WHERE iAdressNummer = " & sAdressnummer, CommandType.Text, Nothing, dbConnection)
                    Do While reader.Read
                        sGUIDAdresse = reader("GUIDAdresse").ToString
                        GetFieldDataADONET(AdrStruktur, reader)
                        ' The lambda lets the Shared helper write the instance field
                        ' m_sAdresszeile1Merker.
                        SetAddressPropertiesDerivedFromOtherProperties(AdrStruktur, m_GetrennteAusgabedesNamens, Sub(x) m_sAdresszeile1Merker = x)

                        bAdresseVorhanden = True
                    Loop
                    ' Leaves with Nr still empty when no row matched. Finally still closes the
                    ' reader as the jump leaves the Try block.
                    If Not bAdresseVorhanden Then GoTo Verlasser

                    ' Representatives are read only for numbers outside 89001 to 199999. A number
                    ' that fails to parse counts as 0 and so also gets them, as does a GO-database
                    ' read chosen only by isPath.
                    If Not Int32.TryParse(sAdressnummer, nVal) Then nVal = 0
                    If nVal < 89001 OrElse nVal > 199999 Then
                        VertreterEinlesenADONET(dbManager, AdrStruktur, sGUIDAdresse)
                    End If
                Catch ex As Exception
                    ' Errors from the read land here first. In the rethrow case they reach the
                    ' outer Catch, which rethrows them again.
                    Select Case ExceptionHandling

                        Case Enums.ExceptionHandling.CatchWithDisplayingErrorMsg

                            MsgBox(ex.Message.ToString & vbNewLine & ex.StackTrace.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.SystemModal Or MsgBoxStyle.OkOnly, "MSSQLAdressen.GetAdresseMSSQL")
                            AdrStruktur = New Adresse
                            Return AdrStruktur

                        Case Else
                            Throw
                    End Select
                Finally
                    ' Runs on success, on the GoTo jump and on error, so the reader and the
                    ' manager's connection are released on every path.
                    If reader IsNot Nothing Then
                        reader.Close()
                    End If
                    If dbConnection IsNot Nothing Then
                        dbManager.CloseConnection(dbConnection)
                    End If
                End Try
Verlasser:
                Return AdrStruktur
            Catch ex As Exception
                Select Case ExceptionHandling

                    Case Enums.ExceptionHandling.CatchWithDisplayingErrorMsg

                        MsgBox(ex.Message.ToString & vbNewLine & ex.StackTrace.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.SystemModal Or MsgBoxStyle.OkOnly, "MSSQLAdressen.GetAdresseMSSQL")
                        AdrStruktur = New Adresse
                        Return AdrStruktur

                    Case Else
                        Throw
                End Select
            End Try
        Else
            Try
                AdrStruktur = New Adresse
                If sAdressnummer.Length = 0 Then GoTo Verlassen
                sAdressnummer = CStr(Val(sAdressnummer))
                ' A non-empty isDatei switches to in-memory sources instead of a fresh query.
                ' "Tabelle" uses the address list, and any other value filters a clone of a
                ' preloaded recordset.
                If Not isDatei Is Nothing AndAlso isDatei.Length > 0 Then
                    If isDatei = "Tabelle" Then
                        Dim adrFromList As Adresse = clsListe.FillAdressliste(CInt(sAdressnummer))
                        ' When the list has no entry and the address options contain "!", falls
                        ' back to a database read. The empty isDatei sends the recursive call down
                        ' the query branch, and because it goes through the public overload,
                        ' errors there are always shown rather than rethrown.
                        If RARuntime.Instance.RADat(galvolin.common.tools.Enums.DatRec.Adressoptionen).Contains("!") AndAlso adrFromList.Nr.Length = 0 Then
                            adrFromList = GetAdresseMSSQL(sAdressnummer, isPath, String.Empty, bSonderfunktionAus, bOhneFrageAnPostfach)
                        End If
                        Return adrFromList
                    ElseIf Val(sAdressnummer) > 89000 And Val(sAdressnummer) < 200000 Then
                        ' Cloning gives a separate cursor over the preloaded rows, so the filter
                        ' set below applies to the clone and not to the shared source recordset.
                        m_rstadoGetAdressen = m_rstadoAlleGOAdressen.Clone
                        connection = m_adoconGOAdressen
                    Else
                        m_rstadoGetAdressen = m_rstadoAlleAdressen.Clone
                        connection = m_adoconAdressen
                    End If
                    m_rstadoGetAdressen.Filter = "iadressnummer=" & sAdressnummer
                    bDoSearchFilter = True
                Else
                    If Val(sAdressnummer) > 89000 And Val(sAdressnummer) < 200000 Then
                        DBOpen(m_adoconGOAdressen, "")
                        connection = m_adoconGOAdressen
                    Else
                        If m_sAktiverPool <> RAPLATZ.sPoolPath.ToUpper And m_sAlternativerPoolpath.Length = 0 _
                        Then
                            DBOpen(m_adoconAdressen, DBGetName)
                            connection = m_adoconAdressen
                        End If
                    End If
                    ' ADO does not allow the connection, lock type, cursor location or cursor type
                    ' to change while a recordset is open, so it is closed first.
                    If m_rstadoGetAdressen.State = ObjectStateEnum.adStateOpen Then m_rstadoGetAdressen.Close()
                    m_rstadoGetAdressen.ActiveConnection = connection
                    m_rstadoGetAdressen.LockType = LockTypeEnum.adLockReadOnly
                    m_rstadoGetAdressen.CursorLocation = CursorLocationEnum.adUseClientBatch
                    m_rstadoGetAdressen.CursorType = CursorTypeEnum.adOpenForwardOnly
                    sSQL = "SELECT TOP 1 * FROM tblAdressen WHERE iAdressNummer = " & sAdressnummer
                    m_rstadoGetAdressen.Open(sSQL)
                End If

                AdrStruktur.Nr = "" 'um zu sehen, ob die Adresse verfügbar ist

                ' Only the current first row is read, whether it came from the filtered clone or
                ' the TOP 1 query.
                If Not m_rstadoGetAdressen.EOF Then
                    sGUIDAdresse = m_rstadoGetAdressen.Fields("GUIDAdresse").Value.ToString
                    GetFieldData(AdrStruktur, m_rstadoGetAdressen.Fields)
                    SetAddressPropertiesDerivedFromOtherProperties(AdrStruktur, m_GetrennteAusgabedesNamens, Sub(x) m_sAdresszeile1Merker = x)
                    bAdresseVorhanden = True
                End If

                ' isDatei defaults to "" rather than Nothing, so the filter is cleared unless the
                ' caller passes Nothing, including on the query branch where no filter was set.
                If Not isDatei Is Nothing Then
                    m_rstadoGetAdressen.Filter = ""
                End If


                If Not bAdresseVorhanden Then GoTo Verlassen

                ' On this route representatives are read for numbers up to 89000 or above 100000,
                ' so 100001 to 199999 get them here. bDoSearchFilter passes on whether the
                ' in-memory filter route was used.
                If Val(sAdressnummer) <= 89000 Or Val(sAdressnummer) > 100000 Then
                    VertreterEinlesen(AdrStruktur, sGUIDAdresse, bDoSearchFilter)
                End If
Verlassen:
                Return AdrStruktur
            Catch ex As Exception
                Select Case ExceptionHandling

                    Case Enums.ExceptionHandling.CatchWithDisplayingErrorMsg

                        MsgBox(ex.Message.ToString & vbNewLine & ex.StackTrace.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.SystemModal Or MsgBoxStyle.OkOnly, "MSSQLAdressen.GetAdresseMSSQL")
                        AdrStruktur = New Adresse
                        Return AdrStruktur

                    Case Else
                        Throw
                End Select
            End Try
        End If

    End Function

    ''' <summary>
    ''' On entry Code holds the stored salutation key. The method keeps the integer in AnrSchl and
    ''' replaces Code with the salutation text. It then tidies the first address line and IAnr,
    ''' builds the combined name and place fields, clears the bank fields and extracts dunning
    ''' identifiers from Bem. Being Shared, it reaches instance state only through the optional
    ''' setter.
    ''' </summary>
    Friend Shared Sub SetAddressPropertiesDerivedFromOtherProperties(AdrStruktur As Adresse, getrennteAusgabedesNamens As Boolean, Optional adressZeile1MerkerSetter As Action(Of String) = Nothing)
        ' Val then CInt means "3.7" becomes 4, and non-numeric text becomes 0, which falls to Case
        ' Else with an empty Code. A value beyond the Integer range throws.
        Dim nVal As Integer = CInt(Val(AdrStruktur.Code))

        AdrStruktur.AnrSchl = nVal.ToString

        Select Case nVal
            Case 1
                AdrStruktur.Code = "Herrn"
            Case 2
                AdrStruktur.Code = "Frau"
            Case 3
                AdrStruktur.Code = "Herrn Notar"
                ' When Einstellung3 lacks "S", a first address line of "Fräulein" is kept as the
                ' salutation instead of the key's text.
                If InStr(RARuntime.Instance.RADat(galvolin.common.tools.Enums.DatRec.Einstellung3), "S") = 0 And AdrStruktur.Adr1 = "Fräulein" Then AdrStruktur.Code = AdrStruktur.Adr1
            Case 4
                AdrStruktur.Code = "Firma"
            Case 5
                ' A setting that starts with "*" overrides the built-in salutation: the rest after
                ' the star, trimmed and passed through RAToAnsi, becomes Code. The same rule
                ' recurs for keys 6 and 7, and for key 8 with Einstellung6.
                If RARuntime.Instance.RADat(galvolin.common.tools.Enums.DatRec.Einstellung2).Length > 0 AndAlso RARuntime.Instance.RADat(galvolin.common.tools.Enums.DatRec.Einstellung2).IndexOf("*") = 0 Then
                    AdrStruktur.Code = RARuntime.Instance.RAToAnsi(RARuntime.Instance.RADat(galvolin.common.tools.Enums.DatRec.Einstellung2).Substring(1).Trim)
                Else
                    AdrStruktur.Code = "Herrn Rechtsanwalt"
                End If
            Case 6
                If RARuntime.Instance.RADat(galvolin.common.tools.Enums.DatRec.Einstellung2).Length > 0 AndAlso RARuntime.Instance.RADat(galvolin.common.tools.Enums.DatRec.Einstellung2).IndexOf("*") = 0 Then
                    AdrStruktur.Code = RARuntime.Instance.RAToAnsi(RARuntime.Instance.RADat(galvolin.common.tools.Enums.DatRec.Einstellung2).Substring(1).Trim)
                Else
                    If RARuntime.Instance.RADat(galvolin.common.tools.Enums.DatRec.Kanzleiparameter1).Length > 0 AndAlso RARuntime.Instance.RADat(galvolin.common.tools.Enums.DatRec.Kanzleiparameter1).IndexOf("B") > -1 Then
                        AdrStruktur.Code = "Anwaltskanzlei"
                    Else
                        AdrStruktur.Code = "Rechtsanwälte"
                    End If
                End If
                ' Code can only be empty here when the override text after the star yields
                ' nothing. In that case the fallback greeting depends on whether MitgliedNummer
                ' starts with "RA".
                If Len(AdrStruktur.Code) = 0 Then
                    If StringExtensions.RASubString(RARuntime.Instance.RADat(galvolin.common.tools.Enums.DatRec.MitgliedNummer), 0, 2) <> "RA" Then
                        AdrStruktur.Code = "Sehr geehrte Rechtsanwältinnen und Rechtsanwälte"
                    Else
                        AdrStruktur.Code = "Sehr geehrte Kolleginnen und Kollegen"
                    End If
                End If
            Case 7
                If RARuntime.Instance.RADat(galvolin.common.tools.Enums.DatRec.Einstellung2).Length > 0 AndAlso RARuntime.Instance.RADat(galvolin.common.tools.Enums.DatRec.Einstellung2).IndexOf("*") = 0 Then
                    AdrStruktur.Code = RARuntime.Instance.RAToAnsi(RARuntime.Instance.RADat(galvolin.common.tools.Enums.DatRec.Einstellung2).Substring(1).Trim)
                Else
                    AdrStruktur.Code = "Frau Rechtsanwältin"
                End If
            Case 8
                If RARuntime.Instance.RADat(galvolin.common.tools.Enums.DatRec.Einstellung6).Length > 0 AndAlso RARuntime.Instance.RADat(galvolin.common.tools.Enums.DatRec.Einstellung6).IndexOf("*") = 0 Then
                    AdrStruktur.Code = RARuntime.Instance.RAToAnsi(RARuntime.Instance.RADat(galvolin.common.tools.Enums.DatRec.Einstellung6).Substring(1).Trim)
                Else
                    AdrStruktur.Code = "Eheleute"
                End If
            Case 10
                AdrStruktur.Code = "Frau Notarin"
            ' Keys 0, 9 and any unlisted value leave no salutation text.
            Case Else
                AdrStruktur.Code = ""
        End Select

        'bei nicht benutzerdefinierter Anrede soll die bisherige in AdrStruktur.Code enthaltene abgelöste Anrede
        'aus der 1. Adresszeile entfernt und dort ein Leerstring gesetzt werden.
        If AdrStruktur.Adr1 = AdrStruktur.Code Then
            If adressZeile1MerkerSetter IsNot Nothing Then
                adressZeile1MerkerSetter(AdrStruktur.Adr1)
            End If
            AdrStruktur.Adr1 = ""
        Else
            ' Resetting to "" keeps a value remembered from an earlier address from carrying over
            ' to this one.
            If adressZeile1MerkerSetter IsNot Nothing Then
                adressZeile1MerkerSetter("")
            End If
        End If

        'iAnr entsprechend Vorgabe korrigieren
        If nVal > 0 Then
            ' Strips every trailing comma and exclamation mark, trimming after each, then appends
            ' exactly one mark: "!" when Kanzleiparameter2 contains "100", else ",". For example,
            ' "Sehr geehrter Herr Maier ,!" becomes "Sehr geehrter Herr Maier,". An IAnr made only
            ' of such marks ends as the single mark, and this runs only for keys above 0.
            Dim sKorrigierteIAnrede As String = AdrStruktur.IAnr.Trim
            Dim nLenL As Integer
            Dim iAnrPostfix As String

            nLenL = Len(sKorrigierteIAnrede)
            If nLenL > 0 Then
                ' While on an Integer loops as long as the length is non-zero, so stripping the
                ' string down to nothing also ends the loop.
                While nLenL
                    Select Case Mid(sKorrigierteIAnrede, nLenL, 1)
                        Case ","c, "!"c
                            sKorrigierteIAnrede = Trim(Mid(sKorrigierteIAnrede, 1, nLenL - 1))
                            nLenL = Len(sKorrigierteIAnrede)
                        Case Else
                            Exit While
                    End Select
                End While
                If InStr(RARuntime.Instance.RADat(galvolin.common.tools.Enums.DatRec.Kanzleiparameter2), "100") > 0 Then
                    iAnrPostfix = "!"
                    sKorrigierteIAnrede &= iAnrPostfix
                    AdrStruktur.IAnr = sKorrigierteIAnrede
                Else
                    AdrStruktur.IAnr = sKorrigierteIAnrede & ","
                End If
            End If
        End If

        ' At this conversion level, an Adr1 of "Rechtsanwalt" under the "Herrn Rechtsanwalt"
        ' salutation is also cleared. The setter call here overrides the value passed to it
        ' earlier.
        If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.Katalog_der_Mitgliedsnummern_Gliederung_der_Kanzlei_der_DomRae_Paramter_der_Waechteranzeige_03_11_98) Then
            If AdrStruktur.Code = "Herrn Rechtsanwalt" And AdrStruktur.Adr1 = "Rechtsanwalt" Then
                If adressZeile1MerkerSetter IsNot Nothing Then
                    adressZeile1MerkerSetter(AdrStruktur.Adr1)
                End If
                AdrStruktur.Adr1 = ""
            End If
        End If

        ' Without separate name output, the nobility particle is prefixed to the surname and the
        ' academic title to the first name, so the derived fields below include them.
        If Not getrennteAusgabedesNamens Then
            'akad. Titel und Adelsprädikat nicht zusammenfassen
            If AdrStruktur.sAdelsprädikat.Length > 0 Then AdrStruktur.Nam = AdrStruktur.sAdelsprädikat & " " & AdrStruktur.Nam
            If AdrStruktur.sAkademischerTitel.Length > 0 Then AdrStruktur.Vor = AdrStruktur.sAkademischerTitel & " " & AdrStruktur.Vor
        End If

        ' Nam "Maier" and Vor "Anna" give Nach_Vorname "Maier, Anna" and Vor_Nachname "Anna
        ' Maier". With no surname, Nach_Vorname is just the first name.
        AdrStruktur.Nach_Vorname = AdrStruktur.Nam.Trim
        If AdrStruktur.Vor.Length > 0 Then
            If AdrStruktur.Nach_Vorname.Length > 0 Then
                AdrStruktur.Nach_Vorname = (AdrStruktur.Nach_Vorname & ", " & AdrStruktur.Vor).Trim
            Else
                AdrStruktur.Nach_Vorname = AdrStruktur.Vor.Trim
            End If
        End If

        ' PLZ "10115", OrtNam "Berlin" and Alkz "D" give "D-10115 Berlin". An empty PLZ leaves
        ' just the trimmed place name.
        AdrStruktur.Ort = (AdrStruktur.PLZ & " " & AdrStruktur.OrtNam).Trim

        If AdrStruktur.Alkz.Length > 0 Then
            AdrStruktur.Ort = AdrStruktur.Alkz & "-" & AdrStruktur.Ort
        End If
        AdrStruktur.Vor_Nachname = (AdrStruktur.Vor & " " & AdrStruktur.Nam).Trim

        'Bankdaten bis auf Weiteres leeren
        AdrStruktur.BLZ = ""
        ' The bank fields are blanked on every call, so whatever the field readers filled in for
        ' them is discarded.
        AdrStruktur.Kto = ""
        AdrStruktur.sKontoinhaber = ""
        AdrStruktur.BNam = ""
        AdrStruktur.BOrt = ""
        AdrStruktur.sBIC = ""
        AdrStruktur.sIBAN = ""
        AdrStruktur.sKennzifferMahnbescheid = ""
        AdrStruktur.sKennzifferPBMahnbescheid = ""

        If AdrStruktur.Bem.Length > 0 Then
            Dim nIndex As Integer

            ' The identifier is everything in Bem after the 8-character marker up to the end. Any
            ' text after it, including a later "MB-PB-KeZi:" entry, is passed to
            ' MahnbescheidsKennziffernSauebern.
            nIndex = AdrStruktur.Bem.IndexOf("MB-KeZi:")
            If nIndex > -1 Then
                AdrStruktur.sKennzifferMahnbescheid = AdrStruktur.Bem.Substring(nIndex + 8)
                If AdrStruktur.sKennzifferMahnbescheid.Length > 0 Then
                    AdrStruktur.sKennzifferMahnbescheid = MahnbescheidsKennziffernSauebern(AdrStruktur.sKennzifferMahnbescheid)
                End If
            End If

            nIndex = AdrStruktur.Bem.IndexOf("MB-PB-KeZi:")
            If nIndex > -1 Then
                ' 11 is the length of "MB-PB-KeZi:". That marker does not contain "MB-KeZi:", so
                ' the two searches never match each other's text.
                AdrStruktur.sKennzifferPBMahnbescheid = AdrStruktur.Bem.Substring(nIndex + 11)
                If AdrStruktur.sKennzifferPBMahnbescheid.Length > 0 Then
                    AdrStruktur.sKennzifferPBMahnbescheid = MahnbescheidsKennziffernSauebern(AdrStruktur.sKennzifferPBMahnbescheid)
                End If
            End If
        End If

    End Sub

#Region "SetBriefanrede"
    ''' <summary>
    ''' Builds the formal greeting from AnrSchl, which
    ''' SetAddressPropertiesDerivedFromOtherProperties fills. It writes the greeting into adr.IAnr,
    ''' which changes the caller's object, and returns it with ", " appended, or "" when IAnr ends
    ''' up empty.
    ''' </summary>
    Public Function SetBriefanrede(adr As Adresse) As String
        Dim sNachname As String
        Dim nAnrede As Integer
        Dim bBenutzerdefinteAnrede As Boolean

        ' IAnr is tested before it is overwritten below, so the surname with title and nobility is
        ' used only when the address had no stored informal greeting.
        If (adr.sAdelsprädikat.Trim.Length > 0 Or adr.sAkademischerTitel.Trim.Length > 0) And adr.IAnr.Trim.Length = 0 Then
            sNachname = adr.sNachnameMitAkadUndAdel
        Else
            sNachname = adr.Nam
        End If

        ' Collegial wording applies when MitgliedNummer starts with "RA", or when it starts with
        ' "BA" and GeneralKennzeichen2 contains "K".
        bBenutzerdefinteAnrede = RARuntime.Instance.RADat(galvolin.common.tools.Enums.DatRec.MitgliedNummer).IndexOf("RA") = 0 OrElse (RARuntime.Instance.RADat(galvolin.common.tools.Enums.DatRec.GeneralKennzeichen2).Contains("K") AndAlso RARuntime.Instance.RADat(galvolin.common.tools.Enums.DatRec.MitgliedNummer).IndexOf("BA") = 0)

        nAnrede = CInt(Val(adr.AnrSchl))
        'Auswertung nach NAnrede vornehmen
        Select Case nAnrede
            Case 0 'free / sonstige
                adr.IAnr = "Sehr geehrte Damen und Herren"
            Case 1 'Herrn
                adr.IAnr = "Sehr geehrter Herr"
                adr.IAnr &= " " & sNachname
            Case 2 'Frau
                adr.IAnr = "Sehr geehrte Frau"
                adr.IAnr &= " " & sNachname
            Case 3 'Herrn Notar
                If InStr(RARuntime.Instance.RADat(galvolin.common.tools.Enums.DatRec.SollsteuerkontoAusländisch), "K") > 0 Then
                    adr.IAnr = "Sehr geehrter Kollege"
                Else
                    adr.IAnr = "Sehr geehrter Herr Notar"
                End If
                adr.IAnr &= " " & sNachname
            Case 4 'Firma
                adr.IAnr = "Sehr geehrte Damen und Herren"
            Case 5 'Herrn Rechtsanwalt
                ' AnrSchl "5", Nam "Maier" and a MitgliedNummer starting with "RA" give a return
                ' value of "Sehr geehrter Herr Kollege Maier, ".
                adr.IAnr = "Sehr geehrter Herr " & If(bBenutzerdefinteAnrede, "Kollege", "Rechtsanwalt") & " " & sNachname
            Case 6 'Rechtsanwälte
                adr.IAnr = "Sehr geehrte " & If(bBenutzerdefinteAnrede, "Kolleginnen und Kollegen", "Rechtsanwältinnen und Rechtsanwälte")
            Case 7  'Frau Rechtsanwältin
                adr.IAnr = "Sehr geehrte Frau " & If(bBenutzerdefinteAnrede, "Kollegin", "Rechtsanwältin") & " " & sNachname
            Case 8 'Eheleute
                ' The placeholders are inserted literally, and no names are filled in.
                adr.IAnr = "Sehr geehrte Frau <Nachname>, sehr geehrter Herr <Nachname>"
            Case 9 'keine
                adr.IAnr = "Sehr geehrte Damen und Herren"
            Case 10 'Frau Notarin
                If InStr(RARuntime.Instance.RADat(galvolin.common.tools.Enums.DatRec.SollsteuerkontoAusländisch), "K") > 0 Then
                    adr.IAnr = "Sehr geehrte Kollegin"
                Else
                    adr.IAnr = "Sehr geehrte Frau Notarin"
                End If
                adr.IAnr &= " " & sNachname
        End Select

        ' Keys outside 0 to 10 leave IAnr as it was, so an existing greeting is returned with ", "
        ' added.
        Return If(Not String.IsNullOrEmpty(adr.IAnr), adr.IAnr & ", ", String.Empty)
    End Function
#End Region

    Public Function FormatGUID(ByVal sTrimmedValue As String) As String
        ' Inserts dashes into a 32-character hex string in 8-4-4-4-12 groups, so
        ' "0123456789abcdef0123456789abcdef" becomes "01234567-89ab-cdef-0123-456789abcdef". Left
        ' and Mid do not fail on short input, which just gets empty groups: "0123456789" becomes
        ' "01234567-89---".
        sTrimmedValue = Left(sTrimmedValue, 8) & "-" & Mid(sTrimmedValue, 9, 4) & "-" & Mid(sTrimmedValue, 13, 4) & "-" & Mid(sTrimmedValue, 17, 4) & "-" & Mid(sTrimmedValue, 21)
        Return sTrimmedValue
    End Function


#End Region

#End Region

#End Region

End Class
