' A user control that pairs a rich text box with a formatting toolbar for font name, size, bold,
' italic, underline and alignment. Toolbar handlers rebuild the selection's font or alignment, and
' the SelectionChanged handler mirrors the selection's formatting back into the toolbar, where a
' dark button background marks an active state. Hosts get pass-through properties for the box,
' file load and save, and text extraction and search; both of the latter move the box's selection.
' Setting EndungPlatzhalterVisible to True opens a modal frmEndungPlatz bound to the same box,
' announced first through WillShowWindow.
Imports galvolin.tvp.textauswahl.ui

Namespace ui
Partial Public Class crtlRTFext
    Inherits System.Windows.Forms.UserControl

#Region "-----------EVENTS-------------"
    ''' <summary>
    ''' Raised just before the modal dialog is shown, so a handler can read or reposition it from
    ''' the passed location and size.
    ''' </summary>
    Public Event WillShowWindow(ByVal sender As Object, ByVal e As WillShowEventArgs)
    Public Event CenterForm(ByVal sender As Object, ByVal e As CenterFormEventArgs)
#End Region

#Region "PUBLIC Funktionen"

    ''' <summary>
    ''' Handed to the frmEndungPlatz constructor, so it must be set before EndungPlatzhalterVisible
    ''' is switched on to affect that dialog.
    ''' </summary>
    Private bAusWord As Boolean = False

    ''' <summary>
    ''' Also passed to each new frmEndungPlatz at creation, so a change reaches only dialogs opened
    ''' afterwards.
    ''' </summary>
    Public Property Hilfedatei() As String
        Get
            Return RaHelpProvider1.HelpNamespace
        End Get
        Set(ByVal value As String)
            RaHelpProvider1.HelpNamespace = value
        End Set
    End Property

    Public Property AufrufAusWord() As Boolean
        Get
            Return bAusWord
        End Get
        Set(ByVal value As Boolean)
            bAusWord = value
        End Set
    End Property

    ''' <summary>
    ''' Identifies which window a WillShowEventArgs refers to; the numbers are fixed explicitly
    ''' rather than left to default numbering.
    ''' </summary>
    Public Enum EnumPlatzhalterFenster
        PlatzhalterFenster_WDM = 0
        PlatzhalterFenster_Endungen = 3
    End Enum

    Public Property SelectedMask() As String
        Get
            Return m_sSelectedMask
        End Get
        Set(ByVal value As String)
            m_sSelectedMask = value
        End Set
    End Property

    Public Property DetectURLs() As Boolean
        Get
            Return RichTextBoxPrintCtrl1.DetectUrls
        End Get
        Set(ByVal ldetect As Boolean)
            RichTextBoxPrintCtrl1.DetectUrls = ldetect
        End Set
    End Property

    Public Property WordWrap() As Boolean
        Get
            Return RichTextBoxPrintCtrl1.WordWrap
        End Get
        Set(ByVal lwordwrap As Boolean)
            RichTextBoxPrintCtrl1.WordWrap = lwordwrap
        End Set
    End Property

    Public Property TextReadOnly() As Boolean
        Get
            Return RichTextBoxPrintCtrl1.ReadOnly
        End Get
        Set(ByVal lReadOnly As Boolean)
            RichTextBoxPrintCtrl1.ReadOnly = lReadOnly
        End Set
    End Property

    ''' <summary>
    ''' Hands out the live inner box, the same object given to the dialog; selection changes made
    ''' through it still raise SelectionChanged and keep the toolbar in sync.
    ''' </summary>
    Public ReadOnly Property RTFControl() As System.Windows.Forms.RichTextBox
        Get
            Return RichTextBoxPrintCtrl1
        End Get
    End Property
#End Region

