' Reads document rows of tblElo_Aktenarchiv and turns them into DMSDocumentFields, and lists the
' case files that have documents. Each query method builds its SQL on a fresh command and hands it
' to tblElo_Aktenarchiv_GetData. That method runs the reader, calls Fill for every row, applies
' the optional filter and moves the result into the caller's list. Fill decodes packed columns:
' the sign and the Mod 100 of Quelle, the ArchivID flags, the sign of Status and the low byte of
' BenPostfach. The thread-static _queryTarget links the temporary list's events to the caller's
' list while a query runs.
Imports System.Data.Common
Imports System.IO
Imports System.Text
Imports talrevik.business.starttextverarbeitung
Imports Selvolio.ControlCenter.Interface
Imports talrevik.business.textverarbeitung
Imports galvolin.common.contracts
Imports galvolin.common.contracts.contracts.preconditions
Imports galvolin.common.contracts.exceptions
Imports galvolin.common.contracts.progress
Imports galvolin.common.ravb
Imports galvolin.common.trace
Imports galvolin.common.trace.tracers
Imports galvolin.common.usermgmt.permissions
Imports talrevik.central.global.definitions
Imports galvolin.common.locks
Imports galvolin.common.ramain
Imports talrevik.central.trace.utility
Imports galvolin.bu.dms.Data.Protocol
Imports galvolin.bu.dms.Infrastructure

Imports galvolin.bu.dms.Data
Imports galvolin.common.contracts.caching
Imports galvolin.common.contracts.sections

Namespace Data.DataSources
    Partial Friend Class DMSDocumentSource_SQL
        Inherits DMSDocumentDataSourceBase
        Implements galvolin.bu.dms.Data.Protocol.IProtocolEvents, IDataSourceVB6Bridge, IAkteChangeInfo


