' Holds the shared state of the address module and the recordset storage it relies on. Constants
' and public fields carry switches, shared recordsets for bulk reading, and the arrays that record
' which bucket files are already loaded. AnsprechpartnerLesen reads contact persons from SQL or
' from bucket files ADR\AnSp\<nn>.txt through AnsprechpartnerDateiLesen. The salutation lists
' combine built-in defaults with extra entries kept in .adt files. ADORsLesen and ADORsSpeichern
' load and save these as ADTG persist files, or, unless RADat(240) contains b, in the
' pipe-separated text format of SaveRecordset and LoadRecordset.
Imports System.Runtime.CompilerServices
Imports ADODB
Imports galvolin.common
Imports galvolin.common.contracts
Imports galvolin.common.ramain
Partial Module modmain_adressen

    ''' <summary>
    ''' Number of lock attempts before BankLesen asks the user. OrtSplit also uses it as the maximum
    ''' length of the text before a hyphen.
    ''' </summary>
    Public Const BANK_MAXTIMEOUTCOUNTER As Integer = 30
    Public Const constTimeOutZaehler As Integer = 500
    Public Const GCSLKZ_FRANKREICH As String = "F"
    Public Const GCSLKZ_GROSSBRITANNIEN As String = "GB"
    Public Const GCSLKZ_ITALIEN As String = "I"
    Public Const GCSLKZ_NIEDERLANDE As String = "NL"
    Public Const GCSPOSTFACH_FRANKREICH As String = "case postale"
    Public Const GCSPOSTFACH_GROSSBRITANNIEN As String = "post-office box"
    Public Const GCSPOSTFACH_ITALIEN As String = "casella postale"
    Public Const GCSPOSTFACH_NIEDERLANDE As String = "Postbus"
    Public Const sSternUndVBCrLf As String = "*" & vbCrLf
    ''' <summary>
    ''' The same -1 that the bucket readers take as "no bucket index".
    ''' </summary>
    Friend Const MCLNOFILEINDEX As Integer = -1

    Public DebugMessages As Boolean
    Public gbAdressenVerschluesseln As Boolean
    ''' <summary>
    ''' Bulk-mode recordset that collects the rows of all bank bucket files. BankLesen only clears
    ''' its filter and never opens it.
    ''' </summary>
    Public gRstBanken As ADODB.Recordset
    Public bAdressstrukturInternBestückt As Boolean
    ''' <summary>
    ''' Temporary-address switch. It changes bank file names and paths, bypasses SQL for bank data,
    ''' and makes the App-Akte and De-Sync readers return without reading.
    ''' </summary>
    Public gbTemporäreAdr As Boolean
    Public colSach As Sachbearbeiter.colSachbearbeiter
    Public mMSSQLAdressen As MSSQLAdressen
    Public clsListe As clsListen
    Public RAPLATZ As RAclsPlatz = RARuntime.Instance.RAPlatz
    Public rabenutzer As RAclsBenutzer = RAclsBenutzer.Instance

#Region "Ansprechpartner lesen / schreiben / anlegen"

    ''' <summary>
    ''' Bulk-mode recordset for contact persons, the counterpart of gRstBanken. It is created here
    ''' but not opened.
    ''' </summary>
    Public grstAnsprechpartner As ADODB.Recordset = New ADODB.Recordset()
    Public gbAlleAnsprechpartnerLesen As Boolean = False

#End Region

#Region "Anreden, Briefanreden + Platzhalter"

    Public gbAdelUndAkademisch As Boolean = True

#End Region

    ''' <summary>
    ''' Prefixes searched in index order by namenszusatz. An empty slot never matches, because the
    ''' compared text is then empty and InStr returns 0.
    ''' </summary>
    Public chr_array(0 To 45) As String

#Region "Ansprechpartner lesen / schreiben / anlegen"

    Public gbAnsprechpartner As Boolean = True
    Public gbBankverbindung As Boolean = True
    Public gbAlleBankenLesen As Boolean = False

    ''' <summary>
    ''' Loaded flags per bank bucket: 0–99 for the last two digits and 100–199 for the 89001–99999
    ''' range.
    ''' </summary>
    Public gbBankDateiGelesen(0 To 199) As Boolean
    ''' <summary>
    ''' Loaded flags per contact bucket, indexed by the last two digits.
    ''' </summary>
    Public gbAnSpDateiGelesen(0 To 99) As Boolean

    ''' <summary>
    ''' Replaces colAnsprechP with a new collection of the contact persons of one address. On the
    ''' SQL path the collection comes from MSSQLAdressen. On the file path the bucket
    ''' ADR\AnSp\&lt;nn&gt;.txt is read under the lock AnSp&lt;nn&gt;, filtered to the address and
    ''' copied field by field. True is set only on the file path.
    ''' </summary>
    Public Function AnsprechpartnerLesen(lAdressNr As Integer, ByRef colAnsprechP As colAnsprechpartner, sCurrentPath As String, bLesenSQLAdressenAbschalten As Boolean) As Boolean
        Dim lTimeOut As Integer
        Dim adoRs As ADODB.Recordset = New ADODB.Recordset()
        Dim sNr As String
        Dim sFileName As String = String.Empty
        Dim sSperrName As String = String.Empty
        Dim sMsg As String
        Dim clsAnsprechP As clsAnsprechpartner
        Dim LG_Sperre As SperrenClass = New SperrenClass()
        Dim colAnreden As colAnSpAnreden = New colAnSpAnreden()
        Dim lFileIndex As Integer
        Dim bDateiLesen As Boolean
        Dim bGesperrt As Boolean

1000:   AnsprechpartnerLesen = False
        If gbAnsprechpartner Then
1200:       colAnsprechP = New colAnsprechpartner()
            ' SQL path whenever the ADR_SQL stage is reached and SQL reading is not switched off;
            ' unlike BankLesen it does not check gbTemporäreAdr.
            If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.ADR_SQL) And Not bLesenSQLAdressenAbschalten Then
                On Error Resume Next
                Err.Clear()
                If mMSSQLAdressen Is Nothing Then
28850:              mMSSQLAdressen = New MSSQLAdressen()
                End If
                If Err.Number = 0 Then
                    If G.IsNewDataAccessHandler() Then
                        colAnsprechP = mMSSQLAdressen.leseAnsprechpartnerMSSQLADONET(CStr(lAdressNr))
                    Else
                        colAnsprechP = mMSSQLAdressen.leseAnsprechpartnerMSSQL(CStr(lAdressNr))
                    End If
                    If colAnsprechP.Count > 0 Then colAnreden = New colAnSpAnreden()
                    colAnsprechP.bKeineNeuenNummern = True
                    For Each clsAnSpSQL As clsAnsprechpartner In colAnsprechP
                        With clsAnSpSQL
                            ' Each loaded entry gets its salutation number looked up by its text
                            ' and is flagged unchanged.
                            .lAnredeNummer = colAnreden.Exist(.sAnrede)
                            .bGeändert = False
                        End With
29130:              Next
                    colAnsprechP.bKeineNeuenNummern = False
                    colAnsprechP.bGeändert = False
                End If
                If Err.Number <> 0 Then
                    sMsg = "Fehler: " & Err.Number & vbCr & Err.Description & vbCr & "Zeile: " & Erl() & vbCr & "Adressnr.: " & lAdressNr
                    MsgBox(sMsg, MsgBoxStyle.Information Or MsgBoxStyle.SystemModal, "Ansprechpartner vom SQL-Server lesen")
                End If
                Exit Function
            End If

            On Error GoTo Err_AnsprechpartnerLesen
            Err.Clear()
            ' Buckets by the last two digits, as for bank data but without a separate GO range, so
            ' lFileIndex 0–99 fits gbAnSpDateiGelesen.
            sNr = Right("0" & CStr(lAdressNr), 2)
13000:      bDateiLesen = True
            If gbAlleAnsprechpartnerLesen Then
13200:          lFileIndex = lAdressNr Mod 100
                ' A bucket already in grstAnsprechpartner is not read again and needs no lock.
                If gbAnSpDateiGelesen(lFileIndex) Then bDateiLesen = False
            Else
                lFileIndex = -1
            End If
