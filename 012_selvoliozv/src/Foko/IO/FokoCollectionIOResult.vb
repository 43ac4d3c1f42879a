' Immutable result of an I/O operation over several Fokos, carrying an overall OperationResult and
' the per-Foko results behind IFokoCollectionIOResult.
Option Strict On
Option Explicit On
Option Infer Off

Imports selvolio.zv.Akten
Imports Selvolio.ZV.Core

Namespace Foko.IO
    Friend Class FokoCollectionIOResult
        Implements selvolio.zv.Core.IFokoCollectionIOResult

#Region "Member und Properties"
        Private ReadOnly _fokoIOResults As IEnumerable(Of selvolio.zv.Core.FokoIOResult)
        Private ReadOnly _overallResult As OperationResult

        Public ReadOnly Property FokoIOResults As IEnumerable(Of selvolio.zv.Core.FokoIOResult) Implements selvolio.zv.Core.IFokoCollectionIOResult.FokoIOResults
            Get
                Return Me._fokoIOResults
            End Get
        End Property

        Public ReadOnly Property OverallResult As OperationResult Implements selvolio.zv.Core.IFokoCollectionIOResult.OverallResult
            Get
                Return Me._overallResult
            End Get
        End Property
#End Region

#Region "Construction"
        ''' <summary>
        ''' Both arguments pass ThrowIfNull before being stored; the sequence reference is kept as
        ''' passed, so a lazily evaluated sequence runs again on every enumeration of FokoIOResults.
        ''' </summary>
        Public Sub New(ByVal overallResult As OperationResult, ByVal fokoIOResults As IEnumerable(Of selvolio.zv.Core.FokoIOResult))
            overallResult.ThrowIfNull("overallResult")
            fokoIOResults.ThrowIfNull("fokoIOResults")

            Me._overallResult = overallResult
            Me._fokoIOResults = fokoIOResults
        End Sub
#End Region
    End Class
End Namespace
