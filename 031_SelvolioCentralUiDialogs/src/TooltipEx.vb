' Attaches rich tooltips to Windows Forms controls. SetTooltipText stores an image, heading and
' body per control in a hashtable and hooks the control's MouseEnter and MouseLeave events. On
' enter, a WPF TooltipWindow is created, filled from the stored data and given the control's
' screen rectangle; on leave, that window is closed. The ttwindow field carries the one open
' window between the two events, so leave must follow an enter.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Windows
Imports System.Windows.Media.Imaging

''' <summary>
''' Diese Klasse übernimmt die Verwaltung und Repositionierung der eigentlichen Tooltip-Darstellung
''' </summary>
Public Class TooltipEx
    Implements IExtenderProvider

    Private Class ContentData

        Private _image As Image
        Private _title As String
        Private _body As String

        ''' <summary>
        ''' Placeholder image, heading and body; the object initializer in SetTooltipText overwrites
        ''' all three after this constructor runs.
        ''' </summary>
        Public Sub New()
            image = My.Resources.info_new3
            title = "Tooltip-Header"
            body = "Lorem ipsum dolor sit amet, consetetur sadipscing elitr, sed diam nonumy eirmod tempor invidunt ut labore et dolore magna aliquyam erat, sed diam voluptua. At vero eos et accusam et justo duo dolores et ea rebum. Stet clita kasd gubergren, no sea takimata sanctus est Lorem ipsum dolor sit amet. Lorem ipsum dolor sit amet, consetetur sadipscing elitr, sed diam nonumy eirmod tempor invidunt ut labore et dolore magna aliquyam erat, sed diam voluptua. At vero eos et accusam et justo duo dolores et ea rebum. Stet clita kasd gubergren, no sea takimata sanctus est Lorem ipsum dolor sit amet."
        End Sub

        Public Property image As Image
            Get
                Return _image
            End Get
            Set(value As Image)
                _image = value
            End Set
        End Property

        Public Property title As String
            Get
                Return _title
            End Get
            Set(value As String)
                _title = value
            End Set
        End Property

        Public Property body As String
            Get
                Return _body
            End Get
            Set(value As String)
                _body = value
            End Set
        End Property
    End Class

    Private activeControl As Forms.Control
    ''' <summary>
    ''' Keyed by the control instance, with a ContentData as the value.
    ''' </summary>
    Private htControls As Hashtable
    Private components As System.ComponentModel.Container
    ''' <summary>
    ''' The window opened by the last MouseEnter; it is Nothing after MouseLeave.
    ''' </summary>
    Private ttwindow As TooltipWindow

    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        htControls = New Hashtable()
    End Sub

    ''' <summary>
    ''' Initialisierung von benötigten Ressourcen
    ''' </summary>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
    End Sub

    ''' <summary>
    ''' Registriert einen neuen Steuerelement-Tooltip
    ''' </summary>
    ''' <param name="ctrl">Adressiertes Steuerelement</param>
    ''' <param name="image">Bild, das links neben dem Tooltip-Header dargestellt werden soll</param>
    ''' <param name="title">Tooltip-Überschrift</param>
    ''' <param name="body">Eigentlicher Inhalt</param>
    Public Sub SetTooltipText(ctrl As Forms.Control, image As Drawing.Image, title As String, body As String)
        ' Nothing is treated as empty, and an empty body unregisters the control and detaches both
        ' mouse handlers.
        If body Is Nothing Then
            body = String.Empty
        End If
        If body.Length = 0 Then
            htControls.Remove(ctrl)
            RemoveHandler ctrl.MouseEnter, AddressOf OnControlMouseEnter
            RemoveHandler ctrl.MouseLeave, AddressOf OnControlMouseLeave
        Else
            ' A missing image falls back to the default info resource; an existing entry for the
            ' same control is replaced.
            htControls(ctrl) = New ContentData() With {.image = If(image Is Nothing, My.Resources.info_new3, image), .title = title, .body = body}
            AddHandler ctrl.MouseEnter, AddressOf OnControlMouseEnter
            AddHandler ctrl.MouseLeave, AddressOf OnControlMouseLeave
        End If
    End Sub

    ''' <summary>
    ''' Anzeigen des Tooptips, sobald sich der Mauszeiger über dem Widget befindet
    ''' </summary>
    ''' <param name="sender">Absender</param>
    ''' <param name="e">Eigenschaften</param>
    Private Sub OnControlMouseEnter(sender As Object, e As EventArgs)
        activeControl = DirectCast(sender, Forms.Control)
        ' Location is relative to the parent's client area, so converting through the parent gives
        ' the screen position. For example, a control at (10, 20) in a parent whose client area
        ' starts at screen point (300, 200) gives (310, 220). The control must have a parent.
        Dim loc = activeControl.Parent.PointToScreen(activeControl.Location)

        ' The handler is attached only to registered controls, so the lookup finds their
        ' ContentData.
        Dim cd = DirectCast(htControls(sender), ContentData)

        ttwindow = New TooltipWindow()
        ttwindow.WindowStartupLocation = WindowStartupLocation.Manual
        ttwindow.HeaderImage.Source = ConvertToImageSource(cd.image)
        ttwindow.HeaderText.Text = cd.title
        ttwindow.BodyText.Text = cd.body
        ttwindow.SourceControlRect = New Rect(loc.X, loc.Y, activeControl.Width, activeControl.Height)

        ttwindow.Show()
    End Sub

    Private Function ConvertToImageSource(ByVal src As Image) As BitmapImage
        Dim ms As New MemoryStream()
        ' The cast requires a Bitmap. The image is re-encoded as PNG into memory because WPF
        ' cannot use a System.Drawing image directly.
        CType(src, Bitmap).Save(ms, ImageFormat.Png)
        Dim bmap = New BitmapImage()
        bmap.BeginInit()
        ' Save leaves the stream position at the end, so the stream is rewound; otherwise the
        ' BitmapImage would read no data.
        ms.Seek(0, SeekOrigin.Begin)
        bmap.StreamSource = ms
        bmap.EndInit()
        Return bmap
    End Function

    ''' <summary>
    ''' Ausblenden des Tooltips, sobald der Mauszeiger das Widget verlässt
    ''' </summary>
    Private Sub OnControlMouseLeave(sender As Object, e As EventArgs)
        ttwindow.Close()
        ttwindow = Nothing
    End Sub

    ''' <summary>
    ''' Interface-Member
    ''' </summary>
    ''' <param name="target">Zu registrierendes/erweiterndes Objekt</param>
    ''' <returns>Ergebnis</returns>
    Public Function CanExtend(target As [Object]) As Boolean Implements IExtenderProvider.CanExtend
        Dim result As Boolean
        ' Offers the extension to any Windows Forms control that is not a TooltipEx; And evaluates
        ' both type tests.
        If TypeOf target Is Forms.Control And Not (TypeOf target Is TooltipEx) Then
            result = True
        Else
            result = False
        End If

        Return result
    End Function

End Class
