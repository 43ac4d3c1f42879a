' Writes address history rows into the SQL Server table tblAdressenHistorie and switches the
' address connection to another data pool. SaveAdressHistorieMSSQL copies each remaining row of a
' caller's recordset through the shared connection m_adoconAdressen. AlternativerDatenpool opens
' or creates a database on that same connection, so the database a later save writes to is the one
' last opened there.
Imports System.Reflection
Imports ADODB
Imports Selvolio.Adressen.Shared

Partial Friend Class MSSQLAdressen


#Region "Neues für SQL"

    ''' <summary>
    ''' FÜR ADRESSEN IN SQL:
    ''' Übertrag der Historiendaten aus dem übergebenen Recordset in die Tabelle tblAdressenHistorie am SQL-Server
    ''' </summary>
    Public Function SaveAdressHistorieMSSQL(ByVal sAdressNummer As String,
                                    ByVal adorsHistorie As ADODB.Recordset) As Boolean

        Dim adorsHisChanger As New ADODB.Recordset

        Try

            ' The cursor is client-side keyset with optimistic locking so the recordset can be
            ' updated. TOP 1 fetches at most one existing row, because AddNew only needs the
            ' column layout. The -1 arguments to Open leave the cursor and lock types set here in
            ' force.
            With adorsHisChanger
                .ActiveConnection = m_adoconAdressen
                .LockType = LockTypeEnum.adLockOptimistic
                .CursorLocation = CursorLocationEnum.adUseClient
                .CursorType = CursorTypeEnum.adOpenKeyset


                'nur 1 Satz
                .Open("SELECT TOP 1 * from tblAdressenHistorie",
                      Missing.Value,
                      CType(-1, CursorTypeEnum),
                      CType(-1, LockTypeEnum), -1)

                ' Reading starts at the caller's current position without MoveFirst and leaves
                ' adorsHistorie at EOF. An empty recordset adds nothing and still returns True.
                While Not adorsHistorie.EOF

                    .AddNew(Missing.Value, Missing.Value)

                    ' GUIDZurAdresse is called again for every row, each time with the same
                    ' address number.
                    .Fields("GUIDAdresse").Value = GUIDZurAdresse(sAdressNummer)
                    .Fields("sStraße").Value = adorsHistorie.Fields("sStrasse")
                    .Fields("sLänderkennzeichen").Value = adorsHistorie.Fields("sLKZ")
                    .Fields("sPLZ").Value = adorsHistorie.Fields("splz")
                    .Fields("sOrt").Value = adorsHistorie.Fields("sOrt")
                    .Fields("sPostfachNummer").Value = adorsHistorie.Fields("sPostfachNr")
                    .Fields("sPostfachPLZ").Value = adorsHistorie.Fields("sPostfachPLZ")
                    .Fields("sPostfachOrt").Value = adorsHistorie.Fields("sPostfachOrt")
                    .Fields("sBemerkung").Value = adorsHistorie.Fields("sBemerkung")
                    .Fields("dtÄnderung").Value = adorsHistorie.Fields("dtDatum")
                    .Fields("sDiktatzeichen").Value = adorsHistorie.Fields("sDiktatzeichen")

                    ' Each Update writes one row immediately. If a later row fails, the rows
                    ' already written stay in the table and the method returns False.
                    .Update(Missing.Value, Missing.Value)
                    adorsHistorie.MoveNext()
                End While

            End With
            Return True

        Catch ex As Exception
            MsgBox(ex.Message.ToString & vbNewLine & ex.StackTrace.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.SystemModal, "MSSQLAdressen.SaveAdressHistorieMSSQL")
            Return False

        End Try

    End Function


    ''' <summary>
    ''' Remembers the given pool path. Only when it differs, compared case-insensitively, from
    ''' m_sAktiverPool does it open the database named by DBGetName on m_adoconAdressen, creating it
    ''' if opening fails. It returns False only when creation also fails. Nothing is treated as an
    ''' empty path, so "" against an active pool "C:\Pool" counts as a change.
    ''' </summary>
    Public Function AlternativerDatenpool(sAlternativerDatenpool As String) As Boolean


        If sAlternativerDatenpool Is Nothing Then
            sAlternativerDatenpool = String.Empty
        End If


        ' The path is stored before any database work, even when the pool is unchanged.
        m_sAlternativerPoolpath = sAlternativerDatenpool


        Dim sDBName As String

        If (sAlternativerDatenpool.ToUpper() <> m_sAktiverPool.ToUpper()) Then

            sDBName = DBGetName()

            If Not DBOpen(m_adoconAdressen, sDBName) Then
                If Not DBCreateAndOpen(m_adoconAdressen, sDBName) Then
                    MsgBox("Datenbank " & sDBName & " konnte nicht angelegt werden!", MsgBoxStyle.Information Or MsgBoxStyle.SystemModal, "MSSQLAdressen.New")
                    Return False
                End If
            End If

        End If


        Return True


    End Function

#End Region


End Class
