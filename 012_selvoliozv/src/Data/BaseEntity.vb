' Base class for LINQ to SQL mapped entities that raises property change notifications and can
' check string property values against the length in each property's Column DbType.
Imports System.ComponentModel
Imports System.Data.Linq.Mapping
Imports System.Reflection
Imports System.Text.RegularExpressions

Imports Selvolio.ZV.Definitions

Namespace Data
Public Class BaseEntity
    Implements INotifyPropertyChanged
    Implements INotifyPropertyChanging

#Region "Events"
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Public Event PropertyChanging As PropertyChangingEventHandler Implements INotifyPropertyChanging.PropertyChanging
#End Region

#Region "Constructor"

    Public Sub New()

    End Sub

#End Region

#Region "Protected/Private Methods"
    ''' <summary>
    ''' Subclasses call these from their property setters: the Changing event before the field is
    ''' assigned and the Changed event after it.
    ''' </summary>
    Protected Overridable Sub DoPropertyChanged(ByVal propName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propName))
    End Sub
    Protected Overridable Sub DoPropertyChanging(ByVal propName As String)
        RaiseEvent PropertyChanging(Me, New PropertyChangingEventArgs(propName))
    End Sub
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Returns False at the first string property whose value is longer than its declared length,
    ''' and sets fieldPath to "TypeName.PropertyName"; otherwise returns True with fieldPath empty.
    ''' </summary>
    Public Function CheckContentLength(ByRef fieldPath As String) As Boolean
        fieldPath = String.Empty
        ' For DbType "NVarChar(50) NOT NULL", group 2 is "50", so any value longer than 50
        ' characters fails.
        Dim pattern As String = "^([A-Za-z]*)\(([0-9]*)\).*$"
        Dim regEx As New Regex(pattern)
        For Each pi As PropertyInfo In Me.GetType.GetProperties
            If (pi.PropertyType.Equals(GetType(String))) Then

                For Each itm In pi.GetCustomAttributes(True)

                    If (TypeOf itm Is ColumnAttribute) Then

                        Dim col As ColumnAttribute = TryCast(itm, ColumnAttribute)

                        Dim regExResult = regEx.Match(col.DbType)
                        Dim maxLength As Integer
                        If (regExResult.Success()) Then
                            If (Integer.TryParse(regExResult.Groups(2).Value, maxLength)) Then

                                Dim actStrVal As String = TryCast(pi.GetValue(Me), String)
                                ' Nothing values are never counted as too long.
                                If ((actStrVal IsNot Nothing) AndAlso (actStrVal.Length() > maxLength)) Then
                                    fieldPath = String.Format("{0}.{1}", Me.GetType.Name, pi.Name)
                                    Return False
                                End If

                            Else
                                ' "VarChar()" matches with an empty group 2, which does not parse,
                                ' so the rest of this property's attributes are skipped.
                                Exit For
                            End If
                        Else
                            ' "NVarChar(MAX)" does not match the pattern, so the property is not
                            ' length-checked.
                            Exit For
                        End If

                    End If
                Next
            End If
        Next
        Return True
    End Function

#End Region

End Class
End Namespace
