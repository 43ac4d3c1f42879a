' Wraps the blocking calls of an IFokoManagerIO as awaitable extension methods, each running the
' synchronous call on a thread-pool thread through Task.Run. Load and Save report success as a
' Boolean plus a text message, and those two wrappers turn that pair into result objects: Success
' when the call succeeds with a blank message, Info when it succeeds with a message, Failure
' otherwise. ExistsAsync and LoadAllAsync hand back the underlying result unchanged.
Imports Selvolio.ZV.Core
Imports Selvolio.ZV.Akten
Imports System.Runtime.CompilerServices
Imports System.Threading
Imports galvolin.stm

Namespace Foko.IO
    Public Module AsyncFokoManagerExtensions

        <Extension()>
        Public Async Function ExistsAsync(ByVal ioManager As IFokoManagerIO, ByVal zvNummer As ZvAktennummer) As Task(Of Boolean)
            ioManager.ThrowIfNull("ioManager")
            zvNummer.ThrowIfNull("zvNummer")
            ' The caller's thread stays free while Exists runs on the thread pool.
            Return Await Task.Run(Function() ioManager.Exists(zvNummer))
        End Function

        <Extension()>
        Public Async Function LoadAsync(ByVal ioManager As IFokoManagerIO, ByVal zvNummer As ZvAktennummer, ByVal lesart As galvolin.stm.clsAktenroutinen.raEnumlleseart) As Task(Of Selvolio.ZV.Core.ILoadResult(Of selvolio.zv.Foko.Forderungskonto))
            ioManager.ThrowIfNull("ioManager")
            zvNummer.ThrowIfNull("zvNummer")
            Return Await Task.Run(
                Function() As Selvolio.ZV.Core.ILoadResult(Of selvolio.zv.Foko.Forderungskonto)
                    Dim message As String = ""
                    ' foko starts as Nothing, and Success or Info return whatever Load has left in
                    ' it.
                    Dim foko As Forderungskonto = Nothing
                    If (ioManager.Load(zvNummer, foko, lesart, message)) Then
                        ' A successful load with a non-blank message becomes Info, so warnings
                        ' still reach the caller.
                        If (message.IsNullOrWhiteSpace) Then
                            Return LoadResult.Success(foko)
                        Else
                            Return LoadResult.Info(foko, message)
                        End If
                    Else
                        ' Only the message is carried on failure; the loaded object is dropped.
                        Return LoadResult.Failure(Of selvolio.zv.Foko.Forderungskonto)(message)
                    End If
                End Function)
        End Function

        <Extension()>
        Public Async Function SaveAsync(ByVal ioManager As IFokoManagerIO, ByVal foko As Forderungskonto) As Task(Of Selvolio.ZV.Core.OperationResult)
            ioManager.ThrowIfNull("ioManager")
            foko.ThrowIfNull("foko")
            Return Await Task.Run(
                Function() As Selvolio.ZV.Core.OperationResult
                    Dim message As String = ""
                    If (ioManager.Save(foko, message)) Then
                        ' Same mapping as LoadAsync: for example, True with "" gives Success,
                        ' while False gives Failure whatever the message holds.
                        If (message.IsNullOrWhiteSpace) Then
                            Return OperationResult.Success()
                        Else
                            Return OperationResult.Info(message)
                        End If
                    Else
                        Return OperationResult.Failure(message)
                    End If
                End Function)
        End Function

        <Extension()>
        Public Async Function LoadAllAsync(ByVal ioManager As IFokoManagerIO, ByVal cancellationToken As CancellationToken) As Task(Of selvolio.zv.Core.IFokoCollectionIOResult)
            ioManager.ThrowIfNull("ioManager")
            Return Await Task.Run(
                Function()
                    ' Only LoadAll receives the token, not Task.Run, so cancellation works only if
                    ' LoadAll checks it.
                    Return ioManager.LoadAll(cancellationToken)
                End Function)
        End Function


    End Module
End Namespace