#Region "Eigenschaften für den Informationsaustausch"

    ''' <summary>
    ''' The getter yields False whatever was assigned, and the setter stores nothing.
    ''' </summary>
    Public Property WDMPlatzhalterVisible() As Boolean
        Get
            Return False
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    Private m_WdmKurz As String

    Public Property WdmKurz() As String
        Get
            Return m_WdmKurz
        End Get
        Set(ByVal sMoNa As String)
            m_WdmKurz = sMoNa
        End Set
    End Property

#Region "Endung Platzhalter"

    ''' <summary>
    ''' Holds a form only while a dialog is being shown; it is reset to Nothing once that dialog
    ''' closes.
    ''' </summary>
    Private m_EndungPlatz As frmEndungPlatz

    ''' <summary>
    ''' Reports True only while the dialog exists and is visible, which in practice means during its
    ''' modal run.
    ''' </summary>
    Public Property EndungPlatzhalterVisible() As Boolean
        Get
            If (m_EndungPlatz Is Nothing) Then
                Return False
            End If
            Return m_EndungPlatz.Visible
        End Get
        Set(ByVal value As Boolean)
            ' Each True assignment builds a fresh dialog, announces it, runs it modally and then
            ' disposes it, so reading the property afterwards yields False.
            If (value) Then
                If (m_EndungPlatz Is Nothing) Then m_EndungPlatz = New frmEndungPlatz(RaHelpProvider1.HelpNamespace, bAusWord, RTFControl, Me.Name)
                ' The location and size are copied into the event arguments before ShowDialog, so
                ' they reflect the form as constructed, not as finally placed on screen.
                RaiseEvent WillShowWindow(Me, New WillShowEventArgs(EnumPlatzhalterFenster.PlatzhalterFenster_Endungen, m_EndungPlatz.Location, m_EndungPlatz.Size))
                ' Blocks until the dialog closes; the lines below run only after that.
                m_EndungPlatz.ShowDialog()
                m_EndungPlatz.Dispose()
                m_EndungPlatz = Nothing
            Else
                ' Closing is possible only while a dialog is open, for example when the assignment
                ' comes from code running during the modal loop.
                If Not m_EndungPlatz Is Nothing Then
                    ' Setting the result before Close makes the pending ShowDialog return Abort,
                    ' letting code that checks the result tell this case apart from a user choice.
                    m_EndungPlatz.DialogResult = DialogResult.Abort
                    m_EndungPlatz.Close()
                    m_EndungPlatz.Dispose()
                    m_EndungPlatz = Nothing
                End If
            End If
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Carries an immutable snapshot: Point and Size are structures, so later moves of the form do
    ''' not change these values.
    ''' </summary>
    Public Class WillShowEventArgs
        Inherits System.EventArgs

        Public Sub New(ByVal iWindow As EnumPlatzhalterFenster, ByVal oLoc As Point, ByVal oSize As System.Drawing.Size)
            oFenster = iWindow

            oLocation = oLoc
            Me.oSize = oSize
        End Sub

        Private oFenster As EnumPlatzhalterFenster
        Private oLocation As Point
        Private oSize As System.Drawing.Size

        Public ReadOnly Property Fenster() As EnumPlatzhalterFenster
            Get
                Return oFenster
            End Get
        End Property

        Public ReadOnly Property Location() As Point
            Get
                Return oLocation
            End Get
        End Property

        Public ReadOnly Property Size() As System.Drawing.Size
            Get
                Return oSize
            End Get
        End Property

    End Class

#End Region

#Region "privat"

    ''' <summary>
    ''' The fixed size list offered in the size combo box; other sizes can still be typed and
    ''' applied with Enter.
    ''' </summary>
    Private iFontSizes() As Integer = {6, 7, 8, 9, 10, 11, 12, 14, 16, 18, 20, 24, 30, 36, 48}
    Private iCheckPrint As Integer = 0
    Private m_sSelectedMask As String

    ''' <summary>
    ''' Defaults to RTF so formatting is kept; a failure is shown in a message box and swallowed, so
    ''' the caller cannot tell whether the save succeeded.
    ''' </summary>
    Public Sub SaveFile(ByVal sFilename As String, Optional ByVal iFileType As RichTextBoxStreamType = RichTextBoxStreamType.RichText)
        Try
            RichTextBoxPrintCtrl1.SaveFile(sFilename, iFileType)
        Catch ex As Exception
            MsgBox("Fehler beim Speichern!" & vbNewLine & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Defaults to plain text, so a file written by SaveFile with its default should be loaded with
    ''' RichTextBoxStreamType.RichText to restore its formatting. Errors are reported and swallowed,
    ''' as in SaveFile.
    ''' </summary>
    Public Sub LoadFile(ByVal sFilename As String, Optional ByVal iFileType As RichTextBoxStreamType = RichTextBoxStreamType.PlainText)
        Try
            RichTextBoxPrintCtrl1.LoadFile(sFilename, iFileType)
        Catch ex As Exception
            MsgBox("Fehler beim Laden aufgetreten!" & vbNewLine & ex.Message)
        End Try
    End Sub

