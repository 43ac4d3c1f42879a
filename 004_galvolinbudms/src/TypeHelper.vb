Imports System.Reflection
Imports Selvolio.EAkte.WebAkte.HelperServiceInterfaces.DataContracts

''' <summary>
''' Copies values between the WebAkte data contracts and the DMS's own classes of the same shape:
''' every readable public property of the source is written to the writable property of the same
''' name and type of the target.
''' </summary>
Public NotInheritable Class TypeHelper

    Private Sub New()
    End Sub

    Public Shared Sub CopyTo(Of T)(source As Object, target As T)
        If source Is Nothing OrElse target Is Nothing Then Return
        Dim targetType = target.GetType
        For Each sp In source.GetType.GetProperties(BindingFlags.Public Or BindingFlags.Instance)
            If Not sp.CanRead OrElse sp.GetIndexParameters.Length > 0 Then Continue For
            Dim tp = targetType.GetProperty(sp.Name, BindingFlags.Public Or BindingFlags.Instance)
            If tp Is Nothing OrElse Not tp.CanWrite OrElse tp.GetIndexParameters.Length > 0 Then Continue For
            If Not tp.PropertyType.IsAssignableFrom(sp.PropertyType) Then Continue For
            tp.SetValue(target, sp.GetValue(source, Nothing), Nothing)
        Next
    End Sub

    ''' <summary>A result with a copy of the attributes (Nothing stays Nothing) and the data as is.</summary>
    Public Shared Function CreateWebAkteResults3(Of TAttributesIn, TData, TAttributesOut As {New, Class})(attributes As TAttributesIn, data As TData) As WebAkteResult(Of TAttributesOut, TData)
        Dim result As New WebAkteResult(Of TAttributesOut, TData)
        If attributes IsNot Nothing Then
            result.Attributes = New TAttributesOut()
            CopyTo(Of TAttributesOut)(attributes, result.Attributes)
        End If
        result.Data = data
        Return result
    End Function

    Public Shared Function CreateWebAkteResults4(Of TAttributesIn, TData, TAttributesOut As {New, Class})(attributes As TAttributesIn, data As TData) As WebAkteResult(Of TAttributesOut, TData)
        Return CreateWebAkteResults3(Of TAttributesIn, TData, TAttributesOut)(attributes, data)
    End Function

End Class
