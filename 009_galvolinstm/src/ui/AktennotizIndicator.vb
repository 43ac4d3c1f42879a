' Shows whether the current record has a note, coloured by its colour category. UpdatePic must be
' called for each newly shown record: it stores the record number, sets the background and builds
' the tooltip, flattening RTF note text through extractAktennotiz. A click or the "Öffnen" menu
' item runs showAktennotiz, which starts an external note program with the record number and the
' form's window handle and waits for it to end. The colour-category item opens frmColorCategory
' and raises On_AktenNotiz_Farbe with the chosen colour.
Option Compare Text

Imports galvolin.common.ramain

Namespace ui

''' <summary>
''' Zeigt an, ob es zur gerade angezeigten Akte eine Aktennotiz gibt.
''' </summary>
Partial Friend Class AktennotizIndicator

    ''' <summary>
    ''' Wird ausgelöst, wenn eine neue Farb-Kategorie gewählt wurde.
    ''' </summary>
    ''' <param name="NewColor">Die neue Hintergrundfarbe</param>
    Public Event On_AktenNotiz_Farbe(ByVal NewColor As Color)

#Region "Constructor & Control Initialization"
    Public Sub New()
        MyBase.New()
        initCtrl()
        Return
    End Sub

    Private Sub initCtrl()
        Me.Enabled = True
        ' Until UpdatePic reads a record, the control assumes a note exists and shows the yellow
        ' note colour.
        Me._bHasAktennotiz = True
        MyBase.BackColor = Me._clBGAktenNotiz
        Me._contextMenu = New ContextMenuStrip()
        Dim item As ToolStripMenuItem
        item = New ToolStripMenuItem
        ' UpdatePic finds this item by its name to set the header text; the item is disabled so it
        ' serves only as a label.
        item.Name = "tsmiAktennummer"
        item.Image = ResUIAkten.Aktennotiz
        item.Enabled = False
        Me._contextMenu.Items.Add(item)
        Me._contextMenu.Items.Add(New ToolStripSeparator)
        item = New ToolStripMenuItem
        item.Text = "Öffnen"
        AddHandler item.Click, AddressOf OnContextMenuOpenAktennotiz
        Me._contextMenu.Items.Add(item)
        item = New ToolStripMenuItem
        item.Text = "Farb-Kategorie"
        item.Image = ResUIAkten.ColorCategory
        AddHandler item.Click, AddressOf OnContextMenuOpenColorCategory
        Me._contextMenu.Items.Add(item)
        Me.ContextMenuStrip = Me._contextMenu
        Me._ToolTip = New ToolTip
        ' 30000 ms keeps long note tooltips open for 30 seconds.
        Me._ToolTip.AutoPopDelay = 30000
        Me.Margin = New Padding(0)
        Me.Cursor = System.Windows.Forms.Cursors.Hand
        Return
    End Sub
#End Region

#Region "Behaviors and Properties"
    Private Sub OnContextMenuOpenAktennotiz(ByVal sender As Object, ByVal e As EventArgs)
        showAktennotiz()
    End Sub

    Private Sub OnContextMenuOpenColorCategory(ByVal sender As Object, ByVal e As EventArgs)
        Dim objColorCategory As frmColorCategory = New frmColorCategory
        ' The position below the control is overwritten at once by the context menu's coordinates,
        ' so the dialog opens where the menu was.
        objColorCategory.Location = New Point(Me.Location.X, Me.Location.Y + Me.Height)
        objColorCategory.Left = Me.ContextMenuStrip.Left
        objColorCategory.Top = Me.ContextMenuStrip.Top

        ' Passing in the current colour lets the dialog highlight the matching swatch.
        objColorCategory.SelectedColor = MyBase.BackColor
        objColorCategory.ShowDialog()
        ' This is read however the dialog closed; if no swatch was clicked, SelectedColor still
        ' holds the value set above, so the colour stays unchanged.
        MyBase.BackColor = objColorCategory.SelectedColor

        ' Im Parent-Dokument die neue Farbe eintragen.
        Me.Refresh()
        ' The event passes the new colour to handlers so they can store it.
        RaiseEvent On_AktenNotiz_Farbe(MyBase.BackColor)
    End Sub

    ''' <summary>
    ''' Sofern vorhanden erlauben, sich die aktuelle Aktennotiz anzeigen zu lassen.
    ''' </summary>
    ''' <param name="e">Informationen über das Klickereignis</param>
    Protected Overrides Sub OnClick(ByVal e As EventArgs)
        showAktennotiz()
    End Sub

    Private _ToolTip As ToolTip
    Private _sAktennummer As String
    Private _bHasAktennotiz As Boolean
    Private _clBGAktenNotiz As Color = Color.FromArgb(255, 255, 156)
    Private _contextMenu As ContextMenuStrip

    Private Sub showAktennotiz()
        ' The Static flag survives between calls, so a click made while an earlier call has not
        ' yet returned exits at once instead of starting the program a second time.
        Static fektnr_off As Boolean
        Dim bAbbruch As Boolean = False
        On Error GoTo error_handler

        Dim objStart As New RAclsProgramStart()
        If fektnr_off Then Exit Sub
        fektnr_off = True

        Dim sNotizprogramm As String = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sExePath) & "32Notiz.exe"
        Dim sOverlaidNotiz As String = sNotizprogramm

        ' If the note program is not next to the executable, a launcher is started instead, and
        ' the note program's path is passed in /XShellEx. The registry value is lowercased and cut
        ' to three characters, so "d:\apps" becomes "d:\" and the launcher path becomes
        ' "d:\ra\winexe\rmx.32ra.exe".
        If Not IO.File.Exists(sNotizprogramm) Then
            Dim sExera As String = _
                Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\SELVOLIO\SELVOLIO\Global").GetValue("EXERA", "").ToString.ToLower
            If Not String.IsNullOrEmpty(sExera) AndAlso sExera.Length > 3 Then
                sExera = sExera.Substring(0, 3)
            End If
            sNotizprogramm = IO.Path.Combine(sExera, "ra\winexe\rmx.32ra.exe")
            objStart.sParameter = "/XShellEx=" & sOverlaidNotiz
        End If

        ' nach Notiz suchen
        Dim FoundNotiz As Boolean = (Len(_sAktennummer) > 0)

        Dim bUpdate As Boolean = FoundNotiz
        If bAbbruch Then
            Exit Sub
        End If

        objStart.bWaitForTerminate = True
        If FoundNotiz Then
            objStart.sParameter = objStart.sParameter & " /A:" & _sAktennummer
        End If
        ' The form handle is written as eight uppercase hex digits; for example, handle 660 gives
        ' "/X:HWND00000294".
        objStart.sParameter = objStart.sParameter & " /X:HWND" & Me.FindForm.Handle.ToString("X8")

        objStart.RAExecute(sNotizprogramm, AppWinStyle.NormalFocus)

        ' Neu aktualisieren; notwendig, da 32Notiz durch Find Col entweder speichert
        ' oder er löscht.
        If bUpdate Then
            Me.Update()
        End If

        fektnr_off = False
        Exit Sub

' Clearing the flag keeps later clicks working; the error is then raised again with this routine's
' name in front of its Source.
error_handler:
        fektnr_off = False
        Dim sD As String = Err.Description
        Dim lN As Integer = Err.Number
        Dim sS As String = Err.Source
        sS = "Aktennrocx.AktennotizIndicator.ShowAktennotiz" & vbCrLf & sS
        Err.Raise(lN, sS, sD)
    End Sub

    ''' <summary>
    ''' Turns RTF note text into plain text wrapped for a tooltip; text that does not start with
    ''' "{\rtf" is returned unchanged.
    ''' </summary>
    Private Function extractAktennotiz(ByVal sAktenNotiz As String) As String
        Dim sNote As String = sAktenNotiz

        Using objPseudoRichTextBoxControl As New RichTextBox()
            ' Option Compare Text makes this prefix test case-insensitive, and it passes only when
            ' the text starts with the marker.
            If InStr(1, sNote, "{\rtf") = 1 Then
                objPseudoRichTextBoxControl.Width = 300
                objPseudoRichTextBoxControl.WordWrap = True
                objPseudoRichTextBoxControl.Rtf = sNote
                sNote = String.Empty

                Dim sLine As String
                Dim lLen As Integer
                For Each sLine In objPseudoRichTextBoxControl.Lines
                    sNote &= vbNewLine
                    ' A line of 80 characters or fewer is taken whole. A longer line is cut at the
                    ' first space at or after index 80, with the piece capped at 120 characters.
                    ' For example, with a 200-character line whose space is at 95, the first piece
                    ' is 95 characters and the remaining 105 are handled in the next pass.
                    Do While sLine.Length > 0
                        lLen = sLine.Length
                        If lLen > 80 Then
                            lLen = sLine.IndexOf(" ", 80)
                            If lLen < 0 Then
                                lLen = sLine.Length
                            End If
                            If lLen > 120 Then
                                lLen = 120
                            End If
                        End If
                        sNote = sNote & sLine.Substring(0, lLen).Trim
                        sLine = sLine.Remove(0, lLen)
                        ' Only pieces of 80 or more characters get a trailing newline. Each source
                        ' line also starts with one, so the result begins with a newline, which
                        ' UpdatePic trims.
                        If lLen >= 80 Then
                            sNote &= vbNewLine
                        End If
                    Loop
                Next sLine
                Me.Controls.Remove(objPseudoRichTextBoxControl)
            End If
        End Using

        Return sNote
    End Function

    ''' <summary>
    ''' Returns whether the record has a note; on any error it shows a message box and returns False
    ''' without raising again.
    ''' </summary>
    Public Function UpdatePic(ByRef pAkte As clsAkte) As Boolean
        Dim sTooltipText As String = String.Empty
        On Error GoTo error_handler

        ' Anfang :: Aktennotiz preprocessing
        Me._sAktennummer = Nothing
        ' These resets run first so that a Nothing record leaves no record number and the default
        ' yellow.
        MyBase.BackColor = Me._clBGAktenNotiz

        If pAkte IsNot Nothing Then
            Me._sAktennummer = pAkte.sAktennummer
            ' A stored value of 0 means no colour and keeps the default. FromOle reads the value
            ' as BGR, so 255 gives pure red.
            If pAkte.lFarbeAktennotiz <> 0 Then
                MyBase.BackColor = System.Drawing.ColorTranslator.FromOle(pAkte.lFarbeAktennotiz)
            End If

            Me._bHasAktennotiz = (Len(pAkte.sAktenNotiz) > 0)
            If Me._bHasAktennotiz Then
                sTooltipText = vbNewLine & Trim(extractAktennotiz(pAkte.sAktenNotiz))
            Else
                ' A record without a note is always white, whatever colour is stored.
                MyBase.BackColor = Color.White
            End If

            Me._contextMenu.Items("tsmiAktennummer").Text = "Aktennotiz für " & pAkte.sAktennummer
        End If

        ' A Nothing record or an empty note lands here and gets the plain "Aktennotiz" tooltip.
        If String.IsNullOrEmpty(sTooltipText) Then
            _ToolTip.ToolTipIcon = ToolTipIcon.None
            _ToolTip.ToolTipTitle = Nothing
            _ToolTip.SetToolTip(Me, "Aktennotiz")
            _ToolTip.Active = True
        Else
            _ToolTip.ToolTipIcon = ToolTipIcon.Info
            _ToolTip.ToolTipTitle = vbNewLine & "Aktennotiz für " & pAkte.sAktennummer
            _ToolTip.SetToolTip(Me, sTooltipText)
            _ToolTip.Active = True
        End If
        ' Ende :: Aktennotiz preprocessing

        Return Me._bHasAktennotiz

' The error is reported to the user here instead of being passed on to the caller.
error_handler:
        Dim sD As String = Err.Description
        Dim lN As Integer = Err.Number
        Dim sS As String = Err.Source
        MsgBox("Operation aborted." & vbCrLf & vbCrLf & _
               "Application error message : " & vbCrLf & _
               "Error (" & Err.Number & ") (0x" & Err.Number.ToString("X8") & ")  : " & sD & vbCrLf & _
               "Error Stack Information : " & vbCrLf & vbCrLf & _
               "Project Name : (Aktennrocx)" & vbCrLf & _
               "Module Name : (AktennotizIndicator)" & vbCrLf & _
               "Routine Name : (Update)" & vbCrLf & _
               sS, MsgBoxStyle.Exclamation)
        Return False
    End Function

#End Region

End Class

End Namespace
