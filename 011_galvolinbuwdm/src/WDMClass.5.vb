' Loads and maintains variable data for case files (AktenNr) kept in pool databases, all held in
' the shared Daten collection. The pool's variable definitions and the virtual descriptors from
' colWDMVars are registered in Daten first, so that _GetData_ReadForAkte can look up each entry's
' type when it fills in stored values. The mbDataRead flag, set while values are read, lets
' CopyDaten tell whether a file number had any data. DatenExist searches one pool or every pool,
' and DeleteDaten lets event handlers veto a deletion before removing data for one or more file
' numbers.
Imports galvolin.bu.wdm.Helper

Partial Public Class WDMClass

    ''' <summary>
    ''' Reads the stored value rows for one file number and applies them to the matching Daten
    ''' entries. It returns without a query when the pool id is not positive or the file number is
    ''' empty; the filter is the pool's where list plus AktenNr.
    ''' </summary>
    Private Sub _GetData_ReadForAkte(ByVal lPoolId As Integer, ByVal sAktenNr As String, ByVal connPoolDB As System.Data.Common.DbConnection)
        If lPoolId <= 0 OrElse String.IsNullOrEmpty(sAktenNr) Then Return

        Dim commandParameterList As List(Of CommandParameter) = _CreateWhereCommandParameterList(lPoolId, True)
        commandParameterList.Add(New CommandParameter("AktenNr", sAktenNr))

        Using connCommand As System.Data.Common.DbCommand = CommandBuilder.CreateSelectCommand(connPoolDB, _DataProvider.TBLDATEN, commandParameterList, "", False)
            Using ReadCom As System.Data.Common.DbDataReader = connCommand.ExecuteReader()
                If ReadCom.HasRows Then
                    While ReadCom.Read()
                        With ReadCom
                            Dim sVarName As String = .Item("sName").ToString()

                            ' Only rows whose name starts with VARPREFIX count, and the key in
                            ' Daten is the name with that prefix cut off. mbDataRead becomes true
                            ' on the first such row, whatever its value, and callers use it as the
                            ' signal that the file has data.
                            If Left(sVarName, Len(VARPREFIX)) = VARPREFIX Then
                                mbDataRead = True

                                Dim wVar As WDMDatenClass
                                If Daten.ContainsKey(Mid$(sVarName, Len(VARPREFIX) + 1)) Then
                                    wVar = Daten(Mid$(sVarName, Len(VARPREFIX) + 1))
                                Else
                                    wVar = New WDMDatenClass()
                                End If

                                Dim sValue As String = .Item("Value").ToString()
                                ' Amounts stored without a space get a currency suffix, so
                                ' "150.00" becomes "150.00 DEM", while "150.00 EUR" and empty
                                ' values stay unchanged. The check uses the VarTyp of the found
                                ' entry, which is why definitions must be loaded into Daten before
                                ' values are read.
                                If wVar.VarTyp = WDMDatenClass.VARTYPES.VAR_BETRAG Then
                                    If Len(sValue) > 0 AndAlso InStr(sValue, " ") = 0 Then
                                        sValue &= " DEM"
                                    End If
                                End If

                                wVar.Value = sValue
                            End If
                        End With
                    End While
                End If
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Registers the pool's variable definitions from the vars table as Daten entries with empty
    ''' values; a pool id of 0 skips the query. The lPoolId parameter is passed only when mbSQL is
    ''' set, otherwise no parameters are given.
    ''' </summary>
    Private Sub _GetDaten_ReadPoolVars(ByVal lPoolId As Integer, ByVal connPoolDB As System.Data.Common.DbConnection)
        If lPoolId = 0 Then Return

        Dim pParams() As CommandParameter = Nothing
        If mbSQL Then
            pParams = New CommandParameter() {New CommandParameter("lPoolId", lPoolId)}
        End If

        Using connCommand As System.Data.Common.DbCommand = CommandBuilder.CreateSelectCommand(connPoolDB, _DataProvider.TBLVARS, pParams, "", False)

            ' The chosen ORDER BY is appended to the generated SQL and decides the order in which
            ' entries are added to Daten; any other mVNSortOrder value leaves the rows unsorted.
            Select Case mVNSortOrder
                Case eVARNAMESORTORDER.VNSORT_BY_NAME_ASC : connCommand.CommandText &= " ORDER BY [sName] ASC"
                Case eVARNAMESORTORDER.VNSORT_BY_NAME_DESC : connCommand.CommandText &= " ORDER BY [sName] DESC"
                Case eVARNAMESORTORDER.VNSORT_BY_LEN_ASC : connCommand.CommandText &= " ORDER BY Len([sName]) ASC"
                Case eVARNAMESORTORDER.VNSORT_BY_LEN_DESC : connCommand.CommandText &= " ORDER BY Len([sName]) DESC"
            End Select

            Using ReadCom As System.Data.Common.DbDataReader = connCommand.ExecuteReader()
                If (ReadCom IsNot Nothing) AndAlso ReadCom.HasRows Then
                    While ReadCom.Read
                        Dim sName As String = ReadCom("sName").ToString.Trim
                        Dim sNameUC As String = sName.ToUpper()
                        ' Names are matched in upper case, so the stored spelling does not matter
                        ' for the protected list, but the Daten key keeps the trimmed original
                        ' spelling.
                        Select Case sNameUC
                            Case "RAA$SMAN!SPARTE",
                                 "RAA$SMAN!LAND",
                                 "RAA$SMAN!HPF",
                                 "RAA$SMAN!HPF.FAX",
                                 "RAA$SMAN!HPF.MAIL",
                                 "RAA$SMAN!TK",
                                 "RAA$SMAN!TK.FAX",
                                 "RAA$SMAN!TK.MAIL",
                                 "RAA$SMAN!VK",
                                 "RAA$SMAN!VK.FAX",
                                 "RAA$SMAN!VK.MAIL",
                                 "RAA$RSMAN!RSV",
                                 "RAA$RSMAN!RSV.FAX",
                                 "RAA$RSMAN!RSV.MAIL",
                                 "RAA$SMAN!HPF.SCHEINNR",
                                 "RAA$SMAN!TK.SCHEINNR",
                                 "RAA$SMAN!VK.SCHEINNR",
                                 "RAA$RSMAN!RSV.SCHEINNR",
                                 "RAA$SMAN!HPF.AKTKZ",
                                 "RAA$SMAN!TK.AKTKZ",
                                 "RAA$SMAN!VK.AKTKZ",
                                 "RAA$RSMAN!RSV.AKTKZ",
                                 "RAA$SMAN!SONSTKFZVERS",
                                 "RAA$SMAN!SONSTKFZVERS.SCHEINNR",
                                 "RAA$SMAN!SONSTKFZVERS.AKTKZ",
                                 "RAA$SMAN!SONSTKFZVERS.FAX",
                                 "RAA$SMAN!SONSTKFZVERS.MAIL"
                                ' An existing key is left untouched, so the first definition read
                                ' wins and later duplicates are ignored.
                                If (Not Daten.ContainsKey(sName)) Then
                                    Daten.Add(sName, ReadCom("sBeschreibung").ToString.Trim, CInt(ReadCom("lTyp")), "", VARSTAT.WDMVARDELPROTECT)
                                End If
                            Case Else
                                If (Not Daten.ContainsKey(sName)) Then
                                    Daten.Add(sName, ReadCom("sBeschreibung").ToString.Trim, CInt(ReadCom("lTyp")), "", VARSTAT.UNKNOWN)
                                End If
                        End Select

                    End While
                End If
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Adds each descriptor from colWDMVars to Daten, choosing the variable type from the name and
    ''' marking most entries as virtual WDM variables.
    ''' </summary>
    Private Sub _GetDaten_AddVirtualVars()
        For Each item As clsVarDesc In colWDMVars
            Dim varname As String = item.sName.ToUpper()
            Select Case varname
                Case "RAA$VORSTEUER" : Daten.Add(item.sName, item.sBeschreibung, WDMDatenClass.VARTYPES.VAR_CHECKBOX, "", VARSTAT.WDMVAR Or VARSTAT.VIRTUAL)
                Case "RAW$AKTDATUM" : Daten.Add(item.sName, item.sBeschreibung, WDMDatenClass.VARTYPES.VAR_DATUM, "", VARSTAT.WDMVAR Or VARSTAT.VIRTUAL)
                ' For these protected names a definition already read from the pool keeps its type
                ' and status and only gets the descriptor's description. Otherwise the name is
                ' added as a text variable with WDMVARDELPROTECT and without the VIRTUAL flag.
                Case "RAA$SMAN!SPARTE",
                     "RAA$SMAN!LAND",
                     "RAA$SMAN!HPF",
                     "RAA$SMAN!HPF.FAX",
                     "RAA$SMAN!HPF.MAIL",
                     "RAA$SMAN!TK",
                     "RAA$SMAN!TK.FAX",
                     "RAA$SMAN!TK.MAIL",
                     "RAA$SMAN!VK",
                     "RAA$SMAN!VK.FAX",
                     "RAA$SMAN!VK.MAIL",
                     "RAA$RSMAN!RSV",
                     "RAA$RSMAN!RSV.FAX",
                     "RAA$RSMAN!RSV.MAIL",
                     "RAA$SMAN!HPF.SCHEINNR",
                     "RAA$SMAN!TK.SCHEINNR",
                     "RAA$SMAN!VK.SCHEINNR",
                     "RAA$RSMAN!RSV.SCHEINNR",
                     "RAA$SMAN!HPF.AKTKZ",
                     "RAA$SMAN!TK.AKTKZ",
                     "RAA$SMAN!VK.AKTKZ",
                     "RAA$RSMAN!RSV.AKTKZ",
                     "RAA$SMAN!SONSTKFZVERS",
                     "RAA$SMAN!SONSTKFZVERS.SCHEINNR",
                     "RAA$SMAN!SONSTKFZVERS.AKTKZ",
                     "RAA$SMAN!SONSTKFZVERS.FAX",
                     "RAA$SMAN!SONSTKFZVERS.MAIL"
                    If (Not Daten.ContainsKey(item.sName)) Then
                        Daten.Add(item.sName, item.sBeschreibung, WDMDatenClass.VARTYPES.VAR_TEXT, "", VARSTAT.WDMVARDELPROTECT)
                    Else
                        Daten.Item(item.sName).Beschreibung = item.sBeschreibung
                    End If
                Case Else
                    ' The type comes from the case-sensitive suffix after the last dot. For
                    ' example, "Kunde.Adressnummer" becomes an address, "Fahrzeug.Vorsteuer" a
                    ' checkbox, "Kunde.Name" text, and a name without a dot is also text.
                    Dim pPos As Integer = InStrRev(item.sName, ".")
                    If pPos > 0 Then
                        Select Case Mid$(item.sName, pPos + 1)
                            Case "Adressnummer"
                                Daten.Add(item.sName, item.sBeschreibung, WDMDatenClass.VARTYPES.VAR_ADRESSE, "", VARSTAT.WDMVAR Or VARSTAT.VIRTUAL)
                            Case "Vorsteuer", "Selbstbeteiligung", "HatSelbstbeteiligung", "IstImHandelRegister"
                                Daten.Add(item.sName, item.sBeschreibung, WDMDatenClass.VARTYPES.VAR_CHECKBOX, "", VARSTAT.WDMVAR Or VARSTAT.VIRTUAL)
                            Case Else
                                Daten.Add(item.sName, item.sBeschreibung, WDMDatenClass.VARTYPES.VAR_TEXT, "", VARSTAT.WDMVAR Or VARSTAT.VIRTUAL)
                        End Select
                    Else
                        Daten.Add(item.sName, item.sBeschreibung, WDMDatenClass.VARTYPES.VAR_TEXT, "", VARSTAT.WDMVAR Or VARSTAT.VIRTUAL)
                    End If
            End Select
        Next

    End Sub
    ''' <summary>
    ''' Copies all data of one file number to another and returns 0 when nothing was copied or there
    ''' is no licence, 1 when the target was new, and 2 when target data already existed and was
    ''' replaced or removed. The target is loaded first only to record whether it had data; the
    ''' second GetDaten leaves the source in Daten and sets mbDataRead for the source.
    ''' </summary>
    Public Function CopyDaten(ByVal lPoolId As Integer, ByVal sQuellAktenNr As String, ByVal sZielAktenNr As String) As Integer
        If Not mbLicence Then Return 0

        GetDaten(lPoolId, sZielAktenNr)
        Dim bZielExist As Boolean = mbDataRead
        GetDaten(lPoolId, sQuellAktenNr)
        If mbDataRead Then
            ' Relabelling the loaded source data with the target number before saving writes the
            ' source values under the target file.
            Daten.AktenNr = sZielAktenNr
            SaveDaten()
            If bZielExist Then
                Return 2
            Else
                Return 1
            End If
        Else
            ' If the source is empty but the target had data, the target is deleted so that it
            ' ends up as empty as the source.
            If bZielExist Then
                DeleteDaten(lPoolId, sZielAktenNr)
                Return 2
            Else
                Return 0
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns whether any data exists for the file number. A pool id of 0 loads PoolList if needed
    ''' and checks pools one by one, stopping at the first hit.
    ''' </summary>
    Public Function DatenExist(ByVal lPoolId As Integer, ByVal sAktenNr As String) As Boolean
        Dim bExist As Boolean = False
        If Not mbLicence Then Return bExist

        CheckInit()

        If lPoolId = 0 Then
            If PoolList Is Nothing Then
                RefreshMaskenList(True)
            End If

            For Each Pool As WDMPoolClass In PoolList.Values
                bExist = DatenExist2(Pool.PoolId, sAktenNr)
                If bExist Then Exit For
            Next
        Else
            bExist = DatenExist2(lPoolId, sAktenNr)
        End If
        Return bExist
    End Function
    ''' <summary>
    ''' Checks a single pool by selecting only the AktenNr column for the file number; any returned
    ''' row means the data exists. msDBName holds the pool's database name only while the query runs
    ''' and is cleared in Finally, so later calls start with it empty.
    ''' </summary>
    Private Function DatenExist2(ByVal lPoolId As Integer, sAktenNr As String) As Boolean
        Dim bExist As Boolean = False
        msDBName = String.Empty
        Try
            msDBName = Me(lPoolId, 0)
            Using connDb As System.Data.Common.DbConnection = _DataProvider.GetConnection(_DataProvider.GetPoolConnectionString(lPoolId))
                Dim commandParameterList As List(Of CommandParameter) = _CreateWhereCommandParameterList(lPoolId, False)
                commandParameterList.Add(New CommandParameter("AktenNr", sAktenNr))

                Using connCommand As System.Data.Common.DbCommand =
                    CommandBuilder.CreateSelectCommand(connDb, _DataProvider.TBLDATEN, {"AktenNr"}, commandParameterList, 1)

                    Using ReadCom As System.Data.Common.DbDataReader = connCommand.ExecuteReader()
                        If ReadCom.HasRows Then
                            bExist = True
                        End If
                    End Using
                End Using
            End Using

        Catch ex As Exception
            ' The error is logged and then handed to ThrowException; if that returns, the method
            ' reports False.
            _Tracer.LogErr(ex)
            ThrowException(ex, "DatenExist2")
        Finally
            msDBName = String.Empty
        End Try
        Return bExist
    End Function

    ''' <summary>
    ''' Deletes data for one or more file numbers separated by semicolons, with empty segments
    ''' dropped, so "A1;;B2;" becomes A1 and B2. The result is whatever _DeleteDaten returns, or 0
    ''' when there is no licence, the pool id is not positive, or the deletion is cancelled.
    ''' </summary>
    Public Function DeleteDaten(ByVal lPoolId As Integer, ByVal sAktenNr As String) As Integer
        _Tracer.funcIn("PoolId={0}, sAktenNrOderAdressNummer={1}", lPoolId, String.Join(";", sAktenNr))
        msDBName = String.Empty

        Dim result As Integer = 0

        If mbLicence AndAlso lPoolId > 0 Then

            Dim Cancel As Boolean = False
            ' Handlers receive the unsplit string and can set Cancel to True to stop the deletion
            ' before anything is removed.
            RaiseEvent QueryDeleteDaten(lPoolId, sAktenNr, Cancel)

            Dim sAkten() As String = sAktenNr.Split(";"c)
            Dim sAktenNrArray() As String = (From sOneAkte As String In sAkten Where Not String.IsNullOrEmpty(sOneAkte)).ToArray()

            If Not Cancel Then
                Try
                    result = _DeleteDaten(lPoolId, sAktenNrArray)

                Catch ex As Exception
                    _Tracer.LogErr(ex)
                    ThrowException(ex, "DeleteDaten", Nothing)
                Finally
                    ' msDBName is cleared whether or not the deletion succeeded.
                    msDBName = String.Empty
                End Try

            Else
                _Tracer.funcOut("Canceled")
            End If
        End If

        _Tracer.funcOut()
        Return result
    End Function

End Class
