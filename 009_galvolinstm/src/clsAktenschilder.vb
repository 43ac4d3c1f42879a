' Records a case for label printing by inserting one row into the AutomatischeAktenSchilder table.
' When the SQL case-number conversion is active, the work is handed to Akten_SQL. Otherwise the
' row goes into AktSchil.mdb in the data path through OLE DB: text values are bound as positional
' parameters, while numbers are written directly into the SQL text. sShortPoolPath supplies the
' pool column. structAkte, declared at the end, is a plain value holder for a case number and its
' parts.
Imports System.Data.Common
Imports System.Text
Imports galvolin.common.contracts
Imports galvolin.common.extensions
Imports galvolin.common.ramain

Public Class clsAktenschilder
    Public Sub New()

    End Sub
    Public Function AktenDatenEintragen(clsAkte As clsAkte) As Boolean
        Dim RetVal As Boolean = False
        ' Any exception raised below is logged, and the call returns False.
        Try
            If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.SQL_Aktennummer) Then
                Dim s As Akten_SQL = New Akten_SQL
                Return s.schreibeAktenschilder_sql(clsAkte.sAktennummer)
            End If
            'Datenbank sollte nach aktem Stand im MDB-Verzeichnis liegen
            'und "AktSchil.mdb" als Aktenschilder-MDB besitzen
            Dim AktenschilderDB As String = RARuntime.Instance.RAAddBackSlash(RAPLATZ.sDatPath) & "mdb\AktSchil.mdb"
            ' A missing database is reported to the user and is not created.
            If RARuntime.Instance.RAFileExist(AktenschilderDB) = 0 Then
                MsgBox("Datenbank für Aktenschilder existiert nicht. Anlegen der Datenbank ist noch nicht eingebaut.", vbInformation)
                Return False
            End If
            Dim factory As DbProviderFactory = DbProviderFactories.GetFactory("System.Data.OleDb")
            Dim ConnectionBasis As DbConnection = factory.CreateConnection
            Dim BasisCommand As DbCommand = factory.CreateCommand
            BasisCommand.Connection = ConnectionBasis
            Dim basisdataadapter As DbDataAdapter = factory.CreateDataAdapter
            basisdataadapter.MissingMappingAction = MissingMappingAction.Passthrough
            basisdataadapter.MissingSchemaAction = MissingSchemaAction.AddWithKey
            ' The ACE provider is used in 64-bit processes and the Jet provider in 32-bit ones,
            ' because Jet is available only as a 32-bit provider.
            If (Environment.Is64BitProcess) Then
                ConnectionBasis.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0; Data Source=" & AktenschilderDB & ";"
            Else
                ConnectionBasis.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & AktenschilderDB & ";"
            End If
            ConnectionBasis.Open()
            If ConnectionBasis.State = ConnectionState.Open Then
                Dim insertsql As StringBuilder = New StringBuilder("insert into AutomatischeAktenSchilder (AktenNr,iunterakte,lJahrgang,Aktenkurz,Aktenlangb,sachbearbeiter,referat,aktenkennzeichen,Benutzernr,Diktatzeichen,EintragDatumZeit,sDatenpool)")
                insertsql.Append(" values(")
                Dim akturzbezeichnung As String = clsAkte.sAktenkurzbezeichnung
                If Not String.IsNullOrEmpty(akturzbezeichnung) Then
                    akturzbezeichnung = akturzbezeichnung.Replace("'", "´")
                End If
                Dim aktlangbezeichnung As String = clsAkte.sAktenlangbezeichnung
                If Not String.IsNullOrEmpty(aktlangbezeichnung) Then
                    aktlangbezeichnung = aktlangbezeichnung.Replace("'", "´")
                End If
                With clsAkte
                    ' Values must follow the column order listed above, because OLE DB binds ?
                    ' placeholders by position, in the order ParameterHinzufuegen adds them. An
                    ' empty sub-file is written as 0. A year above 1900 is shortened through
                    ' RaSubstring, while a year of 1900 or below is written as it is.
                    insertsql.Append(.lLaufendenummer.ToString() & "," & _
                        If(.sUnterakte.Length > 0, .sUnterakte, "0") & "," & _
                                If(.lAktenJahrgang > 1900, RaSubstring(.lAktenJahrgang.ToString(), 2, 2), .lAktenJahrgang.ToString) & "," & _
                                ParameterHinzufuegen(BasisCommand, akturzbezeichnung) & "," & _
                                ParameterHinzufuegen(BasisCommand, aktlangbezeichnung) & ",")
                    insertsql.Append(ParameterHinzufuegen(BasisCommand, .sAktensachbearbeiter) & "," & .lReferat & "," & ParameterHinzufuegen(BasisCommand, .sAktenkennzeichen) & "," & _
                        rabenutzer.lNummer & "," & ParameterHinzufuegen(BasisCommand, rabenutzer.sDiktatzeichen) & "," & ParameterHinzufuegen(BasisCommand, Now().ToString()) & ",")
                    insertsql.Append(ParameterHinzufuegen(BasisCommand, sShortPoolPath()) & ")")
                End With
                BasisCommand.CommandText = insertsql.ToString()
                RetVal = BasisCommand.ExecuteNonQuery() > 0
                ConnectionBasis.Close()
            End If
            ConnectionBasis = Nothing
        Catch ex As Exception
            Logger.AppendEx("clsAktenschilder:AktenDatenEintragen ", ex)
        End Try
        Return RetVal
    End Function

    ''' <summary>
    ''' Adds the value as an unnamed parameter, with Nothing turned into an empty string, and
    ''' returns the ? placeholder to splice into the SQL.
    ''' </summary>
    Private Shared Function ParameterHinzufuegen(command As DbCommand, wert As String) As String
        Dim parameter As DbParameter = command.CreateParameter()
        parameter.Value = If(wert, String.Empty)
        command.Parameters.Add(parameter)
        Return "?"
    End Function

    ''' <summary>
    ''' Returns Hauptpool when the pool path and the data path match, ignoring case. Otherwise it
    ''' returns the lower-cased pool path, passed through RAStripPath unless it is exactly a: or b:.
    ''' </summary>
    Private Function sShortPoolPath() As String
        Dim RetVal As String
        If (LCase(RAPLATZ.sDatPath) = LCase(RAPLATZ.sPoolPath)) Then
            RetVal = "Hauptpool"
        Else
            RetVal = LCase(RAPLATZ.sPoolPath)
            If RetVal <> "a:" And RetVal <> "b:" Then
                RetVal = RARuntime.Instance.RAStripPath(RetVal)
            End If
        End If
        Return RetVal
    End Function

End Class

''' <summary>
''' Value type bundling a case number string with its year, running number, sub-file number and a
''' GUID; the constructor only copies its arguments.
''' </summary>
Structure structAkte
    Dim Aktennummer As String
    Dim Jahrgang As Integer
    Dim Nummer As Long
    Dim Unterakte As Integer
    Dim GuidAkte As Guid
    Public Sub New(Akte As String, Jahr As Integer, Nr As Long, UAkteNr As Integer, Guidnr As System.Guid)
        Me.Aktennummer = Akte
        Me.Jahrgang = Jahr
        Me.Nummer = Nr
        Me.Unterakte = UAkteNr
        Me.GuidAkte = Guidnr
    End Sub
End Structure
