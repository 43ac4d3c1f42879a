' Holds an Abtretungsdatum, Name, Plz, Ort and Auslandskennzeichen, plus an internal Id, and
' supports copying and comparison. Assign copies every field from a source, and Clone builds a
' fresh instance and fills it through Assign. AreEqual compares two instances field by field and
' treats two Nothing values as equal and a single Nothing as unequal.
Namespace Foko

	Public Class Abtretungsinfo
		Implements ICloneable

		''' <summary>
		''' Visible only inside the assembly; Assign and Clone copy it, but AreEqual ignores it, so
		''' two records with different Ids can still compare equal.
		''' </summary>
		Private _Id As Integer
		Friend Property Id As Integer
			Get
				Return _Id
			End Get
			Set(value As Integer)
				_Id = value
			End Set
		End Property

		Private _Abtretungsdatum As Date
		Public Property Abtretungsdatum As Date
			Get
				Return _Abtretungsdatum
			End Get
			Set(value As Date)
				_Abtretungsdatum = value
			End Set
		End Property

		Private _Name As String
		Public Property Name As String
			Get
				Return _Name
			End Get
			Set(value As String)
				_Name = value
			End Set
		End Property

		Private _Plz As String
		Public Property Plz As String
			Get
				Return _Plz
			End Get
			Set(value As String)
				_Plz = value
			End Set
		End Property

		Private _Ort As String
		Public Property Ort As String
			Get
				Return _Ort
			End Get
			Set(value As String)
				_Ort = value
			End Set
		End Property

		Private _Auslandskennzeichen As String
		Public Property Auslandskennzeichen As String
			Get
				Return _Auslandskennzeichen
			End Get
			Set(value As String)
				_Auslandskennzeichen = value
			End Set
		End Property

		Sub New()
			MyBase.New()
			Id = 0
			' Date.MinValue and empty strings mark an unset record, so a freshly built instance
			' has no field set to Nothing.
			Abtretungsdatum = Date.MinValue
			Name = String.Empty
			Plz = String.Empty
			Ort = String.Empty
			Auslandskennzeichen = String.Empty
		End Sub

		''' <summary>Kopiert die Werte der Quelle in die Zielinstanz</summary>
		Public Sub Assign(source As Abtretungsinfo)
			' A Nothing source throws at this line, and because Id is copied as well, a clone
			' keeps the same Id.
			Id = source.Id
			Abtretungsdatum = source.Abtretungsdatum
			Name = source.Name
			Plz = source.Plz
			Ort = source.Ort
			Auslandskennzeichen = source.Auslandskennzeichen
		End Sub

		''' <summary>Erzeugt eine Kopie der aktuellen Instanz.</summary>
		Public Function Clone() As Object Implements System.ICloneable.Clone
			Dim result As New Abtretungsinfo()
			result.Assign(Me)
			Return result
		End Function

		Friend Shared Function AreEqual(abtretungsinfo1 As Abtretungsinfo, abtretungsinfo2 As Abtretungsinfo) As Boolean
			If abtretungsinfo1 Is Nothing AndAlso abtretungsinfo2 Is Nothing Then
				Return True
			End If

			If abtretungsinfo1 Is Nothing OrElse abtretungsinfo2 Is Nothing Then
				Return False
			End If

			' The string fields use VB string equality, under which Nothing and an empty string
			' count as equal.
			Return Date.Compare(abtretungsinfo1.Abtretungsdatum, abtretungsinfo2.Abtretungsdatum) = 0 AndAlso
			   abtretungsinfo1.Name = abtretungsinfo2.Name AndAlso
			   abtretungsinfo1.Plz = abtretungsinfo2.Plz AndAlso
			   abtretungsinfo1.Ort = abtretungsinfo2.Ort AndAlso
			   abtretungsinfo1.Auslandskennzeichen = abtretungsinfo2.Auslandskennzeichen

		End Function
	End Class

End Namespace
