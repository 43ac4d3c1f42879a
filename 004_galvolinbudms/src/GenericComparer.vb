' Adapts caller-supplied delegates into one object that works both as an IEqualityComparer and as
' an IComparer, so lambdas can be handed to sorting, dictionary or LINQ APIs that expect those
' interfaces. Equals, GetHashCode and Compare each forward to the delegate stored in Equality,
' HashCode or Comparer. Constructors that get only some delegates fill the gaps with private
' defaults: equality derived from the comparison, and a fixed hash code.
Imports System
Imports System.Collections.Generic

Public Class GenericComparer(Of TData)
    Implements IEqualityComparer(Of TData), IComparer(Of TData)

    Public Delegate Function EqualityDelegate(data1 As TData, data2 As TData) As [Boolean]

    Public Delegate Function ComparerDelegate(data1 As TData, data2 As TData) As Integer

    Public Delegate Function GetHashCodeDelegate(obj As TData) As Integer

    Public Property [Equality]() As EqualityDelegate
        Get
            Return _Equality
        End Get
        Set(value As EqualityDelegate)
            _Equality = value
        End Set
    End Property
    Private _Equality As EqualityDelegate

    Public Property Comparer() As ComparerDelegate
        Get
            Return _Comparer
        End Get
        Set(value As ComparerDelegate)
            _Comparer = value
        End Set
    End Property
    Private _Comparer As ComparerDelegate

    Public Property HashCode() As GetHashCodeDelegate
        Get
            Return _HashCode
        End Get
        Set(value As GetHashCodeDelegate)
            _HashCode = value
        End Set
    End Property
    Private _HashCode As GetHashCodeDelegate

    Public Sub New()
        ' blank constructor for object initializer
    End Sub

    Public Sub New(comparer As ComparerDelegate)
        Me.Comparer = comparer
        Me.Equality = AddressOf DefaultEquals
        Me.HashCode = AddressOf DefaultGetHashCode
    End Sub

    Public Sub New(equalityDelegate As EqualityDelegate)
        Me.Equality = equalityDelegate
        Me.HashCode = AddressOf DefaultGetHashCode
    End Sub

    Public Sub New(equalityDelegate As EqualityDelegate, hashCodeDelegate As GetHashCodeDelegate)
        Me.Equality = equalityDelegate
        Me.HashCode = hashCodeDelegate
    End Sub

    Public Sub New(comparer As ComparerDelegate, equalityDelegate As EqualityDelegate)
        Me.Comparer = comparer
        Me.Equality = equalityDelegate
        Me.HashCode = AddressOf DefaultGetHashCode
    End Sub

    Public Sub New(comparer As ComparerDelegate, equalityDelegate As EqualityDelegate, hashCodeDelegate As GetHashCodeDelegate)
        Me.Comparer = comparer
        Me.Equality = equalityDelegate
        Me.HashCode = hashCodeDelegate
    End Sub

    Private Function DefaultEquals(x As TData, y As TData) As [Boolean]
        ' Two items count as equal exactly when the comparison delegate returns zero, e.g. a
        ' result of 0 gives True and -1 or 1 gives False, so this default needs Comparer to be
        ' set.
        Return Me.Comparer(x, y).Equals(0)
    End Function

    Private Function DefaultGetHashCode(obj As TData) As Integer
        ' Every object gets hash 1, so hash-based collections put all items in one bucket and rely
        ' entirely on Equals to tell them apart, which keeps the hash consistent with any equality
        ' delegate.
        Return 1
    End Function

    Public Function Equals(x As TData, y As TData) As [Boolean] Implements IEqualityComparer(Of TData).Equals
        Return Me.Equality(x, y)
    End Function

    Public Function GetHashCode(obj As TData) As Integer Implements IEqualityComparer(Of TData).GetHashCode
        Return Me.HashCode(obj)
    End Function

    Public Function Compare(x As TData, y As TData) As Integer Implements IComparer(Of TData).Compare
        Return Me.Comparer(x, y)
    End Function
End Class
