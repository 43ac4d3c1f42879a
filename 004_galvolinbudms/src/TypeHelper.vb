Imports System.Reflection
Imports Selvolio.EAkte.WebAkte.HelperServiceInterfaces.DataContracts

''' <summary>
''' Copies values between the WebAkte data contracts and the DMS's own classes of the same shape:
''' the properties of a contract type T are read from the source and written to the same-named
''' properties of the target.
''' </summary>
Public NotInheritable Class TypeHelper

    Private Sub New()
    End Sub

    ''' <summary>Copies the values of T's public properties from source to the properties of the same name of target.</summary>
    Public Shared Sub CopyTo(Of T)(source As Object, target As Object)
        If source Is Nothing OrElse target Is Nothing Then Return
        Dim flags = BindingFlags.Public Or BindingFlags.Instance
        For Each p In GetType(T).GetProperties(flags)
            If p.GetIndexParameters.Length > 0 Then Continue For
            Dim sp = source.GetType.GetProperty(p.Name, flags)
            Dim tp = target.GetType.GetProperty(p.Name, flags)
            If sp Is Nothing OrElse tp Is Nothing OrElse Not sp.CanRead OrElse Not tp.CanWrite Then Continue For
            If tp.GetIndexParameters.Length > 0 OrElse Not tp.PropertyType.IsAssignableFrom(sp.PropertyType) Then Continue For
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
