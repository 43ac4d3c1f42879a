' Writes document records to the table tblElo_AktenArchiv and reads extra metadata back from it.
' The update, insert and delete methods each open a WriteConnection for their duration. Update and
' insert collect column/value pairs as CommandParameter lists and pass them to CreateUpdateCommand
' or CreateInsertCommand; delete passes its key straight to CreateDeleteCommand. The column Nr is
' the record key: update and delete use it to pick the row, and an insert sets it only when the
' caller supplies an ID. String columns go through NewCommandParameter, which turns Nothing into
' "". On the read side, the Fill overloads wrap a DataRow or DbDataReader in a row-reader adapter,
' and the Fill_XML overloads parse the WDM_XML column into typed DMSDocumentFields properties,
' using defaults for absent values.
Imports System.Data.Common
Imports System.Reflection
Imports System.Xml
Imports galvolin.bu.dms.Data.DataSources.Common
Imports galvolin.bu.dms.Data.DataSources.SQL
Imports galvolin.bu.dms.Data.DTO
Imports galvolin.bu.dms.Data.Exceptions
Imports galvolin.bu.dms.Data.Protocol
Imports galvolin.bu.dms.Data.Proxy
Imports galvolin.bu.dms.rm.Data.DTO
Imports talrevik.central.Utils.IO.Extensions
Imports rm7.ra.enumerations
Imports Selvolio.Communication.Base
Imports Selvolio.EAkte.WebAkte.data.Sharedinterfaces.IDTO
Imports Selvolio.EAkte.WebAkte.HelperService.Impl
Imports Selvolio.EAkte.WebAkte.HelperService.Interfaces
Imports rm.ControlArt.Deckblatt2
Imports rm.kernel.rmAkte
Imports rm.Utils
Imports galvolin.bu.dms.Data.DataSources
Imports galvolin.bu.dms.Data.DataSources.SQL.CommandBuilder

Namespace Data.DataSources
    Partial Friend Class DMSDocumentSource_SQL
        Inherits DMSDocumentDataSourceBase
        Implements IProtocolEvents, IDataSourceVB6Bridge, IAkteChangeInfo

#Region "Const"

        ' restricted by using prefix xml-tags

        ' DB fieldnames missing in DMSProperties

#End Region

