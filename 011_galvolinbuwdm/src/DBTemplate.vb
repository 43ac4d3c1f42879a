' Imports masks from a Jet template database into a pool of a WDMClass. The constructor opens the
' template file and reads its pool rows, then its mask rows, keeping only masks whose pool was
' read. AdminCopyTemplates walks the chosen masks and raises CopyingMask for each one. For each
' mask it copies the header and then either the mask text or the form pages, which are written as
' files under the pool path, and merges the template's variables into the destination pool. Name
' clashes and cancellation go to subscribers through MaskEventArgs, and an HUK mask among the
' copied ones triggers a data conversion over its pool's records afterwards.
Imports System.IO
Imports System.Text
Imports Galvolin.Common.Ramain
Imports Galvolin.Common.Contracts
Imports Galvolin.Common.Contracts.IMO10
Imports System.Data.Common
Imports Galvolin.Common.Routines
Imports Galvolin.Common.Traceutility
Imports Selvolio.Designer.OldFormLoader
Imports Galvolin.Common.Out
Imports galvolin.bu.wdm.Helper
Imports System.ComponentModel

Public Class DBTemplate

    ''' <summary>
    ''' OLE DB provider name placed into the connection string built by _DBConnectionString.
    ''' </summary>
    Private Const JETPROVIDER As String = "Microsoft.Jet.OLEDB.4.0"
    Private Const MASTERPWD As String = "<TEMPLATE_DB_PASSWORD>"
    Private _Tracer As clsTraceNet
    ''' <summary>
    ''' Created in _ReadFromTemplateDB and kept so both read methods can use its table names and
    ''' DBProviderFactory for their data adapters.
    ''' </summary>
    Private _dataprovider As WDMClass.IWDMSQLDataProvider
    Private Const TBLFORMULARE As String = "_tblFormulare"

    ''' <summary>
    ''' Form GUIDs the importer treats specially; AdminCopyTemplates compares each template's
    ''' MaskenGUID string against GuidString_HUK.
    ''' </summary>
    Public Class PredefinedFormGuids
        Public Const GuidString_HUK As String = "{815C74E9-3B4F-40CE-95AF-254F934EACF0}"
        Public Shared ReadOnly Guid_HUK As Guid = New Guid(GuidString_HUK)
    End Class

    Private Sub _ReadFromTemplateDB()
        ' The provider must exist before the read methods run, because they take their adapter
        ' factory from it.
        _dataprovider = New WDMClass.WDMOleDBDataProvider("", _Tracer)
        Using con As DbConnection = _dataprovider.GetConnection(_DBConnectionString, False)
            ' Pools are read first because _ReadMaskList filters masks through PoolTemplates and
            ' takes each mask's Referat from its pool.
            _ReadTemplatePoolList(con, _dataprovider.TBLPOOL)
            _ReadMaskList(con, _dataprovider.TBLMASKEN)
        End Using
    End Sub

    Private Sub _ReadMaskList(con As DbConnection, tblName As String)
        Using cmd As DbCommand = con.CreateCommand()
            cmd.CommandType = CommandType.Text
            cmd.CommandText = String.Format("SELECT * FROM {0};", tblName)

            Using adapter As DbDataAdapter = _dataprovider.DBProviderFactory.CreateDataAdapter()
                adapter.SelectCommand = cmd

                Using tblMasken As New DataTable()
                    adapter.Fill(tblMasken)
                    Dim pool As IWDMPool = Nothing
                    ' A template table without an lMaskenID column is still accepted; every mask
                    ' then gets MaskenId 0.
                    Dim insertMaskenId As Boolean = tblMasken.Columns.Cast(Of DataColumn)().Any(Function(item) item.ColumnName = "lMaskenID")

                    ' Read all masks from template
                    MaskTemplates = (From item As DataRow In tblMasken.Rows.OfType(Of DataRow)()
                                     Where PoolTemplates.TryGetValue(CInt(item("lPoolId")), pool)
                                     Select New WDMMaskenClass With {.PoolId = CInt(item("lPoolId")),
                                                                     .MaskenGUID = CType(item("MaskenGUID"), Guid).ToString("B"),
                                                                     .MaskenId = If(insertMaskenId, CInt(item("lMaskenID")), 0),
                                                                     .Name = CStr(item("sMaskenName")),
                                                                     .Beschreibung = CStr(item("sMaskenBeschreibung")),
                                                                     .Referat = pool.Referat,
                                                                     .IsText = CBool(item("bMaskeIsText")),
                                                                     .Status = CType(CInt(item("lStatus")), WDMMaskenClass.eMSKSTATUS),
                                                                     .Publisher = CStr(item("sPublisher")),
                                                                     .LastChanged = CDate(item("LastChanged")),
                                                                     .MaskenText = CStr(item("sMaskenText"))}).ToArray()
                End Using
            End Using
        End Using
    End Sub

    Private Sub _ReadTemplatePoolList(con As DbConnection, tblName As String)

        ' tblPool lesen
        Using cmd As DbCommand = con.CreateCommand()
            cmd.CommandType = CommandType.Text
            cmd.CommandText = String.Format("SELECT * FROM {0};", tblName)

            Using adapter As DbDataAdapter = _dataprovider.DBProviderFactory.CreateDataAdapter()
                adapter.SelectCommand = cmd

                Using tbl As New DataTable()
                    adapter.Fill(tbl)
                    ' ToDictionary throws if two rows share an lPoolId, so the pool table's ids
                    ' must be unique; the assignment replaces any earlier PoolTemplates.
                    Dim pools As Dictionary(Of Integer, IWDMPool) = (From item As DataRow In tbl.Rows.OfType(Of DataRow)() Select CType(New WDMPoolClass() With {.PoolId = CInt(item("lPoolId")),
                                          .Beschreibung = CStr(item("sPoolBeschreibung")),
                                          .Referat = CInt(item("lReferat"))}, IWDMPool)).ToDictionary(Of Integer)(Function(item) item.PoolId)
                    PoolTemplates = pools
                End Using
            End Using
        End Using
    End Sub

    Public Sub New(templateDatabaseFilename As String)
        _TemplateDatabaseFilename = templateDatabaseFilename
        _Tracer = New clsTraceNet("PoolTemplate")
        ' Reads the template database at once, so PoolTemplates and MaskTemplates are filled as
        ' soon as construction returns.
        _ReadFromTemplateDB()
    End Sub

    ''' <summary>
    ''' Returns the form number whose page files were written for Maske, or -1 when no free number
    ''' was found. A number of zero or more is reused as given; a negative one starts a search for
    ''' the first unused number.
    ''' </summary>
    Private Function _GetFormular(wc As WDMClass, connMasterDB As DbConnection, Maske As IWDMMaske, lPoolId As Integer, Optional lFormularNr As Integer = -1) As Integer

        Dim startFormularNr As Integer

        Dim lpath As String = Path.Combine(RARuntime.Instance.RAPlatz.sPoolPath, "IMS", "FRM")

        Dim sFormName As String
        If lFormularNr >= 0 Then
            ' lFormularNr ist der Vorgabewert
            sFormName = Path.Combine(lpath, OldForm.GetTVPFormName(wc.ProgMode2Kennzeichen, lPoolId, lFormularNr, False, 0))
            ' With a given number, old page files are removed only when the first page file of
            ' that number already exists.
            If File.Exists(sFormName) Then
                ' Pool lFromularNr zunächst vollständig löschen
                For Each formFile As String In Directory.GetFiles(Left(sFormName, Len(sFormName) - 1) & "?")
                    File.Delete(formFile)
                Next
            End If
        Else
            lFormularNr = -1
            ' startFormularNr holds -1, the value returned when the search runs out of numbers.
            startFormularNr = lFormularNr
            lFormularNr = 0
            Do
                ' Example: files for numbers 0 and 1 exist and 2 does not, so the loop stops with
                ' lFormularNr = 2.
                sFormName = Path.Combine(lpath, OldForm.GetTVPFormName(wc.ProgMode2Kennzeichen, lPoolId, lFormularNr, False, 0))
                If Not File.Exists(sFormName) Then
                    Exit Do
                End If
                lFormularNr += 1
                ' Only numbers 0 to 999 are tried; if all of them are taken, nothing is written
                ' and -1 is returned.
                If lFormularNr > 999 Then
                    ' exit function
                    Return startFormularNr
                End If
            Loop While True

        End If

        ' Makes sure the IMS/FRM folder exists before page files are written into it.
        RARuntime.Instance.RACreatePath(lpath)

        ' Uses the culture's ANSI code page and writes "*" for any character the code page cannot
        ' represent, both when encoding and decoding.
        Dim teNoSpecial As Encoding = Encoding.GetEncoding(My.Application.Culture.TextInfo.ANSICodePage,
                                                           New EncoderReplacementFallback("*"), New DecoderReplacementFallback("*"))
        ' Output whole Form.
        Using cmd As DbCommand = Helper.CommandBuilder.CreateSelectCommand(connMasterDB, TBLFORMULARE, Nothing,
                                                                           New Helper.CommandParameter() {New Helper.CommandParameter("MaskenGUID", Maske.MaskenGUID)}, 0, "", False)
            Using reader As DbDataReader = cmd.ExecuteReader()

                ' When the form table has no rows for this GUID, no page is written, but the
                ' chosen number is still returned.
                If reader.HasRows Then

                    While reader.Read()
                        ' GetValues copies at most the first four columns into this array, so the
                        ' ordinals of lSeite, Buffer and CreationDate must fall below four.
                        Dim okArray(3) As Object
                        reader.GetValues(okArray)

                        ' Each row is one page; its lSeite value selects the page file name for
                        ' the same form number.
                        sFormName = StringExtensions.CombinePath(lpath, OldForm.GetTVPFormName(wc.ProgMode2Kennzeichen, lPoolId, lFormularNr, False, CInt(okArray(reader.GetOrdinal("lSeite")))))

                        ' Da der Form-File über mehrere Zeilen gehen kann, muss jeder Eintrag mit einem ANSI konvertiert werden.
                        File.WriteAllText(sFormName, CType(okArray(reader.GetOrdinal("Buffer")), String), teNoSpecial)

                        ' The page file takes the creation date stored in the template row instead
                        ' of the time it was written.
                        File.SetCreationTime(sFormName, CDate(okArray(reader.GetOrdinal("CreationDate"))))
                    End While
                End If
            End Using
        End Using

        Return lFormularNr
    End Function

    ''' <summary>
    ''' Merges the template pool's variables into the destination pool and then updates used flags
    ''' and new-variable entries for newMaskID. The template pool is chosen by tplMaske.PoolId, not
    ''' by the destination id.
    ''' </summary>
    Private Sub _CopyVariables(wc As WDMClass, connMasterDB As DbConnection, destinationPoolId As Integer, tplMaske As IWDMMaske, newMaskID As Integer)

        ' Loads the destination pool's variables into wc.Daten; the merge below reads and changes
        ' that collection.
        wc.GetDaten(destinationPoolId, "")
        Using cmd As DbCommand = Helper.CommandBuilder.CreateSelectCommand(connMasterDB, wc._DataProvider.TBLVARS, Nothing,
                                                                           New Helper.CommandParameter() {New Helper.CommandParameter("lPoolId", tplMaske.PoolId)}, 0, "", False)

            Using reader As DbDataReader = cmd.ExecuteReader()
                If reader.HasRows Then
                    Dim varName As String
                    Dim varRemark As String

                    While reader.Read()
                        ' sName, lTyp, sBeschreibung
                        varName = CStr(reader("sName"))
                        Dim varTyp As WDMDatenClass.VARTYPES = CType(CInt(reader("lTyp")), WDMDatenClass.VARTYPES)
                        varRemark = CStr(reader("sBeschreibung"))

                        If Not wc.Daten.ContainsKey(varName) Then
                            ' A variable missing from the destination is added with the template's
                            ' remark and type, an empty value and status UNKNOWN.
                            wc.Daten.AdminAdd(varName, varRemark, varTyp, String.Empty, VARSTAT.UNKNOWN)
                        Else
                            ' Variable exists (merge with template from database):
                            ' Adjust the type and remark from the database to the existing variable
                            ' Type
                            If wc.Daten(varName).VarTyp <> varTyp AndAlso wc.Daten(varName).VarTyp = WDMDatenClass.VARTYPES.VAR_UNDEFINED Then
                                wc.Daten(varName).AdminVarTyp = varTyp
                            End If
                            ' Remark
                            If wc.Daten(varName).Beschreibung <> varRemark AndAlso wc.Daten(varName).Name = wc.Daten(varName).Beschreibung Then
                                wc.Daten(varName).AdminBeschreibung = varRemark
                            End If
                        End If
                    End While
                End If
            End Using
        End Using
        ' used-status setzen
        _MarkUsedVars(wc, tplMaske)

        ' admin_add variables
        wc.AdminAddNewVars(newMaskID)
    End Sub

    ''' <summary>
    ''' Copies all given mask to the given pool. Note that you have to register the OLEDB-Registry-Entries separately.
    ''' </summary>
    ''' <param name="wc">The WDMClass where to apply the selected templates</param>
    ''' <param name="templates">The masks to import</param>
    Public Sub AdminCopyTemplates(wc As WDMClass, templates As IEnumerable(Of IWDMMaske), destinationPoolId As Integer)


        ' Ziel-Pool muss existieren
        If wc.PoolList(destinationPoolId) Is Nothing Then
            ' Checked before the template database is opened, so an unknown pool id copies
            ' nothing.
            Throw New TVMDatenGeneralException($"Pool mit der ID {destinationPoolId} existiert nicht")
        End If
        Dim hukConversionNeeded As Boolean
        ' Quell-Pool
        Using connMasterDB As DbConnection = wc._DataProvider.GetConnection(_DBConnectionString, False)
            ' Ziel-Pool muss gefüllt sein
            Dim templateProgress As New Progress With {.Minimum = 0, .Maximum = templates.Count, .Value = 0}
            Dim eventArgs As New MaskEventArgs With {.MaskProgress = templateProgress}
            For Each tplMaske As IWDMMaske In templates

                eventArgs.Mask = tplMaske
                ' Raised before each copy; Value is still the count of masks already passed, so
                ' the first event shows 0.
                RaiseEvent CopyingMask(Me, eventArgs)
                templateProgress.Value += 1
                If eventArgs.Cancel Then
                    Dim t As Type
                    Dim ctor As Reflection.ConstructorInfo

                    ' Cancel with an exception stops the whole import. Without a parameterless
                    ' constructor, the message and inner exception are wrapped in
                    ' TVMDatenGeneralException; otherwise a new instance of the same type is built
                    ' from them.
                    If eventArgs.ExceptionToThrow IsNot Nothing Then
                        t = eventArgs.ExceptionToThrow.[GetType]()
                        ctor = t.GetConstructor(New Type() {})
                        If ctor Is Nothing Then
                            Throw New TVMDatenGeneralException(eventArgs.ExceptionToThrow.Message, eventArgs.ExceptionToThrow.InnerException)
                        Else
                            Throw DirectCast(Activator.CreateInstance(t, eventArgs.ExceptionToThrow.Message, eventArgs.ExceptionToThrow.InnerException), Exception)
                        End If
                    End If
                    ' Cancel without an exception skips only this mask.
                    Continue For
                End If

                Dim newMaskId As Integer
                ' Kopfdatensatz kopieren
                newMaskId = _CopyMaskAndFiles(wc, connMasterDB, destinationPoolId, tplMaske)

                ' A result of 0 means the name clash was cancelled in _CopyMaskAndFiles, so no
                ' variables are merged.
                If newMaskId > 0 Then
                    _CopyVariables(wc, connMasterDB, destinationPoolId, tplMaske, newMaskId)
                End If

                ' Set even when newMaskId is 0, as long as the mask was not skipped through
                ' CopyingMask.
                If tplMaske.MaskenGUID = PredefinedFormGuids.GuidString_HUK Then
                    hukConversionNeeded = True
                End If
            Next
            ' A final event after the loop carries the progress at Maximum and the last mask
            ' handled, or no mask if templates was empty.
            RaiseEvent CopyingMask(Me, eventArgs)

            If hukConversionNeeded Then
                ' Runs once after all masks, while the template connection is still open.
                HUKConvert(wc)
            End If
        End Using
    End Sub

    ''' <summary>
    ''' For every record of the HUK mask's pool, fills empty SCHILD and BES_JN values from other
    ''' variables, and saves only the records it changed. It returns without work when the mask or
    ''' its records are missing.
    ''' </summary>
    Friend Sub HUKConvert(wc As WDMClass)
        Dim maske As WDMMaskenClass = wc.Masken.MaskeByGUID(PredefinedFormGuids.GuidString_HUK)
        If maske Is Nothing Then Exit Sub
        Dim akten As IEnumerable(Of String) = wc.GetAllAkten(maske.PoolId, "", "")
        If akten Is Nothing OrElse Not akten.Any() Then Exit Sub

        Dim p As New Progress With {.Minimum = 0, .Maximum = akten.Count, .Value = 0}

        Dim firstSchild As WDMDatenClass
        Dim isChanged As Boolean
        Dim besjn As WDMDatenClass
        Dim bespers As WDMDatenClass
        For Each s In akten
            ' Raised before the increment, so the first event shows 0; the event after the loop
            ' reports the final count.
            RaiseEvent CopyingMaskSubProgress(Me, p)
            p.Value += 1
            wc.GetDaten(maske.PoolId, s)
            isChanged = False
            'Schilder
            firstSchild = Nothing
            ' Only an existing but empty SCHILD is filled; a SCHILD that already has a value is
            ' left alone.
            If wc.Daten.TryGetValue("SCHILD", firstSchild) AndAlso String.IsNullOrEmpty(firstSchild.Value) Then
                Dim schilder As New List(Of WDMDatenClass)(21)
                For i = 0 To 20
                    Dim temp As WDMDatenClass = Nothing
                    If wc.Daten.TryGetValue($"SCHILD{i}", temp) AndAlso Not String.IsNullOrEmpty(temp.Value) Then
                        schilder.Add(temp)
                    End If
                Next
                ' Example: SCHILD0 = "AB " and SCHILD3 = " 12" give "AB 12"; empty SCHILD0 to
                ' SCHILD20 values are left out.
                Dim newSchild As String = String.Join(" ", schilder.Select(Function(item) item.Value.Trim()))
                ' If every part trims to nothing, the joined string is empty and SCHILD stays
                ' unchanged.
                If Not String.IsNullOrEmpty(newSchild) Then
                    firstSchild.Value = newSchild
                    isChanged = True
                End If
            End If

            'Bes_JN
            besjn = Nothing
            bespers = Nothing
            ' An empty BES_JN becomes "Ja" when BES-PERS has a value; BES-PERS itself is not
            ' changed.
            If wc.Daten.TryGetValue("BES_JN", besjn) AndAlso String.IsNullOrEmpty(besjn.Value) Then
                If wc.Daten.TryGetValue("BES-PERS", bespers) AndAlso Not String.IsNullOrEmpty(bespers.Value) Then
                    besjn.Value = "Ja"
                    isChanged = True
                End If
            End If
            If isChanged Then
                wc.SaveDaten()
            End If
        Next
        RaiseEvent CopyingMaskSubProgress(Me, p)

    End Sub

    Private ReadOnly Property _DBConnectionString() As String
        Get
            ' Jet connection string built from the template file name and the password constant;
            ' _ReadFromTemplateDB and AdminCopyTemplates both open the template database through
            ' it.
            Return "Provider=" + JETPROVIDER + ";" + "Data Source=" + TemplateDatabaseFilename + ";" & "Jet OLEDB:Database Password=" + MASTERPWD + ";"
        End Get
    End Property

    ''' <summary>
    ''' Copies mask header and files to the given pool.
    ''' </summary>
    ''' <param name="wc">The WDMClass object to which the selected masks will be applied.</param>
    ''' <param name="connMasterDB">The connection to the template database</param>
    ''' <param name="destinationPoolId">The pool id where to save the selected masks.</param>
    ''' <param name="tplMaske">The mask to be imported.</param>
    ''' <returns>The id of the mask in the destination pool.</returns>
    Private Function _CopyMaskAndFiles(wc As WDMClass, connMasterDB As DbConnection, destinationPoolId As Integer, tplMaske As IWDMMaske) As Integer
        Dim newMaskId As Integer = 0

        Dim maskGuid As New Guid(tplMaske.MaskenGUID)
        Dim guidString As String = maskGuid.ToString("B")
        ' An existing mask is found by its GUID in braced form, ignoring case, so a repeated
        ' import updates that mask instead of adding a second one.
        Dim maske As WDMMaskenClass = wc.Masken.Values.FirstOrDefault(Function(item) String.Equals(item.MaskenGUID, guidString, StringComparison.OrdinalIgnoreCase))
        Dim newMaskenText As Integer
        If maske Is Nothing Then
            ' Stored as the new mask's initial text; it stays only if neither a text nor a form
            ' number is written below.
            Dim maskenText As String = "Fehler beim Importieren der Maske"
            If wc.Masken.ContainsKey(tplMaske.Name) Then
                Dim eventProperties As New MaskEventArgs With {.Mask = tplMaske}
                ' Raised again after each handler call until no mask in wc carries tplMaske.Name.
                ' A handler must free the name or set Cancel, or the loop goes on.
                Do
                    RaiseEvent MaskNameAlreadyExists(Me, eventProperties)
                    If eventProperties.Cancel Then
                        If eventProperties.ExceptionToThrow IsNot Nothing Then
                            Dim t As Type = eventProperties.ExceptionToThrow.GetType()
                            Dim ctor As Reflection.ConstructorInfo = t.GetConstructor(New Type() {})
                            If ctor Is Nothing Then
                                Throw New TVMDatenGeneralException(eventProperties.ExceptionToThrow.Message, eventProperties.ExceptionToThrow.InnerException)
                            Else
                                Throw DirectCast(Activator.CreateInstance(t, eventProperties.ExceptionToThrow.Message, eventProperties.ExceptionToThrow.InnerException), Exception)
                            End If
                        Else
                            ' Cancel without an exception skips this mask; AdminCopyTemplates then
                            ' copies no variables for it.
                            Return 0
                        End If
                    End If
                Loop While wc.Masken.ContainsKey(tplMaske.Name)
            End If

            newMaskId = wc.AdminAddMaske(tplMaske.Name, destinationPoolId, tplMaske.Beschreibung, tplMaske.IsText, maskenText, maskGuid)
            ' -1 makes _GetFormular search for a free form number.
            newMaskenText = -1
        Else
            newMaskId = maske.MaskenId
            ' An existing form mask stores its form number as text; -1 is the fallback passed in.
            ' Example: text "12" makes form 12 be rewritten, while text that gives -1 leads to a
            ' search for a new number.
            newMaskenText = maske.MaskenText.RAToInteger(-1)
        End If

        If tplMaske.IsText Then
            ' Text - Maske
            wc.AdminMaskenText(newMaskId) = tplMaske.MaskenText
        Else
            ' Formulare content
            newMaskenText = _GetFormular(wc, connMasterDB, tplMaske, destinationPoolId, newMaskenText)
            ' A negative result means no form number was available, and the mask text is left as
            ' it was.
            If newMaskenText >= 0 Then
                wc.AdminMaskenText(newMaskId) = newMaskenText.ToString()
            End If
        End If
        ' Status, publisher and change date come from the template for both new and existing
        ' masks.
        wc.AdminWriteMaskenFields(newMaskId, maskGuid, tplMaske.Status, tplMaske.Publisher, tplMaske.LastChanged)

        Return newMaskId

    End Function

    ''' <summary>
    ''' Shared by both events. Cancel together with ExceptionToThrow aborts the import with that
    ''' exception, Cancel alone skips the mask, and MaskProgress is set only for CopyingMask.
    ''' </summary>
    Public Class MaskEventArgs
        Inherits CancelEventArgs
        Public Property Mask As IWDMMaske
        Public Property ExceptionToThrow As Exception
        Public Property MaskProgress As Progress
    End Class
    ''' <summary>
    ''' Raised repeatedly while a new mask's name is already taken in the destination.
    ''' </summary>
    Public Event MaskNameAlreadyExists As EventHandler(Of MaskEventArgs)

    Public Event CopyingMask As EventHandler(Of MaskEventArgs)

    ''' <summary>
    ''' Reports progress over the records of the HUK conversion.
    ''' </summary>
    Public Event CopyingMaskSubProgress As EventHandler(Of Progress)

    ''' <summary>
    ''' Lists template database files in DAT/IMS/MDB/TEMPLATE; the file pattern depends on licence
    ''' and conversion state.
    ''' </summary>
    Public Shared Function GetDBTemplateFiles() As IEnumerable(Of String)
        ' IMS-Templates in verzeichnis DAT/IMS/MDB/template A*_X.TPL
        Dim templatePathDB As String = Path.Combine(RARuntime.Instance.RAPlatz.sDatPath, "IMS", "MDB", "TEMPLATE")

        Dim bWPlus As Boolean = False
        ' bWPlus is set only when RAlLizenz2001 is 2 and module 69 is licensed, and then either
        ' module 67 is licensed or the iWDMklassen conversion has been done.
        If RARuntime.Instance.RAlLizenz2001 = 2 AndAlso RARuntime.Instance.RAb_ModulIstLizenziert(69) Then
            If RARuntime.Instance.RAb_ModulIstLizenziert(67) Then
                'immer X
                bWPlus = True
            ElseIf RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.iWDMklassen) Then
                'enthält bereits WD/Verwertung konvertierte Masken
                bWPlus = True

            End If
        End If
        Dim mask As String
        ' Once SteuerdateienNeu is reached, only *_X.TPL or *_S.TPL files match; before that every
        ' *.TPL file is returned.
        If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.SteuerdateienNeu) Then
            If bWPlus Then
                mask = "*_X.TPL"
            Else
                mask = "*_S.TPL"
            End If
        Else
            mask = "*.TPL"
        End If
        Return Directory.GetFiles(templatePathDB, mask)
    End Function
    Private _TemplateDatabaseFilename As String
    Public ReadOnly Property TemplateDatabaseFilename As String
        Get
            Return _TemplateDatabaseFilename
        End Get
    End Property
    Public Property PoolTemplates As IDictionary(Of Integer, IWDMPool)

    Public Property MaskTemplates As IEnumerable(Of IWDMMaske)

    ''' <summary>
    ''' Clears AdminUsed on every variable of wdm, then sets it for each name the template reports;
    ''' names with no variable in wdm are ignored.
    ''' </summary>
    Private Sub _MarkUsedVars(wdm As WDMClass, maske As IWDMMaske)

        Dim myvar As WDMDatenClass = Nothing
        For Each myvar In wdm.Daten.Values
            myvar.AdminUsed = False
        Next
        For Each s As String In maske.GetAllVariableNamesFromTemplate(wdm)
            If wdm.Daten.TryGetValue(s, myvar) Then
                myvar.AdminUsed = True
            End If
        Next
    End Sub

    ''' <summary>
    ''' Collects the distinct names written between angle brackets in a mask text. The lazy match
    ''' stops at the first "&gt;", and "." does not cross a line break. Example: "&lt;NAME&gt; &lt;
    ''' NAME &gt; &lt;ORT&gt;" gives NAME and ORT.
    ''' </summary>
    Friend Shared Function _GetVariablesFromMask(sMaskenText As String) As IEnumerable(Of String)
        Dim regex As New System.Text.RegularExpressions.Regex("<(?'variable'.*?)>")

        Return (From item In regex.Matches(sMaskenText).Cast(Of Object)
           Select CType(item, Text.RegularExpressions.Match).Result("${variable}").Trim()).Distinct().ToArray()
    End Function
End Class
