#Region "using"
Imports galvolin.bu.dms.Data.DataSources
#End Region


Namespace Data.DataSources
    ''' <summary>
    ''' WriteConnection kapselt eine SchreibVerbindung auf die Archiv-Verwaltungsdaten (z.B. über SQL).
    ''' Es sind nur ein oder mehrere WriteVorgänge möglich, die ablaufen, ohne zwischen den Verbindungen etwas zu tun.
    ''' Die Schreibvorgänge finden innerhalb von Datenbank-Transaktionen statt, sodass sichergestellt ist, dass bei einem
    ''' Fehler alle Änderungen rückgängig gemacht werden. Die Fehlermeldung muss natürlich in den aufrufenden Modulen
    ''' behandelt werden.
    ''' </summary>
    ''' <remarks>Die Verbindung muss geöffnet werden, bevor Schreibvorgänge oder Commits erfolgen</remarks>

    Public Class WriteConnection
        Implements IDisposable
        Private m_DataSource As DMSDocumentDataSourceBase
        Private _MyConnection As Boolean
        Private _mySysLock As MySysLock
#Region "Connection"
        ''' <summary>
        ''' Konstruktor; Öffnet die Verbindung.
        ''' <example> Dim ss As Object = Nothing
        ''' Using ss = New WriteConnection()
        '''    ss.Schreiben()
        ''' End Using </example>
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New(DataSource As DMSDocumentDataSourceBase)
            Me.m_DataSource = DataSource
            ' The lock object is created before any connect, and it is created even when the
            ' source is already connected.
            Me._mySysLock = New MySysLock(DataSource)
            ' Connects only if the source is not connected. _MyConnection marks that this instance
            ' opened it, so an inner WriteConnection on the same source leaves the connection to
            ' the outer one.
            If Not Me.m_DataSource.WriteConnectionIsConnected() Then
                Me.m_DataSource.WriteConnectionConnect()
                Me._MyConnection = True
            End If
        End Sub
        ''' <summary>
        ''' Liefert den Wert <c>True</c>, wenn Datenbankverbindung hergestellt
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property IsConnected As Boolean
            Get
                Return Me.m_DataSource.WriteConnectionIsConnected()
            End Get
        End Property

        Friend Sub Disconnect()
            ' Closes the connection only if this instance opened it.
            If Me._MyConnection = True Then
                If Not Me.m_DataSource Is Nothing AndAlso Me.m_DataSource.WriteConnectionIsConnected() Then
                    Me.m_DataSource.WriteConnectionDisconnect()
                End If
            End If
        End Sub
        ''' <summary>
        ''' Destruktor; Terminiert die Verbindung
        ''' </summary>
        ''' <remarks></remarks>
        Protected Overrides Sub Finalize()
            Dispose(True)
        End Sub


#End Region

#Region "Dispose"
        ' Dient zur Erkennung überflüssiger Aufrufe
        Private disposedValue As Boolean = False
        '' IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' A second Dispose does nothing.
            If Not Me.disposedValue Then
                If disposing Then
                    Disconnect()
                    Me._mySysLock.Dispose()
                    Me._mySysLock = Nothing
                    ' After disposal IsConnected can no longer be used, because the source
                    ' reference is gone.
                    Me.m_DataSource = Nothing
                End If
            End If
            Me.disposedValue = True
        End Sub
#Region " IDisposable Support "
        ' Sub dient vom Visual Basic zur korrekten Implementierung des Dispose-Pattern
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Setzen Sie diesen Code nicht in eine Überladungsmethode ein. Verschieben Sie den Bereinigungscode in Dispose(ByVal disposing As Boolean).
            Dispose(True)
            ' Disposal is done; the finalizer must not run it again.
            GC.SuppressFinalize(Me)
        End Sub
#End Region

#End Region

    End Class
End Namespace