13500:      If bDateiLesen Then
                ' An empty path falls back to WorkingPoolPath, which then serves both the data and
                ' the lock.
                If sCurrentPath.Length = 0 Then sCurrentPath = RAPLATZ.WorkingPoolPath
1400:           LG_Sperre = New SperrenClass()
                LG_Sperre.sAlternativerPath = sCurrentPath
                LG_Sperre.bMitEigenemUnterverzeichnis = True
                sSperrName = "AnSp" & sNr
                lTimeOut = 0
            End If
            Do
19000:          If bDateiLesen Then
                    bGesperrt = LG_Sperre.Sperren(sSperrName)
                Else
19010:              bGesperrt = False
                End If
19030:          If bGesperrt Or Not bDateiLesen Then
                    ' Bulk mode reuses grstAnsprechpartner with its filter cleared. Single mode
                    ' builds and opens a private recordset and closes it below.
                    If gbAlleAnsprechpartnerLesen Then
19090:                  adoRs = grstAnsprechpartner
                        adoRs.Filter = ADODB.FilterGroupEnum.adFilterNone
                    Else
1910:                   adoRs = New ADODB.Recordset()
1920:                   AnsprechpartnerBeschreibung(adoRs)
                        adoRs.Open()
                    End If
1990:               If bDateiLesen Then
                        sFileName = RARuntime.Instance.RAAddBackSlash(sCurrentPath) & "ADR\AnSp\" & sNr & ".txt"
2100:                   AnsprechpartnerDateiLesen(sFileName, adoRs, lFileIndex)
                    End If
                    If (adoRs.State And 1) = 1 Then
                        ' The bucket holds many addresses, so the filter keeps only this one.
                        adoRs.Filter = "lAdrNr=" & CStr(lAdressNr)
                        If Not adoRs.EOF Then
2600:                       colAnreden = New colAnSpAnreden()
3000:                       With colAnsprechP
                                Do While Not adoRs.EOF
3200:                               clsAnsprechP = New clsAnsprechpartner()
3300:                               With clsAnsprechP
                                        .bEMailAnfragenAutorisierung = CBool(adoRs.Fields("bEMailAnfragenAutorisierung").Value)
                                        .lAnsprechpartnerNr = CInt(adoRs.Fields("lAnsprechpartnerNr").Value)
                                        ' ToString turns Null text fields into empty strings.
                                        .BeaId = adoRs.Fields("sbeAID").Value.ToString()
                                        .BeaUser = adoRs.Fields("sbeAUser").Value.ToString()
                                        .sTitel = adoRs.Fields("sTitel").Value.ToString()
                                        .sAnrede = adoRs.Fields("sAnrede").Value.ToString()
                                        .lAnredeNummer = colAnreden.Exist(.sAnrede)
                                        .sVorname = adoRs.Fields("sVorname").Value.ToString()
                                        .sNachname = adoRs.Fields("sNachname").Value.ToString()
                                        .sAbteilung = adoRs.Fields("sAbteilung").Value.ToString()
                                        .sTelefon1 = adoRs.Fields("sTelefon1").Value.ToString()
                                        .sTelefon2 = adoRs.Fields("sTelefon2").Value.ToString()
                                        .sFax = adoRs.Fields("sFax").Value.ToString()
                                        .sMobilTelefon = adoRs.Fields("sMobilTelefon").Value.ToString()
                                        .E_Mail = adoRs.Fields("E_Mail").Value.ToString()
                                        .sBemerkung = adoRs.Fields("sBemerkung").Value.ToString()
                                        .sBriefanrede = adoRs.Fields("sBriefanrede").Value.ToString()
                                        .sAdelspraedikat = adoRs.Fields("sAdelspraedikat").Value.ToString()
                                        .dtGeburtstag = CDate(adoRs.Fields("dtGeburtstag").Value)
                                        .sRAEAdresse = adoRs.Fields("sRAEAdresse").Value.ToString()
                                        ' lAnsprechpartnerZurAdresse is the address being read;
                                        ' lAdressnummer is the contact's own address number from
                                        ' the file.
                                        .lAnsprechpartnerZurAdresse = lAdressNr
                                        .lAdressnummer = CInt(adoRs.Fields("lAnsprechpartnerAdressNr").Value)
                                        .bGeändert = False
                                    End With
                                    .bKeineNeuenNummern = True
                                    .AddCls(clsAnsprechP, Nothing)
                                    adoRs.MoveNext()
                                Loop
                                .bGeändert = False
                                .bKeineNeuenNummern = False
                            End With
                        End If
                        If Not gbAlleAnsprechpartnerLesen Then adoRs.Close()
                    End If
                    adoRs = Nothing
                    If bGesperrt Then LG_Sperre.Entsperren(sSperrName)
6500:               AnsprechpartnerLesen = True
                    Exit Do
                End If
                ' Lock wait: a failed attempt sleeps 100 ms while lTimeOut is at most 10, so the
                ' Retry/Cancel prompt comes after eleven pauses, about 1.1 s. Cancel leaves with
                ' False.
                If lTimeOut > 10 Then
                    If MsgBox(LG_Sperre.SperrInfoLesen(sSperrName), MsgBoxStyle.RetryCancel Or MsgBoxStyle.SystemModal, "AnsprechpartnerLesen") = MsgBoxResult.Retry Then
                        lTimeOut = 0
                    Else
                        Exit Do
                    End If
                Else
7100:               RARuntime.Instance.RABSleep(100)
                    lTimeOut += 1
                End If
            Loop
        End If
9900:   Exit Function

