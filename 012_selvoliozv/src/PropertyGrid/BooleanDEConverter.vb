' Lets a property grid show and accept booleans as the German words "Ja" and "Nein". ConvertFrom
' maps those two strings to True or False, ConvertTo maps Boolean values back to them, and any
' other input falls through to the inherited BooleanConverter behaviour.
Imports System.ComponentModel

Namespace PropertyGrid

Public Class BooleanDEConverter
    Inherits System.ComponentModel.BooleanConverter

    Private ReadOnly trueString As String = "Ja"
    Private ReadOnly falseString As String = "Nein"

    Public Sub New()
    End Sub

    Public Overrides Function CanConvertFrom(context As ITypeDescriptorContext, sourceType As Type) As Boolean
        Return sourceType Is GetType(String)
    End Function

    Public Overrides Function ConvertFrom(context As ITypeDescriptorContext, culture As System.Globalization.CultureInfo, value As Object) As Object
        If value IsNot Nothing AndAlso TypeOf value Is String Then
            ' Strings other than these two exact words are not handled here and go on to the base
            ' converter below.
            If CStr(value) = trueString Then
                Return True
            ElseIf CStr(value) = falseString Then
                Return False
            End If
        End If

        Return MyBase.ConvertFrom(context, culture, value)
    End Function

    Public Overrides Function ConvertTo(context As ITypeDescriptorContext, culture As System.Globalization.CultureInfo, value As Object, destinationType As Type) As Object
        ' Only a Boolean bound for String is rendered in German; every other request uses the base
        ' conversion.
        If destinationType Is GetType(String) AndAlso Not value Is Nothing AndAlso TypeOf value Is Boolean Then
            If CBool(value) Then
                Return trueString
            ElseIf Not CBool(value) Then
                Return falseString
            End If
        End If

        Return MyBase.ConvertTo(context, culture, value, destinationType)
    End Function

End Class

End Namespace
