' A direction picker built on ctrlDKSPrefixBase that holds an EingangAusgangModi value in a
' private CDKSRichtung object. The setters write that value and call refreshState, as in the combo
' control. Its overrides supply the combo rows (description text plus an image), the search text
' and the current image from CDKSRichtung. User picks come back through SelectedIndexChanged, and
' the base DKSValueClick event is raised again as DKSDirectionClick.
Option Explicit On

Imports galvolin.bu.dms.Data

Namespace ui
Public Class ctrlDKSDirectionTGL
    Inherits ctrlDKSPrefixBase

    Public Event DKSDirectionClick(ByVal sender As Object, ByVal e As EventArgs)

    Private _oValue As New CDKSRichtung

    Public Sub New()
    End Sub

    <System.ComponentModel.Browsable(False)> _
    Public Property TheDKSDirection() As String
        Get
            Return Me.TheValueObject.TheStoringValue
        End Get
        Set(ByVal value As String)

            ' The string is parsed through a temporary CDKSRichtung, and only its enum value is
            ' kept.
            Dim objTemp As New CDKSRichtung(value)
            Me.setInternalData(objTemp.TheValue)

            Me.refreshState()

        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property TheDKSRichtung() As EingangAusgangModi
        Get
            Return Me.TheValueObject.TheValue
        End Get
        Set(ByVal value As EingangAusgangModi)
            Me.setInternalData(value)
            Me.refreshState()
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property TheDKSValueObject() As CDKSRichtung
        Get
            ' Returns a separate instance built from the current value, not the internal object.
            Dim objTemp As New CDKSRichtung(Me.TheValueObject.TheValue)
            Return objTemp
        End Get
        Set(ByVal value As CDKSRichtung)
            Me.setInternalData(value.TheValue)
            Me.refreshState()
        End Set
    End Property

    Protected Overrides Sub fillDKSCombo(ByVal theCombo As galvolin.ui.XPComfo)

        theCombo.Items.Clear()

        Dim obernimmtImHandCount As Integer = Me.TheValueObject.TheValueCount
        For i As Integer = 0 To obernimmtImHandCount - 1
            Dim objTemp As CDKSPrefixBase(Of EingangAusgangModi) = Me._oValue.getValueAt(i)
            If objTemp IsNot Nothing Then
                Dim theImage As Image
                ' Entries with an empty description become a single-space row only when the combo
                ' has no leading empty entry; otherwise no row is added for them.
                If Not String.IsNullOrEmpty(objTemp.TheDescription) Then
                    theCombo.Add(objTemp.TheDescription)
                    theImage = objTemp.getImageI(Me.Font, True, True)
                    ' The image is attached to the last item, so this relies on Add appending the
                    ' new row at the end.
                    CType(theCombo.Items(theCombo.Items.Count - 1), galvolin.ui.XPComfoItem).ItemPicture = theImage
                Else
                    If Not theCombo.ErsterEintragLeer Then
                        theCombo.Add(" ")
                    End If
                End If
            End If
        Next
    End Sub

    Protected Overrides ReadOnly Property TheCurrentSearchTextInTheCombo() As String
        Get
            ' The search text is the description, which matches the row text added in
            ' fillDKSCombo.
            Return Me.TheValueObject.TheDescription
        End Get
    End Property

    Protected Overrides ReadOnly Property TheCurrentImageValue() As System.Drawing.Image
        Get
            Return Me.TheValueObject.getImageI(Me.Font, True, True)
        End Get
    End Property

    Protected Overrides Sub SelectedIndexChanged(ByVal iIdx As Integer)
        ' A negative index means nothing is selected, so the stored value is left unchanged.
        If iIdx >= 0 Then
            Dim objTemp As CDKSPrefixBase(Of EingangAusgangModi) = Me.TheValueObject.getValueAt(iIdx)
            Me.setInternalData(objTemp.TheValue)
        End If
    End Sub

    Protected ReadOnly Property TheValueObject() As CDKSRichtung
        Get
            Return Me._oValue
        End Get
    End Property

    Protected Overrides Sub initInternalData()
        ' A fresh value object is created before the base initialisation runs, so the base setup
        ' works with the new object.
        Me._oValue = New CDKSRichtung
        MyBase.initInternalData()
    End Sub

    Protected Overrides Sub initControl()
        MyBase.initControl()
    End Sub

    Protected Overridable Sub setInternalData(ByVal eaValue As EingangAusgangModi)
        Me.TheValueObject.TheValue = eaValue
    End Sub

    ''' <summary>
    ''' Passes the base event on under a direction-specific name, reusing the same EventArgs.
    ''' </summary>
    Private Sub ctrlDKSDirectionTGL_DKSValueClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DKSValueClick
        RaiseEvent DKSDirectionClick(Me, e)
    End Sub
End Class
End Namespace
