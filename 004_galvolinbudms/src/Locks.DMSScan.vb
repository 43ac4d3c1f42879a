' Tracks whether a TWAIN scanning session is open, using a flag shared by all instances through a
' ResetableSharedObject. InitTwainSession and KillTwainSession read that flag and emit trace
' messages depending on the debug flags set. Each returns True unless an exception occurs, in
' which case it returns False instead of throwing. IsTwainSession simply reports the shared flag.
#Region "Imports"

Imports System.Windows.Forms
Imports System
Imports galvolin.common.i18n
Imports galvolin.common
Imports galvolin.common.contracts
Imports galvolin.bu.dms.General

#End Region 'Imports

Friend Class DMSScan

#Region "Private / friend Class ..."

    Private WithEvents m_Twain As TwainLibNet.TwainLib = Nothing

    ''' <summary>
    ''' Shared across every DMSScan instance, so session state is per process rather than per
    ''' object.
    ''' </summary>
    Private Shared __IsTwainSession__ As New ResetableSharedObject(Of Boolean)

    Private Shared Property _IsTwainSession() As Boolean
        Get
            Return DMSScan.__IsTwainSession__.Value
        End Get
        Set(ByVal value As Boolean)
            DMSScan.__IsTwainSession__.Value = True
        End Set
    End Property

    Public Shared Function InitTwainSession() As Boolean

        Try
            ' Trace output happens only when the shared flag says no session is open yet.
            If Not DMSScan._IsTwainSession Then
                If clsDebug.RADebugFlag(XPtraceSysDebug.RATraceFunctionBody) Then
                    EA_DeBug("InitRasterTwainSession", "UnlockRasterTwain")
                End If

                If clsDebug.RADebugFlag(XPtraceSysDebug.RATraceDatabaseAccess) Then
                    EA_DeBug("InitRasterTwainSession", "InitSession MTD")
                End If

                If clsDebug.RADebugFlag(XPtraceSysDebug.RATraceFuncOut) Then
                    EA_DeBug("InitRasterTwainSession", "RasterCap")
                End If

            End If
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    Public Shared Function IsTwainSession() As Boolean
        Return DMSScan._IsTwainSession
    End Function

    Public Shared Function KillTwainSession() As Boolean
        Try
            ' Traces only when the shared flag says a session is open.
            If DMSScan._IsTwainSession Then
                If clsDebug.RADebugFlag(XPtraceSysDebug.RATraceFunctionBody) Then
                    EA_DeBug("KillRasterTwainSession")
                End If
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

#End Region 'Private / friend Class ...

End Class