#Region "Daten lesen"


        ''' <summary>
        ''' Copies one row into the item. Every GetValue gets the item's current value as its
        ''' fallback, so a missing or empty column leaves that field as it was. A Nothing row
        ''' changes nothing.
        ''' </summary>
        Private Sub Fill(ByVal row As SQL.IDataRowReader, ByVal DMSDocumentFields As DMSDocumentFields)
            If row IsNot Nothing Then
                With row
                    DMSDocumentFields._RecordID.Initialize(.GetValue("Nr", CInt(DMSDocumentFields.RecordID)))
                    DMSDocumentFields.Akte.Nummer = .GetValue("AktenNr", DMSDocumentFields.Akte.Nummer)
                    DMSDocumentFields.Akte.Jahrgang2 = .GetValue("Jahrgang", DMSDocumentFields.Akte.Jahrgang2)
                    DMSDocumentFields.Akte.UnterAkte = .GetValue("UAkte", DMSDocumentFields.Akte.UnterAkte)
                    ' The Pool column holds a short form; GetPoolPathFromShort turns it into the
                    ' pool path. GetFilePath below uses that path, so it must be set first.
                    DMSDocumentFields.Akte.PoolPath = GetPoolPathFromShort(.GetValue("Pool", DMSDocumentFields.Akte.PoolPath))
                    ' Initialises the case-number object only after all four Akte parts (number,
                    ' year, sub-file, pool) have been read.
                    DMSDocumentFields._AktennummerObject.Initialize(DMSDocumentFields.Akte)
                    DMSDocumentFields.Benutzer = .GetValue(mcs_DSProp_Benutzer, DMSDocumentFields.Benutzer)
                    DMSDocumentFields.Dokumentdatum = .GetValue("Version", DMSDocumentFields.Dokumentdatum)
                    DMSDocumentFields.Geaendert = .GetValue("Geaendert", DMSDocumentFields.Geaendert)
                    DMSDocumentFields.ParentDocRecordID = .GetValue("ParentDoc", DMSDocumentFields.ParentDocRecordID)
                    DMSDocumentFields.EinfuegeDatum = .GetValue("EinfDatum", DMSDocumentFields.EinfuegeDatum)
                    DMSDocumentFields.WebAkteAbgeholtGesendetVonBenutzer = .GetValue("WebAkte", DMSDocumentFields.WebAkteAbgeholtGesendetVonBenutzer)

                    ' RANoNothing keeps a null ID from reaching IsIDValid as Nothing; any ID that
                    ' IsIDValid rejects is stored as DMSDocumentFolder.Empty.
                    Dim ordnerID As String =
                            .GetValue("IDNode", DMSDocumentFields.OrdnerID _
                            ).RANoNothing
                    If Not DMSDocumentFolder.IsIDValid(ordnerID) Then
                        DMSDocumentFields._OrdnerID.Initialize(DMSDocumentFolder.Empty)
                    Else
                        DMSDocumentFields._OrdnerID.Initialize(ordnerID)
                    End If

                    DMSDocumentFields.Rubrik = .GetValue("Rubrik", DMSDocumentFields.Rubrik)
                    DMSDocumentFields.AbsenderEmpfaenger = .GetValue("Empfaenger", DMSDocumentFields.AbsenderEmpfaenger)
                    DMSDocumentFields.Schlagwort = .GetValue("Schlagwort", DMSDocumentFields.Schlagwort)
                    DMSDocumentFields.Bemerkung = .GetValue("Bemerkung", DMSDocumentFields.Bemerkung)
                    ' Runs before Diktat and the file names, and overwrites Sachbearbeiter; see
                    ' Fill_GetSachbearbeiter.
                    Fill_GetSachbearbeiter(row, DMSDocumentFields)
                    DMSDocumentFields.Diktatzeichen = .GetValue("Diktat", DMSDocumentFields.Diktatzeichen)
                    ' Characters in Path.GetInvalidPathChars are removed from all three file names
                    ' so that the later Path calls do not throw on bad names stored in the table.
                    DMSDocumentFields._objDateiname.Initialize(.GetValue("Dateiname", DMSDocumentFields.Dateiname).RAReplace(
                                                                                                     Path.GetInvalidPathChars, String.Empty))
                    DMSDocumentFields._objDateinameOrg.Initialize(.GetValue("OrgDatei", DMSDocumentFields.DateinameOrg).RAReplace(
                                                                                                     Path.GetInvalidPathChars, String.Empty))
                    ' A relative original file name is resolved against the pool path read above.
                    ' A name that is already rooted is kept as it is.
                    If Not Path.IsPathRooted(DMSDocumentFields.DateinameOrg) Then
                        DMSDocumentFields._objDateinameOrg.Initialize(GetFilePath(DMSDocumentFields.DateinameOrg, DMSDocumentFields.Akte.PoolPath, True, ""))
                    End If
                    DMSDocumentFields._objDateinameDruck.Initialize(.GetValue("DateiDruck", DMSDocumentFields.DateinameDruck).RAReplace(
                                                                                                     Path.GetInvalidPathChars, String.Empty))
                    DMSDocumentFields.FulltextStatus = CType(CShort(DMSDocumentFields.FulltextStatus), DMSDocumentFields.StatusFulltext)

                    ' Status and Quelle are read as raw numbers because their signs carry meaning.
                    ' A negative Quelle marks a deleted document, and a negative Status marks open
                    ' dispositions further down.
                    Dim Status As Integer = .GetValue(mcs_DSProp_Status, 0)
                    Dim Quelle As Short = .GetValue(mcs_DSProp_Quelle, 0S)
                    ' Internal sources always count as deleted, and their value is kept unchanged,
                    ' with no sign handling and no Mod 100.
                    If CAktenChangeInfo.isInternalQuelle(Quelle) Then
                        DMSDocumentFields.Deleted = True
                        DMSDocumentFields.DataSourceDependentProperty_Long(mcs_DSProp_Quelle) = Quelle
                        DMSDocumentFields.Quelle = Quelle
                    Else
                        ' For all other sources the sign means deletion and the rest is the
                        ' source. Example: -130 gives Deleted = True; 130 is kept in the
                        ' data-source property, and Quelle becomes 130 Mod 100 = 30.
                        If Quelle < 0 Then
                            DMSDocumentFields.Deleted = True
                            Quelle = CShort(-Quelle)
                        Else
                            DMSDocumentFields.Deleted = False
                        End If
                        DMSDocumentFields.DataSourceDependentProperty_Long(mcs_DSProp_Quelle) = Quelle
                        DMSDocumentFields.Quelle = CShort(Quelle Mod 100)
                    End If

                    Dim ArchivID As EnumArchivID = EnumArchivID.Keine
                    ' ArchivID is a flag set: each Contains test below reads one flag on its own.
                    ArchivID = .GetValue(mcs_DSProp_ArchivID, ArchivID)
                    DMSDocumentFields.DataSourceDependentProperty_Long(mcs_DSProp_ArchivID) = ArchivID
                    ' Checks Quelle after the sign has been removed, not the Mod 100 value. A hit
                    ' marks the document as encrypted whatever its extension is. Otherwise the
                    ' extensions .cxt, .ctf and .rmc mean encrypted, and the WasCrypted flag means
                    ' decrypted.
                    If IsBitInDecimalDigitSet(Quelle, 2, 1) = True Then
                        '-> gespeichert
                        DMSDocumentFields.Encryption = DMSDocumentFields.DocumentEncryption.Encrypted
                    Else
                        Select Case GetFileExtensionLCase(DMSDocumentFields.Dateiname)
                            Case ".cxt", ".ctf", ".rmc"
                                DMSDocumentFields.Encryption = DMSDocumentFields.DocumentEncryption.Encrypted
                            Case Else
                                If ArchivID.Contains(EnumArchivID.WasCrypted) Then
                                    DMSDocumentFields.Encryption = DMSDocumentFields.DocumentEncryption.Decrypted
                                Else
                                    DMSDocumentFields.Encryption = DMSDocumentFields.DocumentEncryption.NotEncrypted
                                End If
                        End Select
                    End If

                    ' Switches on the reduced Quelle (0–99). Source 6 becomes EingefügteDatei only
                    ' when |Status| is 44 or 45. Sources 16 and 17 set the swap-out type. Sources
                    ' 35, 36, 38 and 39 set WebAkte. Sources 30 and 31 turn into a letter state
                    ' chosen by |Status|.
                    Select Case CType(DMSDocumentFields.Quelle, Short)
                        Case 6
                            If System.Math.Abs(Status) = 44 OrElse
                                System.Math.Abs(Status) = 45 Then
                                DMSDocumentFields.Quelle = DMSDocumentFields.EnumQuelle.EingefügteDatei
                            End If
                        Case 16
                            'Vom Auslagerungsclient für die Datei
                            DMSDocumentFields.Ausgelagert = DMSDocumentFields.Auslagerungstyp.Festplatte
                        Case 17
                            DMSDocumentFields.Ausgelagert = DMSDocumentFields.Auslagerungstyp.CD_DVD
                        Case 35
                            DMSDocumentFields.WebAkte = DMSDocumentFields.StatusWebAkte.GesendetAn_WebAkte
                        Case 36
                            DMSDocumentFields.WebAkte = DMSDocumentFields.StatusWebAkte.EmpfangenVon_WebAkte
                        Case 38
                            DMSDocumentFields.WebAkte = DMSDocumentFields.StatusWebAkte.GesendetAn_Schadenmanager
                        Case 39
                            DMSDocumentFields.WebAkte = DMSDocumentFields.StatusWebAkte.GesendetAn_RechtsschutzManager

                        ' A |Status| that is not 0, 1, 2 or 4 leaves Quelle at 30 or 31.
                        Case 30, 31
                            Select Case System.Math.Abs(Status)
                                Case 0, 4
                                    DMSDocumentFields.Quelle = DMSDocumentFields.EnumQuelle.Briefdatei_Neu
                                Case 1
                                    DMSDocumentFields.Quelle = DMSDocumentFields.EnumQuelle.Briefdatei_Gedruckt
                                Case 2
                                    DMSDocumentFields.Quelle = DMSDocumentFields.EnumQuelle.Briefdatei_Gelesen
                            End Select
                        ' Only unlisted sources reset Ausgelagert. The listed cases that do not
                        ' set it leave it as it was before.
                        Case Else
                            DMSDocumentFields.Ausgelagert = DMSDocumentFields.Auslagerungstyp.Keine
                    End Select
                    ' The ArchivID flags override any WebAkte value set by Quelle above. If
                    ' several flags are set, the last check that matches wins, so
                    ' RechtsschutzManager takes priority over the others.
                    If ArchivID.Contains(EnumArchivID.EmpfangenVon_WebAkte) Then
                        DMSDocumentFields.WebAkte = DMSDocumentFields.StatusWebAkte.EmpfangenVon_WebAkte
                    End If
                    If ArchivID.Contains(EnumArchivID.GesendetAn_WebAkte) Then
                        DMSDocumentFields.WebAkte = DMSDocumentFields.StatusWebAkte.GesendetAn_WebAkte
                    End If
                    If ArchivID.Contains(EnumArchivID.GesendetAn_Schadenmanager) Then
                        DMSDocumentFields.WebAkte = DMSDocumentFields.StatusWebAkte.GesendetAn_Schadenmanager
                    End If
                    If ArchivID.Contains(EnumArchivID.GesendetAn_RechtsschutzManager) Then
                        DMSDocumentFields.WebAkte = DMSDocumentFields.StatusWebAkte.GesendetAn_RechtsschutzManager
                    End If
                    DMSDocumentFields.GesendetAls_EMail = ArchivID.Contains(EnumArchivID.GesendetAls_EMail)
                    DMSDocumentFields.GesendetAls_Fax = ArchivID.Contains(EnumArchivID.GesendetAls_Fax)
                    DMSDocumentFields.GesendetAn_GBK = ArchivID.Contains(EnumArchivID.GesendetAn_GBK)
                    DMSDocumentFields.GesendetAls_SofortNachricht = ArchivID.Contains(EnumArchivID.GesendetAls_Sofortnachricht)
                    DMSDocumentFields.GesendetAn_beA = ArchivID.Contains(EnumArchivID.GesendetAn_beA)
                    ' The ArchivLW flag overrides the swap-out type chosen from Quelle.
                    If ArchivID.Contains(EnumArchivID.Abgelegt_ArchivLW) Then
                        DMSDocumentFields.Ausgelagert = DMSDocumentFields.Auslagerungstyp.ArchivLW
                    End If

                    ' The document counts as signed when the NotizBenutzer text contains a
                    ' lower-case "a" anywhere.
                    DMSDocumentFields.Signiert = .GetValue(mcs_DSProp_NotizBenutzer, String.Empty).Contains("a")
                    DMSDocumentFields.DDNr = .GetValue("DDNr", DMSDocumentFields.DDNr)

                    DMSDocumentFields(mcs_DSProp_NotizBenutzer) = row.GetValue(mcs_DSProp_NotizBenutzer, "")
                    ' When the column is missing, the current user's number stands in for the
                    ' user. This value is used below for the mailbox and the owner.
                    Dim lBenutzer As Short =
                        row.GetValue(mcs_DSProp_Benutzer,
                                        CShort(
                                                RAclsBenutzer.Instance.lNummer))
                    DMSDocumentFields.DataSourceDependentProperty_Long(mcs_DSProp_Benutzer) = lBenutzer
                    DMSDocumentFields.DataSourceDependentProperty_Long(mcs_DSProp_Status) = Status

                    Dim VerfuegID As Integer = .GetValue(mcs_DSProp_VerfuegID, 0)

                    DMSDocumentFields.DataSourceDependentProperty_Long(mcs_DSProp_VerfuegID) = VerfuegID
                    ' A Status of zero or above means no open dispositions and no mailbox (-1).
                    ' When Status is negative, the VerfuegID bits choose the mailbox, and bit 4 is
                    ' tested before bit 8. Example: VerfuegID 12 gives -2. VerfuegID 8, or 0,
                    ' gives the user clamped to at least 0, and that value also becomes Benutzer.
                    If Status >= 0 Then
                        'Keine unerl. Verfügungen
                        DMSDocumentFields._HatUnerledigteVerfugungenObject.Initialize(False)
                        DMSDocumentFields._BenPostfach.Initialize(-1)
                    Else
                        DMSDocumentFields._HatUnerledigteVerfugungenObject.Initialize(True)
                        If (VerfuegID And 4) = 4 Then
                            DMSDocumentFields._BenPostfach.Initialize(-2)
                        ElseIf (VerfuegID And 8) = 8 OrElse (
                             DMSDocumentFields.HatUnerledigteVerfugungen AndAlso VerfuegID = 0) Then
                            DMSDocumentFields._BenPostfach.Initialize(If(lBenutzer < 0, CShort(0), lBenutzer))
                            DMSDocumentFields.Benutzer = DMSDocumentFields.BenPostfach
                        Else
                            DMSDocumentFields._BenPostfach.Initialize(-1)
                        End If
                    End If

                    ' Only the low byte of BenPostfach is used. 0 means the owner is |lBenutzer|,
                    ' &HFF means owner 0, and any other byte is the owner. Example: &H1203 gives
                    ' 3.
                    Dim liDocumentOwner As Short = CType(row.GetValue("BenPostfach", 0) And &HFF, Short)
                    Select Case liDocumentOwner
                        Case 0
                            DMSDocumentFields.DocumentOwner = CType(System.Math.Abs(lBenutzer), Integer)
                        Case &HFF
                            DMSDocumentFields.DocumentOwner = 0
                        Case Else
                            DMSDocumentFields.DocumentOwner = liDocumentOwner
                    End Select
                    ' The full UrQuell value is kept for the data source, but only its low byte is
                    ' the processing status. Example: &H0102 gives 2.
                    DMSDocumentFields.DataSourceDependentProperty_Long(mcs_DSProp_UrQuell) = row.GetValue(mcs_DSProp_UrQuell, 0)
                    DMSDocumentFields._DokumentBearbeitungStatus.Initialize(CType(DMSDocumentFields.DataSourceDependentProperty_Long(mcs_DSProp_UrQuell) And &HFF, Int32))
                End With

                ' Runs last, after all column mappings, with the same row.
                tblElo_Aktenarchiv_Fill_XML(row, DMSDocumentFields)
            End If
        End Sub

        Protected Overridable Sub Fill_GetSachbearbeiter(ByVal row As SQL.IDataRowReader, ByVal DMSDocumentFields As DMSDocumentFields)
            DMSDocumentFields.Sachbearbeiter = row.GetValue("Sachbearb", DMSDocumentFields.Sachbearbeiter)
            If DMSDocumentFields.Sachbearbeiter.StartsWith("@") Then
                DMSDocumentFields.HasVertrauensStellung = True
                If DMSDocumentFields.Sachbearbeiter.Length > 1 Then
                    Dim userId() As Byte = Encoding.Unicode.GetBytes(DMSDocumentFields.Sachbearbeiter.Substring(1, 1))
                    DMSDocumentFields.VertrauenstellungCoUserIds = Enumerable.Repeat(CInt(userId(0)), 1)
                End If
            End If
            DMSDocumentFields.Sachbearbeiter = DMSDocumentFields.Akte.AktenSachbearbeiter
        End Sub

        ''' <summary>The list a running query fills; its BeforeDMSDocumentAdded handlers decide on each row read into the temporary list.</summary>
        <ThreadStatic> Private Shared _queryTarget As DMSDocumentListBase

        ''' <summary>
        ''' Handles the temporary list's BeforeDMSDocumentAdded event and passes it to the list of
        ''' the query running on this thread, so that list's handlers decide on each row. With no
        ''' query running it does nothing.
        ''' </summary>
        Protected Overridable Sub OnBeforeDMSDocumentAdded(sender As Object, e As DMSDocumentChangedEventArgs)
            If _queryTarget IsNot Nothing Then _queryTarget.OnBeforeDMSDocumentAdded(e)
        End Sub

        ''' <summary>
        ''' Same as the overload below, with no filter.
        ''' </summary>
        Protected Friend Function tblElo_Aktenarchiv_GetData(ByVal Cmd As DbCommand, ByVal RetList As DMSDocumentListBase) As Integer
            Return tblElo_Aktenarchiv_GetData(Cmd, Nothing, RetList)
        End Function

        ''' <summary>
        ''' Returns the number of rows that passed the filter, or 0 when Cmd is Nothing. The count
        ''' is taken first only to set the progress maximum. Progress rises for every row read,
        ''' including rejected ones, so it can reach the maximum while fewer items are returned.
        ''' Every exception, cancellation included, is logged and rethrown as RADMSException.
        ''' </summary>
        Protected Friend Overridable Function tblElo_Aktenarchiv_GetData(ByVal Cmd As DbCommand,
            filter As ISearchFilter(Of DMSDocumentFields), ByVal RetList As DMSDocumentListBase) As Integer
            Trace(oTrace, XPtraceSysDebug.scope_funcIn, "tblElo_Aktenarchiv_GetData")
            Try
                Dim iCntFields As Integer = 0
                If Cmd IsNot Nothing Then
                    Dim iRecordCount As Integer = GetCount(Cmd)

                    '#######################################################
                    '#### In Variable einlesen
                    '#######################################################
                    Using lstTemp As DMSDocumentListBase = RetList.CreateInstance
                        ' The handler is attached before _queryTarget is set and detached before
                        ' AddRange, so the caller's handlers run once for each row, while that row
                        ' is added to the temporary list.
                        AddHandler lstTemp.BeforeDMSDocumentAdded,
                                AddressOf OnBeforeDMSDocumentAdded
                        ' Thread-static, so queries on other threads keep their own targets.
                        _queryTarget = RetList
                        Using dr As DbDataReader = Cmd.ExecuteReader

                            Dim newItem As DMSDocumentFields = Nothing
                            Trace(oTrace, "tblElo_Aktenarchiv_GetData", "Vor Fill für alle Zeilen")
                            Dim progressEA As New ProgressEventArgs With {.ProgressMax = iRecordCount}
                            If dr.HasRows Then
                                Do While dr.Read
                                    ' Cancellation is checked once per row. The
                                    ' OperationCanceledException it throws is wrapped by the Catch
                                    ' below.
                                    ExternCalls.ProcessCancelationToken.ThrowIfCancellationRequested()
                                    ' Items are created by the caller's list, so they have that
                                    ' list's item type even though they are first collected in
                                    ' lstTemp.
                                    newItem = RetList.CreateItemInstance
                                    Fill(dr, newItem)
                                    If filter IsNot Nothing Then
                                        If filter.Compare(newItem) Then
                                            lstTemp.Add(newItem)
                                        End If
                                    Else
                                        lstTemp.Add(newItem)
                                    End If
                                    progressEA.ProgressCurrent += 1
                                    OnProgress(progressEA)
                                Loop
                            End If
                        End Using
                        iCntFields = lstTemp.Count
                        ' Folder IDs of child documents are set on the whole result before it is
                        ' moved. The reader is already closed here, so the connection can be used
                        ' again.
                        SetFolderIDsForDocumentChildren(Cmd.Connection, lstTemp)

                        RemoveHandler lstTemp.BeforeDMSDocumentAdded,
                               AddressOf OnBeforeDMSDocumentAdded
                        ' The before-added event already ran on the temporary list, so it is
                        ' turned off for AddRange and then set back to its earlier value rather
                        ' than to False.
                        Dim suppressEvent As Boolean = RetList.SuppressEventBeforeDMSDocumentAdded
                        RetList.SuppressEventBeforeDMSDocumentAdded = True
                        RetList.AddRange(lstTemp)
                        RetList.SuppressEventBeforeDMSDocumentAdded = suppressEvent
                    End Using
                End If
                Return iCntFields
            Catch ex As Exception
                ErrorMessage(ex, True)
                Throw New Global.galvolin.common.contracts.Exceptions.RADMSException(ex.Message, ex)
            Finally
                Trace(oTrace, XPtraceSysDebug.scope_funcOut, "tblElo_Aktenarchiv_GetData")
            End Try
        End Function

        ''' <summary>
        ''' Lists each distinct case file (number, year, sub-file, pool) that has at least one row.
        ''' Modeflags decides whether deleted documents are counted and whether rows are limited to
        ''' the current pool. Exceptions are traced and passed on unchanged.
        ''' </summary>
        Friend Overrides Function GetAktenWithDocuments() As List(Of Aktennummer)
            Trace(oTrace, XPtraceSysDebug.scope_funcIn, "GetAktenWithDocuments")
            Try

                Dim allowDeleted As Boolean = (Modeflags And ModeFlagsEnum.IncludeDeletedDocs) = ModeFlagsEnum.IncludeDeletedDocs
                Dim ignorePool As Boolean = (Modeflags And ModeFlagsEnum.IgnorePool) = ModeFlagsEnum.IgnorePool

                ' "WHERE 1=1" lets each optional condition start with AND. QUELLE>-1 excludes
                ' deleted rows, matching the negative-Quelle rule in Fill.
                Dim strSqlText As String = "SELECT DISTINCT AktenNr, Jahrgang, UAkte, Pool " _
                        & "FROM tblElo_Aktenarchiv " _
                        & "WHERE 1=1" _
                        & If(allowDeleted, "", " AND (QUELLE>-1) ") _
                        & If(ignorePool, "", " AND (Pool=@Pool)") & ";"

                Dim returnValue As New List(Of Aktennummer)()

                Using dbConnectionCreator = CreatConnectionCreator()
                    Using Cmd As DbCommand = dbConnectionCreator.CreateCommand()
                        With Cmd
                            .Parameters.Clear()
                            ' The @Pool parameter is added only when the SQL text refers to it.
                            If Not ignorePool Then
                                AddNewParameter(.Parameters, "@Pool", DbType.String, 50, ParameterDirection.Input,
                                                "Pool", DataRowVersion.Original, sPool)
                            End If
                            .CommandText = strSqlText
                            .CommandType = CommandType.Text

                            Using dtbl2 As DataTable = GetDataTable(Cmd)
                                If dtbl2 IsNot Nothing Then
                                    For Each tableRow As DataRow In dtbl2.Rows
                                        Dim aktennr As Integer = tableRow.GetValue("AktenNr", 0)
                                        Dim jahrgang As Short = tableRow.GetValue("Jahrgang", 0S)
                                        Dim uakte As Byte = tableRow.GetValue("UAkte", CByte(0))

                                        ' A null Pool falls back to a single space before it goes
                                        ' through GetPoolPathFromShort.
                                        Dim pool As String = GetPoolPathFromShort(tableRow.GetValue("Pool", " "))
                                        returnValue.Add(New Aktennummer(pool, aktennr, jahrgang, uakte))
                                    Next
                                End If
                            End Using
                        End With
                        Return returnValue
                    End Using
                End Using
            Finally
                Trace(oTrace, XPtraceSysDebug.scope_funcOut, "GetAktenWithDocuments")
            End Try
        End Function

        ''' <summary>
        ''' Same as GetAktenWithDocuments, limited to rows whose Sachbearb starts with "@", the
        ''' marker that Fill_GetSachbearbeiter treats as a trust position.
        ''' </summary>
        Friend Overrides Function QueryCaseFilesWithVertrauensstellung() As IEnumerable(Of Aktennummer)
            Tracer.funcIn()
            Try

                Dim allowDeleted As Boolean = (Modeflags And ModeFlagsEnum.IncludeDeletedDocs) = ModeFlagsEnum.IncludeDeletedDocs
                Dim ignorePool As Boolean = (Modeflags And ModeFlagsEnum.IgnorePool) = ModeFlagsEnum.IgnorePool

                Dim strSqlText As String = "SELECT DISTINCT AktenNr, Jahrgang, UAkte, Pool " _
                        & "FROM tblElo_Aktenarchiv WHERE Sachbearb like '@%' " _
                        & If(allowDeleted, "", " AND (QUELLE>-1) ") _
                        & If(ignorePool, "", " AND (Pool=@Pool)") & ";"

                Dim returnValue As New List(Of Aktennummer)()

                Using dbConnectionCreator = CreatConnectionCreator()
                    Using Cmd As DbCommand = dbConnectionCreator.CreateCommand()
                        With Cmd
                            .Parameters.Clear()
                            If Not ignorePool Then
                                AddNewParameter(.Parameters, "@Pool", DbType.String, 50, ParameterDirection.Input,
                                                "Pool", DataRowVersion.Original, sPool)
                            End If
                            .CommandText = strSqlText
                            .CommandType = CommandType.Text

                            Using dtbl2 As DataTable = GetDataTable(Cmd)
                                If dtbl2 IsNot Nothing Then
                                    For Each tableRow As DataRow In dtbl2.Rows
                                        Dim aktennr As Integer = tableRow.GetValue("AktenNr", 0)
                                        Dim jahrgang As Short = tableRow.GetValue("Jahrgang", 0S)
                                        Dim uakte As Byte = tableRow.GetValue("UAkte", CByte(0))
                                        Dim pool As String = GetPoolPathFromShort(tableRow.GetValue("Pool", " "))
                                        returnValue.Add(New Aktennummer(pool, aktennr, jahrgang, uakte))
                                    Next
                                End If
                            End Using
                        End With
                        Return returnValue
                    End Using
                End Using
            Finally
                Tracer.funcOut()
            End Try
        End Function

        ''' <summary>
        ''' Loads the documents with the given record numbers into RetList, with no filter and no
        ''' pool or deletion condition. Example: {5, 9} gives "WHERE Nr IN (5,9)". The return value
        ''' is the count from tblElo_Aktenarchiv_GetData.
        ''' </summary>
        Friend Overrides Function QueryDocuments(iRecordIDs() As Integer, RetList As DMSDocumentListBase) As Integer
            Trace(oTrace, XPtraceSysDebug.scope_funcIn, "QueryDocuments", "by iRecordIDs(2)")
            Try
                Using dbConnectionCreator = CreatConnectionCreator()
                    Using Cmd As DbCommand = dbConnectionCreator.CreateCommand()
                        Dim whereIDString = String.Empty
                        ' Joining the integers writes them into the SQL text itself; no parameters
                        ' are used.
                        whereIDString = String.Join(",", iRecordIDs)
                        Dim strSqlText As String = "SELECT * FROM tblElo_Aktenarchiv WHERE Nr IN (" & whereIDString & ")" & ";"
                        With Cmd
                            .Parameters.Clear()

                            .CommandText = strSqlText
                            .CommandType = CommandType.Text

                            Return tblElo_Aktenarchiv_GetData(Cmd, RetList)

                        End With
                    End Using
                End Using
            Finally
                Trace(oTrace, XPtraceSysDebug.scope_funcOut, "QueryDocuments", "by iRecordIDs(2)")
            End Try
        End Function

        ''' <summary>
        ''' Loads the documents of the given users. The user numbers are written into the IN list,
        ''' then the pool and source conditions from _AddPoolAndQuelle are added before the
        ''' terminator.
        ''' </summary>
        Friend Overrides Function QueryDocumentsByUser(benutzer() As Integer, RetList As DMSDocumentListBase) As Integer
            Trace(oTrace, XPtraceSysDebug.scope_funcIn, "QueryDocumentsByUser", benutzer.ToString)
            Try
                Using dbConnectionCreator = CreatConnectionCreator()
                    Using Cmd As DbCommand = dbConnectionCreator.CreateCommand()
                        Dim whereIDString As String = String.Join(",", Array.ConvertAll(Of Integer, String)(benutzer,
                                                                                                  Function(user)
                                                                                                      Return user.ToString()
                                                                                                  End Function))
                        With Cmd
                            Dim strSqlText As String = String.Format("SELECT * FROM tblElo_Aktenarchiv WHERE Benutzer IN ({0})", whereIDString)
                            ' Gets the command as well as the text, so it can add parameters that
                            ' its conditions need.
                            strSqlText = _AddPoolAndQuelle(Cmd, strSqlText)
                            strSqlText &= ";"

                            .CommandText = strSqlText
                            .CommandType = CommandType.Text

                            Return tblElo_Aktenarchiv_GetData(Cmd, RetList)
                        End With
                    End Using
                End Using
            Finally
                Trace(oTrace, XPtraceSysDebug.scope_funcOut, "QueryDocumentsByUser", benutzer.ToString)
            End Try
        End Function

#End Region 'Daten lesen

        ''' <summary>
        ''' Attaches the open transaction only when the command uses that transaction's own
        ''' connection. Commands on any other connection run without it. bReadOP is not read here.
        ''' </summary>
        Protected Overridable Sub SetTransactionIfNecessary(cmd As DbCommand, bReadOP As Boolean)
            If m_Transaction IsNot Nothing AndAlso cmd.Connection Is m_Transaction.Connection Then
                cmd.Transaction = m_Transaction
            End If
        End Sub

    End Class
End Namespace
