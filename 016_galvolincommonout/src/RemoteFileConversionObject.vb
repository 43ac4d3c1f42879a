' Provides access to a file-conversion object that is created by reflection from a separate
' executable in the program directory and used through the IRemoteFileConversion interface. Init
' runs in the constructor and again whenever ExternObject is read while the object is missing, so
' ReleaseRemoteObject can drop the instance and the next read recreates it. Errors during creation
' or release are reported through Helper.ErrorMessage, and IsConnected turns any failure into
' False. Dispose releases the remote object and the trace output once.
Imports System.Drawing.Printing
Imports System.Threading

Imports galvolin.common.contracts
Imports galvolin.common.[out].FileConversion
Imports galvolin.common.ramain
Imports galvolin.common.xptrace


''' <summary>
''' Es wird ein ExternObject gekapselt was den interface IAsyncRemoteClient implementiert
''' </summary>
Public Class RemoteFileConversionObject
    Implements IDisposable


#Region "Properties"
    Public ReadOnly Property ExternObject As IRemoteFileConversion
        Get
            If _oTrace.RADebugFlag(XPtraceSysDebug.Enter) Then _oTrace.Monitor("RemoteObject")  ' Kommentar: Eigenschaft 'RemoteObject' auslesen
            Try
                ' The lazy re-creation covers both a failed Init in the constructor and an earlier
                ' ReleaseRemoteObject; the Leave trace logs Null when the object is still missing.
                If _ExternObject Is Nothing Then Init()
                Return _ExternObject
            Catch ex As System.Exception
                Call Helper.ErrorMessage(ex, True)
                Throw
            Finally
                If _oTrace.RADebugFlag(XPtraceSysDebug.Leave) Then _oTrace.Monitor("RemoteObject", If(_ExternObject Is Nothing, "Null", "")) ' Kommentar: Eigenschaft 'RemoteObject' ausgelesen
            End Try
        End Get
    End Property

#End Region

#Region "Member-Variablen"
    Private _ExternObject As IRemoteFileConversion
    Private _RemoteFileConverionWrapper As RemoteFileConverionWrapper
    Private _oTrace As New xptrace.XPTrace("RemoteFileConvObj", XPtraceAssemblyDebug.Output)
#End Region


#Region "Sonstige Funktionen"

    Public Sub New()
        Init()
    End Sub
    Public Function IsConnected() As Boolean
        Try
            ' Reads the field, not the property, so no Init is attempted; a missing object raises
            ' an exception and therefore counts as not connected, like any failure of the IsAlive
            ' call.
            Dim nTest As Integer = _ExternObject.IsAlive
            If _oTrace.RADebugFlag Then _oTrace.Monitor(Nothing, CStr(True)) ' Kommentar: Ist HostEntity installiert (als System-Task)?
            Return True
        Catch
            If _oTrace.RADebugFlag Then _oTrace.Monitor(Nothing, CStr(False)) ' Kommentar: Ist HostEntity installiert (als System-Task)?
            Return False
        End Try
    End Function

    Public Sub ReleaseRemoteObject()
        Try
            If Not _ExternObject Is Nothing Then
                ' The interface object is disposed before the wrapper that created it, and both
                ' fields are cleared so the next ExternObject read builds new ones.
                _ExternObject.Dispose()
                _ExternObject = Nothing
            End If

            If Not _RemoteFileConverionWrapper Is Nothing Then
                _RemoteFileConverionWrapper.Dispose()
                _RemoteFileConverionWrapper = Nothing
            End If
        Catch ex As System.Exception
            Call Helper.ErrorMessage(ex, True)
        End Try
    End Sub

#End Region


#Region "Initialisierung/Finish"

    Private Sub Init()
        Try
            If _oTrace.RADebugFlag(XPtraceSysDebug.Enter) Then _oTrace.Monitor(Nothing, "Initialisiere Remote Object")
            _RemoteFileConverionWrapper = New RemoteFileConverionWrapper
            ' The wrapper's BaseInstance must implement IRemoteFileConversion; a failed cast lands
            ' in the catch below and leaves _ExternObject as Nothing.
            _ExternObject = DirectCast(_RemoteFileConverionWrapper.BaseInstance, IRemoteFileConversion)
        Catch ex As System.Exception
            Call Helper.ErrorMessage(ex, True)

        Finally
            If _oTrace.RADebugFlag(XPtraceSysDebug.Leave) Then _oTrace.Monitor(Nothing, "Initialisierung abgeschlossen")
        End Try
    End Sub

#End Region

#Region "WrapperClass"
    Private Class RemoteFileConverionWrapper
        Inherits NetReflection
        Public Sub New()
            ' Loads the named type from the executable found in the configured .NET program
            ' directory.
            MyBase.New(RARuntime.Instance.RAPlatz.sNETProgramDir.CombinePath("7.central.generic.output.exe"),
                       "galvolin.common.out.ex.RemoteFileConversion", True)
        End Sub
    End Class
#End Region

#Region "IDisposable Support"
    Private disposedValue As Boolean ' Dient zur Ermittlung überflüssiger Aufrufe.

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' disposedValue keeps a second Dispose from releasing again; nothing is released when
        ' disposing is False.
        If Not Me.disposedValue Then
            If disposing Then
                Call ReleaseRemoteObject()
                If _oTrace IsNot Nothing Then
                    _oTrace.Dispose()
                    _oTrace = Nothing
                End If
            End If
        End If
        Me.disposedValue = True
    End Sub


    ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ändern Sie diesen Code nicht. Fügen Sie oben in Dispose(disposing As Boolean) Bereinigungscode ein.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class
