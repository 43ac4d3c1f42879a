' Opens, and if needed creates, the SQL Server database that holds address data for the active
' pool, and keeps a few output flags. The constructor calls DBGetName to pick the database name
' from the alternative pool path or from RAPLATZ.sPoolPath. That call also sets m_sAktiverPool as
' a side effect. Opening takes one of two paths, chosen by G.IsNewDbOpenMethod. When the pool path
' equals the data path, the GO connection reuses the address connection.
Imports ADODB

Partial Friend Class MSSQLAdressen

   'Tabellen in der Datenbank
   Private m_adoconAdressen As ADODB.Connection
   Private m_adoconGOAdressen As ADODB.Connection
   ''' <summary>
   ''' Unlike the other recordsets, this one is instantiated when the object is constructed.
   ''' </summary>
   Private m_rstadoGetAdressen As New ADODB.Recordset
   Private m_rstadoAlleAdressen As ADODB.Recordset
   Private m_rstadoAlleGOAdressen As ADODB.Recordset
   Private m_rstadoVertreterAdressen As ADODB.Recordset

   Private dbManager As DBManager
   ''' <summary>
   ''' Keyed by database name; ActiveDbManager looks up the entry for the name DBGetName currently
   ''' returns.
   ''' </summary>
   Private dbManagerList As Dictionary(Of String, DBManager)
   Private m_NurRufnameAusgeben As Boolean
   Private m_AdressDLL_KeineDatenPools As Boolean
   Private m_bAnsprechpartnerBeruecksichtigen As Boolean
   Private m_sAdresszeile1Merker As String
   Private m_GetrennteAusgabedesNamens As Boolean
   ''' <summary>
   ''' Empty when the target pool is the main pool, otherwise the upper-cased target pool path;
   ''' every DBGetName call rewrites it.
   ''' </summary>
   Private m_sAktiverPool As String
   ''' <summary>
   ''' Starts as String.Empty so that DBGetName falls back to RAPLATZ.sPoolPath when no alternative
   ''' pool is given.
   ''' </summary>
   Private m_sAlternativerPoolpath As String = String.Empty
   Private m_sGeöffneteDB As String
   Private sVertreterZuAdresse As String = String.Empty
   Private AdrAktDS As AdrrelDS

   Sub New(ByVal alternativerPoolPath As String)

    Try

        m_sAlternativerPoolpath = alternativerPoolPath

        ' Computed once for the whole constructor; this call also sets m_sAktiverPool.
        Dim databaseName = DBGetName()

        ' New method: check existence, create if missing, then open. A failed creation only shows
        ' a message, and the open is still attempted.
        If G.IsNewDbOpenMethod() Then
            If DBExists(databaseName) = False Then

                Dim creationSuccessfull = DBCreate(databaseName)
                If creationSuccessfull = False Then
                        MsgBox("Datenbank " + databaseName + " konnte nicht angelegt werden!", MsgBoxStyle.Information + MsgBoxStyle.SystemModal, "MSSQLAdressen.New")
                    End If
                End If

                Dim connectionSuccessful = DBOpen(m_adoconAdressen, databaseName)
            If connectionSuccessful = False Then
                    ' A failed open only informs the user; construction continues with the
                    ' connection as DBOpen left it.
                    MsgBox($"Fehler beim Zugriff auf die SQL-Daten.{vbCrLf}{vbCrLf}" &
                           $"Ursache:{vbCrLf}Die Netzwerkverbindung oder die Verbindung zum SQL-Server ist unterbrochen oder der SQL-Server ist nicht verfügbar.{vbCrLf}{vbCrLf}" &
                           $"Lösung:{vbCrLf}Die Netzwerkverbindung und die Verbindung zum SQL-Server überprüfen. Sicherstellen, dass der SQL-Server verfügbar ist.",
                           MsgBoxStyle.Question + MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, "Zugriffsproblem")
                End If
            Else
                ' Older method: try to open first, and create-and-open only if that fails. A
                ' second failure leaves the constructor early, skipping the GO connection
                ' assignment below.
                Dim result = DBOpen(m_adoconAdressen, databaseName)
                If result = False Then
                    result = DBCreateAndOpen(m_adoconAdressen, databaseName)
                    If result = False Then
                        MsgBox("Datenbank " + databaseName + " konnte nicht angelegt werden!", MsgBoxStyle.Information + MsgBoxStyle.SystemModal, "MSSQLAdressen.New")
                        Exit Sub
                    End If
                End If
            End If

            ' Wenn das Verzeichnis für die Adressen gleich dem Stammdatenverzeichnis ist, 
            ' dann für das Go-Objekt dieselbe Datenbank nehmen, wie für die Adressen selbst (macht Sinn,
            ' wenn die Verbindung mit SQL zusammenbricht, daß mit viel schlechterer Performance immerhin
            ' die Daten als Weiterbetrieb weiterhin abgerufen werden können (die Add-ons)    
            If (RAPLATZ.sPoolPath.ToUpper() = RAPLATZ.sDatPath.ToUpper()) Then
                ' Both fields then refer to the same connection object. The comparison ignores
                ' case but not trailing backslashes, so "C:\Daten" and "C:\Daten\" do not match
                ' here.
                m_adoconGOAdressen = m_adoconAdressen
            End If
    Catch ex As Exception
        ' Any exception during setup is shown with its stack trace, and the object is still
        ' returned with whatever connections were set before the error.
        MsgBox(ex.Message.ToString() + vbCrLf + ex.StackTrace.ToString(), MsgBoxStyle.Question + MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, "MSSQLAdressen.New")
    End Try
    End Sub

    Sub New()

      ' An empty alternative path makes DBGetName use RAPLATZ.sPoolPath.
      Me.New(String.Empty)

   End Sub

   Property GetrennteAusgabedesNamens() As Boolean
      Get
         GetrennteAusgabedesNamens = m_GetrennteAusgabedesNamens
      End Get
      Set(ByVal bGetrennteAusgabe As Boolean)
         m_GetrennteAusgabedesNamens = bGetrennteAusgabe
      End Set
   End Property

   Property sAdresszeile1Merker() As String
      Get
         sAdresszeile1Merker = m_sAdresszeile1Merker
      End Get
      Set(ByVal sAdresszeile1Merker_ As String)
         m_sAdresszeile1Merker = sAdresszeile1Merker_
      End Set
   End Property


   Property AdressDLL_KeineDatenPools() As Boolean
      Get
         AdressDLL_KeineDatenPools = m_AdressDLL_KeineDatenPools
      End Get
      Set(ByVal AdressDLL_KeineDatenPools_ As Boolean)
         m_AdressDLL_KeineDatenPools = AdressDLL_KeineDatenPools_
      End Set
   End Property

   Property bAnsprechpartnerBeruecksichtigen() As Boolean
      Get
         bAnsprechpartnerBeruecksichtigen = m_bAnsprechpartnerBeruecksichtigen
      End Get
      Set(ByVal bAnsprechpartnerBeruecksichtigen_ As Boolean)
            m_bAnsprechpartnerBeruecksichtigen = bAnsprechpartnerBeruecksichtigen_
        End Set
    End Property

    Friend ReadOnly Property sAlternativerDatenpool As String
        Get
            Return m_sAlternativerPoolpath
        End Get
    End Property

    Friend ReadOnly Property ActiveDbManager As DBManager
        Get
            ' Throws KeyNotFoundException if no manager was registered under the current name;
            ' reading this also refreshes m_sAktiverPool through DBGetName.
            Return dbManagerList(DBGetName())
        End Get
    End Property

    Private Function DBGetName() As String

        ' A null, empty or whitespace-only alternative path counts as unset.
        Dim targetPool = If(Not String.IsNullOrWhiteSpace(Me.sAlternativerDatenpool), sAlternativerDatenpool, RAPLATZ.sPoolPath)
        ' Trailing backslashes are trimmed and case is ignored, so "D:\POOL\" and "d:\pool" are
        ' the same pool.
        Dim poolmatchesHauptPool As Boolean = String.Equals(targetPool.TrimEnd("\"c), RAPLATZ.sDatPath.TrimEnd("\"c), StringComparison.OrdinalIgnoreCase)
        Dim databasename As String = C_DATABASE
        If Not poolmatchesHauptPool Then
            Dim poolname = Global.galvolin.common.ramain.RARuntime.Instance.RAStripPath(targetPool)
            If Not String.IsNullOrWhiteSpace(poolname) Then
                ' A pool other than the main pool gets its own database, e.g. a stripped pool name
                ' "P2" gives "SELVOLIO_P2".
                databasename &= "_" & poolname
            Else
                modMain_akten.LogDatei($"Error: wanted to use non-hauptpool pool, but poolname was empty. targetPool: {targetPool},  alternativer Pool: {sAlternativerDatenpool}, poolpath: {RAPLATZ.sPoolPath}",
                                       modMain_akten.LogDateien.AdressenDLL, modMain_akten.AktionLog.Kopieren, modMain_akten.StatusLog.Fehler)
                ' An empty pool name falls back to the main database instead of producing
                ' "SELVOLIO_".
                poolmatchesHauptPool = True
            End If
        End If

        'performance-hack: if a path has been set, then this will be the path of our target pool -> no reg-key-access neccessary anymore
        If poolmatchesHauptPool Then
            ' Any pool treated as the main pool, including the empty-name fallback, leaves no
            ' active pool recorded.
            m_sAktiverPool = String.Empty
        Else
            m_sAktiverPool = targetPool.ToUpper()
        End If

        Return databasename
    End Function


    Sub PutAdresseMSSQL(ByVal AdrStruktur As Adresse, Optional ByVal bAdresseLöschen As Boolean = False, Optional ByVal bSchnellAnlage As Boolean = False)

        ' Forwards to the overload that takes an ExceptionHandling mode, fixing it to
        ' CatchWithDisplayingErrorMsg and passing the delete and quick-create flags through
        ' unchanged.
        PutAdresseMSSQL(AdrStruktur, Enums.ExceptionHandling.CatchWithDisplayingErrorMsg, bAdresseLöschen, bSchnellAnlage)

    End Sub

End Class
