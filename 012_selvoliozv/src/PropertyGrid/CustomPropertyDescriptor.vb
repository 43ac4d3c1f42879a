' Adapts one CustomProperty to the PropertyDescriptor members the grid calls, reading its value
' and labels from the wrapped object and writing values back to it.
Imports System.ComponentModel

Namespace PropertyGrid
    Public Class CustomPropertyDescriptor : Inherits PropertyDescriptor

        Private _Property As CustomProperty

        Public Sub New(ByRef [property] As CustomProperty, ByVal attrs As Attribute())
            MyBase.New([property].Name, attrs)
            ' Keeps a reference to the caller's object, so values set through SetValue are seen in
            ' the CustomClass list.
            _Property = [property]
        End Sub

        ''' <summary>
        ''' With both this and ShouldSerializeValue False, the grid offers no reset for the value.
        ''' </summary>
        Public Overrides Function CanResetValue(ByVal component As Object) As Boolean
            Return False
        End Function

        Public Overrides ReadOnly Property ComponentType() As System.Type
            Get
                Return Nothing
            End Get
        End Property

        Public Overrides Function GetValue(ByVal component As Object) As Object
            Return _Property.Value
        End Function

        Public Overrides ReadOnly Property Description() As String
            Get
                ' Falls back to the name when the description is empty, so a property without a
                ' description still shows its name in the help area.
                If Not String.IsNullOrEmpty(_Property.Description) Then
                    Return _Property.Description
                Else
                    Return _Property.Name
                End If
            End Get
        End Property

        Public Overrides ReadOnly Property Category() As String
            Get
                Return _Property.Category
            End Get
        End Property

        Public Overrides ReadOnly Property DisplayName() As String
            Get
                Return _Property.Name
            End Get
        End Property

        Public Overrides ReadOnly Property IsReadOnly() As Boolean
            Get
                Return _Property.[ReadOnly]
            End Get
        End Property

        Public Overrides Sub ResetValue(ByVal component As Object)
        End Sub

        Public Overrides Function ShouldSerializeValue(ByVal component As Object) As Boolean
            Return False
        End Function

        Public Overrides Sub SetValue(ByVal component As Object, ByVal value As Object)
            ' Goes through the Value setter, so the wrapped property's Changed flag becomes True.
            _Property.Value = value
        End Sub

        Public Overrides ReadOnly Property PropertyType() As System.Type
            Get
                ' Read from the current value on each call, so the reported type follows whatever
                ' value is stored at the time.
                Return _Property.Value.GetType()
            End Get
        End Property
    End Class
End Namespace
