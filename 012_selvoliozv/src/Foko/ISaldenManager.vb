' Builds balance lists of claim accounts from a filter, then exports or cleans them, each step
' cancellable through a CancellationToken35. Results come as status values with ByRef outputs and
' errorText; the second CreateSaldenliste also fills a separate export view.
Imports selvolio.zv.Core
Imports selvolio.zv.Foko.UI
Imports Selvolio.ZV.UI

Namespace Foko
Public Interface ISaldenManager

    Function CreateSaldenliste(cancelToken As Threading.CancellationToken35, filter As FokoSaldenFilter, _
        ByRef salden As SaldenView, ByRef errorText As String) As FunctionResultType

    Function CreateSaldenliste(cancelToken As Threading.CancellationToken35, filter As FokoSaldenFilter, _
            ByRef salden As SaldenView, ByRef saldenExport As SaldenView, ByRef errorText As String) As FunctionResultType

    Function PerformSaldenexport(cancelToken As CancellationToken35, filter As FokoSaldenFilter, ByRef protokoll As Selvolio.ZV.UI.Protokoll, ByRef errorText As String) As SaldenResult

    ''' <summary>
    ''' Bereinigt die Saldenliste für den Export/Fremdsysteme
    ''' </summary>
    Function CleanSaldenexport(cancelToken As CancellationToken35, ByRef errorText As String) As FunctionResultType

End Interface
End Namespace
