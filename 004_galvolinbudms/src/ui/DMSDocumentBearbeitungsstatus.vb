' Provides a user control that lets the user pick a document processing status from an owner-drawn
' combo box, where each row shows a coloured image and a label. The constructor fills the combo
' with DMSDocumentBearbeitungsstatusItem entries and selects the empty Keine entry; which entries
' are added depends on Main.Settings.IsCloudboxInhouse. The selected status is held in
' _DokumentBearbeitungStatus. Both the DokumentBearbeitungStatus setter and the combo's
' SelectedIndexChanged handler write to it, and each path raises DokumentBearbeitungStatusChanged.
' Drawing reuses a cached foreground brush, which OnForeColorChanged discards.
Imports galvolin.bu.dms.Data
Imports galvolin.common.ramain

Namespace ui
Public Class DMSDocumentBearbeitungsstatus : Inherits System.Windows.Forms.UserControl

	''' <summary>
	''' Pairs a label and an image with the status value they stand for; ToString returns the label,
	''' so the combo's text shows it.
	''' </summary>
	Private Class DMSDocumentBearbeitungsstatusItem
    Private _Text As String
    Private _Image As Image
    Private _DokumentBearbeitungStatus As DMSDocumentFields.DokumentBearbeitungStati

    Public Property Text() As String
        Get
            Return _Text
        End Get
        Set(ByVal value As String)
            _Text = value
        End Set
    End Property

    Public Property Image() As Image
        Get
            Return _Image
        End Get
        Set(ByVal value As Image)
            _Image = value
        End Set
    End Property

    Public Property DokumentBearbeitungStatus() As Global.galvolin.bu.dms.Data.DMSDocumentFields.DokumentBearbeitungStati
        Get
            Return _DokumentBearbeitungStatus
        End Get
        Set(ByVal value As Global.galvolin.bu.dms.Data.DMSDocumentFields.DokumentBearbeitungStati)
            _DokumentBearbeitungStatus = value
        End Set
    End Property

    Public Sub New(ByVal text As String, ByVal image As Image, ByVal dokumentBearbeitungStatus As DMSDocumentFields.DokumentBearbeitungStati)
        Me.Text = text
        Me.Image = image
        Me.DokumentBearbeitungStatus = dokumentBearbeitungStatus
    End Sub


    Public Overrides Function ToString() As String
        Return Me.Text
    End Function
End Class

#Region "Ereignisse"

    Public Event DokumentBearbeitungStatusChanged As System.EventHandler

