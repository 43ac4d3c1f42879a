Option Strict On
Option Explicit On

''' <summary>
''' Volltextsuche-XP-view für Aktensuche und Adressensuche
''' </summary>
Public Class VolltextsuchBox
#Region "Variablendeklaration Allgemein"
    Private BackcolorEingabeOK As Color = Color.FromArgb(127, 255, 127)
    Private BackcolorEingabeNichtOK As Color = Color.FromArgb(255, 127, 127)
    Private BackcolorLoad As Color = Color.FromArgb(225, 225, 225)
    Private backcolorMouseOver As Color = Color.FromArgb(240, 240, 240)
    Private BackcolorHatFocus As Color = Color.White
    Private TextKeinFocus As String = "Volltextsuche"
#End Region
    Private WithEvents t_Backcolor As New Timer

#Region "Private Sub und Function"
    ''' <summary>
    ''' macht den Suchetext im Textfeld sichtbar wenn das Textfeld den Focus hat
    ''' </summary>
    Private Sub setTextmitFocus()
        Me.txtSuchen.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSuchen.ForeColor = System.Drawing.SystemColors.ControlText
    End Sub

    ''' <summary>
    ''' macht den Suchetext im Textfeld unsichtbar wenn das Textfeld den Focus verliert
    ''' </summary>
    Private Sub setTextohneFocus()
        Me.txtSuchen.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSuchen.ForeColor = System.Drawing.SystemColors.ControlDark
    End Sub

    ''' <summary>
    ''' setzt Cursor und Backcolor in den Suchetext
    ''' </summary>
    ''' <param name="sender">sender</param>
    ''' <param name="e">e</param>
    Private Sub txtSuchen_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSuchen.GotFocus
        mHatFocus = True
        ' Only the exact hint text is removed, so a typed term equal to it is treated as the hint.
        If Me.txtSuchen.Text = TextKeinFocus Then
            Me.txtSuchen.Clear()
        End If
        setBackColor()
        setTextmitFocus()
    End Sub

    ''' <summary>
    ''' arbeitet die Backcolor und Textinhalte ab wenn das Control den Focus verliert
    ''' </summary>
    ''' <param name="sender">sender</param>
    ''' <param name="e">e</param>
    Private Sub txtSuchen_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSuchen.LostFocus
        mHatFocus = False
        ' An empty box shows the hint again once focus leaves.
        If String.IsNullOrEmpty(Me.txtSuchen.Text) Then
            Me.txtSuchen.Text = TextKeinFocus
        End If
        setBackColor()
        setTextohneFocus()
    End Sub

    ''' <summary>
    ''' Lässt die Backcolor der Suchbox schrittweise nach Weiß verblassen
    ''' </summary>
    ''' <param name="sender">sender</param>
    ''' <param name="e">e</param>
    Private Sub t_Backcolor_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles t_Backcolor.Tick
        If Me.BackColor.ToArgb = Color.White.ToArgb Then
            ' Stop must come before setBackColor, which does nothing while the timer is enabled.
            t_Backcolor.Stop()
            setBackColor()
        Else
            ' Each tick adds 16 to every channel below 255. The flash colours start at 127 or 255,
            ' so 127 reaches exactly 255 after eight ticks. A start value that is not 255 minus a
            ' multiple of 16 would pass 255, and Color.FromArgb would throw.
            Dim R As Int32 = Me.BackColor.R
            Dim G As Int32 = Me.BackColor.G
            Dim B As Int32 = Me.BackColor.B
            If R < 255 Then
                R += 16
            End If
            If G < 255 Then
                G += 16
            End If
            If B < 255 Then
                B += 16
            End If
            txtSuchen.BackColor = Color.FromArgb(R, G, B)
            Me.BackColor = Color.FromArgb(R, G, B)
        End If
    End Sub

    ''' <summary>
    ''' setzt die richtige Backcolor der aktivierten Anzeige der Volltextsuche
    ''' </summary>
    Private Sub setBackColor()
        ' While the fade runs, focus and hover changes leave the colour alone so the flash is not
        ' cut short. The final tick applies the current state. Focus wins over hover, and hover
        ' wins over idle.
        If t_Backcolor.Enabled = False Then
            If mHatFocus Then
                Me.txtSuchen.BackColor = BackcolorHatFocus
                Me.BackColor = BackcolorHatFocus
            ElseIf mMouseOverControl Then
                Me.txtSuchen.BackColor = backcolorMouseOver
                Me.BackColor = backcolorMouseOver
            Else
                Me.txtSuchen.BackColor = BackcolorLoad
                Me.BackColor = BackcolorLoad
            End If
        End If
    End Sub

    ''' <summary>
    ''' faerbt den Hintergrund des Suchbuttons Blau
    ''' </summary>
    ''' <param name="sender">sender</param>
    ''' <param name="e">e</param>
    Private Sub ButtonSuchen_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSuchen.MouseEnter
        Me.ButtonSuchen.BackColor = Color.LightBlue
    End Sub

    ''' <summary>
    ''' faerbt den Hintergrund vom Suchbutton wieder auf transparent
    ''' </summary>
    ''' <param name="sender">sender</param>
    ''' <param name="e">e</param>
    Private Sub ButtonSuchen_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSuchen.MouseLeave
        Me.ButtonSuchen.BackColor = Color.Transparent
    End Sub

    ''' <summary>
    ''' faerbt den Hintergrund der XP-SuchOptionsbox Blau
    ''' </summary>
    ''' <param name="sender">sender</param>
    ''' <param name="e">e</param>
    Private Sub Cmd_Options_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cmd_Options.MouseEnter
        Me.Cmd_Options.BackColor = Color.LightBlue
    End Sub

    ''' <summary>
    ''' faerbt den Hintergrund vom SuchOptionsbox wieder auf transparent
    ''' </summary>
    ''' <param name="sender">sender</param>
    ''' <param name="e">e</param>
    Private Sub Cmd_Options_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cmd_Options.MouseLeave
        Me.Cmd_Options.BackColor = Color.Transparent
    End Sub

    ''' <summary>
    ''' setzt die Backcolor im View auf die Farbe die darstellt, dass die Eingabe OK ist
    ''' </summary>
    Private Sub setBackcolorOK()
        txtSuchen.BackColor = BackcolorEingabeOK
        Me.BackColor = BackcolorEingabeOK
        t_Backcolor.Start()
    End Sub
    ''' <summary>
    ''' setzt die Backcolor im View auf die Farbe die darstellt, dass die Eingabe NICHT-OK ist
    ''' </summary>
    Private Sub setBackcolorNichtOK()
        txtSuchen.BackColor = BackcolorEingabeNichtOK
        Me.BackColor = BackcolorEingabeNichtOK
        t_Backcolor.Start()
    End Sub

    ''' <summary>
    ''' die Klick-Prozedur des AktensuchButtons
    ''' </summary>
    ''' <param name="sender">sender</param>
    ''' <param name="e">e</param>
    Private Sub ButtonSuchen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSuchen.Click
        ' Focusing first lets GotFocus clear the hint text, so the empty check below treats the
        ' hint as no input. If the box already had focus, no GotFocus runs, and the hint checks
        ' further down handle that case.
        txtSuchen.Focus()
        ' The input counts as empty only when both the text and the second search term are empty.
        ' Either one alone is enough to search.
        If String.IsNullOrEmpty(Me.txtSuchen.Text) And String.IsNullOrEmpty(Me.Cmd_Options.SuchPanel.Suchbegriff2) Then
            setBackcolorNichtOK()
            ' The tooltip stays for 2500 ms, the same as its configured delays.
            Me.SuchToolTip.Show("Bitte geben Sie zuerst einen Suchtext ein.", CType(Me.txtSuchen, System.Windows.Forms.IWin32Window), 2500)
            Exit Sub
        End If
        setBackcolorOK()

        ' If the hint text is still there and there is no second term, there is nothing to search
        ' for.
        If (Me.txtSuchen.Text = TextKeinFocus) And ((Me.Cmd_Options.SuchPanel.Suchbegriff2 = "")) Then Exit Sub
        Dim eVerknuepfung As Volltextsuchen.eArtVerknuepfung = Volltextsuchen.eArtVerknuepfung.Und
        Dim sSuchtext As String = Me.txtSuchen.Text

        If Me.Cmd_Options.SuchPanel.Oder Then eVerknuepfung = Volltextsuchen.eArtVerknuepfung.Oder

        ' When the hint text comes with a second term, the search runs on the second term with an
        ' empty first term.
        If sSuchtext = TextKeinFocus Then sSuchtext = ""

        Dim vs As New Volltextsuchen
        vs.suchen(sSuchtext, Me.Cmd_Options.SuchPanel.SuchenInAdressen, Me.Cmd_Options.SuchPanel.SuchenInAkten, _
                  Me.Cmd_Options.SuchPanel.Suchbegriff2, eVerknuepfung, Me.Cmd_Options.SuchPanel.GroßKleinSchreibung, _
                  Me.Cmd_Options.SuchPanel.NurGanzeWorte, Me.Cmd_Options.SuchPanel.MitGerichtsorte, _
                  Me.Cmd_Options.SuchPanel.VonJahr, Me.Cmd_Options.SuchPanel.BisJahr, Me.Cmd_Options.SuchPanel.SuchenInAbgelegteAkten)
    End Sub

    ''' <summary>
    ''' zeichnet den Border des XPView
    ''' </summary>
    ''' <param name="sender">sender</param>
    ''' <param name="e">e</param>
    Private Sub XPVolltextsucheControl_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        DrawBorder(e.Graphics, Me.ClientRectangle)
    End Sub

    ''' <summary>
    ''' zeichnet den Border-Style des XPSuchControls
    ''' </summary>
    ''' <param name="g">g</param>
    ''' <param name="borderbounds">borderbounds</param>
    Private Sub DrawBorder(ByVal g As Graphics, ByVal borderbounds As Rectangle)
        Dim dx As Int32 = 1
        ' DrawBorder takes left, top, right and bottom in that order. Dark left and top edges with
        ' light right and bottom edges give a sunken look.
        ControlPaint.DrawBorder(g, borderbounds, Color.DimGray, dx, ButtonBorderStyle.Solid, Color.DimGray, dx, _
                                ButtonBorderStyle.Solid, Color.Silver, dx, ButtonBorderStyle.Solid, Color.Silver, _
                                dx, ButtonBorderStyle.Solid)
    End Sub

    ''' <summary>
    ''' Verschiebt die Controls im view nach initialisierung wenn dieser vergroessert wird
    ''' </summary>
    ''' <param name="sender">sender</param>
    ''' <param name="e">e</param>
    Private Sub XPVolltextsucheControl_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' 64 leaves room for the icon on the left and the two buttons on the right. At the default
        ' width of 300, the text gets 236, the options button sits at 284 and the search button at
        ' 262.
        txtSuchen.Width = Me.Width - 64
        Cmd_Options.Left = Me.Width - Cmd_Options.Width
        ButtonSuchen.Left = Me.Width - Cmd_Options.Width - ButtonSuchen.Width
    End Sub
#End Region

#Region "Events und Propertys"
    ''' <summary>
    ''' fängt die Return-Taste ab um auch ohne Suchbuttons eine Search auszulösen
    ''' </summary>
    ''' <param name="sender">sender</param>
    ''' <param name="e">e</param>
    Private Sub txtSuchen_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtSuchen.KeyPress
        If Asc(e.KeyChar) = 13 Then
            ' Handled stops the TextBox from processing the Enter character itself, and the search
            ' runs as if the button were clicked.
            e.Handled = True
            ButtonSuchen_Click(sender, e)
        End If
    End Sub

    ''' <summary>
    ''' registriert wenn sich die maus über dem Controll befindet
    ''' </summary>
    ''' <param name="sender">sender</param>
    ''' <param name="e">e</param>
    Private Sub TextBox_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles PicAdresse.MouseEnter, txtSuchen.MouseEnter, ButtonSuchen.MouseEnter, Me.MouseEnter
        mMouseOverControl = True
        setBackColor()
    End Sub

    ''' <summary>
    ''' registriert wenn sich die maus vom Controll entfernt hat
    ''' </summary>
    ''' <param name="sender">sender</param>
    ''' <param name="e">e</param>
    Private Sub TextBox_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles PicAdresse.MouseLeave, txtSuchen.MouseLeave, ButtonSuchen.MouseLeave, Me.MouseLeave
        mMouseOverControl = False
        setBackColor()
    End Sub

    ''' <summary>
    ''' Both flags feed setBackColor and must be updated before it is called.
    ''' </summary>
    Private mMouseOverControl As Boolean
    Private mHatFocus As Boolean

#End Region

#Region "öffentliche Methoden"
    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    Public Sub New()

        System.Windows.Forms.Application.EnableVisualStyles()
        ' These styles are set before InitializeComponent so the control paints itself, including
        ' its background, in WM_PAINT, and the Paint handler draws the border over it.
        Me.SetStyle(System.Windows.Forms.ControlStyles.AllPaintingInWmPaint, True)
        Me.SetStyle(System.Windows.Forms.ControlStyles.UserPaint, True)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#End Region

End Class
