' A user control that wraps one combo box so the user can pick a TEnumDKSWeg value, which is held
' in a private CDKSWeg object. The constructor resets the state, builds the designer parts, and
' then fills and positions the combo. Property setters write the value into the CDKSWeg object and
' call refreshState, which selects the matching combo row. A user's pick flows back through the
' change handler into setInternalData and raises DKSWegClick. A counter makes the handler ignore
' selection changes that refreshState makes itself.
Option Explicit On

Imports galvolin.bu.dms.Data

Namespace ui
Public Class cmbDKSWeg

    Public Event DKSWegClick(ByVal sender As Object, ByVal e As EventArgs)

    Private _bControlInitDone As Boolean
    ''' <summary>
    ''' Greater than zero while refreshState is changing the selection, so the change handler treats
    ''' those changes as internal.
    ''' </summary>
    Private _iOnInternalRefresh As Integer
    ''' <summary>
    ''' The row index the handler last accepted; -1 means none, so the first real user pick counts
    ''' as a change.
    ''' </summary>
    Private _iLastSelectedIndex As Integer
    Private _oValue As New CDKSWeg

    <System.ComponentModel.Browsable(False)> _
    Public Property TheDKSWegAsString() As String
        Get
            Return Me.TheValueObject.TheStoringValue
        End Get
        Set(ByVal value As String)

            ' The string is parsed through a temporary CDKSWeg, and only its enum value is kept.
            Dim objTemp As New CDKSWeg(value)
            Me.setInternalData(objTemp.TheValue)

            Me.refreshState()

        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property TheDKSWeg() As TEnumDKSWeg
        Get
            Return Me.TheValueObject.TheValue
        End Get
        Set(ByVal value As TEnumDKSWeg)
            Me.setInternalData(value)
            Me.refreshState()
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property TheDKSValueObject() As CDKSWeg
        Get
            ' Returns a separate instance built from the current enum value, so changing it does
            ' not change the control's state.
            Dim objTemp As New CDKSWeg(Me.TheValueObject.TheValue)
            Return objTemp
        End Get
        Set(ByVal value As CDKSWeg)
            Me.setInternalData(value.TheValue)
            Me.refreshState()
        End Set
    End Property

    Public Sub New()
        MyBase.New()
        ' The state must exist before initControl, because fillDKSCombo reads _oValue for the row
        ' count and texts.
        Me.initInternalData()

        InitializeComponent()

        Me.initControl()
    End Sub

    Protected Overridable Sub initInternalData()
        Me._bControlInitDone = False
        Me._iOnInternalRefresh = 0
        Me._iLastSelectedIndex = -1
        Me._oValue = New CDKSWeg
    End Sub

    Protected Overridable Sub initControl()
        Me.initDKSCombo()
        Me.positioniereControls()
        ' This is set last, so any refreshState call made during setup does nothing.
        Me._bControlInitDone = True
    End Sub

    Protected Overridable Sub positioniereControls()
        Const iYBorder As Integer = 0
        Const iXBorder As Integer = 0

        ' The control's height follows the combo's height, and the combo is stretched to the
        ' control's full width.
        Dim iHeightOneLineControls As Integer = Me.cmbDKSValue.Height

        Me.Height = iHeightOneLineControls
        With Me.cmbDKSValue
            .Left = iXBorder
            .Top = iYBorder
            .Width = Me.Width
        End With

    End Sub

    Protected Sub initDKSCombo()
        With Me.cmbDKSValue
            .DropDownStyle = ComboBoxStyle.DropDownList
            .FilterType = galvolin.ui.ComfoBoxFilterType.StartsWith
            .Ziffernwahl = False
            .TabStop = True
            ' This width is temporary; positioniereControls runs after this inside initControl and
            ' sets the real width.
            .Width = 0
            .Visible = True
            .ErsterEintragLeer = False
        End With
        Me.fillDKSCombo(Me.cmbDKSValue)
    End Sub

    Protected Overridable Sub fillDKSCombo(ByVal theCombo As galvolin.ui.XPComfo)

        theCombo.Items.Clear()

        Dim obernimmtImHandCount As Integer = Me.TheValueObject.TheValueCount
        For i As Integer = 0 To obernimmtImHandCount - 1
            Dim objTemp As CDKSPrefixBase(Of TEnumDKSWeg) = Me._oValue.getValueAt(i)
            If objTemp IsNot Nothing Then

                ' Each row shows the display value, then a tab, then the description; refreshState
                ' later finds rows by the display value in column 0.
                Dim theText As String = objTemp.TheDisplayValue & MainConstants.vbTab & objTemp.TheDescription
                theCombo.Add(theText)
            End If
        Next
    End Sub

    Protected Overridable Sub SelectedIndexChanged(ByVal iIdx As Integer)
        Dim objTemp As CDKSPrefixBase(Of TEnumDKSWeg) = Me.TheValueObject.getValueAt(iIdx)
        ' If getValueAt returns Nothing for this index, the stored value stays unchanged.
        If objTemp IsNot Nothing Then
            Me.setInternalData(objTemp.TheValue)
        End If
    End Sub

    Protected ReadOnly Property TheValueObject() As CDKSWeg
        Get
            Return Me._oValue
        End Get
    End Property

    Protected Overridable Sub setInternalData(ByVal eaValue As TEnumDKSWeg)
        Me.TheValueObject.TheValue = eaValue
    End Sub

    Protected Overridable Sub refreshState()
        If Me._bControlInitDone = False Then
            Exit Sub
        End If
        Try
            Me._iOnInternalRefresh += 1

            ' This looks in column 0 for the current display value; when nothing matches, the
            ' first row is used.
            Dim iIdx As Integer = Me.cmbDKSValue.FindStringCol(0, Me.TheValueObject.TheDisplayValue, 0)
            If iIdx < 0 Then
                iIdx = 0
            End If

            ' Setting -1 first re-applies the selection even when the index is the same; both
            ' changes fall inside the counter, so the handler ignores them.
            Me._iLastSelectedIndex = -1
            Me.cmbDKSValue.SelectedIndex = -1

            Me._iLastSelectedIndex = iIdx
            Me.cmbDKSValue.SelectedIndex = iIdx

        Catch ex As Exception
            ' The error is shown but not rethrown, and Finally always lowers the counter so user
            ' changes are not blocked afterwards.
            Tools.ErrorMessage(ex, True)
        Finally
            Me._iOnInternalRefresh -= 1
        End Try

    End Sub

    Private Sub cmbDKSValue_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbDKSValue.SelectedIndexChanged
        If (Me._iOnInternalRefresh <= 0) Then
            ' Repeated events for an unchanged index are dropped, so DKSWegClick fires once for
            ' each real change.
            If Me._iLastSelectedIndex <> Me.cmbDKSValue.SelectedIndex Then
                Me._iLastSelectedIndex = Me.cmbDKSValue.SelectedIndex
                Me.SelectedIndexChanged(Me.cmbDKSValue.SelectedIndex)
                RaiseEvent DKSWegClick(Me, New EventArgs)

            End If
        End If
    End Sub

    Private Sub cmbDKSValue_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbDKSValue.Validated
        ' When focus leaves the combo, the selection snaps back to the row for the stored value.
        Me.refreshState()
    End Sub
End Class
End Namespace