#End Region

#Region "private"

    ''' <summary>
    ''' Fills the font name combo with every installed family and the size combo with iFontSizes,
    ''' then preselects Arial and 11 as toolbar defaults.
    ''' </summary>
    Public Sub New()

        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        Dim fam As System.Drawing.FontFamily
        Dim istr As Integer
        ' Add any initialization after the InitializeComponent() call.
        For Each fam In FontFamily.Families
            ToolStripComboBoxFontname.Items.Add(fam.Name)
        Next
        If (ToolStripComboBoxFontname.Items.Count > 0) Then
            ' FindString matches by prefix and returns -1 when nothing starts with Arial, which
            ' leaves no name selected.
            ToolStripComboBoxFontname.SelectedIndex = ToolStripComboBoxFontname.FindString("Arial")
        End If

        For Each istr In iFontSizes
            ToolStripComboBoxFontsize.Items.Add(istr.ToString)
        Next
        ' Exact match, so "11" is not confused with another entry; it always exists because 11 is
        ' in iFontSizes.
        ToolStripComboBoxFontsize.SelectedIndex = ToolStripComboBoxFontsize.FindStringExact("11")
        ToolStripButton1.Visible = False
    End Sub

    ''' <summary>
    ''' The three alignment handlers always apply their alignment, but only toggle the button
    ''' shading, so a second click lightens the button while the text keeps that alignment.
    ''' </summary>
    Private Sub ToolStripButtonLinks_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButtonLinks.Click
        RichTextBoxPrintCtrl1.SelectionAlignment = HorizontalAlignment.Left

        If (ToolStripButtonLinks.BackColor = SystemColors.ControlDark) Then
            ToolStripButtonLinks.BackColor = SystemColors.Control
        Else
            ' Darkening one alignment button lightens the other two so at most one appears active.
            ToolStripButtonLinks.BackColor = SystemColors.ControlDark
            ToolStripButtonZentrieren.BackColor = SystemColors.Control
            ToolStripButtonRechts.BackColor = SystemColors.Control
        End If
    End Sub

    Private Sub ToolStripButtonZentrieren_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButtonZentrieren.Click
        RichTextBoxPrintCtrl1.SelectionAlignment = HorizontalAlignment.Center
        If (ToolStripButtonZentrieren.BackColor = SystemColors.ControlDark) Then
            ToolStripButtonZentrieren.BackColor = SystemColors.Control
        Else
            ToolStripButtonZentrieren.BackColor = SystemColors.ControlDark
            ToolStripButtonLinks.BackColor = SystemColors.Control
            ToolStripButtonRechts.BackColor = SystemColors.Control
        End If
    End Sub

    Private Sub ToolStripButtonRechts_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButtonRechts.Click
        RichTextBoxPrintCtrl1.SelectionAlignment = HorizontalAlignment.Right
        If (ToolStripButtonRechts.BackColor = SystemColors.ControlDark) Then
            ToolStripButtonRechts.BackColor = SystemColors.Control
        Else
            ToolStripButtonRechts.BackColor = SystemColors.ControlDark
            ToolStripButtonLinks.BackColor = SystemColors.Control
            ToolStripButtonZentrieren.BackColor = SystemColors.Control
        End If
    End Sub

    ''' <summary>
    ''' Bold, italic and underline share one pattern: flip one style bit on the selection font and
    ''' toggle the button shading; a selection with mixed fonts reports Nothing and is left
    ''' unchanged.
    ''' </summary>
    Private Sub ToolStripButtonFett_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButtonFett.Click
        Dim Font1 As Font
        Dim PFontStyle As FontStyle

        If (Not RichTextBoxPrintCtrl1.SelectionFont Is Nothing) Then
            Font1 = RichTextBoxPrintCtrl1.SelectionFont
            If (RichTextBoxPrintCtrl1.SelectionFont.Bold) Then
                ' Xor clears the bit that is known to be set, e.g. Bold|Italic (1 Or 2 = 3) Xor
                ' Bold gives Italic (2), keeping the other styles.
                PFontStyle = RichTextBoxPrintCtrl1.SelectionFont.Style Xor FontStyle.Bold
            Else
                PFontStyle = RichTextBoxPrintCtrl1.SelectionFont.Style Or FontStyle.Bold
            End If
            ' A Font object cannot be altered, so a new one with the same family and size carries
            ' the changed style.
            RichTextBoxPrintCtrl1.SelectionFont = New Font(Font1.FontFamily, Font1.Size, PFontStyle)
            If (ToolStripButtonFett.BackColor = SystemColors.Control) Then
                ToolStripButtonFett.BackColor = SystemColors.ControlDark
            Else
                ToolStripButtonFett.BackColor = SystemColors.Control
            End If
        End If
    End Sub

    Private Sub ToolStripButtonKursiv_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButtonKursiv.Click
        Dim Font1 As Font
        Dim PFontStyle As FontStyle

        If (Not RichTextBoxPrintCtrl1.SelectionFont Is Nothing) Then
            Font1 = RichTextBoxPrintCtrl1.SelectionFont
            If (RichTextBoxPrintCtrl1.SelectionFont.Italic) Then
                PFontStyle = RichTextBoxPrintCtrl1.SelectionFont.Style Xor FontStyle.Italic
            Else
                PFontStyle = RichTextBoxPrintCtrl1.SelectionFont.Style Or FontStyle.Italic
            End If
            RichTextBoxPrintCtrl1.SelectionFont = New Font(Font1.FontFamily, Font1.Size, PFontStyle)
            If (ToolStripButtonKursiv.BackColor = SystemColors.Control) Then
                ToolStripButtonKursiv.BackColor = SystemColors.ControlDark
            Else
                ToolStripButtonKursiv.BackColor = SystemColors.Control
            End If
        End If
    End Sub

    Private Sub ToolStripButtonUnterstrichen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButtonUnterstrichen.Click
        Dim Font1 As Font
        Dim PFontStyle As FontStyle

        If (Not RichTextBoxPrintCtrl1.SelectionFont Is Nothing) Then
            Font1 = RichTextBoxPrintCtrl1.SelectionFont
            If (RichTextBoxPrintCtrl1.SelectionFont.Underline) Then
                PFontStyle = RichTextBoxPrintCtrl1.SelectionFont.Style Xor FontStyle.Underline
            Else
                PFontStyle = RichTextBoxPrintCtrl1.SelectionFont.Style Or FontStyle.Underline
            End If
            RichTextBoxPrintCtrl1.SelectionFont = New Font(Font1.FontFamily, Font1.Size, PFontStyle)
            If (ToolStripButtonUnterstrichen.BackColor = SystemColors.Control) Then
                ToolStripButtonUnterstrichen.BackColor = SystemColors.ControlDark
            Else
                ToolStripButtonUnterstrichen.BackColor = SystemColors.Control
            End If
        End If
    End Sub

    ''' <summary>
    ''' Forwards focus to the inner box so typing goes straight into the text.
    ''' </summary>
    Private Sub crtlRTFext_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.GotFocus
        RichTextBoxPrintCtrl1.Focus()
    End Sub

    ''' <summary>
    ''' Applies the chosen family to the selection while keeping its size, style and unit.
    ''' </summary>
    Private Sub ToolStripComboBoxFontname_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripComboBoxFontname.SelectedIndexChanged
        Dim foFont As System.Drawing.FontFamily

        foFont = New System.Drawing.FontFamily(ToolStripComboBoxFontname.Text)

        ' SelectionFont is Nothing when the selection spans several fonts; then size and style
        ' cannot be kept.
        If (Not RichTextBoxPrintCtrl1.SelectionFont Is Nothing) Then
            RichTextBoxPrintCtrl1.SelectionFont = New System.Drawing.Font(foFont, RichTextBoxPrintCtrl1.SelectionFont.Size,
                RichTextBoxPrintCtrl1.SelectionFont.Style, RichTextBoxPrintCtrl1.SelectionFont.Unit)
        Else
            ' Fallback for mixed selections: the name and size shown in the toolbar with regular
            ' style.
            RichTextBoxPrintCtrl1.SelectionFont = New System.Drawing.Font(ToolStripComboBoxFontname.Text, CType(ToolStripComboBoxFontsize.Text, Single), System.Drawing.FontStyle.Regular)
        End If
        RichTextBoxPrintCtrl1.Focus()
    End Sub

    ''' <summary>
    ''' Typed sizes take effect only on Enter, so partial input such as "1" on the way to "14" is
    ''' not applied keystroke by keystroke.
    ''' </summary>
    Private Sub ToolStripComboBoxFontsize_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ToolStripComboBoxFontsize.KeyDown
        If e.KeyCode = Keys.Enter Then
            If (Not RichTextBoxPrintCtrl1.SelectionFont Is Nothing) Then
                RichTextBoxPrintCtrl1.SelectionFont = New System.Drawing.Font(RichTextBoxPrintCtrl1.SelectionFont.FontFamily, CType(ToolStripComboBoxFontsize.Text, Single),
                    RichTextBoxPrintCtrl1.SelectionFont.Style, RichTextBoxPrintCtrl1.SelectionFont.Unit)
            Else
                RichTextBoxPrintCtrl1.SelectionFont = New System.Drawing.Font(ToolStripComboBoxFontname.Text, CType(ToolStripComboBoxFontsize.Text, Single), System.Drawing.FontStyle.Regular)
            End If
            RichTextBoxPrintCtrl1.Focus()
        ElseIf e.KeyCode = Keys.A And e.Control Then
            ToolStripComboBoxFontsize.SelectAll()
        End If
    End Sub

    ''' <summary>
    ''' Only digits and Backspace get through; marking other keys as handled drops them, so a size
    ''' like 10.5 cannot be typed.
    ''' </summary>
    Private Sub ToolStripComboBoxFontsize_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles ToolStripComboBoxFontsize.KeyPress
        ' Zu lässig sind Zahlen von 0 bis 9 und das Zeichen für Backspace
        If (e.KeyChar <> ControlChars.Back) AndAlso ((e.KeyChar < "0"c) Or (e.KeyChar > "9"c)) Then e.Handled = True
    End Sub

    ''' <summary>
    ''' Applies a size picked from the list; typed sizes are handled by the KeyDown handler instead.
    ''' </summary>
    Private Sub ToolStripComboBoxFontsize_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripComboBoxFontsize.SelectedIndexChanged
        ' Typing or setting text that does not select a list item leaves the index at -1, and
        ' nothing is applied here.
        If (ToolStripComboBoxFontsize.SelectedIndex < 0) Then Exit Sub
        If (Not RichTextBoxPrintCtrl1.SelectionFont Is Nothing) Then
            RichTextBoxPrintCtrl1.SelectionFont = New System.Drawing.Font(RichTextBoxPrintCtrl1.SelectionFont.FontFamily, CType(ToolStripComboBoxFontsize.Text, Single),
                    RichTextBoxPrintCtrl1.SelectionFont.Style, RichTextBoxPrintCtrl1.SelectionFont.Unit)
        Else
            RichTextBoxPrintCtrl1.SelectionFont = New System.Drawing.Font(ToolStripComboBoxFontname.Text, CType(ToolStripComboBoxFontsize.Text, Single), System.Drawing.FontStyle.Regular)
        End If
        RichTextBoxPrintCtrl1.Focus()
    End Sub

    ''' <summary>
    ''' Pulls font, size, style and alignment of the new selection into the toolbar; for a
    ''' mixed-font selection the toolbar keeps its previous state.
    ''' </summary>
    Private Sub RichTextBoxPrintCtrl1_SelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RichTextBoxPrintCtrl1.SelectionChanged

        If (Not RichTextBoxPrintCtrl1.SelectionFont Is Nothing) Then
            ' Setting SelectedIndex raises the font name handler, which reapplies the family to
            ' the selection and refocuses the box; a family not in the list gives index -1.
            ToolStripComboBoxFontname.SelectedIndex = ToolStripComboBoxFontname.FindStringExact(RichTextBoxPrintCtrl1.SelectionFont.FontFamily.Name)
            ' The size is shown as a whole number; CInt rounds to even on halves, so 10.5 shows as
            ' 10 and 11.5 as 12.
            ToolStripComboBoxFontsize.Text = CInt(RichTextBoxPrintCtrl1.SelectionFont.Size).ToString
            If (RichTextBoxPrintCtrl1.SelectionFont.Bold) Then
                ToolStripButtonFett.BackColor = SystemColors.ControlDark
            Else
                ToolStripButtonFett.BackColor = SystemColors.Control
            End If
            If (RichTextBoxPrintCtrl1.SelectionFont.Italic) Then
                ToolStripButtonKursiv.BackColor = SystemColors.ControlDark
            Else
                ToolStripButtonKursiv.BackColor = SystemColors.Control
            End If
            If (RichTextBoxPrintCtrl1.SelectionFont.Underline) Then
                ToolStripButtonUnterstrichen.BackColor = SystemColors.ControlDark
            Else
                ToolStripButtonUnterstrichen.BackColor = SystemColors.Control
            End If
            If (RichTextBoxPrintCtrl1.SelectionAlignment = HorizontalAlignment.Center) Then
                ToolStripButtonZentrieren.BackColor = SystemColors.ControlDark
            Else
                ToolStripButtonZentrieren.BackColor = SystemColors.Control
            End If
            If (RichTextBoxPrintCtrl1.SelectionAlignment = HorizontalAlignment.Left) Then
                ToolStripButtonLinks.BackColor = SystemColors.ControlDark
            Else
                ToolStripButtonLinks.BackColor = SystemColors.Control
            End If
            If (RichTextBoxPrintCtrl1.SelectionAlignment = HorizontalAlignment.Right) Then
                ToolStripButtonRechts.BackColor = SystemColors.ControlDark
            Else
                ToolStripButtonRechts.BackColor = SystemColors.Control
            End If
        End If
    End Sub

    Private Sub ToolStripButton1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripButton1.Click
        MsgBox("In Vorbereitung.", MsgBoxStyle.OkOnly, "Drucken")
    End Sub

