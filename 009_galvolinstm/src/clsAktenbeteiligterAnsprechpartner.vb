''' <summary>
''' Holds a contact-person number in a serializable object. The accompanying comparer treats two
''' holders as equal when their numbers match, so hash-based collections or Distinct can remove
''' duplicates by number.
''' </summary>
<Serializable()>
Public Class clsAktenbeteiligterAnsprechpartner

	Public Shared ReadOnly AnsprechpartnerNrWertFuerAuswahlliste As Integer = 255

	Public Sub New()
		AnsprechpartnerNr = 0
	End Sub

	Public Sub New(ByVal iAnsprechpartnerNr As Integer)
		AnsprechpartnerNr = 0
		AnsprechpartnerNr = iAnsprechpartnerNr
	End Sub

	Private _AnsprechpartnerNr As Integer
	Public Property AnsprechpartnerNr As Integer
		Get
			Return _AnsprechpartnerNr
		End Get
		Set(ByVal value As Integer)
			_AnsprechpartnerNr = value
		End Set
	End Property
End Class

Public Class clsAktenbeteiligterAnsprechpartnerEqualityComparerByNr
	Implements IEqualityComparer(Of clsAktenbeteiligterAnsprechpartner)
	Public Overloads Function Equals(ByVal x As clsAktenbeteiligterAnsprechpartner, ByVal y As clsAktenbeteiligterAnsprechpartner) As Boolean Implements System.Collections.Generic.IEqualityComparer(Of clsAktenbeteiligterAnsprechpartner).Equals
		' Two Nothing values count as equal, while Nothing against an instance counts as unequal.
		If x Is Nothing Then Return y Is Nothing Else If y Is Nothing Then Return False
		Return x.AnsprechpartnerNr = y.AnsprechpartnerNr
	End Function

	Public Overloads Function GetHashCode(ByVal obj As clsAktenbeteiligterAnsprechpartner) As Integer Implements System.Collections.Generic.IEqualityComparer(Of clsAktenbeteiligterAnsprechpartner).GetHashCode
		' Nothing hashes to -1, which fits Equals because every Nothing equals every other
		' Nothing.
		If obj Is Nothing Then Return -1
		Return obj.AnsprechpartnerNr.GetHashCode()
	End Function
End Class