#Region "tblElo_AktenArchiv"

        ''' <summary>
        ''' Rewrites every listed column of the single row whose Nr equals Original_Nr and returns
        ''' the value of ExecuteNonQuery. For an UPDATE that value is the number of rows changed, so
        ''' 0 means no row had that Nr. The column list and conversions match
        ''' tblElo_AktenArchiv_InsertWithRecordID step for step; a column added to one method must
        ''' be added to the other or the two will diverge.
        ''' </summary>
        Friend Overridable Function tblElo_AktenArchiv_Update(
            ByVal cAkte As Aktennummer,
            ByVal Empfaenger As String, ByVal Bemerkung As String, ByVal Sachbearb As String, ByVal Diktat As String, ByVal Dateiname As String, ByVal OrgDatei As String, ByVal Rubrik As String,
            ByVal Schlagwort As String, ByVal Pool As String, ByVal Benutzer As Short, ByVal Quelle As Short, ByVal Status As Short, ByVal BetreffNr As Integer,
            ByVal Version As Date, ByVal Geaendert As Date, ByVal DateiDruck As String, ByVal NotizBenutzer As String, ByVal BenPostfach As Short,
            ByVal ArchivID As Integer, ByVal VerfuegID As Integer, ByVal WDM_XML As String, ByVal WebAkte As Integer, ByVal EinfDatum As Date,
            ByVal IDNode As Integer, ByVal UrQuell As Integer, ByVal DDNr As Integer, ByVal VolltextStatus As Integer,
            ByVal ParentDoc As Integer, Original_Nr As Integer) As Integer

            ' The table name is passed to both NewCommandParameter and CreateUpdateCommand, so the
            ' per-field string handling and the command refer to the same table.
            Dim tblname As String = "tblElo_AktenArchiv"
            ' Command creation and execution both happen inside this WriteConnection scope, and
            ' the connection is released when the Using block ends, including when the command
            ' throws.
            Using New WriteConnection(Me)

                ' The list is pre-sized to 40 entries, which is enough for every parameter added
                ' below without the list having to grow.
                Dim UpdateCommandParams = New List(Of CommandParameter)(40)

                ' A missing file number (Aktennummer) is stored as AktenNr 0, Jahrgang 0 and UAkte
                ' 0, so these three columns are always part of the SET list.
                If cAkte Is Nothing Then
                    UpdateCommandParams.Add(New CommandParameter("AktenNr", 0))
                    UpdateCommandParams.Add(New CommandParameter("Jahrgang", 0))
                    UpdateCommandParams.Add(New CommandParameter("UAkte", 0))
                Else
                    ' Jahrgang2 and UnterAkte are converted with CInt, so the file number reaches
                    ' the command as three integers.
                    UpdateCommandParams.Add(New CommandParameter("AktenNr", cAkte.Nummer))
                    UpdateCommandParams.Add(New CommandParameter("Jahrgang", CInt(cAkte.Jahrgang2)))
                    UpdateCommandParams.Add(New CommandParameter("UAkte", CInt(cAkte.UnterAkte)))
                End If
                ' The last argument is the cutOff flag, which NewCommandParameter forwards to
                ' GetValue; it differs per column (for example True for Empfaenger and False for
                ' Sachbearb), so keep each flag with its field.
                UpdateCommandParams.Add(NewCommandParameter(tblname, "Empfaenger", Empfaenger, True))
                UpdateCommandParams.Add(NewCommandParameter(tblname, "Bemerkung", Bemerkung, True))
                UpdateCommandParams.Add(NewCommandParameter(tblname, "Sachbearb", Sachbearb, False))
                UpdateCommandParams.Add(NewCommandParameter(tblname, "Diktat", Diktat, True))

                UpdateCommandParams.Add(NewCommandParameter(tblname, "Dateiname", Dateiname, False))
                UpdateCommandParams.Add(NewCommandParameter(tblname, "OrgDatei", OrgDatei, True))

                UpdateCommandParams.Add(NewCommandParameter(tblname, "Rubrik", Rubrik, False))
                UpdateCommandParams.Add(NewCommandParameter(tblname, "Schlagwort", Schlagwort, True))
                UpdateCommandParams.Add(NewCommandParameter(tblname, "Pool", Pool, False))
                ' Benutzer, Quelle and Status arrive as Short and are widened with CInt before
                ' being stored, the same as in the insert path.
                UpdateCommandParams.Add(New CommandParameter(mcs_DSProp_Benutzer, CInt(Benutzer)))
                UpdateCommandParams.Add(New CommandParameter(mcs_DSProp_Quelle, CInt(Quelle)))

                UpdateCommandParams.Add(New CommandParameter(mcs_DSProp_Status, CInt(Status)))
                ' Each Date column is written as the value that DateToSqlDBStringDate returns, not
                ' as the raw Date; Version, Geaendert and EinfDatum are all handled this way.
                UpdateCommandParams.Add(New CommandParameter("Version", DateToSqlDBStringDate(Version)))
                UpdateCommandParams.Add(New CommandParameter("Geaendert", DateToSqlDBStringDate(Geaendert)))
                UpdateCommandParams.Add(NewCommandParameter(tblname, "DateiDruck", DateiDruck, False))
                UpdateCommandParams.Add(NewCommandParameter(tblname, mcs_DSProp_NotizBenutzer, NotizBenutzer, True))

                UpdateCommandParams.Add(New CommandParameter("BenPostfach", CInt(BenPostfach)))
                UpdateCommandParams.Add(New CommandParameter(mcs_DSProp_ArchivID, ArchivID))
                UpdateCommandParams.Add(New CommandParameter(mcs_DSProp_VerfuegID, VerfuegID))

                ' A Nothing WDM_XML becomes "", so the column is written as an empty string rather
                ' than null. This CommandParameter overload takes an extra third argument, 0,
                ' unlike the two-argument calls around it.
                UpdateCommandParams.Add(New CommandParameter(mcs_DSProp_WDM_XML, If(WDM_XML Is Nothing, "", WDM_XML), 0))
                ' The parameter VolltextStatus is written to the column named VText.
                UpdateCommandParams.Add(New CommandParameter("VText", VolltextStatus))

                UpdateCommandParams.Add(New CommandParameter("WebAkte", WebAkte))
                UpdateCommandParams.Add(New CommandParameter("EinfDatum", DateToSqlDBStringDate(EinfDatum)))

                UpdateCommandParams.Add(New CommandParameter("IDNode", IDNode))
                UpdateCommandParams.Add(New CommandParameter(mcs_DSProp_UrQuell, UrQuell))
                UpdateCommandParams.Add(New CommandParameter("DDNr", DDNr))

                UpdateCommandParams.Add(New CommandParameter("ParentDoc", ParentDoc))

                ' The values built above become the SET part of the command, and the separate
                ' one-element array limits the update to the row whose Nr equals Original_Nr.
                Using UpdateCommand As DbCommand = CreateUpdateCommand(tblname,
                                                    UpdateCommandParams.ToArray(),
                                                    New CommandParameter() {New CommandParameter("Nr", Original_Nr)})
                    ' perform Update-DBCommand
                    Return UpdateCommand.ExecuteNonQuery()
                End Using

            End Using
        End Function


        ''' <summary>
        ''' Removes the row whose Nr equals RecordID and returns the count of deleted rows, which is
        ''' 0 when no row matches.
        ''' </summary>
        Private Function tblElo_AktenArchiv_Delete(RecordID As Integer) As Integer
            Using New WriteConnection(Me)
                Using DeleteCommand As DbCommand = CreateDeleteCommand("tblElo_AktenArchiv", New CommandParameter() {New CommandParameter("Nr", RecordID)})
                    Return DeleteCommand.ExecuteNonQuery()
                End Using
            End Using
        End Function

        ''' <summary>
        ''' Builds the parameter for one string column. A Nothing value is stored as "" without
        ''' calling GetValue; any other value is passed to GetValue along with the table name, the
        ''' field name and cutOff, and whatever GetValue returns becomes the parameter value.
        ''' </summary>
        Private Function NewCommandParameter(tblname As String, fieldname As String, value As String, Optional cutOff As Boolean = True) As CommandParameter
            Return New CommandParameter(fieldname, If(value Is Nothing, "", GetValue(tblname, fieldname, value, cutOff)))
        End Function

        ''' <summary>
        '''   Insert new tblElo_AktenArchiv-Record with parameters
        ''' </summary>
        Protected Friend Function tblElo_AktenArchiv_InsertWithRecordID(
            recordID As Integer,
            ByVal cAkte As Aktennummer, ByVal Empfaenger As String,
            ByVal Bemerkung As String, ByVal Sachbearb As String, ByVal Diktat As String, ByVal Dateiname As String, ByVal OrgDatei As String,
            ByVal Rubrik As String, ByVal Schlagwort As String, ByVal Pool As String, ByVal Benutzer As Short, ByVal Quelle As Short, ByVal Status As Short, ByVal BetreffNr As Integer,
            ByVal Version As Date, ByVal Geaendert As Date, ByVal DateiDruck As String, ByVal NotizBenutzer As String, ByVal BenPostfach As Short,
             ByVal ArchivID As Integer, ByVal VerfuegID As Integer, ByVal WDM_XML As String, ByVal WebAkte As Integer, ByVal EinfDatum As Date,
           ByVal IDNode As Integer, ByVal UrQuell As Integer, ByVal DDNr As Integer, ByVal VolltextStatus As Integer, ByVal ParentDoc As Integer) As Integer

            ' Uses the same table name as the update, so NewCommandParameter treats insert and
            ' update values the same way.
            Dim tblname As String = "tblElo_AktenArchiv"

            Using New WriteConnection(Me)
                ' The insert collects the same columns in the same order as
                ' tblElo_AktenArchiv_Update, plus an optional Nr at the front.
                Dim insertCommandParams = New List(Of CommandParameter)(40)

                ' Nr is written explicitly only for a positive recordID; for 0 or a negative value
                ' the column is left out and its value comes from the database. For example,
                ' recordID 0 leaves Nr out, while recordID 1234 inserts the row with Nr 1234.
                If recordID > 0 Then
                    insertCommandParams.Add(New CommandParameter("Nr", recordID))
                End If

                ' The same rule as in the update applies: with no file number, the three
                ' file-number columns are stored as zeros.
                If cAkte Is Nothing Then
                    insertCommandParams.Add(New CommandParameter("AktenNr", 0))
                    insertCommandParams.Add(New CommandParameter("Jahrgang", 0))
                    insertCommandParams.Add(New CommandParameter("UAkte", 0))
                Else
                    insertCommandParams.Add(New CommandParameter("AktenNr", cAkte.Nummer))
                    insertCommandParams.Add(New CommandParameter("Jahrgang", CInt(cAkte.Jahrgang2)))
                    insertCommandParams.Add(New CommandParameter("UAkte", CInt(cAkte.UnterAkte)))
                End If
                insertCommandParams.Add(NewCommandParameter(tblname, "Empfaenger", Empfaenger, True))
                insertCommandParams.Add(NewCommandParameter(tblname, "Bemerkung", Bemerkung, True))
                insertCommandParams.Add(NewCommandParameter(tblname, "Sachbearb", Sachbearb, False))
                insertCommandParams.Add(NewCommandParameter(tblname, "Diktat", Diktat, True))

                insertCommandParams.Add(NewCommandParameter(tblname, "Dateiname", Dateiname, False))
                insertCommandParams.Add(NewCommandParameter(tblname, "OrgDatei", OrgDatei, True))

                insertCommandParams.Add(NewCommandParameter(tblname, "Rubrik", Rubrik, False))
                insertCommandParams.Add(NewCommandParameter(tblname, "Schlagwort", Schlagwort, True))
                insertCommandParams.Add(NewCommandParameter(tblname, "Pool", Pool, False))
                insertCommandParams.Add(New CommandParameter(mcs_DSProp_Benutzer, CInt(Benutzer)))
                insertCommandParams.Add(New CommandParameter(mcs_DSProp_Quelle, CInt(Quelle)))

                insertCommandParams.Add(New CommandParameter(mcs_DSProp_Status, CInt(Status)))
                insertCommandParams.Add(New CommandParameter("Version", DateToSqlDBStringDate(Version)))
                insertCommandParams.Add(New CommandParameter("Geaendert", DateToSqlDBStringDate(Geaendert)))
                insertCommandParams.Add(NewCommandParameter(tblname, "DateiDruck", DateiDruck, False))
                insertCommandParams.Add(NewCommandParameter(tblname, mcs_DSProp_NotizBenutzer, NotizBenutzer, True))

                insertCommandParams.Add(New CommandParameter("BenPostfach", CInt(BenPostfach)))
                insertCommandParams.Add(New CommandParameter(mcs_DSProp_ArchivID, ArchivID))
                insertCommandParams.Add(New CommandParameter(mcs_DSProp_VerfuegID, VerfuegID))

                ' WDM_XML is normalised the same way as in the update, so a Nothing value is
                ' stored as "" on insert too.
                insertCommandParams.Add(New CommandParameter(mcs_DSProp_WDM_XML, If(WDM_XML Is Nothing, "", WDM_XML), 0))
                insertCommandParams.Add(New CommandParameter("VText", VolltextStatus))

                insertCommandParams.Add(New CommandParameter("WebAkte", WebAkte))
                insertCommandParams.Add(New CommandParameter("EinfDatum", DateToSqlDBStringDate(EinfDatum)))

                insertCommandParams.Add(New CommandParameter("IDNode", IDNode))
                insertCommandParams.Add(New CommandParameter(mcs_DSProp_UrQuell, UrQuell))
                insertCommandParams.Add(New CommandParameter("DDNr", DDNr))

                insertCommandParams.Add(New CommandParameter("ParentDoc", ParentDoc))

                ' The insert command is built from all the collected parameters before identity
                ' insert is switched on, so the switch covers only the execution in
                ' PerformInsertion.
                Using InsertCommand As DbCommand = CreateInsertCommand(tblname, insertCommandParams.ToArray())

                    Try
                        ' An explicit Nr is only accepted when identity insert is enabled for the
                        ' table, which is why it is switched on before PerformInsertion and only
                        ' when recordID is positive.
                        If recordID > 0 Then
                            SetIdentityInsert(tblname, True)
                        End If

                        ' The result of PerformInsertion is returned to the caller. The Finally
                        ' block still runs first, so identity insert is switched off before
                        ' control leaves the method, whether the insert succeeds or throws.
                        Return PerformInsertion(InsertCommand)
                    Finally
                        ' This check uses the same recordID test as the switch-on step, so
                        ' identity insert is switched off only when this method switched it on.
                        If recordID > 0 Then
                            ' An error while switching identity insert off is reported through
                            ' ErrorMessage and not rethrown, so it neither hides an exception
                            ' raised by the insert nor discards the result the insert returned.
                            Try
                                SetIdentityInsert(tblname, False)
                            Catch ex As Exception
                                ErrorMessage(ex)
                            End Try
                        End If
                    End Try
                End Using
            End Using
        End Function

        ''' <summary>
        ''' Inserts a row whose Nr comes from the database, by calling
        ''' tblElo_AktenArchiv_InsertWithRecordID with recordID 0. That keeps the Nr column and
        ''' identity insert out of the command, and the method returns whatever that call returns.
        ''' </summary>
        Protected Overridable Function tblElo_AktenArchiv_Insert(
            ByVal cAkte As Aktennummer, ByVal Empfaenger As String, ByVal Bemerkung As String, ByVal Sachbearb As String,
            ByVal Diktat As String, ByVal Dateiname As String, ByVal OrgDatei As String, ByVal Rubrik As String, ByVal Schlagwort As String,
            ByVal Pool As String, ByVal Benutzer As Short, ByVal Quelle As Short, ByVal Status As Short, ByVal BetreffNr As Integer,
            ByVal Version As Date, ByVal Geaendert As Date, ByVal DateiDruck As String, ByVal NotizBenutzer As String,
            ByVal BenPostfach As Short, ByVal ArchivID As Integer, ByVal VerfuegID As Integer, ByVal WDM_XML As String, ByVal WebAkte As Integer,
            ByVal EinfDatum As Date, ByVal IDNode As Integer, ByVal UrQuell As Integer, ByVal DDNr As Integer, ByVal VolltextStatus As Integer,
            ByVal ParentDoc As Integer) As Integer

            Return tblElo_AktenArchiv_InsertWithRecordID(0,
                                                         cAkte, Empfaenger, Bemerkung, Sachbearb,
                                                         Diktat, Dateiname, OrgDatei, Rubrik, Schlagwort,
                                                         Pool, Benutzer, Quelle, Status, BetreffNr,
                                                         Version, Geaendert, DateiDruck, NotizBenutzer, BenPostfach,
                                                         ArchivID, VerfuegID, WDM_XML, WebAkte, EinfDatum, IDNode, UrQuell, DDNr, VolltextStatus, ParentDoc)
        End Function


        ''' <summary>
        ''' Copies the raw WDM_XML text into DMSDocumentFields. When the text is not empty, it also
        ''' parses the text once and sets typed properties from its tags, with a default for each
        ''' absent tag.
        ''' </summary>
        Private Sub tblElo_Aktenarchiv_Fill_XML(ByVal row As IDataRowReader, ByVal DMSDocumentFields As DMSDocumentFields)
            ' A missing or null column is read as "", so the raw field is always set, even when
            ' nothing else is.
            Dim WdmXml = row.GetValue(Of String)(mcs_DSProp_WDM_XML, "")
            DMSDocumentFields(mcs_DSProp_WDM_XML) = WdmXml
            ' For empty XML the method returns right after storing the raw text, and every typed
            ' property keeps the value it already had.
            If Not Extensions.IsNotEmpty(WdmXml) Then Exit Sub

            With DMSDocumentFields
                Dim doc = GetXmlDocumentForExtraInfo(WdmXml)
                .Order = GetExtraInfoInteger(doc, mcs_Order, 0)
                .RA_EPostAbsAkte = GetExtraInfoString(doc, mcs_RA_EPostAbsAkte, "")
                .RA_EPostAbsName = GetExtraInfoString(doc, mcs_RA_EPostAbsName, "")
                .RA_EPostAbsSB = GetExtraInfoString(doc, mcs_RA_EPostAbsSB, "")
                .RA_EPostEmpfName = GetExtraInfoString(doc, mcs_RA_EPostEmpfName, "")
                .RA_EPostEmpfSB = GetExtraInfoString(doc, mcs_RA_EPostEmpfSB, "")
                ' DateTime.MinValue serves as the default when the tag is absent, and it is turned
                ' into Nothing just below. A stored date equal to MinValue is therefore also read
                ' back as Nothing.
                .Eingangsdatum = GetExtraInfoDate(doc, mcs_Eingangsdatum, DateTime.MinValue)
                If .Eingangsdatum = DateTime.MinValue Then
                    .Eingangsdatum = Nothing
                End If
                .Eingangsstempel = GetExtraInfoBoolean(doc, mcs_Eingangsstempel, False)
                ' The stored integer is cast to EnumEingangAusgangPics and split into two
                ' properties, direction (EingangAusgangModus) and recipient type (EmpfaengerArt).
                ' For example, Eingang_Gericht becomes Eingang with recipient type Gericht.
                Dim EAPic = CType(GetExtraInfoInteger(doc, mcs_EingangAusgangPic, 0), EnumEingangAusgangPics)
                ' Only the listed enum members are handled. Any other stored number matches no
                ' case and leaves EingangAusgangModus and EmpfaengerArt as they were.
                Select Case EAPic
                    Case EnumEingangAusgangPics.Ausgang_Dritte
                        .EingangAusgangModus = EingangAusgangModi.Ausgang
                        .EmpfaengerArt = EmpfaengerArt.Dritte
                    Case EnumEingangAusgangPics.Ausgang_GegnerBevollmaechtigten
                        .EingangAusgangModus = EingangAusgangModi.Ausgang
                        .EmpfaengerArt = EmpfaengerArt.GegnerOderBevollmaechtigter
                    Case EnumEingangAusgangPics.Ausgang_Gericht
                        .EingangAusgangModus = EingangAusgangModi.Ausgang
                        .EmpfaengerArt = EmpfaengerArt.Gericht
                    Case EnumEingangAusgangPics.Ausgang_Mandant
                        .EingangAusgangModus = EingangAusgangModi.Ausgang
                        .EmpfaengerArt = EmpfaengerArt.Mandant
                    Case EnumEingangAusgangPics.Eingang_Dritte
                        .EingangAusgangModus = EingangAusgangModi.Eingang
                        .EmpfaengerArt = EmpfaengerArt.Dritte
                    Case EnumEingangAusgangPics.Eingang_GegnerBevollmaechtigten
                        .EingangAusgangModus = EingangAusgangModi.Eingang
                        .EmpfaengerArt = EmpfaengerArt.GegnerOderBevollmaechtigter
                    Case EnumEingangAusgangPics.Eingang_Gericht
                        .EingangAusgangModus = EingangAusgangModi.Eingang
                        .EmpfaengerArt = EmpfaengerArt.Gericht
                    Case EnumEingangAusgangPics.Eingang_Mandant
                        .EingangAusgangModus = EingangAusgangModi.Eingang
                        .EmpfaengerArt = EmpfaengerArt.Mandant
                    ' Intern and Unknown both set the recipient type to Keine, because neither has
                    ' an external party.
                    Case EnumEingangAusgangPics.Intern
                        .EingangAusgangModus = EingangAusgangModi.Intern
                        .EmpfaengerArt = EmpfaengerArt.Keine
                    Case EnumEingangAusgangPics.Unknown
                        .EingangAusgangModus = EingangAusgangModi.Unspecified
                        .EmpfaengerArt = EmpfaengerArt.Keine
                End Select
                ' The stored integer is cast to SourceModule, and 0 is the default when the tag is
                ' absent.
                .SourceModule = CType(GetExtraInfoInteger(doc, mcs_DocSrcMod, 0), SourceModule)
                .DKSVonAn = GetExtraInfoString(doc, mcs_DKSVonAn, "")
                .EPKTag = GetExtraInfoString(doc, mcs_EPKTag, "")
                ' The tag text is converted with CBool, so "true" or "false" in any letter case
                ' works and an absent tag gives False. Text that CBool cannot convert raises an
                ' InvalidCastException.
                .IsContainerOfSignedDocs = CBool(GetExtraInfoString(doc, _TAGNAME_CONTAINER_OF_SIGNED_DOCS_, "false"))
            End With
        End Sub

        ''' <summary>
        ''' Does the same mapping as the IDataRowReader overload, but reads straight from an
        ''' IDataReader through Extensions.GetValue. Unlike that overload, it does not set
        ''' IsContainerOfSignedDocs, so that property keeps its previous value.
        ''' </summary>
        Private Sub tblElo_Aktenarchiv_Fill_XML(row As IDataReader, DMSDocumentFields As DMSDocumentFields)
            Dim WdmXml = Extensions.GetValue(Of String)(row, mcs_DSProp_WDM_XML, "")
            DMSDocumentFields(mcs_DSProp_WDM_XML) = WdmXml
            ' Returns early for empty XML, the same as the IDataRowReader overload, so the typed
            ' properties stay unchanged.
            If Not Extensions.IsNotEmpty(WdmXml) Then Exit Sub

            With DMSDocumentFields
                Dim doc = GetXmlDocumentForExtraInfo(WdmXml)
                .Order = GetExtraInfoInteger(doc, mcs_Order, 0)
                .RA_EPostAbsAkte = GetExtraInfoString(doc, mcs_RA_EPostAbsAkte, "")
                .RA_EPostAbsName = GetExtraInfoString(doc, mcs_RA_EPostAbsName, "")
                .RA_EPostAbsSB = GetExtraInfoString(doc, mcs_RA_EPostAbsSB, "")
                .RA_EPostEmpfName = GetExtraInfoString(doc, mcs_RA_EPostEmpfName, "")
                .RA_EPostEmpfSB = GetExtraInfoString(doc, mcs_RA_EPostEmpfSB, "")
                ' Absent dates are handled the same way here: the MinValue default is turned back
                ' into Nothing.
                .Eingangsdatum = GetExtraInfoDate(doc, mcs_Eingangsdatum, DateTime.MinValue)
                If .Eingangsdatum = DateTime.MinValue Then
                    .Eingangsdatum = Nothing
                End If
                .Eingangsstempel = GetExtraInfoBoolean(doc, mcs_Eingangsstempel, False)
                Dim EAPic = CType(GetExtraInfoInteger(doc, mcs_EingangAusgangPic, 0), EnumEingangAusgangPics)
                ' This mapping is the same as the one in the IDataRowReader overload; a change to
                ' one switch needs the same change in the other.
                Select Case EAPic
                    Case EnumEingangAusgangPics.Ausgang_Dritte
                        .EingangAusgangModus = EingangAusgangModi.Ausgang
                        .EmpfaengerArt = EmpfaengerArt.Dritte
                    Case EnumEingangAusgangPics.Ausgang_GegnerBevollmaechtigten
                        .EingangAusgangModus = EingangAusgangModi.Ausgang
                        .EmpfaengerArt = EmpfaengerArt.GegnerOderBevollmaechtigter
                    Case EnumEingangAusgangPics.Ausgang_Gericht
                        .EingangAusgangModus = EingangAusgangModi.Ausgang
                        .EmpfaengerArt = EmpfaengerArt.Gericht
                    Case EnumEingangAusgangPics.Ausgang_Mandant
                        .EingangAusgangModus = EingangAusgangModi.Ausgang
                        .EmpfaengerArt = EmpfaengerArt.Mandant
                    Case EnumEingangAusgangPics.Eingang_Dritte
                        .EingangAusgangModus = EingangAusgangModi.Eingang
                        .EmpfaengerArt = EmpfaengerArt.Dritte
                    Case EnumEingangAusgangPics.Eingang_GegnerBevollmaechtigten
                        .EingangAusgangModus = EingangAusgangModi.Eingang
                        .EmpfaengerArt = EmpfaengerArt.GegnerOderBevollmaechtigter
                    Case EnumEingangAusgangPics.Eingang_Gericht
                        .EingangAusgangModus = EingangAusgangModi.Eingang
                        .EmpfaengerArt = EmpfaengerArt.Gericht
                    Case EnumEingangAusgangPics.Eingang_Mandant
                        .EingangAusgangModus = EingangAusgangModi.Eingang
                        .EmpfaengerArt = EmpfaengerArt.Mandant
                    Case EnumEingangAusgangPics.Intern
                        .EingangAusgangModus = EingangAusgangModi.Intern
                        .EmpfaengerArt = EmpfaengerArt.Keine
                    Case EnumEingangAusgangPics.Unknown
                        .EingangAusgangModus = EingangAusgangModi.Unspecified
                        .EmpfaengerArt = EmpfaengerArt.Keine
                End Select
                .SourceModule = CType(GetExtraInfoInteger(doc, mcs_DocSrcMod, 0), SourceModule)
                .DKSVonAn = GetExtraInfoString(doc, mcs_DKSVonAn, "")
                .EPKTag = GetExtraInfoString(doc, mcs_EPKTag, "")
            End With
        End Sub

#End Region
        ''' <summary>
        ''' Implements the Fill method of the VB6 bridge interface. It wraps the DataRow in
        ''' DataRowReaderForDataRow and passes it to the Fill overload that takes that wrapper, so
        ''' both DataRow and reader input go through one mapping.
        ''' </summary>
        Private Sub Fill(row As DataRow, DMSDocumentFields As DMSDocumentFields) Implements IDataSourceVB6Bridge.Fill
            Fill(New DataRowReaderForDataRow(row), DMSDocumentFields) ' <-- symmetric function with reader and row
        End Sub

        ''' <summary>
        ''' Wraps the open DbDataReader in DataRowReaderForDatareader, so data read from a reader is
        ''' filled through the same Fill overload as a DataRow. The reader must be positioned on the
        ''' row to be read before this is called.
        ''' </summary>
        Private Sub Fill(rdr As DbDataReader, DMSDocumentFields As DMSDocumentFields)
            Fill(New DataRowReaderForDatareader(rdr), DMSDocumentFields)
        End Sub

    End Class

End Namespace