#End Region

    ''' <summary>
    ''' Reads text by selecting it, so the box's selection stays at the requested range and
    ''' SelectionChanged updates the toolbar.
    ''' </summary>
    Public Function GetTextVonBis(ByVal iStart As Integer, ByVal iLength As Integer) As String
        Dim sMerkText As String = String.Empty
        Try
            RichTextBoxPrintCtrl1.SelectionStart = iStart
            RichTextBoxPrintCtrl1.SelectionLength = iLength
            sMerkText = RichTextBoxPrintCtrl1.SelectedText
        Catch ex As Exception
            sMerkText = String.Empty
        End Try
        Return sMerkText
    End Function

    ''' <summary>
    ''' Searches, ignoring case, only inside the currently selected text, looking at iAnzahl
    ''' characters from iStart; the result is an index into that selected text, or -1 when nothing
    ''' is found.
    ''' </summary>
    Public Function InString(ByVal sSuchtext As String, ByVal iStart As Integer, ByVal iAnzahl As Integer, ByVal bSelect As Boolean) As Integer
        Dim iGef As Integer = 0
        ' There is no exception guard: IndexOf throws when iStart or iStart plus iAnzahl falls
        ' outside the selected text, and the exception reaches the caller.
        iGef = Me.RichTextBoxPrintCtrl1.SelectedText.IndexOf(sSuchtext, iStart, iAnzahl, StringComparison.OrdinalIgnoreCase)
        ' With bSelect set and a hit, the returned index becomes the new selection start and the
        ' search text's length the selection length.
        If bSelect = True AndAlso iGef >= 0 Then
            RichTextBoxPrintCtrl1.SelectionStart = iGef
            RichTextBoxPrintCtrl1.SelectionLength = sSuchtext.Length
        End If
        Return iGef
    End Function

End Class
End Namespace