#End Region

    ''' <summary>
    ''' Keeps the control's height locked to the combo's height, so layout cannot make it taller or
    ''' shorter than the combo.
    ''' </summary>
    Protected Overloads Overrides Sub OnResize(ByVal e As System.EventArgs)
        MyBase.OnResize(e)
        Me.Height = Me.cmbDokStatus.Height
    End Sub

    Public Sub New()
        MyBase.New()

        Me.InitializeComponent()

        ' The empty first entry stands for Keine; it is kept in a local so it can be selected at
        ' the end of the constructor.
        Dim item As New DMSDocumentBearbeitungsstatusItem("", Nothing, DMSDocumentFields.DokumentBearbeitungStati.Keine)
        With Me.cmbDokStatus
            ' Row height follows the 16-pixel image so each drawn image fits its row.
            .ItemHeight = My.Resources.Grün16x16x256.Height
            .Items.Add(item)
            .Items.Add(New DMSDocumentBearbeitungsstatusItem("Erledigt", My.Resources.Grün16x16x256, DMSDocumentFields.DokumentBearbeitungStati.Erledigt))
            .Items.Add(New DMSDocumentBearbeitungsstatusItem("In Bearbeitung", My.Resources.Orange16x16x256, DMSDocumentFields.DokumentBearbeitungStati.InBearbeitung))
            ' The Abnahme, AbnahmeErfolgt, Erinnerung, Ruekruffbitte and SpäterErledigen states
            ' are offered only when the inhouse setting is on; otherwise Überfällig is the only
            ' extra entry.
            If Main.Settings.IsCloudboxInhouse Then
                .Items.Add(New DMSDocumentBearbeitungsstatusItem("Controlling/Abnahme", My.Resources.Blue2_16x16x256, DMSDocumentFields.DokumentBearbeitungStati.Abnahme))
                .Items.Add(New DMSDocumentBearbeitungsstatusItem("Controlling/Abnahme erfolgt", My.Resources.Schwarz16x16x256, DMSDocumentFields.DokumentBearbeitungStati.AbnahmeErfolgt))
                .Items.Add(New DMSDocumentBearbeitungsstatusItem("Überfällig", My.Resources.Rot16x16x256, DMSDocumentFields.DokumentBearbeitungStati.Ueberfaellig))
                .Items.Add(New DMSDocumentBearbeitungsstatusItem("Erinnerung", My.Resources.DunkelOrange16x16x256, DMSDocumentFields.DokumentBearbeitungStati.Erinnerung))
                .Items.Add(New DMSDocumentBearbeitungsstatusItem("Rückrufbitte", My.Resources.Lila16x16x256____Kopie, DMSDocumentFields.DokumentBearbeitungStati.Ruekruffbitte))
                .Items.Add(New DMSDocumentBearbeitungsstatusItem("Später erledigen", My.Resources.Grau16x16x256, DMSDocumentFields.DokumentBearbeitungStati.SpäterErledigen))
            Else
                .Items.Add(New DMSDocumentBearbeitungsstatusItem("Überfällig", My.Resources.Rot16x16x256, DMSDocumentFields.DokumentBearbeitungStati.Ueberfaellig))
            End If
        End With

        _DokumentBearbeitungStatus = DMSDocumentFields.DokumentBearbeitungStati.Keine

        ' Selecting the entry fires cmbDokStatus_SelectedIndexChanged, which sets the field to
        ' Keine again and raises DokumentBearbeitungStatusChanged before any caller can have
        ' subscribed.
        Me.cmbDokStatus.SelectedItem = item

    End Sub

    Private _DokumentBearbeitungStatus As DMSDocumentFields.DokumentBearbeitungStati

    Public Property DokumentBearbeitungStatus() As DMSDocumentFields.DokumentBearbeitungStati
        Get
            Return _DokumentBearbeitungStatus
        End Get
        Set(ByVal value As DMSDocumentFields.DokumentBearbeitungStati)
            ' Assigning the current value does nothing and raises no event. If no entry carries
            ' the new value, such as Abnahme when the inhouse entries were not added, the field
            ' changes but the combo keeps its previous selection.
            If Not _DokumentBearbeitungStatus.Equals(value) Then
                _DokumentBearbeitungStatus = value

                For Each bstat As DMSDocumentBearbeitungsstatusItem In Me.cmbDokStatus.Items
                    If bstat.DokumentBearbeitungStatus = _DokumentBearbeitungStatus Then
                        ' When this moves the selection, cmbDokStatus_SelectedIndexChanged also
                        ' runs and raises DokumentBearbeitungStatusChanged itself, before the
                        ' RaiseEvent below.
                        Me.cmbDokStatus.SelectedItem = bstat
                        Exit For
                    End If
                Next

                RaiseEvent DokumentBearbeitungStatusChanged(Me, EventArgs.Empty)

            End If
        End Set
    End Property

