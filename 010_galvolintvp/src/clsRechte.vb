' Caches four permission checks for the current user. Each property asks the runtime only on its
' first read and keeps the answer in a nullable field, so later reads never query again. In
' mobile-box mode, detected once in the constructor, every permission is False without any query.
Imports galvolin.common
Imports galvolin.common.ramain
Imports galvolin.common.contracts

Public Class clsRechte

    ''' <summary>
    ''' Nothing means not yet determined; once a value is set, every later read returns it.
    ''' </summary>
    Private recht_VW As Boolean?
    Private recht_SETUP As Boolean?
    Private recht_RABKKB As Boolean?
    Private recht_PLATZ As Boolean?
    Private mbRMMobilBoxModus As Boolean = False
    Public Sub New()
        ' Read once here, and this flag decides for all four properties whether the runtime is
        ' queried at all.
        mbRMMobilBoxModus = Helper.IsRMMobilBox()
    End Sub
    Public ReadOnly Property GetRecht_VW As Boolean
        Get
            If Not recht_VW.HasValue Then
                If mbRMMobilBoxModus Then
                    recht_VW = False
                Else
                    recht_VW = RARuntime.Instance.RAIsRecht(Rechtvariable.KZ_VW)
                End If
            End If
            Return recht_VW.Value
        End Get
    End Property

    Public ReadOnly Property GetRecht_SETUP As Boolean
        Get
            If Not recht_SETUP.HasValue Then
                If mbRMMobilBoxModus Then
                    recht_SETUP = False
                Else
                    recht_SETUP = RARuntime.Instance.RAIsRecht(Rechtvariable.KZ_SETUP)
                End If
            End If
            Return recht_SETUP.Value
        End Get
    End Property

    Public ReadOnly Property GetRecht_RABKKB As Boolean
        Get
            If Not recht_RABKKB.HasValue Then
                If mbRMMobilBoxModus Then
                    recht_RABKKB = False
                Else
                    recht_RABKKB = RARuntime.Instance.RAIsRecht(Rechtvariable.KZ_BKKB)
                End If
            End If
            Return recht_RABKKB.Value
        End Get
    End Property

    Public ReadOnly Property GetRecht_PLATZ As Boolean
        Get
            If Not recht_PLATZ.HasValue Then
                If mbRMMobilBoxModus Then
                    recht_PLATZ = False
                Else
                    recht_PLATZ = RARuntime.Instance.RAIsRecht(Rechtvariable.KZ_PLATZ)
                End If
            End If
            Return recht_PLATZ.Value
        End Get
    End Property

End Class
