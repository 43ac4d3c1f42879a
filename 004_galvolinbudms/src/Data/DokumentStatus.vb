' Represents one document status with an integer ID, a text and a color, read from a tab-separated
' mask line and written back in the same layout by GetTextLine. Changing the text flags the owning
' DokumentStatusCollection as changed, while the constructors set fields directly and flag
' nothing. GetImage draws the color as a filled circle.
Imports galvolin.common.ramain

Namespace Data
''' <summary>
''' Klasse für einen Dokumentstatus
''' </summary>
Public Class DokumentStatus
    Private _ID As Integer = 0
    ''' <summary>
    ''' DEPRECATED - nimmt skr_schl aus master.kg entgegen.
    ''' </summary>
    Public ReadOnly Property ID As Integer
        Get
            Return _ID
        End Get
    End Property

    Private _Text As String = Nothing
    ''' <summary>
    ''' Text des Status
    ''' </summary>
    Public Property Text As String
        Get
            Return _Text
        End Get
        Set(value As String)
            _Text = value
            ' A status with no parent collection is changed without anything being flagged.
            If Parent IsNot Nothing Then Parent.DataChanged = True
        End Set
    End Property

    Private _Color As Color = Color.Empty
    ''' <summary>
    ''' Farbe des Status
    ''' </summary>
    Public ReadOnly Property Color As Color
        Get
            Return _Color
        End Get
    End Property

    Private _Parent As DokumentStatusCollection
    ''' <summary>
    ''' Übergeordnete Collection, in der sich der DokumentStatus befindet
    ''' </summary>
    Public Property Parent As DokumentStatusCollection
        Get
            Return _Parent
        End Get
        Set(value As DokumentStatusCollection)
            _Parent = value
        End Set
    End Property

    Private _Tag As Object
    ''' <summary>
    ''' Tag für den DokumentStatus
    ''' </summary>
    Public Property Tag As Object
        Get
            Return _Tag
        End Get
        Set(value As Object)
            _Tag = value
        End Set
    End Property


    Friend Sub New()

    End Sub

    Friend Sub New(ByVal id As Integer, ByVal text As String, ByVal color As Color)
        _ID = id
        _Text = text
        _Color = color
    End Sub

    ''' <summary>
    ''' Ausgabe eines Dokumentstatusbildes in der gewünschten Größe.
    ''' </summary>
    ''' <param name="sizeInPixels">größe des Images in Pixeln</param>
    Public Function GetImage(ByVal sizeInPixels As Integer) As Image
        Dim oImage As New Bitmap(sizeInPixels, sizeInPixels)
        Using g = Graphics.FromImage(oImage)
            g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            Using sb = New SolidBrush(Me.Color)
                ' The ellipse is one pixel smaller than the bitmap so its right and bottom edges
                ' stay inside the image.
                g.FillEllipse(sb, 0, 0, sizeInPixels - 1, sizeInPixels - 1)
            End Using
        End Using
        ' The caller gets a new bitmap on each call and is responsible for disposing it.
        Return oImage
    End Function

    Friend Sub New(ByVal maskentext As String)
        Dim p() As String = maskentext.Split(vbTab)
        Dim i As Integer = 0
        _ID = p(i).RAToInteger(0) : i += 1
        ' The text and color fields are read only if the line has enough tab-separated fields.
        If UBound(p) > 0 Then _Text = p(i) : i += 1
        If UBound(p) > 1 Then
            Try
                ' The color field holds three 3-digit groups in blue, green, red order, the same
                ' order GetTextLine writes. For example, "000128255" gives red 255, green 128,
                ' blue 0. A field shorter than nine characters throws, and Color stays Empty.
                _Color = System.Drawing.Color.FromArgb(p(i).Substring(6, 3).RAToInteger(0),
                p(i).Substring(3, 3).RAToInteger(0),
                p(i).Substring(0, 3).RAToInteger(0))
            Catch
            End Try
        End If
    End Sub

    Friend Function GetTextLine() As String
        ' A status with ID 0, such as one from the parameterless constructor, produces an empty
        ' line.
        If ID = 0 Then
            Return ""
        Else
            Return String.Join(vbTab, ID.ToString, Text, String.Format("{0:000}{1:000}{2:000}", Color.B, Color.G, Color.R))
        End If
    End Function


    Public Overrides Function ToString() As String
        Return Text.RANoNothing
    End Function


End Class
End Namespace
