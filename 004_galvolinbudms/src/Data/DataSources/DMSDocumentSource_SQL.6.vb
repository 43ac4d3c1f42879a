' Provides part of an SQL-backed document archive source. It queries archive rows by date range
' and by web-file/insurer source flags, runs SQL text or prepared commands into DataTables, and
' loads a single record into a DMSDocumentFields object. Before saving, it folds document state
' into stored values: extra info into an XML property, a signed marker into the user note, and
' source, status and sent-channel flags into numeric columns. The shared constructor builds the
' ordered chain of data-changed listeners that every instance of the class uses.
Imports System.Data.Common
Imports System.Runtime.Caching
Imports System.Xml
Imports galvolin.bu.dms.Data.COMWrapper
Imports galvolin.bu.dms.Data.DMSDocumentVefuegungFields
Imports galvolin.bu.dms.Data.Protocol
Imports galvolin.bu.dms.Data.Protocol.DMSDocumentChangesProtocolBase
Imports galvolin.bu.dms.Data.DataSources.SQL
Imports galvolin.bu.dms.Data.ProtocolInfoObjects
Imports galvolin.common.contracts
Imports galvolin.common.ramain
Namespace Data.DataSources
Partial Friend Class DMSDocumentSource_SQL : Inherits DMSDocumentDataSourceBase : Implements IProtocolEvents, IDataSourceVB6Bridge, IAkteChangeInfo

    ''' <summary>
    ''' Shared by every instance of the class, so cached entries outlive a single data source
    ''' object.
    ''' </summary>
    Private Shared __dicCAIs As MemoryCache = New MemoryCache("TCacheableAktenInfo")
    Private Shared __dicCAIsLock As Object = New Object
    Private Shared _trIAkteChangeInfo As clsTraceNet = New clsTraceNet("SQL-AkteChangeInfo")
    Private Shared _iCacheLifeTimeSec As Integer = 0
    ''' <summary>
    ''' Pipe-separated list of relative subdirectory fragments, each written with backslashes on
    ''' both sides.
    ''' </summary>
    Private Shared _defExcludeArchivReleativeSubDir As String = "\rg\|\import\|\importdms\"
    ''' <summary>
    ''' All values of EnumType, enumerated once when the type initializes rather than on every use.
    ''' </summary>
    Private Shared _VerfTypes As DMSDocumentVefuegungFields.EnumType() = [Enum].GetValues(GetType(DMSDocumentVefuegungFields.EnumType)).Cast(Of DMSDocumentVefuegungFields.EnumType)().ToArray()


    ''' <summary>
    ''' Liefert, oder setzt die aktuelle Datenbankverbindung
    ''' </summary>
    Friend Property Connection() As DbConnection
        Get
            Return _Connection
        End Get
        Set(ByVal Value As DbConnection)
            _Connection = Value
        End Set
    End Property

    ''' <summary>
    ''' A new COM wrapper is created and disposed on each read. Any exception is swallowed, so the
    ''' getter falls through and yields False, the Boolean default.
    ''' </summary>
    Friend Overrides ReadOnly Property WebAkte_Aktiviert As Boolean
        Get
            Try
                Using clsCOM As clsWebAkteCOMWrapper = New clsWebAkteCOMWrapper
                    If Not clsCOM Is Nothing Then
                        Return clsCOM.bWebAkte_Aktiviert
                    Else
                        Return Nothing
                    End If
                End Using
            Catch ex As Exception : End Try
        End Get
    End Property
    ''' <summary>
    ''' Same pattern as WebAkte_Aktiviert: a fresh wrapper per call, and False when anything throws.
    ''' </summary>
    Friend Overrides ReadOnly Property WebAkte_Vorhanden As Boolean
        Get
            Try
                Using clsCOM As clsWebAkteCOMWrapper = New clsWebAkteCOMWrapper
                    If Not clsCOM Is Nothing Then
                        Return clsCOM.bWebAkte_Vorhanden
                    Else
                        Return Nothing
                    End If
                End Using
            Catch ex As Exception : End Try
        End Get
    End Property
    ''' <summary>
    ''' Each selected flag contributes twice: an EnumQuelle added to the Quelle IN list and a bit
    ''' test on ArchivId. With AnWebAkte and AnRechtsschutz, the filter becomes Quelle IN (mapped
    ''' values) OR ((ArchivId &amp; 1) &lt;&gt; 0) OR ((ArchivId &amp; 256) &lt;&gt; 0).
    ''' </summary>
    Friend Overrides Function QueryDocumentsWebAkte(ByVal documentDateFrom As Date, ByVal documentDateTo As Date, ByVal AnWebAkte As Boolean, ByVal VonWebAkte As Boolean, ByVal AnRechtsschutz As Boolean, ByVal AnKfzVersicherung As Boolean, ByVal RetList As DMSDocumentListBase) As Integer
        Tracer.funcIn("documentDateFrom={0}, documentDateTo{1}, AnWebAkte={2}, VonWebAkte={3}, AnRechtsschutz={4}, AnKfzVersicherung={5}",
                      documentDateFrom.Date, documentDateTo.Date, AnWebAkte, VonWebAkte, AnRechtsschutz, AnKfzVersicherung)
        Try
            Using clsConnectionCreator As IConnectionCreator = CreatConnectionCreator()
                Dim aArchivIDChecks = New List(Of DMSDocumentFields.EnumQuelle)(4)
                Dim aCheck = New List(Of String)()
                If AnWebAkte Then
                    aArchivIDChecks.Add(DMSDocumentFields.EnumQuelle.Webakte_An)
                    aCheck.Add(sSQL_CheckBit("ArchivId", 1, True))
                End If
                If VonWebAkte Then
                    aArchivIDChecks.Add(DMSDocumentFields.EnumQuelle.Webakte_Von)
                    aCheck.Add(sSQL_CheckBit("ArchivId", 2, True))
                End If
                If AnRechtsschutz Then
                    aArchivIDChecks.Add(DMSDocumentFields.EnumQuelle.AnRechtsschutz)
                    aCheck.Add(sSQL_CheckBit("ArchivId", 256, True))
                End If
                If AnKfzVersicherung Then
                    aArchivIDChecks.Add(DMSDocumentFields.EnumQuelle.AnKfzVersicherung)
                    aCheck.Add(sSQL_CheckBit("ArchivId", 128, True))
                End If
                ' Application-level sources are translated into the codes this data source stores
                ' before they are written into the IN list.
                Dim Quellen = MapQuelleToDataSourceQuelle(aArchivIDChecks)
                ' The capacity estimate allows about three characters per code and separator; the
                ' builder grows anyway if codes are longer.
                Dim sQuellen = New Text.StringBuilder(3 * Quellen.Count)
                Dim i = 0
                For Each Quelle In Quellen
                    i += 1
                    sQuellen.Append(CType(Quelle, Short).ToString)
                    ' The comma is appended only between items, so the list has no trailing
                    ' separator.
                    If i < Quellen.Count Then sQuellen.Append(",")
                Next
                Dim strQuellen = sQuellen.ToString

                Using dbc = clsConnectionCreator.CreateCommand
                    ' NodeID<>0 is false for rows the LEFT JOIN leaves without a node (NULL), so
                    ' only archive rows with a non-zero node are returned.
                    Dim sSQLCommand = String.Format("SELECT tblElo_Aktenarchiv.* FROM tblElo_Aktenarchiv LEFT JOIN tblElo__Knoten ON tblElo__Knoten.DokumentID = tblElo_AktenArchiv.Nr WHERE (Version>=@Von) AND (Version<@Bis) AND (tblElo__Knoten.NodeID<>0) AND ((Quelle in ({0})) OR ({1})) ",
                                                    strQuellen,
                                                    String.Join(" OR ", aCheck))
                    With dbc
                        documentDateFrom = documentDateFrom.Date
                        ' 23.9 hours is 23:54, so the upper bound becomes 23:54 on the end day and
                        ' is compared with Version < @Bis.
                        documentDateTo = documentDateTo.Date + TimeSpan.FromHours(23.9)
                        ' Both bounds are bound as strings built by DateToSqlDBStringDate, so
                        ' Version is compared as text in that format.
                        AddNewParameter(dbc.Parameters, "@Von", DbType.String, -1, ParameterDirection.Input, "", DataRowVersion.Default, DateToSqlDBStringDate(documentDateFrom))
                        AddNewParameter(dbc.Parameters, "@Bis", DbType.String, -1, ParameterDirection.Input, "", DataRowVersion.Default, DateToSqlDBStringDate(documentDateTo))
                        ' _AddPoolAndQuelle receives the command together with the SQL text and
                        ' returns the text that is used; the terminator is added only afterwards.
                        sSQLCommand = _AddPoolAndQuelle(dbc, sSQLCommand)
                        sSQLCommand &= ";"
                        .CommandText = sSQLCommand
                        .CommandType = CommandType.Text
                        ' The count comes from tblElo_Aktenarchiv_GetData, which is given both the
                        ' command and RetList.
                        Return tblElo_Aktenarchiv_GetData(dbc, RetList)
                    End With
                End Using
            End Using
        Finally
            ' Runs on both normal return and exception, so the trace stays balanced with funcIn.
            Tracer.funcOut()
        End Try
    End Function
    ''' <summary>
    ''' Builds a bitwise test expression. For example, ("ArchivId", 2, True) gives "((ArchivId &amp;
    ''' 2) &lt;&gt; 0)", and bIsSet False gives "= 0" instead. Overridable, so a derived source can
    ''' emit different syntax.
    ''' </summary>
    Protected Overridable Function sSQL_CheckBit(ByVal sFieldName As String, ByVal lBitsMask As Integer, ByVal bIsSet As Boolean) As String
        Return "((" & sFieldName & " & " & lBitsMask & ") " & If(bIsSet, "<>", "=") & " 0)"
    End Function

    ''' <summary>
    ''' An external pool is never handled by this source, whatever the setting; otherwise the result
    ''' follows Main.Settings.bSQLServer.
    ''' </summary>
    Public Shared Function DataSourceIsActive(ByVal poolpath As String) As Boolean
        If Tools.IsExternalPool(poolpath) Then
            Return False
        ElseIf Main.Settings.bSQLServer Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Called from the constructor and again on every PoolPath assignment, so the value is
    ''' reapplied after a pool change.
    ''' </summary>
    Private Sub _setArchivFilesRelativeSubDir()
        If DMSSettings.useFileStructure2022 Then
            ArchivFilesRelativeSubDir = "ar" ' deliberaterly all files to a 'ar' subdirectory to be independant of time
        Else
            ArchivFilesRelativeSubDir = "ar"
        End If
    End Sub

    Friend Overrides Property PoolPath As String
        Set(ByVal value As String)
            MyBase.PoolPath = value
            ' The base setter runs first, so the pool path is already updated when the
            ' subdirectory is reapplied.
            _setArchivFilesRelativeSubDir()
        End Set
        Get
            Return MyBase.PoolPath
        End Get
    End Property

    ''' <summary>
    ''' Maps recipient kind plus direction to an icon code. For example, Gericht with Ausgang gives
    ''' Ausgang_Gericht. Opposing counsel, insurer and lawyer all share the GegnerBevollmaechtigten
    ''' icons.
    ''' </summary>
    Private Function GetPic(ByVal DMSDocumentFields As DMSDocumentFields) As EnumEingangAusgangPics
        Select Case DMSDocumentFields.EmpfaengerArt
            Case EmpfaengerArt.Mandant
                Select Case DMSDocumentFields.EingangAusgangModus
                    Case EingangAusgangModi.Eingang : Return EnumEingangAusgangPics.Eingang_Mandant
                    Case EingangAusgangModi.Ausgang : Return EnumEingangAusgangPics.Ausgang_Mandant
                    Case EingangAusgangModi.Intern : Return EnumEingangAusgangPics.Intern
                    Case Else : Return EnumEingangAusgangPics.Unknown
                End Select
            Case EmpfaengerArt.GegnerBevollmaechtigter, EmpfaengerArt.Versicherer, EmpfaengerArt.Rechtsanwalt
                Select Case DMSDocumentFields.EingangAusgangModus
                    Case EingangAusgangModi.Eingang : Return EnumEingangAusgangPics.Eingang_GegnerBevollmaechtigten
                    Case EingangAusgangModi.Ausgang : Return EnumEingangAusgangPics.Ausgang_GegnerBevollmaechtigten
                    Case EingangAusgangModi.Intern : Return EnumEingangAusgangPics.Intern
                    Case Else : Return EnumEingangAusgangPics.Unknown
                End Select
            Case EmpfaengerArt.Gericht
                Select Case DMSDocumentFields.EingangAusgangModus
                    Case EingangAusgangModi.Eingang : Return EnumEingangAusgangPics.Eingang_Gericht
                    Case EingangAusgangModi.Ausgang : Return EnumEingangAusgangPics.Ausgang_Gericht
                    Case EingangAusgangModi.Intern : Return EnumEingangAusgangPics.Intern
                    Case Else : Return EnumEingangAusgangPics.Unknown
                End Select
            Case EmpfaengerArt.Dritte
                Select Case DMSDocumentFields.EingangAusgangModus
                    Case EingangAusgangModi.Eingang : Return EnumEingangAusgangPics.Eingang_Dritte
                    Case EingangAusgangModi.Ausgang : Return EnumEingangAusgangPics.Ausgang_Dritte
                    Case EingangAusgangModi.Intern : Return EnumEingangAusgangPics.Intern
                    Case Else : Return EnumEingangAusgangPics.Unknown
                End Select
            ' An undetermined recipient only yields Intern; every other direction here, and any
            ' recipient kind not listed, ends at Unknown below.
            Case EmpfaengerArt.Nicht_bestimmt
                Select Case DMSDocumentFields.EingangAusgangModus
                    Case EingangAusgangModi.Intern : Return EnumEingangAusgangPics.Intern
                End Select
        End Select
        Return EnumEingangAusgangPics.Unknown
    End Function

    ''' <summary>
    ''' Führt aufgrund des SQL-Statements in sSQLStatement eine Abfrage aus.
    ''' </summary>
    ''' <param name="sSQLStatement">Auszuführendes Statement zur Abfrage.</param>
    ''' <returns>DataTable mit Ergebnislist</returns>
    Friend Function GetDataTable(ByVal sSQLStatement As String) As DataTable
        ' Builds a text command on a new connection creator and delegates to the DbCommand
        ' overload. Errors are shown through Tools.ErrorMessage and then rethrown to the caller.
        oTrace.Trace("GetDataTable", sSQLStatement)

        Using clsConnectionCreator As IConnectionCreator = CreatConnectionCreator()
            Try
                Using dbc As DbCommand = clsConnectionCreator.CreateCommand
                    dbc.CommandType = CommandType.Text

                    dbc.CommandText = sSQLStatement
                    Return GetDataTable(dbc)
                End Using
            Catch e As Exception
                Tools.ErrorMessage(e, True)
                Throw e
            Finally
                oTrace.Trace(XPtraceSysDebug.FuncOut, "GetDataTable")
            End Try
        End Using
    End Function

    ''' <summary>
    ''' The caller owns cmd and tbl. Rows are added into tbl, so existing rows and schema are kept.
    ''' </summary>
    Friend Sub FillDataTable(ByVal cmd As DbCommand, ByVal tbl As DataTable)

        Using DataAdapter As DbDataAdapter = DBProviderFactory.CreateDataAdapter
            DataAdapter.SelectCommand = cmd

            Try
                DataAdapter.Fill(tbl)
            Catch e As System.Data.OleDb.OleDbException
                ' Only the first entry of e.Errors is decided on. If its NativeError equals the
                ' listed code, the exception is swallowed and tbl keeps whatever Fill had added;
                ' any other code rethrows. An empty Errors collection also ends in a swallowed
                ' exception.
                For Each obj As Object In e.Errors

                    Dim o As System.Data.OleDb.OleDbError = CType(obj, System.Data.OleDb.OleDbError)

                    If o.NativeError = (-2147217885) Then
                        Exit For
                    Else
                        Throw
                    End If

                Next obj

            End Try
        End Using

    End Sub

    ''' <summary>
    ''' Always returns a new table. Failures are reported and rethrown, never returned as an empty
    ''' table.
    ''' </summary>
    Friend Function GetDataTable(ByVal cmd As DbCommand) As DataTable
        oTrace.Trace(XPtraceSysDebug.FuncIn, "GetDataTable", "DbCommand")

        Try
            Dim ret As DataTable = New DataTable
            FillDataTable(cmd, ret)
            Return ret
        Catch e As Exception
            Tools.ErrorMessage(e, True)
            Throw e
        Finally
            oTrace.Trace(XPtraceSysDebug.FuncOut, "GetDataTable")
        End Try
    End Function

    ''' <summary>
    ''' Operator token this source emits for division in SQL text.
    ''' </summary>
    Friend Overrides ReadOnly Property DivOP As String
        Get
            Return "/"
        End Get
    End Property

    ''' <summary>
    ''' Operator token this source emits for remainder in SQL text.
    ''' </summary>
    Friend Overrides ReadOnly Property ModOP As String
        Get
            Return "%"
        End Get
    End Property

    ''' <summary>
    ''' Returns the RecordID from the filled fields, or 0 when RecordID is not positive or no row
    ''' exists. Only the first row is used, and the base Load runs in every case after the fill.
    ''' </summary>
    Friend Overrides Function Load(ByVal RecordID As Integer, ByVal DMSDocumentFields As DMSDocumentFields) As Integer
        Dim iRet As Integer = 0
        If RecordID > 0 Then
            Using tbl As DataTable = tblElo_AktenArchiv_GetRecordDataTable(RecordID)
                If tbl.Rows.Count > 0 Then
                    Fill(tbl.Rows(0), DMSDocumentFields)
                    iRet = DMSDocumentFields.RecordID
                End If
            End Using
        End If
        MyBase.Load(RecordID, DMSDocumentFields)
        Return iRet
    End Function

    Friend Overrides Function PrepareForSaving(ByVal DMSDocumentFields As DMSDocumentFields) As Boolean
        ' True when Modeflags contains the Export bit; this decides below whether the rebuilt XML
        ' is written back.
        Dim bExport As Boolean = (Modeflags And ModeFlagsEnum.Export) = ModeFlagsEnum.Export
        With DMSDocumentFields
            ' Existing XML from the WDM_XML property is parsed, updated entry by entry, and
            ' serialized back, so unrelated entries already present are kept.
            Dim xmlDoc As XmlDocument = modWdmXmlHelper.GetXmlDocumentForExtraInfo(DMSDocumentFields(mcs_DSProp_WDM_XML))
            modWdmXmlHelper.SetExtraInfo(xmlDoc, mcs_RA_EPostAbsAkte, .RA_EPostAbsAkte, False)
            modWdmXmlHelper.SetExtraInfo(xmlDoc, mcs_RA_EPostAbsName, .RA_EPostAbsName, False)
            modWdmXmlHelper.SetExtraInfo(xmlDoc, mcs_RA_EPostAbsSB, .RA_EPostAbsSB, False)
            modWdmXmlHelper.SetExtraInfo(xmlDoc, mcs_RA_EPostEmpfName, .RA_EPostEmpfName, False)
            modWdmXmlHelper.SetExtraInfo(xmlDoc, mcs_RA_EPostEmpfSB, .RA_EPostEmpfSB, False)
            modWdmXmlHelper.SetExtraInfo(xmlDoc, mcs_Eingangsstempel, .Eingangsstempel, False)
            modWdmXmlHelper.SetExtraInfo(xmlDoc, mcs_Eingangsdatum, .Eingangsdatum, False)
            modWdmXmlHelper.SetExtraInfo(xmlDoc, mcs_Order, .Order, False)
            ' The icon code is derived from GetPic at save time, so it tracks the current
            ' recipient kind and direction.
            modWdmXmlHelper.SetExtraInfo(xmlDoc, mcs_EingangAusgangPic, CInt(GetPic(DMSDocumentFields)), False)
            modWdmXmlHelper.SetExtraInfo(xmlDoc, mcs_DocSrcMod, CInt(.SourceModule), False)
            modWdmXmlHelper.SetExtraInfo(xmlDoc, mcs_DKSVonAn, .DKSVonAn, False)
            modWdmXmlHelper.SetExtraInfo(xmlDoc, mcs_EPKTag, .EPKTag, False)
            modWdmXmlHelper.SetExtraInfo(xmlDoc, _TAGNAME_CONTAINER_OF_SIGNED_DOCS_, If(.IsContainerOfSignedDocs, "true", "false"), False)
            ' With *SPLIT* configured in RADat(283), export mode leaves the stored XML untouched.
            ' Without it, the rebuilt XML is always written.
            If RARuntime.Instance.RADat(283).Contains("*SPLIT*") Then
                If Not bExport Then
                    DMSDocumentFields(mcs_DSProp_WDM_XML) = modWdmXmlHelper.GetXMLStringFromXmlDocument(xmlDoc)
                End If
            Else
                DMSDocumentFields(mcs_DSProp_WDM_XML) = modWdmXmlHelper.GetXMLStringFromXmlDocument(xmlDoc)
            End If
            ' The letter "a" in the user note marks signed state. Signed adds a leading "a" only
            ' if no "a" occurs anywhere. Unsigned removes the first "a" wherever it is, so "xa"
            ' becomes "x".
            If .Signiert Then
                Dim sNotiz As String = DMSDocumentFields(mcs_DSProp_NotizBenutzer)
                If Not sNotiz.Contains("a") Then
                    sNotiz = "a" & sNotiz
                    DMSDocumentFields(mcs_DSProp_NotizBenutzer) = sNotiz
                End If
            Else
                Dim sNotiz As String = DMSDocumentFields(mcs_DSProp_NotizBenutzer)
                Dim iPos As Integer = sNotiz.IndexOf("a")
                If iPos >= 0 Then
                    DMSDocumentFields(mcs_DSProp_NotizBenutzer) = sNotiz.Remove(iPos, 1)
                End If
            End If
            ' For these sources, the note is replaced by the two-digit Jahrgang, keeping only the
            ' signed marker. Jahrgang 7 gives "07", or "a07" when signed; other note text is
            ' discarded.
            If .IsQuelleDDOrText Then
                Dim oDruckDatei As New DruckDatei(.Dateiname)
                If DMSDocumentFields(mcs_DSProp_NotizBenutzer).StartsWith("a") Then
                    DMSDocumentFields(mcs_DSProp_NotizBenutzer) = "a" & oDruckDatei.Jahrgang.ToString("00")
                Else
                    DMSDocumentFields(mcs_DSProp_NotizBenutzer) = oDruckDatei.Jahrgang.ToString("00")
                End If
                .DDNr = oDruckDatei.Nummer
            End If
            ' Starts empty and collects flags with Or from encryption, web-file state and send
            ' channels below.
            Dim lArchivID As EnumArchivID = EnumArchivID.Keine
            Dim iQuelle As Short = CShort(.Quelle)
            Dim lStatus As Long = .DataSourceDependentProperty_Long(mcs_DSProp_Status)
            ' For letter-file sources, the stored code is 31 when the resolved file path starts
            ' with "D" (any case), otherwise 30. The status keeps its sign but gets a fixed
            ' magnitude: printed gives ±1 and read gives ±2, so -5 read becomes -2 and 0 stays 0.
            Select Case .Quelle
                Case DMSDocumentFields.EnumQuelle.Briefdatei_Gedruckt
                    If GetFilePath(.Dateiname, "", False, "").StartsWith("D", StringComparison.CurrentCultureIgnoreCase) Then
                        iQuelle = 31
                    Else
                        iQuelle = 30
                    End If
                    lStatus = Math.Sign(lStatus) * 1
                Case DMSDocumentFields.EnumQuelle.Briefdatei_Gelesen
                    If GetFilePath(.Dateiname, "", False, "").StartsWith("D", StringComparison.CurrentCultureIgnoreCase) Then
                        iQuelle = 31
                    Else
                        iQuelle = 30
                    End If
                    lStatus = Math.Sign(lStatus) * 2
                Case DMSDocumentFields.EnumQuelle.Briefdatei_Neu
                    If GetFilePath(.Dateiname, "", False, "").StartsWith("D", StringComparison.CurrentCultureIgnoreCase) Then
                        iQuelle = 31
                    Else
                        iQuelle = 30
                    End If
                    ' A new letter file gets status 4 only when none was set; any existing status
                    ' is kept.
                    If lStatus = 0 Then
                        lStatus = 4
                    End If
            End Select
            ' Only Decrypted adds a flag; NotEncrypted and Encrypted leave lArchivID unchanged.
            Select Case .Encryption
                Case DMSDocumentFields.DocumentEncryption.Decrypted
                    lArchivID = lArchivID Or EnumArchivID.WasCrypted
                Case DMSDocumentFields.DocumentEncryption.NotEncrypted
                Case DMSDocumentFields.DocumentEncryption.Encrypted
            End Select
            ' Deletion is stored by negating the source code, so 31 becomes -31.
            If .Deleted Then
                iQuelle = -iQuelle
            End If
            .DataSourceDependentProperty_Long(mcs_DSProp_Quelle) = iQuelle
            .DataSourceDependentProperty_Long(mcs_DSProp_Benutzer) = .Benutzer
            ' The stored status is whatever SavePostkorbStatus returns for the computed lStatus,
            ' not lStatus itself.
            .DataSourceDependentProperty_Long(mcs_DSProp_Status) = SavePostkorbStatus(DMSDocumentFields, lStatus)
            With DMSDocumentFields
                ' WebAkte holds one value, so at most one of these four flags is added.
                If DMSDocumentFields.WebAkte = DMSDocumentFields.StatusWebAkte.EmpfangenVon_WebAkte Then
                    lArchivID = lArchivID Or EnumArchivID.EmpfangenVon_WebAkte
                End If
                If .WebAkte = DMSDocumentFields.StatusWebAkte.GesendetAn_WebAkte Then
                    lArchivID = lArchivID Or EnumArchivID.GesendetAn_WebAkte
                End If
                If .WebAkte = DMSDocumentFields.StatusWebAkte.GesendetAn_Schadenmanager Then
                    lArchivID = lArchivID Or EnumArchivID.GesendetAn_Schadenmanager
                End If
                If .WebAkte = DMSDocumentFields.StatusWebAkte.GesendetAn_RechtsschutzManager Then
                    lArchivID = lArchivID Or EnumArchivID.GesendetAn_RechtsschutzManager
                End If
            End With
            ' The send-channel flags are independent and can combine, e.g. e-mail and fax both
            ' set.
            If DMSDocumentFields.GesendetAls_EMail Then
                lArchivID = lArchivID Or EnumArchivID.GesendetAls_EMail
            End If
            If DMSDocumentFields.GesendetAls_Fax Then
                lArchivID = lArchivID Or EnumArchivID.GesendetAls_Fax
            End If
            If DMSDocumentFields.GesendetAn_GBK Then
                lArchivID = lArchivID Or EnumArchivID.GesendetAn_GBK
            End If
            If DMSDocumentFields.GesendetAls_SofortNachricht Then
                lArchivID = lArchivID Or EnumArchivID.GesendetAls_Sofortnachricht
            End If
            If DMSDocumentFields.GesendetAn_beA Then
                lArchivID = lArchivID Or EnumArchivID.GesendetAn_beA
            End If
            .DataSourceDependentProperty_Long(mcs_DSProp_ArchivID) = CInt(lArchivID)
            ' And binds before Or, so the upper bits of UrQuell are kept and the low byte is
            ' replaced: &H1234 with status 5 gives &H1205. Only values 0 to 255 stay within that
            ' byte.
            .DataSourceDependentProperty_Long(mcs_DSProp_UrQuell) = .DataSourceDependentProperty_Long(mcs_DSProp_UrQuell) And &HFFFFFF00L Or .BearbeitungStatus
        End With
        ' Always returns True; nothing above signals a failure through the result.
        Return True
    End Function

    ''' <summary>
    ''' Per-instance connection strings, one per open mode.
    ''' </summary>
    Private _ConnectionStringDic As Dictionary(Of ConnectionOpenMode, String) = New Dictionary(Of ConnectionOpenMode, String)
    Private m_CommandCollection As CommandCollection = New CommandCollection

    ''' <summary>
    ''' Shared across all instances of the class.
    ''' </summary>
    Private Shared _ConnectionCounter As Long = 0

    Private _SupportedFulltextEngine As DMSSettings.VollTextsuche = DMSSettings.VollTextsuche.Keine
    ''' <summary>
    ''' Earliest date for this source. It is parsed once; day and month are both 1, so their order
    ''' in the format does not matter.
    ''' </summary>
    Private Shared _sqlServerMinDate As Date = Date.Parse("1.1.1901")
    ''' <summary>
    ''' Shared field initializers run before this body, so the listener created at the field
    ''' declaration is replaced here. The connection logger exists only when RADat(684) contains the
    ''' marker.
    ''' </summary>
    Shared Sub New()
        If RARuntime.Instance.RADat(684).Contains("#16454") Then
            _ConnectionLogger = New CFileLogger With {.LogFilename = Tools.LogfilePath.CombinePath("eadbconCounter.log"), .Counter2Flush = 1}
        Else
            _ConnectionLogger = Nothing
        End If
        ' Listeners appended with AddLast keep the order written here.
        _DataChangedListener = New DMSDocumentChanged.DataChangedListener
        _DataChangedListener.AddLast(New DMSDocumentChanged.DeleteAllVerfügungen)
        _DataChangedListener.AddLast(New DMSDocumentChanged.DeleteAllNotizen)

        ' The full-text listener is left out when RADat(255) contains "NOVT".
        If Not RARuntime.Instance.RADat(255).Contains("NOVT") Then
            _DataChangedListener.AddLast(New DMSDocumentChanged.UpdateFulltext)
        End If
        _DataChangedListener.AddLast(New DMSDocumentChanged.SendDirectMessage)
        _DataChangedListener.AddLast(New DMSDocumentChanged.UpdatePDF)
        _DataChangedListener.AddLast(New DMSDocumentChanged.UpdateAktenZip())

        _DataChangedListener.AddLast(New DMSDocumentChanged.UpdateEPKCounter)
        _DataChangedListener.AddLast(New DMSDocumentChanged.UpdateAkteDocTimeStamp)
        If TextViewLogger.LogEnabled Then
            ' Placed at the head of the chain, ahead of every listener appended before or after
            ' it.
            _DataChangedListener.AddFirst(New DMSDocumentChanged.LogForTextView)
        End If
        _TableColumnProperties = New Dictionary(Of String, TableColumnProperties)

        ' Appended after everything above, so it ends the chain.
        _DataChangedListener.AddLast(New DMSDocumentChanged.SaveVSForSubDocuments)
    End Sub

    ''' <summary>
    ''' Initialisiert die Datenquelle.
    ''' </summary>
    Public Sub New()
        oTrace.Trace(XPtraceSysDebug.FuncIn, "New")

        Try
            ' Fixed database name and data subdirectory; the archive path comes from global
            ' settings.
            DatabaseName = "RAELOAKTE"
            DataArchivRelativeSubDir = "ar"

            _setArchivFilesRelativeSubDir()
            DMSArchivPath = Main.Settings.sDMSArchivPath
            Dim clsSettings As New DMSSettings
            UseEncyption = clsSettings.UseEncryption

            ' Set only while still Nothing, so the first evaluation of RADat(239) containing "D"
            ' decides Windows authentication.
            If m_bWindowsAuth Is Nothing Then m_bWindowsAuth = RARuntime.Instance.RADat(239).Contains("D")

            _AvailableMaintainanceJobs = Nothing
        Catch e As Exception
            Tools.ErrorMessage(e, True)
        Finally
            oTrace.Trace(XPtraceSysDebug.FuncOut, "New")
        End Try
    End Sub


    ''' <summary>
    ''' Replaced in the shared constructor, whose body runs after this initializer.
    ''' </summary>
    Private Shared _DataChangedListener As DMSDocumentChanged.DataChangedListener = New DMSDocumentChanged.DataChangedListener
End Class
End Namespace
