' Shows the fields of one DMS document as labels and icons on a control with a gradient
' background. Assigning the write-only DMSDocumentFields property wraps the value in
' ViewDMSDocumentFields, sends each text through SetLabelText so that each label and its tooltip
' match, and looks up the icon images by key in Main.Settings. Assigning Nothing blanks every
' label, tooltip and image. The constructor does this after InitializeComponent, so the control
' starts empty.
Imports galvolin.bu.dms.Data

Namespace ui
Friend Class DMSDocumentInfo

#Region "Properties"

    ''' <summary>
    ''' The property is write-only, and the control keeps no reference to the assigned fields, only
    ''' the texts and images taken from them.
    ''' </summary>
    Public WriteOnly Property DMSDocumentFields() As DMSDocumentFields
        Set(ByVal Value As DMSDocumentFields)

            Dim documentFields As ViewDMSDocumentFields

            If Value IsNot Nothing Then
                documentFields = New ViewDMSDocumentFields(Value)

                SetLabelText(Me.lblDateiname, documentFields.Dateiname)
                SetLabelText(Me.lblDatum, documentFields.Dokumentdatum.ToString)
                SetLabelText(Me.lblBemerkung, documentFields.Bemerkung)
                SetLabelText(Me.lblAbsenerEmpfaenger, documentFields.AbsenderEmpfaenger)
                SetLabelText(Me.lblRubrik, documentFields.Rubrik)
                SetLabelText(Me.lblSchlagwort, documentFields.Schlagwort)
                SetLabelText(Me.lblSB, documentFields.Sachbearbeiter)
                SetLabelText(Me.lblDZ, documentFields.Diktatzeichen)

                Me.imgInOut.Image = Main.Settings.Image(documentFields.InOut.ImageKey)
                ' The size of the InOut image is reused for the other two picture boxes below, so
                ' all three icons get its dimensions.
                Me.imgInOut.Size = Me.imgInOut.Image.Size
                Me.imgSpeicherformat.Image = Main.Settings.Image(documentFields.SaveFormat.ImageKey)
                Me.imgSpeicherformat.Size = Me.imgInOut.Image.Size
                Me.imgVersandweg.Image = Main.Settings.Image(documentFields.Versandweg.ImageKey)
                Me.imgVersandweg.Size = Me.imgInOut.Image.Size
                documentFields = Nothing
            Else
                Me.lblDateiname.Text = String.Empty
                Me.lblDatum.Text = String.Empty
                Me.lblBemerkung.Text = String.Empty
                Me.lblAbsenerEmpfaenger.Text = String.Empty
                Me.lblRubrik.Text = String.Empty
                Me.lblSchlagwort.Text = String.Empty
                Me.lblSB.Text = String.Empty
                Me.lblDZ.Text = String.Empty
                ' Removes the tooltips that SetLabelText attached, so an emptied label shows no
                ' old tip.
                Me.ToolTip1.RemoveAll()

                Me.imgInOut.Image = Nothing
                Me.imgSpeicherformat.Image = Nothing
                Me.imgVersandweg.Image = Nothing
            End If
        End Set

    End Property

#End Region

    Private Sub SetLabelText(ByVal label As Label, ByVal text As String)
        label.Text = text
        Me.ToolTip1.SetToolTip(label, text)
    End Sub

    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' Paints a diagonal gradient from the top-left to the bottom-right corner of the clip
        ' rectangle, and Using disposes of the brush after the fill.
        Using myBrush As New Drawing2D.LinearGradientBrush(e.ClipRectangle.Location, New Point(e.ClipRectangle.Right, e.ClipRectangle.Bottom), Color.LightGray, Color.DarkGray)
            e.Graphics.FillRectangle(myBrush, e.ClipRectangle)
        End Using
    End Sub

    Public Sub New()
        InitializeComponent()
        Me.DMSDocumentFields = Nothing
    End Sub

End Class
End Namespace
