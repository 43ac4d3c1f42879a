''' <summary>
''' Holds a street name and house number as an immutable pair of strings, with Empty as a shared
''' instance built from two empty strings. Equality compares both parts with String.Equals, which is
''' ordinal and case-sensitive, so "Hauptstr" and "hauptstr" differ. The hash combines both parts
''' with seed 17 and factor 31, masks each step to 31 bits so it stays non-negative, and uses -1 for
''' a null part. ToString drops the number when it is blank.
''' </summary>
Public Class Strasse
    Implements IEquatable(Of Strasse)

    Private _name As String
    Private _nr As String
    Public Shared Empty As New Strasse(String.Empty, String.Empty)

    Public Sub New(name As String, nr As String)
        Me._name = name
        Me._nr = nr
    End Sub

    Public ReadOnly Property Name As String
        Get
            Return _name
        End Get

    End Property

    Public ReadOnly Property Nr As String
        Get
            Return _nr
        End Get

    End Property

    Public Overrides Function ToString() As String
        Return If(String.IsNullOrWhiteSpace(Me.Nr), _name, _name & " " & Me.Nr)
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        Return Equals(TryCast(obj, Strasse))
    End Function

    Public Overloads Function Equals(other As Strasse) As Boolean Implements IEquatable(Of Strasse).Equals
        If other Is Nothing Then
            Return False
        End If

        Return String.Equals(other.Name, Me.Name) AndAlso
               String.Equals(other.Nr, Me.Nr)
    End Function

    Public Overrides Function GetHashCode() As Integer
        Dim hash As Long = 17
        hash = (hash * 31 + If(_name?.GetHashCode(), -1)) And &H7FFFFFFFL
        hash = (hash * 31 + If(_nr?.GetHashCode(), -1)) And &H7FFFFFFFL
        Return CInt(hash)
    End Function
End Class
