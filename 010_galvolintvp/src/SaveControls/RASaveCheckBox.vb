' Shows a check box for one save target: a check box, an icon and a captioned check box sit in a
' row, and SaveWhat sets the caption and icon for the chosen target. Every click path and the
' Checked setter write to ChkLabel first. ChkLabel's CheckedChanged handler then mirrors the state
' into XPchecker and raises the public event. The hidden lblText keeps the caption with its
' ampersands and sets the control's width through SizeCorrection.
Namespace SaveControls
Public Class RASaveCheckBox

  Public Enum RASaveWhat
    userdefined
    Druckdatei
    Entwurfsdatei
    EAkte
    ELO
    Text
    Postkorb
    Sofortnachricht
    WebAkte
  End Enum

  Public Event CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)

  Dim eSaveChoice As RASaveWhat = RASaveWhat.userdefined

  ''' <summary>Welche Datei-/Postkorbtyp soll durch die Ctrl dargestellt werden?</summary>
  Public Property SaveWhat() As RASaveWhat
    Get
      Return eSaveChoice
    End Get
    Set(ByVal Value As RASaveWhat)
      eSaveChoice = Value
      ' The & in each caption marks the mnemonic letter. Case Else also covers userdefined, which
      ' gets the placeholder caption and no image.
      Select Case Value
        Case RASaveCheckBox.RASaveWhat.Druckdatei
          lblText.Text = "Druck&dateinummer"
          PicSave.Image = My.Resources.ddvw32_e

        Case RASaveCheckBox.RASaveWhat.Entwurfsdatei
          lblText.Text = "Entwurfs&dateinummer"
          PicSave.Image = My.Resources.ddvw32_e

        Case RASaveCheckBox.RASaveWhat.EAkte
          lblText.Text = "&E-Akte"
          PicSave.Image = My.Resources.eakte32_e

        Case RASaveCheckBox.RASaveWhat.ELO
          lblText.Text = "&ELO"
          PicSave.Image = My.Resources.ELOArchiv16

        Case RASaveCheckBox.RASaveWhat.Text
          lblText.Text = "Ordner/Date&iname"
          PicSave.Image = My.Resources.dovw32_e

        Case RASaveCheckBox.RASaveWhat.Postkorb
          lblText.Text = "&Postkorb"
          PicSave.Image = My.Resources._32_EPostkorb

        Case RASaveCheckBox.RASaveWhat.Sofortnachricht
          lblText.Text = "als So&fortnachricht anzeigen"
          PicSave.Image = My.Resources.Blitz_einzeln_16x16

        Case RASaveCheckBox.RASaveWhat.WebAkte
          lblText.Text = "&WebAkte"
          PicSave.Image = My.Resources.webakte32_e

        Case Else
          lblText.Text = "unbekannt"
          PicSave.Image = Nothing

      End Select
      ' Example: Druckdatei gives lblText "Druck&dateinummer", and with KeineShortcuts set
      ' ChkLabel shows "Druckdateinummer". lblText keeps the ampersand so the caption can be
      ' restored later.
      Me.ChkLabel.Text = lblText.Text
      If bOhneShortcuts Then
        Me.ChkLabel.Text = ChkLabel.Text.Replace("&", String.Empty)
      End If
      SizeCorrection()
    End Set
  End Property

  Public Overrides Property Text() As String
    Get
      Return lblText.Text
    End Get
    Set(ByVal Value As String)
      lblText.Text = Value
      Me.ChkLabel.Text = lblText.Text
      SizeCorrection()
    End Set
  End Property

  Public Property Checked() As Boolean
    Get
      ' Reads XPchecker while the setter writes ChkLabel. The two agree because
      ' ChkLabel_CheckedChanged copies every change across before raising CheckedChanged.
      Return Me.XPchecker.Checked
    End Get
    Set(ByVal value As Boolean)
      Me.ChkLabel.Checked = value
    End Set
  End Property

  Dim bOhneShortcuts As Boolean = False
  Public Property KeineShortcuts As Boolean
    Get
      Return bOhneShortcuts
    End Get
    Set(ByVal value As Boolean)
      ' Only a real change is applied. Turning the option off copies the caption back from
      ' lblText, which still has its ampersands.
      If bOhneShortcuts <> value Then
        bOhneShortcuts = value
        If bOhneShortcuts Then
          Me.ChkLabel.Text = ChkLabel.Text.Replace("&", String.Empty)
        Else
          Me.ChkLabel.Text = lblText.Text
        End If
      End If
    End Set
  End Property

  Public Overrides Property BackColor() As System.Drawing.Color
    Get
      Return Color.White
    End Get
    Set(ByVal value As System.Drawing.Color)
    End Set
  End Property

  Public Sub New()
    ' Dieser Aufruf ist für den Designer erforderlich.
    InitializeComponent()

    ' Lays out left to right: the picture sits 1 pixel after XPchecker and the caption 3 pixels
    ' after the picture. lblText is hidden and ChkLabel is drawn at its place.
    PicSave.Location = New Point(Me.XPchecker.Width + 1, 0)
    LblText.Location = New Point(PicSave.Left + PicSave.Width + 3, 4)
    ChkLabel.Location = New Point(Lbltext.Left, 1)
    Lbltext.Visible = False
    ChkLabel.Visible = True

    ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
  End Sub


  Private Sub Click_XPchecker(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Click, PicSave.Click
    Me.ChkLabel.Checked = Not Me.ChkLabel.Checked
    ChkLabel.Select()
  End Sub

  Private Sub ChkLabel_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChkLabel.CheckedChanged
    Me.XPchecker.Checked = Me.ChkLabel.Checked
    RaiseEvent CheckedChanged(sender, e)
  End Sub

  Private Sub XPchecker_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles XPchecker.Click
    ' XPchecker has already toggled itself. Copying into ChkLabel fires ChkLabel_CheckedChanged,
    ' which writes the same value back and raises the event.
    Me.ChkLabel.Checked = Me.XPchecker.Checked
  End Sub

  Private Sub XPchecker_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles XPchecker.GotFocus
    ChkLabel.Focus()
  End Sub

  Private Sub RASaveCheckBox_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
  End Sub

  Private Sub RASaveCheckBox_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    SizeCorrection()
  End Sub

  Private Sub SizeCorrection()
    ' Example: with XPchecker 16 pixels wide and the picture 32 wide, lblText starts at 52. A
    ' 100-pixel caption then makes ChkLabel 300 wide and the control 158 wide, so ChkLabel's extra
    ' width is clipped by the control.
    ChkLabel.Width = LblText.Width * 3
    Me.Size = New System.Drawing.Size(LblText.Left + LblText.Width + 6, Me.XPchecker.Height)
  End Sub


End Class
End Namespace
