Namespace ui

''' <summary>
''' Dialog to select a color for a category
''' </summary>
Partial Friend Class frmColorCategory

    Private DefaultFarbeAkteNotiz As Color = Color.FromArgb(156, 255, 255)
    Private m_selectedColor As Color
    Private m_dialogResult As MsgBoxResult = MsgBoxResult.Cancel

    Friend Sub New()
        InitializeComponent()
    End Sub

#Region "Behaviors"
    ''' <summary>
    ''' Perform a Click on the PicBox Click
    ''' - Sichern des Status
    ''' - Ausblenden des Formulars
    ''' </summary>
    Private Sub picKategorie_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' These handlers are attached only to the swatches, so the cast holds.
        Dim picBox As AktennotizBildchen = DirectCast(sender, AktennotizBildchen)
        Me.m_selectedColor = picBox.BackColor
        ' Only a swatch click sets Ok; any other way of closing leaves Cancel and the colour
        ' passed in.
        Me.m_dialogResult = MsgBoxResult.Ok
        Me.Close()
    End Sub

    ''' <summary>
    ''' Set the Highlight around the current picBox
    ''' </summary>
    ''' <param name="sender">The picturebox the user moved the mouse over</param>
    ''' <param name="e">No additional data relevant for this event</param>
    Private Sub picKategorie_MouseHover(ByVal sender As Object, ByVal e As EventArgs)
        Dim picBox As AktennotizBildchen = DirectCast(sender, AktennotizBildchen)
        ' A 22x22 marker offset by 3 px frames the 16x16 swatch with 3 px on each side.
        Me.MouseOverHighlight.Location = New Point(picBox.Location.X - 3, picBox.Location.Y - 3)
        Me.MouseOverHighlight.Visible = True
    End Sub

    Private Sub picKategorie_MouseLeave(ByVal sender As Object, ByVal e As EventArgs)
        Me.MouseOverHighlight.Visible = False
    End Sub
#End Region

#Region "Dialog Result"
    Friend ReadOnly Property DialogResult() As MsgBoxResult
        Get
            Return Me.m_dialogResult
        End Get
    End Property
#End Region

#Region "Selected Color"
    Friend Property SelectedColor() As Color
        Get
            Return Me.m_selectedColor
        End Get
        Set(ByVal inputValue As Color)
            Me.m_selectedColor = inputValue
            ' The matching swatch is marked as soon as the caller assigns the current colour.
            Me.HighlightSelectedKategorie()
        End Set
    End Property

    ''' <summary>
    ''' Resolve a retrieved RGB(0, 0, 0) to the default color
    ''' </summary>
    Private Function SelectedColorResolved() As Color
        ' Black converts to OLE 0, which is stored to mean "no colour", so black resolves to the
        ' default.
        If ColorTranslator.ToOle(Me.m_selectedColor) = 0 Then
            Return Me.DefaultFarbeAkteNotiz
        Else
            Return Me.m_selectedColor
        End If
    End Function

    ''' <summary>
    ''' Convert a given default color to RGB(0, 0, 0)
    ''' </summary>
    ''' <param name="ColorValue">The color to save</param>
    Private Sub SetInternalSelectedColorHelper(ByRef ColorValue As Color)
        If ColorValue = Me.DefaultFarbeAkteNotiz Then
            Me.m_selectedColor = Color.FromArgb(0, 0, 0)
        Else
            Me.m_selectedColor = ColorValue
        End If
    End Sub
#End Region

#Region "Highlighting Selection"
    Private Sub HighlightSelectedKategorie()

        Dim pFoundPicKategorie As AktennotizBildchen
        pFoundPicKategorie = Me.FindPicKategorie(Me.SelectedColorResolved)
        Me.SelectedColorHighlight.Visible = (Not pFoundPicKategorie Is Nothing)
        If Not pFoundPicKategorie Is Nothing Then
            HighlightKategorie(Me.SelectedColorHighlight, pFoundPicKategorie)
        End If

    End Sub

    Private Sub HighlightKategorie(ByRef selectionMarker As System.Windows.Forms.Label, ByRef picKategorie As AktennotizBildchen)

        With picKategorie
            selectionMarker.SetBounds(.Left - 3, .Top - 3, .Width + 6, .Height + 6)
        End With

    End Sub

    ''' <summary>
    ''' Look for the retrieved color
    ''' </summary>
    Private Function FindPicKategorie(ByRef ColorValue As Color) As AktennotizBildchen
        For iLoop As Integer = 0 To Me.picKatList.Count - 1
            ' Color equality also compares names, so a named colour does not match an ARGB colour
            ' with the same value.
            If Me.picKatList(iLoop).BackColor = ColorValue Then
                Return Me.picKatList(iLoop)
            End If
        Next

        ' Kein Treffer
        Return Nothing
    End Function

#End Region

End Class

End Namespace