Err_AnsprechpartnerLesen:
        sMsg = "Fehler: " & Err.Number & vbCr & Err.Description & vbCr & "Zeile: " & Erl()
        MsgBox(sMsg, MsgBoxStyle.Exclamation Or MsgBoxStyle.SystemModal, "Funktion: AnsprechpartnerLesen")
        ' In bulk mode the shared recordset is left open; only a private one is closed.
        If adoRs IsNot Nothing And Not gbAlleAnsprechpartnerLesen Then
            If (adoRs.State And 1) = 1 Then adoRs.Close()
            adoRs = Nothing
        End If
    End Function

    ''' <summary>
    ''' 21 fields whose order is the column order of the contact files, because
    ''' AnsprechpartnerDateiLesen assigns values by position.
    ''' </summary>
    Public Function AnsprechpartnerBeschreibung(ByRef adoRS As ADODB.Recordset) As Boolean
        With adoRS.Fields
            .Append("lAdrNr", ADODB.DataTypeEnum.adInteger)
            .Append("lAnsprechpartnerNr", ADODB.DataTypeEnum.adInteger)
            .Append("sTitel", ADODB.DataTypeEnum.adVarChar, 50)
            .Append("sAnrede", ADODB.DataTypeEnum.adVarChar, 30)
            .Append("sVorname", ADODB.DataTypeEnum.adVarChar, 100)
            .Append("sNachname", ADODB.DataTypeEnum.adVarChar, 100)
            .Append("sAbteilung", ADODB.DataTypeEnum.adVarChar, 100)
            .Append("sTelefon1", ADODB.DataTypeEnum.adVarChar, 30)
            .Append("sTelefon2", ADODB.DataTypeEnum.adVarChar, 30)
            .Append("sMobilTelefon", ADODB.DataTypeEnum.adVarChar, 30)
            .Append("sFax", ADODB.DataTypeEnum.adVarChar, 30)
            .Append("E_Mail", ADODB.DataTypeEnum.adVarChar, 255)
            .Append("sBemerkung", ADODB.DataTypeEnum.adVarChar, 255)
            .Append("sBriefanrede", ADODB.DataTypeEnum.adVarChar, 255)
            .Append("sAdelspraedikat", ADODB.DataTypeEnum.adVarChar, 50)
            .Append("dtGeburtstag", ADODB.DataTypeEnum.adDate)
            .Append("sRAEAdresse", ADODB.DataTypeEnum.adVarChar, 32)
            .Append("lAnsprechpartnerAdressNr", ADODB.DataTypeEnum.adInteger)
            .Append("bEMailAnfragenAutorisierung", ADODB.DataTypeEnum.adBoolean)
            .Append("sbeAID", ADODB.DataTypeEnum.adVarChar, 256)
            .Append("sbeAUser", ADODB.DataTypeEnum.adVarChar, 64)
        End With
    End Function

    ''' <summary>
    ''' DataTable twin with the same 21 columns. dtGeburtstag is a DateTime column, and each size is
    ''' stored as text under ExtendedProperties("Size").
    ''' </summary>
    Public Function AnsprechpartnerBeschreibung(ByRef dt As DataTable) As Boolean
        Dim dtAnSp As New DataTable()
        Dim dc As New DataColumn("lAdrNr", GetType(Integer))
        dc.ExtendedProperties.Add("Size", "4")
        dtAnSp.Columns.Add(dc)
        dc = New DataColumn("lAnsprechpartnerNr", GetType(Integer))
        dc.ExtendedProperties.Add("Size", "4")
        dtAnSp.Columns.Add(dc)
        dc = New DataColumn("sTitel", GetType(String))
        dc.ExtendedProperties.Add("Size", "50")
        dtAnSp.Columns.Add(dc)
        dc = New DataColumn("sAnrede", GetType(String))
        dc.ExtendedProperties.Add("Size", "30")
        dtAnSp.Columns.Add(dc)
        dc = New DataColumn("sVorname", GetType(String))
        dc.ExtendedProperties.Add("Size", "100")
        dtAnSp.Columns.Add(dc)
        dc = New DataColumn("sNachname", GetType(String))
        dc.ExtendedProperties.Add("Size", "100")
        dtAnSp.Columns.Add(dc)
        dc = New DataColumn("sAbteilung", GetType(String))
        dc.ExtendedProperties.Add("Size", "100")
        dtAnSp.Columns.Add(dc)
        dc = New DataColumn("sTelefon1", GetType(String))
        dc.ExtendedProperties.Add("Size", "30")
        dtAnSp.Columns.Add(dc)
        dc = New DataColumn("sTelefon2", GetType(String))
        dc.ExtendedProperties.Add("Size", "30")
        dtAnSp.Columns.Add(dc)
        dc = New DataColumn("sMobilTelefon", GetType(String))
        dc.ExtendedProperties.Add("Size", "30")
        dtAnSp.Columns.Add(dc)
        dc = New DataColumn("sFax", GetType(String))
        dc.ExtendedProperties.Add("Size", "30")
        dtAnSp.Columns.Add(dc)
        dc = New DataColumn("E_Mail", GetType(String))
        dc.ExtendedProperties.Add("Size", "255")
        dtAnSp.Columns.Add(dc)
        dc = New DataColumn("sBemerkung", GetType(String))
        dc.ExtendedProperties.Add("Size", "255")
        dtAnSp.Columns.Add(dc)
        dc = New DataColumn("sBriefanrede", GetType(String))
        dc.ExtendedProperties.Add("Size", "255")
        dtAnSp.Columns.Add(dc)
        dc = New DataColumn("sAdelspraedikat", GetType(String))
        dc.ExtendedProperties.Add("Size", "50")
        dtAnSp.Columns.Add(dc)
        dc = New DataColumn("dtGeburtstag", GetType(DateTime))
        dc.ExtendedProperties.Add("Size", "8")
        dtAnSp.Columns.Add(dc)
        dc = New DataColumn("sRAEAdresse", GetType(String))
        dc.ExtendedProperties.Add("Size", "32")
        dtAnSp.Columns.Add(dc)
        dc = New DataColumn("lAnsprechpartnerAdressNr", GetType(Integer))
        dc.ExtendedProperties.Add("Size", "4")
        dtAnSp.Columns.Add(dc)
        dc = New DataColumn("bEMailAnfragenAutorisierung", GetType(Boolean))
        dc.ExtendedProperties.Add("Size", "2")
        dtAnSp.Columns.Add(dc)
        dc = New DataColumn("sbeAID", GetType(String))
        dc.ExtendedProperties.Add("Size", "256")
        dtAnSp.Columns.Add(dc)
        dc = New DataColumn("sbeAUser", GetType(String))
        dc.ExtendedProperties.Add("Size", "64")
        dtAnSp.Columns.Add(dc)
        dt = dtAnSp
    End Function

    ''' <summary>
    ''' Recordset reader for contact bucket files, built like BankDateiLesen: code page 1252,
    ''' IOException retries, a header of three non-empty lines, escapes undone, and values converted
    ''' by field type. Two rules differ. A Boolean is True only for the number 1. Dates pass through
    ''' RAIsDatum and DateValue, and 0 is stored for text that is not a date.
    ''' </summary>
    Public Sub AnsprechpartnerDateiLesen(FileName As String, ByRef RS As ADODB.Recordset, Optional FileIndex As Integer = -1)
        Dim sFunktion As String = "AnsprechpartnerDateiLesen (Recordset)"
        Dim sMsg As String
        Try
            If IO.File.Exists(FileName) Then
                Dim lErrCount As Integer = 0
                Dim sInhalt As String = String.Empty
                Dim sZeilen() As String
                Do
                    Try
                        sInhalt = IO.File.ReadAllText(FileName, System.Text.Encoding.GetEncoding(1252))
                        Exit Do
                    Catch ex As IO.IOException
                        lErrCount += 1
                        If lErrCount < 10 Then
                            RARuntime.Instance.RABSleep(100)
                        Else
                            sMsg = "Die Datei " & FileName.ToLower() & " wird gerade von einem anderen Benutzer bearbeitet."
                            If MsgBox(sMsg, MsgBoxStyle.RetryCancel Or MsgBoxStyle.SystemModal, sFunktion) = MsgBoxResult.Retry Then
                                lErrCount = 0
                            Else
                                Exit Do
                            End If
                        End If
                    Catch ex As Exception
                        Throw
                    End Try
                Loop

                sZeilen = sInhalt.Split(New String() {Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries)
                If sZeilen.GetUpperBound(0) > 2 Then
                    Dim lWert As Integer
                    Dim sLF As String = System.Text.Encoding.GetEncoding(850).GetString(New Byte() {10})
                    Dim sCR As String = System.Text.Encoding.GetEncoding(850).GetString(New Byte() {13})
                    Dim sFelder() As String
                    For lZeile As Integer = 3 To sZeilen.GetUpperBound(0)
                        sZeilen(lZeile) = sZeilen(lZeile).Trim()
                        If sZeilen(lZeile).Length > 0 Then
                            RS.AddNew()
                            sFelder = sZeilen(lZeile).Split("|".ToCharArray())
                            For lFeld As Integer = 0 To sFelder.GetUpperBound(0)
                                If lFeld >= RS.Fields.Count Then Exit For
                                sFelder(lFeld) = sFelder(lFeld).Replace("_13", sCR).Replace("_10", sLF).Replace("_124", "|").Trim()
                                Try
                                    Select Case RS.Fields(lFeld).Type
                                        Case ADODB.DataTypeEnum.adInteger
                                            If Not Integer.TryParse(sFelder(lFeld), lWert) Then lWert = 0
                                            RS.Fields(lFeld).Value = lWert
                                        Case ADODB.DataTypeEnum.adBoolean
                                            If Not Integer.TryParse(sFelder(lFeld), lWert) Then lWert = 0
                                            ' Only 1 is True here; -1 or 2 give False.
                                            If lWert = 1 Then
                                                RS.Fields(lFeld).Value = True
                                            Else
                                                RS.Fields(lFeld).Value = False
                                            End If
                                        Case ADODB.DataTypeEnum.adDate
                                            If RARuntime.Instance.RAIsDatum(sFelder(lFeld)) Then
                                                RS.Fields(lFeld).Value = DateValue(sFelder(lFeld))
                                            Else
                                                ' Invalid or empty dates are stored as 0 rather than
                                                ' left empty.
                                                RS.Fields(lFeld).Value = 0
                                            End If
                                        Case Else
                                            RS.Fields(lFeld).Value = sFelder(lFeld)
                                    End Select
                                Catch ex As Exception
                                    sMsg = "Beim Lesen der Ansprechpartner wurde in der Datei" & Environment.NewLine & FileName.ToLower() & " ein Problem in Zeile " & (lZeile + 1).ToString() & " mit dem Inhalt" & Environment.NewLine & """" & sFelder(lFeld) & """ festgestellt."
                                    If sFelder(lFeld).Length > RS.Fields(lFeld).DefinedSize Then
                                        sMsg = sMsg & " Die zulässige Anzahl der Zeichen beträgt " & RS.Fields(lFeld).DefinedSize.ToString() & ", gespeichert sind " & sFelder(lFeld).Length.ToString() & " Zeichen."
                                    End If
                                    sMsg = sMsg & Environment.NewLine & sZeilen(lZeile) & Environment.NewLine & Environment.NewLine & "Zur Reparatur der Datei bitte mit dem SELVOLIO Support Kontakt aufnehmen und bitte keine Adressen ändern, deren Adressnummer mit " & IO.Path.GetFileNameWithoutExtension(FileName) & " endet."
                                    MsgBox(sMsg, MsgBoxStyle.Exclamation Or MsgBoxStyle.SystemModal, sFunktion)
                                    ' A bad field ends the file before UpdateBatch, and the bucket
                                    ' stays unmarked.
                                    Return
                                End Try
                            Next
                        End If
                    Next
                    RS.UpdateBatch(ADODB.AffectEnum.adAffectAll)
                End If
            End If
            ' The flag is set outside the existence check, so in bulk mode a missing bucket file
            ' is also marked as loaded and not looked for again.
            If gbAlleAnsprechpartnerLesen And FileIndex > -1 Then
                gbAnSpDateiGelesen(FileIndex) = True
            End If
        Catch ex As Exception
            sMsg = "Datei: " & FileName.ToLower() & Environment.NewLine & Environment.NewLine & ex.Message & Environment.NewLine & ex.StackTrace
            MsgBox(sMsg, MsgBoxStyle.Exclamation Or MsgBoxStyle.SystemModal, sFunktion)
        End Try
    End Sub

    ''' <summary>
    ''' DataTable reader for contact bucket files. It opens the file in binary shared-read mode,
    ''' reads it whole, splits on CRLF and skips the first three lines as header. A Boolean is True
    ''' only for "1", and a date that fails RAIsDatum becomes DBNull.
    ''' </summary>
    Public Sub AnsprechpartnerDateiLesen(sFileName As String, ByRef dataTable As DataTable, Optional lFileIndex As Integer = -1)
        Dim lFileNr As Integer
        Dim sInhalt As String
        Dim sZeilen() As String
        Dim sFelder() As String
        Dim sMsg As String
        Dim bDateiOffen As Boolean
        Dim lFehler As Integer
        Dim lTimeOut As Integer
        Dim lZeile As Integer
        Dim lFeld As Integer
        Dim dr As DataRow

        ' Errors 55 and 70 sleep 100 ms and resume the failing statement while lTimeOut is at most
        ' 10, then ask Retry/Cancel; other errors are shown.
        On Error GoTo Err_AnsprechpartnerDateiLesen
        Err.Clear()
        If RARuntime.Instance.RAFileExist(sFileName) <> 0 Then
            lTimeOut = 0
            Do
                lFileNr = FreeFile()
                FileOpen(lFileNr, sFileName, OpenMode.Binary, OpenAccess.Read, OpenShare.Shared)
                lFehler = 0
                Select Case lFehler
                    Case 0
                        Exit Do
                    Case 70
                        If lTimeOut > 10 Then
                            sMsg = "Die Datei " & sFileName & " wird gerade von einem anderen Benutzer bearbeitet."
                            If MsgBox(sMsg, MsgBoxStyle.RetryCancel Or MsgBoxStyle.SystemModal, "AnsprechpartnerDateiLesen") = MsgBoxResult.Retry Then
                                lTimeOut = 0
                            Else
                                Exit Do
                            End If
                        Else
                            RARuntime.Instance.RABSleep(100)
                            lTimeOut += 1
                        End If
                    Case Else
                        sMsg = "Fehler " & lFehler & " beim Öffnen der Datei " & sFileName & "."
                        MsgBox(sMsg, MsgBoxStyle.Exclamation Or MsgBoxStyle.SystemModal, "AnsprechpartnerDateiLesen")
                        Exit Do
                End Select
            Loop

            If lFehler = 0 Then
                bDateiOffen = True
                lTimeOut = 0
1500:           sInhalt = Space(CInt(LOF(lFileNr)))
                ' The string was pre-sized to LOF, so FileGet fills it with the whole file from
                ' byte 1 in one call.
                FileGet(lFileNr, sInhalt, 1)
                FileClose(lFileNr)
                bDateiOffen = False
2000:           sZeilen = Split(sInhalt, vbCrLf)
2100:           If UBound(sZeilen) > 2 Then
                    For lZeile = 3 To UBound(sZeilen)
                        If Len(Trim(sZeilen(lZeile))) > 0 Then
                            dr = dataTable.NewRow()
                            sFelder = Split(sZeilen(lZeile), "|")
                            For lFeld = 0 To UBound(sFelder)
                                sFelder(lFeld) = Replace(sFelder(lFeld), "_13", vbCr)
                                sFelder(lFeld) = Replace(sFelder(lFeld), "_10", vbLf)
                                sFelder(lFeld) = Replace(sFelder(lFeld), "_124", "|")
                                Select Case dataTable.Columns(lFeld).DataType
                                    Case GetType(Boolean)
                                        If Trim(sFelder(lFeld)) = "1" Then
                                            dr(lFeld) = True
                                        Else
                                            dr(lFeld) = False
                                        End If
                                    Case GetType(Integer)
                                        dr(lFeld) = Val(sFelder(lFeld))
                                    Case GetType(DateTime)
                                        sFelder(lFeld) = Trim(sFelder(lFeld))
                                        If RARuntime.Instance.RAIsDatum(sFelder(lFeld)) Then
                                            dr(lFeld) = DateValue(sFelder(lFeld))
                                        Else
                                            ' Unparseable dates stay empty as DBNull.
                                            dr(lFeld) = DBNull.Value
                                        End If
                                    Case Else
                                        dr(lFeld) = Trim(sFelder(lFeld))
                                End Select
                            Next
                            dataTable.Rows.Add(dr)
                        End If
                    Next
                End If
                dataTable.AcceptChanges()
                ' Marked as loaded only after the file was read, unlike the recordset overload.
                If gbAlleAnsprechpartnerLesen And lFileIndex > -1 Then
                    gbAnSpDateiGelesen(lFileIndex) = True
                End If
            End If
        End If
9900:   Exit Sub

Err_AnsprechpartnerDateiLesen:
        sMsg = "Fehler: " & Err.Number & vbCr & Err.Description & vbCr & "Zeile: " & Erl()
        Select Case Err.Number
            Case 55, 70
                If lTimeOut > 10 Then
                    If MsgBox(sMsg, MsgBoxStyle.RetryCancel Or MsgBoxStyle.SystemModal, "AnsprechpartnerDateiLesen") = MsgBoxResult.Retry Then
                        lTimeOut = 0
                        Resume
                    End If
                Else
                    RARuntime.Instance.RABSleep(100)
                    lTimeOut += 1
                    Resume
                End If
            Case Else
                MsgBox(sMsg, MsgBoxStyle.Exclamation Or MsgBoxStyle.SystemModal, "Funktion: AnsprechpartnerDateiLesen")
        End Select
        ' bDateiOffen is True only between FileGet and FileClose, and it tells the error path
        ' whether the file must still be closed.
        If bDateiOffen Then FileClose(lFileNr)
    End Sub

#End Region

#Region "Anreden, Briefanreden + Platzhalter"

    ''' <summary>
    ''' Fills Briefanreden with five built-in letter salutations (IDs 1–5, bStandartWert True), then
    ''' adds the user-defined ones from ADR\AnSp\BAnrede.adt in the pool path, read under the lock
    ''' BAnrede. Texts end with "!" when RADat(146) contains 100 and with "," otherwise. ID 3
    ''' depends on RADat(189), and IDs 4 and 5 depend on RADat(23). Any error is shown, and
    ''' execution resumes at the next statement.
    ''' </summary>
    Public Function BriefanredenLesen(ByRef Briefanreden As colAnSpBriefanreden) As Boolean
        Dim lTimeOut As Integer
        Dim adoRs As ADODB.Recordset
        Dim sFileName As String
        Dim clsBriefanrede As clsAnSpBriefAnrede
        Dim LG_Sperre As SperrenClass

        On Error GoTo Err_BriefanredenLesen
        If Not gbAnsprechpartner Then Exit Function
        If Briefanreden Is Nothing Then Briefanreden = New colAnSpBriefanreden()

        sFileName = RARuntime.Instance.RAAddBackSlash(RAPLATZ.sPoolPath) & "ADR\AnSp\"
        sFileName &= "BAnrede.adt"

        clsBriefanrede = New clsAnSpBriefAnrede()
        With clsBriefanrede
            .lID = 1
            If InStr(RARuntime.Instance.RADat(146), "100") > 0 Then
                .sBezeichnung = "Sehr geehrter Herr <NAME>!"
            Else
                .sBezeichnung = "Sehr geehrter Herr <NAME>,"
            End If
            .bStandartWert = True
            .bGeändert = False
        End With
        Briefanreden.AddCls(clsBriefanrede)

        clsBriefanrede = New clsAnSpBriefAnrede()
        With clsBriefanrede
            .lID = 2
            If InStr(RARuntime.Instance.RADat(146), "100") > 0 Then
                .sBezeichnung = "Sehr geehrte Frau <NAME>!"
            Else
                .sBezeichnung = "Sehr geehrte Frau <NAME>,"
            End If
            .bStandartWert = True
            .bGeändert = False
        End With
        Briefanreden.AddCls(clsBriefanrede)

        clsBriefanrede = New clsAnSpBriefAnrede()
        With clsBriefanrede
            .lID = 3
            If InStr(RARuntime.Instance.RADat(146), "100") > 0 Then
                If InStr(RARuntime.Instance.RADat(189), "K") > 0 Then
                    .sBezeichnung = "Sehr geehrter Kollege!"
                Else
                    .sBezeichnung = "Sehr geehrter Herr Notar!"
                End If
            ElseIf InStr(RARuntime.Instance.RADat(189), "K") > 0 Then
                .sBezeichnung = "Sehr geehrter Kollege,"
            Else
                .sBezeichnung = "Sehr geehrter Herr Notar,"
            End If
            .bStandartWert = True
            .bGeändert = False
        End With
        Briefanreden.AddCls(clsBriefanrede)

        clsBriefanrede = New clsAnSpBriefAnrede()
        With clsBriefanrede
            .lID = 4
            If InStr(RARuntime.Instance.RADat(146), "100") > 0 Then
                ' IDs 4 and 5 use the colleague form with <NAME> only when RADat(23) starts with
                ' RA.
                If Left(RARuntime.Instance.RADat(23), 2) <> "RA" Then
                    .sBezeichnung = "Sehr geehrter Rechtsanwalt!"
                Else
                    .sBezeichnung = "Sehr geehrter Herr Kollege <NAME>!"
                End If
            ElseIf Left(RARuntime.Instance.RADat(23), 2) <> "RA" Then
                .sBezeichnung = "Sehr geehrter Rechtsanwalt,"
            Else
                .sBezeichnung = "Sehr geehrter Herr Kollege <NAME>,"
            End If
            .bStandartWert = True
            .bGeändert = False
        End With
        Briefanreden.AddCls(clsBriefanrede)

        clsBriefanrede = New clsAnSpBriefAnrede()
        With clsBriefanrede
            .lID = 5
            If InStr(RARuntime.Instance.RADat(146), "100") > 0 Then
                If Left(RARuntime.Instance.RADat(23), 2) <> "RA" Then
                    .sBezeichnung = "Sehr geehrte Rechtsanwältin!"
                Else
                    .sBezeichnung = "Sehr geehrte Frau Kollegin <NAME>!"
                End If
            ElseIf Left(RARuntime.Instance.RADat(23), 2) <> "RA" Then
                .sBezeichnung = "Sehr geehrte Rechtsanwältin,"
            Else
                .sBezeichnung = "Sehr geehrte Frau Kollegin <NAME>,"
            End If
            .bStandartWert = True
            .bGeändert = False
        End With
        Briefanreden.AddCls(clsBriefanrede)
        ' The defaults do not count as changes, so BriefanredeSchreiben saves only after a real
        ' edit.
        Briefanreden.bGeändert = False

        LG_Sperre = New SperrenClass()
        LG_Sperre.bMitEigenemUnterverzeichnis = True
        Do
            ' Attempts are 100 ms apart. After ten failures the lock holder is shown, and only the
            ' defaults are returned.
            If LG_Sperre.Sperren("BAnrede") Then
                adoRs = ADORsLesen(sFileName)
                ' A missing, unreadable or closed store leaves only the defaults.
                If adoRs Is Nothing Then Exit Function
                If adoRs.State <> 1 Then Exit Function
                With adoRs
                    If .EOF Or .BOF Then
                        .Close()
                        adoRs = Nothing
                        Exit Function
                    End If
                End With
                With Briefanreden
                    Do While Not adoRs.EOF
                        clsBriefanrede = New clsAnSpBriefAnrede()
                        With clsBriefanrede
                            .lID = CInt(adoRs.Fields("lID").Value)
                            .sBezeichnung = CStr(adoRs.Fields("sBezeichnung").Value) & String.Empty
                            ' Stored entries are flagged as user-defined, which is how
                            ' BriefanredeSchreiben tells them apart from the defaults.
                            .bStandartWert = False
                            .bGeändert = False
                        End With
                        .AddCls(clsBriefanrede)
                        adoRs.MoveNext()
                    Loop
                End With
                adoRs.Close()
                adoRs = Nothing
                Briefanreden.bGeändert = False
                Exit Do
            Else
                lTimeOut += 1
                RARuntime.Instance.RABSleep(100)
                If lTimeOut >= 10 Then
                    RARuntime.Instance.RAMsgBoxEx(LG_Sperre.SperrInfoLesen("BAnrede"), MsgBoxStyle.Information, "Information: Funktion BriefanredenLesen", "", 0)
                    Exit Do
                End If
            End If
        Loop
        LG_Sperre = Nothing
        Exit Function

Err_BriefanredenLesen:
        RARuntime.Instance.RAMsgBoxEx("Fehler: " & IIf(Err.Number < 0, Err.Number.ToString("X8"), Err.Number).ToString() & vbCrLf & Err.Description & vbCrLf & "Zeile: " & Erl(), MsgBoxStyle.Information, "Fehler... Funktion: BriefanredenLesen", "", 0)
        ' Resume Next continues after the failing statement, so one bad record does not stop the
        ' rest.
        Resume Next
    End Function

    ''' <summary>
    ''' Fills Anreden with eight built-in salutations, IDs 1–8, each linked to the letter salutation
    ''' with the same ID; ID 6 has empty text. It then adds the stored entries from
    ''' ADR\AnSp\Anrede.adt under the lock Anrede, together with their lIDBriefanrede links.
    ''' </summary>
    Public Function AnredenLesen(ByRef Anreden As colAnSpAnreden) As Boolean
        Dim lTimeOut As Integer
        Dim adoRs As ADODB.Recordset
        Dim sFileName As String
        Dim clsAnrede As clsAnSpAnrede
        Dim LG_Sperre As SperrenClass

        On Error GoTo Err_AnredenLesen
        If Not gbAnsprechpartner Then Exit Function
        If Anreden Is Nothing Then Anreden = New colAnSpAnreden()

        sFileName = RARuntime.Instance.RAAddBackSlash(RAPLATZ.sPoolPath) & "ADR\AnSp\"
        sFileName &= "Anrede.adt"

        clsAnrede = New clsAnSpAnrede()
        With clsAnrede
            .lID = 1
            .sBezeichnung = "Herr"
            .bStandartWert = True
            .lIDBriefanrede = 1
            .bGeändert = False
        End With
        Anreden.AddCls(clsAnrede)

        clsAnrede = New clsAnSpAnrede()
        With clsAnrede
            .lID = 2
            .sBezeichnung = "Frau"
            .bStandartWert = True
            .lIDBriefanrede = 2
            .bGeändert = False
        End With
        Anreden.AddCls(clsAnrede)

        clsAnrede = New clsAnSpAnrede()
        With clsAnrede
            .lID = 3
            ' ID 3 reads "Kollege" when RADat(189) contains K and "Herr Notar" otherwise, in step
            ' with the letter salutation with ID 3.
            If InStr(RARuntime.Instance.RADat(189), "K") > 0 Then
                .sBezeichnung = "Kollege"
            Else
                .sBezeichnung = "Herr Notar"
            End If
            .lIDBriefanrede = 3
            .bStandartWert = True
            .bGeändert = False
        End With
        Anreden.AddCls(clsAnrede)

        clsAnrede = New clsAnSpAnrede()
        With clsAnrede
            .lID = 4
            .sBezeichnung = "Rechtsanwalt"
            .lIDBriefanrede = 4
            .bStandartWert = True
            .bGeändert = False
        End With
        Anreden.AddCls(clsAnrede)

        clsAnrede = New clsAnSpAnrede()
        With clsAnrede
            .lID = 5
            .sBezeichnung = "Rechtsanwältin"
            .lIDBriefanrede = 5
            .bStandartWert = True
            .bGeändert = False
        End With
        Anreden.AddCls(clsAnrede)

        clsAnrede = New clsAnSpAnrede()
        With clsAnrede
            .lID = 6
            .sBezeichnung = String.Empty
            .lIDBriefanrede = 6
            .bStandartWert = True
            .bGeändert = False
        End With
        Anreden.AddCls(clsAnrede)

        clsAnrede = New clsAnSpAnrede()
        With clsAnrede
            .lID = 7
            .sBezeichnung = "Notar"
            .lIDBriefanrede = 7
            .bStandartWert = True
            .bGeändert = False
        End With
        Anreden.AddCls(clsAnrede)

        clsAnrede = New clsAnSpAnrede()
        With clsAnrede
            .lID = 8
            .sBezeichnung = "Notarin"
            .lIDBriefanrede = 8
            .bStandartWert = True
            .bGeändert = False
        End With
        Anreden.AddCls(clsAnrede)
        Anreden.bGeändert = False

        ' Without a stored file only the defaults are returned, and no lock is taken.
        If RARuntime.Instance.RAFileExist(sFileName) = 0 Then Exit Function

        LG_Sperre = New SperrenClass()
        LG_Sperre.bMitEigenemUnterverzeichnis = True
        Do
            If LG_Sperre.Sperren("Anrede") Then
                adoRs = ADORsLesen(sFileName)
                If adoRs Is Nothing Then Exit Function
                If adoRs.State <> 1 Then
                    LG_Sperre = Nothing
                    Exit Function
                End If
                With adoRs
                    If .EOF Or .BOF Then
                        .Close()
                        adoRs = Nothing
                        Exit Function
                    End If
                End With
                With Anreden
                    Do While Not adoRs.EOF
                        clsAnrede = New clsAnSpAnrede()
                        With clsAnrede
                            .lID = CInt(adoRs.Fields("lID").Value)
                            .sBezeichnung = CStr(adoRs.Fields("sBezeichnung").Value) & String.Empty
                            .lIDBriefanrede = CInt(adoRs.Fields("lIDBriefanrede").Value)
                            .bStandartWert = False
                            .bGeändert = False
                        End With
                        .AddCls(clsAnrede)
                        adoRs.MoveNext()
                    Loop
                End With
                adoRs.Close()
                adoRs = Nothing
                Anreden.bGeändert = False
                LG_Sperre = Nothing
                Exit Function
            End If
            ' Up to ten attempts 100 ms apart; after that the lock holder is shown.
            lTimeOut += 1
            RARuntime.Instance.RABSleep(100)
        Loop While lTimeOut < 10
        RARuntime.Instance.RAMsgBoxEx(LG_Sperre.SperrInfoLesen("Anrede"), MsgBoxStyle.Information, "Information: Funktion AnredenLesen", "", 0)
        LG_Sperre = Nothing
        Exit Function

Err_AnredenLesen:
        ' Errors are shown and end the method; defaults added so far stay in the collection.
        RARuntime.Instance.RAMsgBoxEx("Fehler: " & IIf(Err.Number < 0, Err.Number.ToString("X8"), Err.Number).ToString() & vbCrLf & Err.Description & vbCrLf & "Zeile: " & Erl(), MsgBoxStyle.Information, "Fehler... Funktion: AnredenLesen", Err.HelpFile, Err.HelpContext)
    End Function

    ''' <summary>
    ''' Saves the user-defined letter salutations to ADR\AnSp\BAnrede.adt under the BAnrede lock.
    ''' The store is rewritten only when the collection is flagged changed. All stored rows are then
    ''' deleted and every entry with bStandartWert False is added again, so the defaults never reach
    ''' the file.
    ''' </summary>
    Public Function BriefanredeSchreiben(Briefanreden As colAnSpBriefanreden) As Boolean
        Dim lTimeOut As Long
        Dim bKonvertiert As Boolean
        Dim adoRs As ADODB.Recordset
        Dim adoRsNeu As ADODB.Recordset
        Dim sFileName As String
        Dim clsBriefanrede As clsAnSpBriefAnrede
        Dim LG_Sperre As SperrenClass
        Dim lFelder As Long

        On Error GoTo Err_BriefanredeSchreiben
        If Not gbAnsprechpartner Then Exit Function

        sFileName = RARuntime.Instance.RAAddBackSlash(RAPLATZ.sPoolPath) & "adr\ansp"
        ' The folder is created on first use.
        If RARuntime.Instance.RADirExist(sFileName) = 0 Then RARuntime.Instance.RACreatePath(sFileName)
        sFileName &= "\BAnrede.adt"

        LG_Sperre = New SperrenClass()
        LG_Sperre.bMitEigenemUnterverzeichnis = True
        Do
            If LG_Sperre.Sperren("BAnrede") Then
                adoRs = New ADODB.Recordset()
                BriefanredeADO(adoRs)
                ' lFelder is the current field count. A stored file with fewer fields is copied
                ' into the current layout and marked as converted.
                lFelder = adoRs.Fields.Count
                If RARuntime.Instance.RAFileExist(sFileName) <> 0 Then
                    adoRs = ADORsLesen(sFileName)
                    If adoRs.Fields.Count < lFelder Then
                        adoRsNeu = New ADODB.Recordset()
                        BriefanredeADO(adoRsNeu)
                        KopiereRecordSetA_nach_B(adoRs, adoRsNeu)
                        adoRs.Close()
                        adoRs = adoRsNeu
                        bKonvertiert = True
                    End If
                Else
                    ' With no file yet, the empty recordset is opened so rows can be added.
                    adoRs.Open()
                End If

                If Briefanreden.bGeändert Then
                    With adoRs
                        If Not (.EOF Or .BOF) Then
                            Do While Not .EOF
                                ' Deletes every stored row before the entries are added anew.
                                .Delete(ADODB.AffectEnum.adAffectCurrent)
                                .MoveNext()
                            Loop
                        End If
                    End With
                    For Each clsBriefanrede In Briefanreden
                        If Not clsBriefanrede.bStandartWert Then
                            With adoRs
                                .AddNew()
                                .Fields("lID").Value = clsBriefanrede.lID
                                .Fields("sBezeichnung").Value = clsBriefanrede.sBezeichnung
                                .Update()
                            End With
                        End If
                    Next
                    ' A converted file is killed first, so ADORsSpeichern finds nothing to back up
                    ' and writes the new layout fresh.
                    If bKonvertiert Then Kill(sFileName)
                    ' Clearing the filter lets every remaining row be saved.
                    adoRs.Filter = String.Empty
                    ' ADTG is requested, but ADORsSpeichern uses it only when RADat(240) contains
                    ' b; otherwise it writes the text format.
                    ADORsSpeichern(sFileName, adoRs, ADODB.PersistFormatEnum.adPersistADTG)
                    adoRs.Close()
                    adoRs = Nothing
                End If
                LG_Sperre = Nothing
                Exit Function
            End If
            ' Ten attempts 100 ms apart, then the lock holder is shown and nothing is saved.
            lTimeOut += 1
            RARuntime.Instance.RABSleep(100)
        Loop While lTimeOut < 10
        RARuntime.Instance.RAMsgBoxEx(LG_Sperre.SperrInfoLesen("BAnrede"), MsgBoxStyle.Information, "Information: Funktion BriefanredeSchreiben", "", 0)
        LG_Sperre = Nothing
        Exit Function

Err_BriefanredeSchreiben:
        RARuntime.Instance.RAMsgBoxEx("Fehler: " & IIf(Err.Number < 0, Err.Number.ToString("X8"), Err.Number).ToString() & vbCrLf & Err.Description & vbCrLf & "Zeile: " & Erl(), MsgBoxStyle.Information, "Fehler... Funktion: BriefanredeSchreiben", "", 0)
    End Function

    Private Sub BriefanredeADO(ByRef adoRS As ADODB.Recordset)
        With adoRS.Fields
            .Append("lID", ADODB.DataTypeEnum.adInteger)
            .Append("sBezeichnung", ADODB.DataTypeEnum.adVarChar, 255)
        End With
    End Sub

#End Region

#Region "Recordsets lesen / speichern"

    ''' <summary>
    ''' Loads a stored recordset. Without b in RADat(240) the text format is used. An .xml or .adt
    ''' name is mapped to a .txt sibling, a persist file without a .txt is converted once and
    ''' deleted, and LoadRecordset reads the .txt. With b the persist file is opened directly, and a
    ''' missing file yields a closed recordset that callers detect by State. Errors return Nothing.
    ''' </summary>
    Public Function ADORsLesen(sFileName As String) As ADODB.Recordset
        Dim adoRs As ADODB.Recordset
        Dim sTxtFile As String
        Dim sExt As String

        On Error GoTo Err_ADORsLesen
        If InStr(RARuntime.Instance.RADat(240), "b") = 0 Then
            sTxtFile = sFileName
            ' Example: ADR\AnSp\BAnrede.adt is looked up as ADR\AnSp\BAnrede.txt.
            sExt = LCase(Right(sTxtFile, 4))
            If sExt = ".xml" Or sExt = ".adt" Then
                sTxtFile = RARuntime.Instance.RAStripExtension(sFileName) & ".txt"
            End If
            If RARuntime.Instance.RAFileExist(sTxtFile) = 0 And RARuntime.Instance.RAFileExist(sFileName) <> 0 Then
                adoRs = New ADODB.Recordset()
                adoRs.Open(sFileName, "Provider=MSPersist", ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockBatchOptimistic, ADODB.CommandTypeEnum.adCmdFile)
                ' If the conversion to text fails, the partial .txt is deleted and the opened
                ' persist recordset is returned, so the original file remains the source.
                If Not SaveRecordset(sTxtFile, adoRs) Then
                    On Error Resume Next
                    Kill(sTxtFile)
                    On Error GoTo 0
                    ADORsLesen = adoRs
                    Exit Function
                End If
                adoRs.Close()
                adoRs = Nothing
                ' The persist file is removed only after a successful conversion.
                Kill(sFileName)
            End If
            ADORsLesen = LoadRecordset(sTxtFile)
            Exit Function
        End If

        adoRs = New ADODB.Recordset()
        ' Dir returns an empty string for a missing file, which leaves the recordset closed.
        If Dir(sFileName, FileAttribute.Normal).Length > 0 Then
            adoRs.Open(sFileName, "Provider=MSPersist", ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockBatchOptimistic, ADODB.CommandTypeEnum.adCmdFile)
        End If
        ADORsLesen = adoRs
        Exit Function

Err_ADORsLesen:
        ADORsLesen = Nothing
        RARuntime.Instance.RAMsgBoxEx("ADORsLesen:" & vbCrLf & Err.Description & Str(Err.Number) & vbCrLf & Erl(), MsgBoxStyle.Exclamation, My.Application.Info.Title, "", 0)
    End Function

    ''' <summary>
    ''' Writes rsData as text. The first line holds the field names, the second the numeric type
    ''' codes and the third the defined sizes, each separated by |, followed by one line per row.
    ''' Values are trimmed, and CR, LF and | are escaped as _13, _10 and _124. The file name is
    ''' lower-cased and .xml or .adt is mapped to .txt. Returns True on success and False after a
    ''' reported error.
    ''' </summary>
    Public Function SaveRecordset(sFileName As String, rsData As ADODB.Recordset) As Boolean
        Dim lFileNr As Integer
        Dim lFeld As Integer
        Dim sZeile As String = String.Empty
        Dim sWert As String
        Dim lRetry70 As Integer
        Dim lRetry53 As Integer

        ' Error 70 is retried up to ten times at 100 ms. Error 53 is retried the same way, but
        ' only when it comes from the FileOpen step. After that the file is closed and the error
        ' shown.
        On Error GoTo Err_SaveRecordset
1:      lFileNr = FreeFile()
2:      sFileName = LCase(sFileName)
3:      If Right(sFileName, 4) = ".xml" Then sFileName = Left(sFileName, Len(sFileName) - 4) & ".txt"
4:      If Right(sFileName, 4) = ".adt" Then sFileName = Left(sFileName, Len(sFileName) - 4) & ".txt"
5:      FileOpen(lFileNr, sFileName, OpenMode.Output, OpenAccess.Write, OpenShare.LockWrite)
        ' The filter is cleared so every row is written, not only the visible ones.
        rsData.Filter = String.Empty
        ' MoveFirst runs only when there are rows, since BOF and EOF together mean an empty
        ' recordset.
        If Not (rsData.BOF And rsData.EOF) Then rsData.MoveFirst()

        ' Each header line is built with a trailing | that is cut off before writing.
        For lFeld = 0 To rsData.Fields.Count - 1
            sZeile = sZeile & rsData.Fields(lFeld).Name & "|"
10:     Next
11:     PrintLine(lFileNr, Left(sZeile, Len(sZeile) - 1))
12:     sZeile = String.Empty
        For lFeld = 0 To rsData.Fields.Count - 1
            sZeile = sZeile & rsData.Fields(lFeld).Type & "|"
15:     Next
16:     PrintLine(lFileNr, Left(sZeile, Len(sZeile) - 1))
17:     sZeile = String.Empty
        For lFeld = 0 To rsData.Fields.Count - 1
            sZeile = sZeile & rsData.Fields(lFeld).DefinedSize & "|"
20:     Next
21:     PrintLine(lFileNr, Left(sZeile, Len(sZeile) - 1))

        Do While Not rsData.EOF
23:         sZeile = String.Empty
            For lFeld = 0 To rsData.Fields.Count - 1
                ' Leading and trailing blanks of values are not kept.
                sWert = rsData.Fields(lFeld).Value.ToString().Trim()
                If rsData.Fields(lFeld).Type = ADODB.DataTypeEnum.adBoolean Then
                    sWert = IIf(rsData.Fields(lFeld).Value.ToString() = "Wahr", -1, 0).ToString()
                Else
28:                 sWert = Replace(sWert, vbCr, "_13")
29:                 sWert = Replace(sWert, vbLf, "_10")
                    ' Example: "A|B" is written as "A_124B". LoadRecordset and the bucket readers
                    ' undo the three escapes.
                    sWert = Replace(sWert, "|", "_124")
31:             End If
                sZeile = sZeile & sWert & "|"
33:         Next
34:         PrintLine(lFileNr, Left(sZeile, Len(sZeile) - 1))
            rsData.MoveNext()
36:     Loop
37:     FileClose(lFileNr)
38:     SaveRecordset = True
39:     Exit Function

Err_SaveRecordset:
41:     If Err.Number = 70 Then
42:         lRetry70 += 1
43:         If lRetry70 <= 10 Then
44:             RARuntime.Instance.RABSleep(100)
45:             Resume
46:         End If
47:     End If
411:    If Err.Number = 53 And Err.Erl = 5 Then
421:        lRetry53 += 1
431:        If lRetry53 <= 10 Then
441:            RARuntime.Instance.RABSleep(100)
451:            Resume
461:        End If
471:    End If
48:     If lFileNr > 0 Then FileClose(lFileNr)
49:     MsgBox("Recordset speichern: " & Err.Description & Str(Err.Number) & vbCr & "Zeile: " & Erl(), MsgBoxStyle.Exclamation Or MsgBoxStyle.SystemModal)
    End Function

    ''' <summary>
    ''' Rebuilds a recordset from a SaveRecordset text file. The first line appends one field per
    ''' name, the second sets the types, the third the sizes, and each further line becomes a row. A
    ''' missing file yields an empty, unopened recordset.
    ''' </summary>
    Public Function LoadRecordset(sFileName As String) As ADODB.Recordset
        Dim adoRs As ADODB.Recordset
        Dim lFeld As Integer
        Dim sInhalt As String
        Dim sZeilen() As String

        On Error GoTo Err_LoadRecordset
1:      If Dir(sFileName, FileAttribute.Normal).Length > 0 Then
3:          sFileName = LCase(sFileName)
4:          If Right(sFileName, 4) = ".xml" Then sFileName = Left(sFileName, Len(sFileName) - 4) & ".txt"
5:          If Right(sFileName, 4) = ".adt" Then sFileName = Left(sFileName, Len(sFileName) - 4) & ".txt"
            sInhalt = FileIO.FileSystem.ReadAllText(sFileName, System.Text.Encoding.Default)
            ' PrintLine ends every line with CRLF, so the last split element is the empty tail,
            ' which the loop bound leaves out.
            sZeilen = Split(sInhalt, vbCrLf)
7:          adoRs = New ADODB.Recordset()
            For lZeile As Integer = 0 To sZeilen.GetUpperBound(0) - 1
                Dim sFelder() As String = Split(sZeilen(lZeile), "|")
                Select Case lZeile
                    ' Fields start as adVarWChar 255 and get their real type and size from the
                    ' next two lines.
                    Case 0
10:                     For lFeld = 0 To UBound(sFelder)
11:                         adoRs.Fields.Append(sFelder(lFeld), ADODB.DataTypeEnum.adVarWChar, 255)
12:                     Next
                    Case 1
15:                     For lFeld = 0 To UBound(sFelder)
16:                         adoRs.Fields(lFeld).Type = CType(sFelder(lFeld), ADODB.DataTypeEnum)
17:                     Next
                    Case 2
20:                     For lFeld = 0 To UBound(sFelder)
21:                         adoRs.Fields(lFeld).DefinedSize = CInt(Val(sFelder(lFeld)))
                            ' A field named sAkte is always sized 16, whatever size is stored.
                            If adoRs.Fields(lFeld).Name = "sAkte" Then adoRs.Fields(lFeld).DefinedSize = 16
22:                     Next
                    Case Else
                        ' The recordset is opened at the first data line, after the schema lines,
                        ' since fields cannot be appended to an open recordset.
                        If adoRs.State <> 1 Then adoRs.Open()
                        adoRs.AddNew()
28:                     For lFeld = 0 To UBound(sFelder)
29:                         sFelder(lFeld) = Replace(sFelder(lFeld), "_13", vbCr)
30:                         sFelder(lFeld) = Replace(sFelder(lFeld), "_10", vbLf)
31:                         sFelder(lFeld) = Replace(sFelder(lFeld), "_124", "|")
32:                         adoRs.Fields(lFeld).Value = Trim(sFelder(lFeld))
33:                     Next
                End Select
            Next
35:         adoRs.UpdateBatch(ADODB.AffectEnum.adAffectAll)
        Else
37:         adoRs = New ADODB.Recordset()
38:     End If
39:     LoadRecordset = adoRs
40:     Exit Function

' The error is shown and execution resumes after the failing statement. The result is assigned
' again at the end, so later rows still load.
Err_LoadRecordset:
43:     MsgBox("Recordset lesen: " & Err.Description & Str(Err.Number) & vbCr & "Zeile: " & Erl(), MsgBoxStyle.Exclamation Or MsgBoxStyle.SystemModal)
44:     LoadRecordset = Nothing
45:     Resume Next
    End Function

    ''' <summary>
    ''' Appends the rows of adoRS1, from its current position to EOF, to adoRs2, copying values by
    ''' field name, so every source field name must exist in the target. A Nothing target is first
    ''' built with the source's fields, and a closed target is opened.
    ''' </summary>
    Private Function KopiereRecordSetA_nach_B(ByRef adoRS1 As ADODB.Recordset, ByRef adoRs2 As ADODB.Recordset) As Boolean
        Dim fld As ADODB.Field

        If adoRs2 Is Nothing Then
            adoRs2 = New ADODB.Recordset()
            For Each fld In adoRS1.Fields
                adoRs2.Fields.Append(fld.Name, fld.Type, fld.DefinedSize, fld.Attributes, fld.Value)
            Next
        End If
        If adoRs2.State = 0 Then adoRs2.Open()

        Do While Not adoRS1.EOF
            With adoRs2
                .AddNew()
                For Each fld In adoRS1.Fields
                    .Fields(fld.Name).Value = fld.Value
                Next
                .Update()
            End With
            adoRS1.MoveNext()
        Loop
    End Function

    ''' <summary>
    ''' Saves adoRS to sFileName with a backup. An existing file is renamed to &lt;name&gt;.bak, the
    ''' recordset is written in text form (no b in RADat(240)) or with adoRS.Save in eModus, and the
    ''' .bak is deleted on success. Returns True on success.
    ''' </summary>
    Public Function ADORsSpeichern(sFileName As String, adoRS As ADODB.Recordset, eModus As ADODB.PersistFormatEnum) As Boolean
        Dim sBakFile As String = String.Empty

        On Error GoTo Err_ADORsSpeichern
1:      ADORsSpeichern = False
        ' ADO's Save fails when the target file exists, so the old file is moved aside first, and
        ' an older .bak is dropped.
        If RARuntime.Instance.RAFileExist(sFileName) <> 0 Then
3:          sBakFile = sFileName & ".bak"
            If RARuntime.Instance.RAFileExist(sBakFile) <> 0 Then Kill(sBakFile)
5:          Rename(sFileName, sBakFile)
6:      End If
        If InStr(RARuntime.Instance.RADat(240), "b") = 0 Then
            ' In text mode a failed save returns False and leaves the .bak in place.
            If Not SaveRecordset(sFileName, adoRS) Then Exit Function
        Else
            ' A failing Save jumps to Err_Wiederherstellen, which renames the backup back before
            ' reporting.
            On Error GoTo Err_Wiederherstellen
            adoRS.Save(sFileName, eModus)
10:     End If
        On Error GoTo Err_ADORsSpeichern
        If Len(sBakFile) > 0 AndAlso RARuntime.Instance.RAFileExist(sBakFile) <> 0 Then Kill(sBakFile)
        Return True

Err_ADORsSpeichern:
19:     RARuntime.Instance.RAMsgBoxEx("AdoRsSpeichern:" & vbCrLf & Err.Description & Str(Err.Number) & vbCrLf & Erl(), MsgBoxStyle.Exclamation, My.Application.Info.Title, "", 0)
20:     Exit Function

' Restores the previous file from the backup, then continues with the normal error message.
Err_Wiederherstellen:
22:     Rename(sBakFile, sFileName)
23:     Resume Err_ADORsSpeichern
    End Function

#End Region
End Module
