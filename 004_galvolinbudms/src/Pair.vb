''' <summary>
''' Holds two values in public fields, with equality through each component's Equals and a hash
''' built from both component hashes.
''' </summary>
Public Class Pair(Of Type1, Type2)
	Implements IEquatable(Of Pair(Of Type1, Type2))
	Public First As Type1
	Public Second As Type2
	Public Sub New(ByVal first As Type1, ByVal second As Type2)
		Me.First = first
		Me.Second = second
	End Sub

	'wir brauchen einen default-Konstruktor
	Sub New()
	End Sub

	Public Overloads Function Equals(ByVal other As Pair(Of Type1, Type2)) As Boolean Implements IEquatable(Of Pair(Of Type1, Type2)).Equals
		Return Me.First.Equals(other.First) AndAlso Me.Second.Equals(other.Second)
	End Function


	Public Overrides Function GetHashCode() As Integer
		' The sum is taken as Long and reduced mod Integer.MaxValue to fit; for example,
		' 2147483647 + 5 becomes 5.
		Dim hash As Long = CLng(Me.First.GetHashCode()) + CLng(Me.Second.GetHashCode())
		Return CInt(hash Mod Integer.MaxValue)
	End Function

End Class
