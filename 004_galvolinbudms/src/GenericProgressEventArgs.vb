''' <summary>
''' Carries progress data to event handlers: a minimum, maximum and current position, a text and any
''' state object. The inherited Cancel flag starts False through the base constructor, and a handler
''' can set it.
''' </summary>
Public Class GenericProgressEventArgs
	Inherits System.ComponentModel.CancelEventArgs
	Public Sub New()
		MyBase.New(False)
	End Sub
	Private _ProgressMin As Integer

	Public Property ProgressMin() As Integer
		Get
			Return _ProgressMin
		End Get
		Set(ByVal value As Integer)
			_ProgressMin = value
		End Set
	End Property

	Private _ProgressMax As Integer

	Public Property ProgressMax() As Integer
		Get
			Return _ProgressMax
		End Get
		Set(ByVal value As Integer)
			_ProgressMax = value
		End Set
	End Property

	''' <summary>
	''' ProgressCurrent is not checked against ProgressMin or ProgressMax.
	''' </summary>
	Private _ProgressCurrent As Integer

	Public Property ProgressCurrent() As Integer
		Get
			Return _ProgressCurrent
		End Get
		Set(ByVal value As Integer)
			_ProgressCurrent = value
		End Set
	End Property

	Private _InfoText As String

	Public Property InfoText() As String
		Get
			Return _InfoText
		End Get
		Set(ByVal value As String)
			_InfoText = value
		End Set
	End Property

	Private _UserState As Object

	Public Property UserState() As Object
		Get
			Return _UserState
		End Get
		Set(ByVal value As Object)
			_UserState = value
		End Set
	End Property
End Class
