Namespace Data
''' <summary>
''' Event-Argumente für das Vergleichen von Daten
''' </summary>
Public Class ComparingDataEventArgs
    Inherits EventArgs

#Region "Properties"

    Public Property ValueName1 As String
    Public Property Value1 As Object
    Public Property ValueName2 As String
    Public Property Value2 As Object

    ''' <summary>
    ''' True zum Ignorieren des Vergleichs
    ''' </summary>    
    Public Property IgnoreComparsion As Boolean

#End Region


End Class
End Namespace