#Region "ComboBox - Methoden"

    Private Sub cmbDokStatus_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles cmbDokStatus.DrawItem
        Try
            ' An index of -1 arrives when there is no item to draw, so nothing is painted then.
            If e.Index >= 0 Then

                Dim bstat As DMSDocumentBearbeitungsstatusItem = CType(Me.cmbDokStatus.Items(e.Index), DMSDocumentBearbeitungsstatusItem)
                If bstat IsNot Nothing Then

                    Dim sText As String = bstat.Text.RANoNothing

                    'Farbe des Items als Pinsel 
                    If foreColorBrush Is Nothing Then
                        ' Created on the first draw, or after OnForeColorChanged has cleared it.
                        foreColorBrush = New SolidBrush(e.ForeColor)
                    Else
                        ' The cached brush is replaced only when the colour passed for this row
                        ' differs from it, so most rows draw without allocating a brush; the old
                        ' brush is disposed first.
                        If Not foreColorBrush.Color.Equals(e.ForeColor) Then
                            foreColorBrush.Dispose()
                            foreColorBrush = New SolidBrush(e.ForeColor)
                        End If
                    End If

                    'Soll das Element selektiert angezeigt werden ?
                    Dim currentBrush As Brush
                    ' Only these exact flag combinations use the highlight text brush; a state
                    ' that carries any further flag compares unequal and falls back to the
                    ' foreground brush.
                    If e.State = DrawItemState.Selected OrElse e.State = (DrawItemState.ComboBoxEdit Or DrawItemState.Focus) OrElse e.State = (DrawItemState.Focus Or DrawItemState.Selected) Then
                        currentBrush = System.Drawing.SystemBrushes.HighlightText
                    Else
                        currentBrush = foreColorBrush
                    End If


                    'Hintergrund zeichnen
                    e.DrawBackground()

                    'Image im Items zeichnen
                    Dim img As Size = New Size(0, 0)
                    If bstat.Image IsNot Nothing Then
                        img = bstat.Image.Size
                        ' The image is drawn at its own size at the row's top-left corner, and its
                        ' width then shifts the text to the right.
                        e.Graphics.DrawImageUnscaled(bstat.Image, e.Bounds.X, e.Bounds.Y)
                    End If

                    'Text im Item zeichnen
                    Dim htext As SizeF = e.Graphics.MeasureString(sText, Me.cmbDokStatus.Font)
                    ' Text starts one pixel to the right of the image and is centred against the
                    ' image height. For example, a 16-pixel image and a 13-pixel text height give
                    ' a y offset of (16 - 13) / 2 = 1.5. Without an image, both width and height
                    ' are 0, so the text starts at x + 1.
                    e.Graphics.DrawString(bstat.Text, Me.cmbDokStatus.Font, currentBrush, img.Width + 1 + e.Bounds.X, e.Bounds.Y + (img.Height - htext.Height) / 2)
                    e.DrawFocusRectangle()

                    bstat = Nothing

                End If
            End If

        Catch ex As Exception
            ' Any drawing error is reported through Tools.ErrorMessage instead of leaving the
            ' paint handler.
            Tools.ErrorMessage(ex)
        End Try

    End Sub

    Private Sub cmbDokStatus_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles cmbDokStatus.KeyDown
        ' Backspace or Delete clears the status by going through the property, which selects the
        ' empty entry and raises the change event.
        If (e.KeyCode = System.Windows.Forms.Keys.Back) Or (e.KeyCode = System.Windows.Forms.Keys.Delete) Then
            Me.DokumentBearbeitungStatus = DMSDocumentFields.DokumentBearbeitungStati.Keine
        End If

    End Sub

    Private Sub cmbDokStatus_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbDokStatus.SelectedIndexChanged
        ' Writes the field directly and skips the setter's comparison, so every index change
        ' raises DokumentBearbeitungStatusChanged, whether the user or code made it.
        Me._DokumentBearbeitungStatus = DirectCast(Me.cmbDokStatus.SelectedItem, DMSDocumentBearbeitungsstatusItem).DokumentBearbeitungStatus
        RaiseEvent DokumentBearbeitungStatusChanged(Me, EventArgs.Empty)
    End Sub

#End Region

#Region "Befehle, die ans Control weitergeleitet werden"

    Protected Overloads Overrides Sub OnEnabledChanged(ByVal e As EventArgs)
        MyBase.OnEnabledChanged(e)
        ' The inner combo follows the control's Enabled state.
        Me.cmbDokStatus.Enabled = Me.Enabled
    End Sub


    Private BackColorBrush As SolidBrush
    Protected Overloads Overrides Sub OnBackColorChanged(ByVal e As EventArgs)
        MyBase.OnBackColorChanged(e)
        If BackColorBrush IsNot Nothing Then
            BackColorBrush.Dispose()
            BackColorBrush = Nothing
        End If
    End Sub

    Private foreColorBrush As SolidBrush
    Protected Overloads Overrides Sub OnForeColorChanged(ByVal e As EventArgs)
        MyBase.OnForeColorChanged(e)
        ' Dropping the cached brush makes the next cmbDokStatus_DrawItem build a new one in the
        ' new colour.
        If foreColorBrush IsNot Nothing Then
            foreColorBrush.Dispose()
            foreColorBrush = Nothing
        End If
    End Sub

#End Region

End Class
End Namespace
