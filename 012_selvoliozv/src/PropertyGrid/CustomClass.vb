' Holds a list of CustomProperty objects and presents them to a PropertyGrid as if they were the
' properties of one object. The grid calls the ICustomTypeDescriptor members. GetProperties with
' attributes wraps each list entry in a CustomPropertyDescriptor, in list order, so edits in the
' grid go straight to the stored CustomProperty. The other descriptor members fall back to the
' default TypeDescriptor answer for this instance, passing True so that this custom descriptor is
' not asked again.
Imports System.ComponentModel

Namespace PropertyGrid
    ''' <summary>
    ''' Damit kann die Anzeige im PropertyGrid individuell beeinflusst werden.
    ''' </summary>
    Public Class CustomClass : Inherits CollectionBase : Implements ICustomTypeDescriptor
        Public Sub New()
            Call MyBase.New()
        End Sub

        ''' <summary>
        ''' Adds without checking names, so duplicates can exist; the name lookups below then only
        ''' ever see the first of them.
        ''' </summary>
        Public Sub Add(ByVal Value As CustomProperty)
            MyBase.List.Add(Value)
        End Sub

        Public Sub Remove(ByVal name As String)
            ' Removes only the first entry with a matching name. Returning at once ends the loop
            ' before the changed list is enumerated again. An unknown name leaves the list
            ' unchanged.
            For Each prop As CustomProperty In MyBase.List
                If prop.Name = name Then
                    MyBase.List.Remove(prop)
                    Return
                End If
            Next
        End Sub

        Default Public Property Item(ByVal index As Integer) As CustomProperty
            Get
                Return DirectCast(MyBase.List(index), CustomProperty)
            End Get
            Set(value As CustomProperty)
                MyBase.List(index) = value
            End Set
        End Property

        ''' <summary>
        ''' Returns Nothing for an unknown name. The index overload above instead throws for an
        ''' index outside 0 to Count - 1.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal name As String) As CustomProperty
            Get
                For Each prop As CustomProperty In MyBase.List
                    If prop.Name = name Then Return prop
                Next
                Return Nothing
            End Get
        End Property

        Public Function GetClassName() As String Implements ICustomTypeDescriptor.GetClassName
            Return TypeDescriptor.GetClassName(Me, True)
        End Function

        Public Function GetAttributes() As AttributeCollection Implements ICustomTypeDescriptor.GetAttributes
            Return TypeDescriptor.GetAttributes(Me, True)
        End Function

        Public Function GetComponentName() As String Implements ICustomTypeDescriptor.GetComponentName
            Return TypeDescriptor.GetComponentName(Me, True)
        End Function

        Public Function GetConverter() As TypeConverter Implements ICustomTypeDescriptor.GetConverter
            Return TypeDescriptor.GetConverter(Me, True)
        End Function

        Public Function GetDefaultEvent() As EventDescriptor Implements ICustomTypeDescriptor.GetDefaultEvent
            Return TypeDescriptor.GetDefaultEvent(Me, True)
        End Function

        Public Function GetDefaultProperty() As PropertyDescriptor Implements ICustomTypeDescriptor.GetDefaultProperty
            Return TypeDescriptor.GetDefaultProperty(Me, True)
        End Function

        Public Function GetEditor(ByVal editorBaseType As Type) As Object Implements ICustomTypeDescriptor.GetEditor
            Return TypeDescriptor.GetEditor(Me, editorBaseType, True)
        End Function

        Public Function GetEvents(ByVal attributes() As Attribute) As EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
            Return TypeDescriptor.GetEvents(Me, attributes, True)
        End Function

        Public Function GetEvents() As EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
            Return TypeDescriptor.GetEvents(Me, True)
        End Function

        Public Function GetProperties(ByVal attributes() As Attribute) As PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
            ' Declared with upper bound Count - 1, so an empty list gives a zero-length array and
            ' the grid shows no rows.
            Dim properties(Me.Count - 1) As PropertyDescriptor
            For i As Integer = 0 To Me.Count - 1
                Dim prop As CustomProperty = Item(i)
                ' The caller's attribute filter becomes each descriptor's attribute set rather
                ' than being used to drop entries, so every list entry is returned.
                properties(i) = New CustomPropertyDescriptor(prop, attributes)
            Next

            Dim propCol = New PropertyDescriptorCollection(properties)
            Return propCol
        End Function

        Public Function GetProperties() As PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
            ' This overload gives the default reflected properties, not the list entries.
            Return TypeDescriptor.GetProperties(Me, True)
        End Function

        Public Function GetPropertyOwner(ByVal pd As PropertyDescriptor) As Object Implements ICustomTypeDescriptor.GetPropertyOwner
            ' The grid passes this back as the component to GetValue and SetValue; the descriptors
            ' ignore it and use their own CustomProperty.
            Return Me
        End Function
    End Class
End Namespace
