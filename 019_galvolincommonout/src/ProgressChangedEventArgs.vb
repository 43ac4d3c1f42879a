''' <summary>
''' Progress event data; the constructor stores the absolute current value capped at the upper bound
''' (-7 with bound 5 gives 5), but the setters apply no such checks.
''' </summary>
Public Class ProgressChangedEventArgs
	Inherits EventArgs

	Private m_Current As Integer
	Private m_UpperBound As Integer

	Public Sub New(iCurrent As Integer, iUpperBound As Integer)
		m_UpperBound = iUpperBound
		m_Current = Math.Abs(iCurrent)

		If m_Current > m_UpperBound Then
			m_Current = m_UpperBound
		End If
	End Sub

	Public Property Current() As Integer
		Get
			Return m_Current
		End Get
		Set
			m_Current = Value
		End Set
	End Property

	Public Property UpperBound() As Integer
		Get
			Return m_UpperBound
		End Get
		Friend Set
			m_UpperBound = Value
		End Set
	End Property
End Class
