' Specialises ctrlDKSPrefixBase for a CDKSWeg value held in _oValue. It fills the base class's
' combo from that object's list of values and maps combo selections back to TEnumDKSWeg values.
' The value can be read or set as a storage string, as an enum or as a CDKSWeg, and every setter
' goes through setInternalData and then refreshState. The base class's DKSValueClick is re-raised
' as DKSWegClick.
Option Strict On

Imports galvolin.bu.dms.Data

Namespace ui
Public Class ctrlDKSWegTGL : Inherits galvolin.bu.dms.ui.ctrlDKSPrefixBase

	Public Sub New()
		MyBase.new()
	End Sub

	''' <summary>
	''' Forwards the base click under the type-specific event name, with this control as sender.
	''' </summary>
	Private Sub ctrlDKSWegTGL_DKSValueClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DKSValueClick
		RaiseEvent DKSWegClick(Me, e)
	End Sub

#Region "Methoden"

	Protected Overrides Sub initInternalData()
		_oValue = New CDKSWeg
		MyBase.initInternalData()
	End Sub

	Protected Overrides Sub initControl()
		MyBase.initControl()
	End Sub

#End Region

#Region "Datamanagement"

	<System.ComponentModel.Browsable(False)>
	Public Property TheDKSWegAsString() As String
		Get
			Return Me.TheValueObject.TheStoringValue
		End Get
		Set(ByVal value As String)
			' The string is parsed through a temporary CDKSWeg, and only its enum value is kept.
			Dim oValue As New CDKSWeg(value)
			setInternalData(oValue.TheValue)
			refreshState()
		End Set
	End Property

	<System.ComponentModel.Browsable(False)>
	Public Property TheDKSWeg() As TEnumDKSWeg
		Get
			Return Me.TheValueObject.TheValue
		End Get
		Set(ByVal value As TEnumDKSWeg)
			setInternalData(value)
			refreshState()
		End Set
	End Property

	<System.ComponentModel.Browsable(False)>
	Public Property TheDKSValueObject() As CDKSWeg
		Get
			' Returns a new CDKSWeg built from the current value, not _oValue itself.
			Return New CDKSWeg(Me.TheValueObject.TheValue)
		End Get
		Set(ByVal value As CDKSWeg)
			setInternalData(value.TheValue)
			refreshState()
		End Set
	End Property

	'Diese Variable würde ich gerne in der CTRL Startklasse anlegen, werde kann in der derzeitigen Programmiersprach (Net 3.5) nur einen Objektyp deklarieren
	Private _oValue As New CDKSWeg

	Protected ReadOnly Property TheValueObject() As CDKSWeg
		Get
			Return _oValue
		End Get
	End Property

	Protected Overrides Sub fillDKSCombo(ByVal theCombo As galvolin.ui.XPComfo)
		theCombo.Items.Clear()
		' Each value that is not Nothing adds one row, except that an empty description adds no
		' row when ErsterEintragLeer is set. SelectedIndexChanged maps a row index straight to
		' getValueAt, so rows and value positions line up only while every value adds a row.
		For ix As Integer = 0 To TheValueObject.TheValueCount - 1
			Dim oValue As galvolin.bu.dms.Data.CDKSPrefixBase(Of TEnumDKSWeg) = _oValue.getValueAt(ix)
			Dim ImagetF As Image
			If oValue IsNot Nothing Then
				If Not String.IsNullOrEmpty(oValue.TheDescription) Then
					theCombo.Add(oValue.TheDescription)
					ImagetF = oValue.getImageI(Me.Font, True, True)
					' The picture goes onto the row just added, which is the last item.
					DirectCast(theCombo.Items(theCombo.Items.Count - 1), galvolin.ui.XPComfoItem).ItemPicture = ImagetF
				Else
					If Not theCombo.ErsterEintragLeer Then theCombo.Add(" ")
				End If
			End If
		Next
	End Sub

	Protected Overrides ReadOnly Property TheCurrentSearchTextInTheCombo() As String
		Get
			Return TheValueObject.TheDescription
		End Get
	End Property

	Protected Overloads Overrides ReadOnly Property TheCurrentImageValue() As Image
		Get
			Return TheValueObject.getImageI(Me.Font, True, True)
		End Get
	End Property

#End Region

#Region "Ereignissse"

	Public Delegate Sub DKSWegClickEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
	''' <summary>
	''' Shadows hides any base member named DKSWegClick.
	''' </summary>
	Public Shadows Event DKSWegClick As DKSWegClickEventHandler

	Protected Overrides Sub SelectedIndexChanged(ByVal iIdx As Integer)
		' A negative index means no row is selected, and the value stays unchanged.
		If iIdx >= 0 Then
			Dim oValue As galvolin.bu.dms.Data.CDKSPrefixBase(Of TEnumDKSWeg) = TheValueObject.getValueAt(iIdx)
			setInternalData(oValue.TheValue)
		End If
	End Sub

#End Region

#Region "Kovention"
	'Hier wirs genauer festgelegt, wo die Werte liegen und wie wie verarbeitet werden
	'hier wird einfach der Wert gesetzt
	Protected Overridable Sub setInternalData(ByVal eaValue As TEnumDKSWeg)
		Me.TheValueObject.TheValue = eaValue
	End Sub

#End Region

End Class

End Namespace
