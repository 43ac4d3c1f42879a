' Lets the user pick text modules listed in a mask file and returns the chosen module paths.
' ZeigeAuswahlUndGibTexte drives the flow: it parses the mask into oBausteine, calls LiesTexte to
' resolve each file and read its title, then FormatiereCheckButton for each entry, then shows the
' form modally. Entries map to six fixed check buttons by position, and each button's Tag holds
' the resolved path. A "+" option line containing "E" turns on single-choice mode, which the
' CheckedChanged handler enforces. The Shown handler pre-checks and previews the first enabled
' button.
Imports System.IO
Imports galvolin.ui
Imports galvolin.common.ramain

Namespace ui
Partial Public Class frmAutorentexte

  ''' <summary>
  ''' Number of modules whose file was found and was not empty, as counted by LiesTexte; the Shown
  ''' handler uses it to decide where focus goes.
  ''' </summary>
  Private mlAnzahlTexte As Integer
  ''' <summary>
  ''' Reset on each call of ZeigeAuswahlUndGibTexte, so single-choice mode comes only from the
  ''' current mask's "+" line.
  ''' </summary>
  Private mbNurEinTextWaehlbar As Boolean = False
  ''' <summary>
  ''' Guard against re-entry, because unchecking the other buttons raises CheckedChanged again.
  ''' </summary>
  Private mbInSet As Boolean = False

  Private Const mksCaption As String = "Autorentextbaustein einfügen"
  ''' <summary>
  ''' Rebuilt on each call; entry i belongs to chkTextname(i + 1).
  ''' </summary>
  Private oBausteine As List(Of Baustein)

  ''' <summary>
  ''' Caller's window bounds; the Load handler uses them only when miWindowWidth is greater than 0.
  ''' </summary>
  Public miWindowTop As Integer
  Public miWindowLeft As Integer
  Public miWindowWidth As Integer
  Public miWindowHeight As Integer

  Public Function ZeigeAuswahlUndGibTexte(ByVal vsMaske As String) As String
    Dim sdummy As String = String.Empty
    Dim sInhalt As String
    Dim sPath As String
    Dim asDummy() As String
    Dim sText As String
    Dim i As Integer
    Dim iCount As Integer = 0

    Try
      mbNurEinTextWaehlbar = False
      ' bMsk True lets the search try the .msk extension before .RTF.
      sPath = iGetAutorenDateiWithoutMSG(vsMaske, True)
      If (sPath.Length > 0) Then
        ' Lies die Maskendatei (meist *.MSK)
        sInhalt = File.ReadAllText(sPath, System.Text.Encoding.GetEncoding(28591))

        If sInhalt.Length > 0 Then
          ' Turns every LF into CR, so CRLF becomes CRCR and the next line collapses it to a
          ' single CR. Leftover empty lines from blank rows are skipped by the length check below.
          sInhalt = sInhalt.Replace(Microsoft.VisualBasic.vbLf, Microsoft.VisualBasic.vbCr)
          sInhalt = sInhalt.Replace(Microsoft.VisualBasic.vbCr & Microsoft.VisualBasic.vbCr, Microsoft.VisualBasic.vbCr)
          asDummy = Split(sInhalt, Microsoft.VisualBasic.vbCr)
          oBausteine = New List(Of Baustein)
          For i = 0 To UBound(asDummy)
            sText = asDummy(i).Trim
            If sText.Length > 0 Then
              ' Lines starting with "+" are option lines, not modules. A later "+" line overrides
              ' an earlier one.
              If sText.Substring(0, 1) = "+" Then
                mbNurEinTextWaehlbar = sText.Contains("E")
              Else
                Dim oBaustein As New Baustein
                oBaustein.Datei = sText
                oBausteine.Add(oBaustein)
              End If
            End If
          Next
          ' A count of 0 skips the dialog, and the function then returns an empty string.
          iCount = oBausteine.Count
          If iCount = 0 Then
            MsgBox("Maske >" & vsMaske & "< enthält keine Texte.", MsgBoxStyle.OkOnly, mksCaption)
          End If
        Else
          ' Masken Datei ist leer
          MsgBox("Maske >" & vsMaske & "< ist leer oder konnte nicht gelesen werden.", MsgBoxStyle.OkOnly, mksCaption)
        End If
      Else
        ' Datei nicht gefunden
        MsgBox("Maske >" & vsMaske & "< wurde nicht gefunden.", MsgBoxStyle.OkOnly, mksCaption)
      End If

      If iCount > 0 Then
        fraTexte.Text = "Optionale Texte (Maske:" & vsMaske & ")"

        ' Lese die einzelnen Texte
        mlAnzahlTexte = LiesTexte()

        For i = 0 To oBausteine.Count - 1
          FormatiereCheckButton(i + 1, oBausteine(i))
        Next

        ' Gives back the space of unused button rows: with 4 modules and a row spacing of 30,
        ' iResize is 60. The list frame then shrinks by 60 and the preview frame moves up and
        ' grows by 60. With more than six entries the value is negative and nothing changes.
        Dim iResize As Integer = (6 - oBausteine.Count) * (chkTextname2.Top - chkTextname1.Top)
        If iResize > 0 Then
          fraTexte.Height = fraTexte.Height - iResize
          fraVorschau.Top = fraVorschau.Top - iResize
          fraVorschau.Height = fraVorschau.Height + iResize
        End If

        ' Builds the result as "*" followed by the path for each checked button, e.g. "*p1*p2".
        ' Cancel sets Abort, so an empty string is returned.
        If Me.ShowDialog = DialogResult.OK Then
          If chkTextname1.Checked Then
            sdummy = sdummy + "*" & chkTextname1.Tag.ToString
          End If
          If chkTextname2.Checked Then
            sdummy = sdummy + "*" & chkTextname2.Tag.ToString
          End If
          If chkTextname3.Checked Then
            sdummy = sdummy + "*" & chkTextname3.Tag.ToString
          End If
          If chkTextname4.Checked Then
            sdummy = sdummy + "*" & chkTextname4.Tag.ToString
          End If
          If chkTextname5.Checked Then
            sdummy = sdummy + "*" & chkTextname5.Tag.ToString
          End If
          If chkTextname6.Checked Then
            sdummy = sdummy + "*" & chkTextname6.Tag.ToString
          End If
        End If
      End If

    Catch ex As Exception
      ' The error is reported, and whatever was collected so far is still returned.
      GenerateError("ZeigeAuswahlUndGibTexte")
    End Try
    Return sdummy
  End Function

  ''' <summary>
  ''' Maps the 1-based index to a designer button; indexes above 6 give Nothing, so those entries
  ''' are ignored. The label is appended to the button's existing text, preferring the title and
  ''' falling back to the mask file name.
  ''' </summary>
  Private Sub FormatiereCheckButton(ByVal iIndex As Integer, oBaustein As Baustein)
    Dim chkTextname As XPCheckButton = Nothing
    Select Case iIndex
      Case 1
        chkTextname = chkTextname1
      Case 2
        chkTextname = chkTextname2
      Case 3
        chkTextname = chkTextname3
      Case 4
        chkTextname = chkTextname4
      Case 5
        chkTextname = chkTextname5
      Case 6
        chkTextname = chkTextname6
    End Select

    If chkTextname IsNot Nothing Then
      ' Without a resolved path the button stays disabled and gets no Tag.
      If String.IsNullOrEmpty(oBaustein.Pfad) Then
        chkTextname.Enabled = False
      Else
        chkTextname.Tag = oBaustein.Pfad
        chkTextname.Enabled = True
      End If
      If Not String.IsNullOrEmpty(oBaustein.Bezeichnung) Then
        chkTextname.Text &= ": " & oBaustein.Bezeichnung
      ElseIf Not String.IsNullOrEmpty(oBaustein.Datei) Then
        chkTextname.Text &= ": " & oBaustein.Datei
      End If
      chkTextname.Visible = True
    End If
  End Sub

  ''' <summary>
  ''' A null help file keeps the help namespace set in the designer; the form itself is bound to
  ''' topic "0".
  ''' </summary>
  Public Sub New(sHelpfile As String)

    ' This call is required by the designer.
    InitializeComponent()

    If sHelpfile IsNot Nothing Then
      Me.RaHelpProvider1.HelpNamespace = sHelpfile
    End If
    ' Set the help to the TopicId and apply it to the form.
    With Me.RaHelpProvider1
      .SetHelpString(Me, "0")
      .SetHelpNavigator(Me, HelpNavigator.TopicId)
      .SetShowHelp(Me, True)
    End With
  End Sub

  ''' <summary>
  ''' Resolves each module with bMsk False, so only the .RTF extension is tried. It counts non-empty
  ''' files through the implicit return variable, which starts at 0.
  ''' </summary>
  Private Function LiesTexte() As Integer
    Dim lsPath, lsdummy As String
    Dim iPos As Integer
    Dim lsTitle As String

    Try

      For i As Integer = 0 To oBausteine.Count - 1
        lsPath = iGetAutorenDateiWithoutMSG(oBausteine(i).Datei, False)
        If (lsPath.Length > 0) Then
          lsdummy = File.ReadAllText(lsPath)
          If Not String.IsNullOrEmpty(lsdummy) Then
            oBausteine(i).Pfad = lsPath
            LiesTexte = LiesTexte + 1
            ' The title is the text between "{\title " (8 characters) and the next "}".
            iPos = lsdummy.IndexOf("{\title ")
            If iPos > -1 Then
              lsTitle = lsdummy.Substring(iPos + 8)
              iPos = lsTitle.IndexOf("}")
              If iPos > -1 Then
                lsTitle = lsTitle.Substring(0, iPos).Trim
                If lsTitle.Length > 0 Then
                  WandleUmlaute(lsTitle)
                  ' A 120-character title is cut to 95 characters, then back to its last space
                  ' (say at 90), and "..." is added. With no space in the first 95 characters, it
                  ' keeps those 95 without an ellipsis.
                  If lsTitle.Length > 95 Then
                    lsTitle = lsTitle.Substring(0, 95)
                    iPos = lsTitle.LastIndexOf(" ")
                    If iPos > -1 Then
                      lsTitle = lsTitle.Substring(0, iPos) & "..."
                    End If
                  End If
                  oBausteine(i).Bezeichnung = lsTitle
                End If
              End If
            End If
          End If
        End If
      Next

    Catch ex As Exception
      GenerateError("LiesTexte")
    End Try

  End Function

  ''' <summary>
  ''' Replaces each RTF escape \'xx in place: known lowercase hex codes become German umlauts or ß,
  ''' and any other code becomes "*". Each pass removes four characters and searches again from the
  ''' start.
  ''' </summary>
  Private Sub WandleUmlaute(ByRef vsText As String)
    Dim i As Integer
    Dim sDummy As String
    Dim sNeu As String

    i = vsText.IndexOf("\'")
    While i > -1
      sDummy = vsText.Substring(i + 2, 2)

      Select Case sDummy
        Case "e4"
          sNeu = "ä"
        Case "f6"
          sNeu = "ö"
        Case "fc"
          sNeu = "ü"
        Case "c4"
          sNeu = "Ä"
        Case "d6"
          sNeu = "Ö"
        Case "dc"
          sNeu = "Ü"
        Case "df"
          sNeu = "ß"
        Case Else
          sNeu = "*"
      End Select
      vsText = vsText.Substring(0, i) + sNeu + vsText.Substring(i + 4)
      i = vsText.IndexOf("\'")
    End While
  End Sub

  ''' <summary>
  ''' Search order: pool\TEXT\name, then pool\name. Only when the data pool is active does it go on
  ''' to dat\TEXT\name and then dat\name. It returns an empty string if none of these is found.
  ''' </summary>
  Private Function iGetAutorenDateiWithoutMSG(ByVal filename As String, ByVal bMsk As Boolean) As String
    Dim sPath As String = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath) & "TEXT\" & filename

    sPath = SucheDateiAutoren(sPath, bMsk)

    'Textdatei befindet sich nicht im Poolpfad, \Text
    If sPath.Length = 0 Then
      sPath = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath) & filename
      sPath = SucheDateiAutoren(sPath, bMsk)

      'Textdatei befindet sich nicht im Poolpfad
      If sPath.Length = 0 Then
        If Helper.DatenpoolAktiv() Then
          sPath = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sDatPath) & "TEXT\" & filename
          sPath = SucheDateiAutoren(sPath, bMsk)
          If sPath.Length = 0 Then
            sPath = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sDatPath) & filename
            sPath = SucheDateiAutoren(sPath, bMsk)
          End If
        End If
      End If
    End If
    iGetAutorenDateiWithoutMSG = sPath
  End Function

  ''' <summary>
  ''' Appends the extension itself; with bMSK it prefers .msk and falls back to .RTF. It returns an
  ''' empty string when neither exists.
  ''' </summary>
  Private Function SucheDateiAutoren(ByVal Path As String, ByVal bMSK As Boolean) As String
    Dim lsdummy As String
    Dim lsPath As String = String.Empty

    If bMSK Then
      lsdummy = Path & ".msk"
      If RARuntime.Instance.RAFileExist(lsdummy) <> False Then
        lsPath = lsdummy
      End If
    End If
    If lsPath.Length = 0 Then
      lsdummy = Path & ".RTF"
      If RARuntime.Instance.RAFileExist(lsdummy) <> False Then
        lsPath = lsdummy
      End If
    End If
    SucheDateiAutoren = lsPath
  End Function

  Private Sub XpsAbschluss1_ButtonAbbruchClick(sender As Object, e As System.EventArgs) Handles XpsAbschluss1.ButtonAbbruchClick
    Me.DialogResult = Windows.Forms.DialogResult.Abort
    Me.Close()
  End Sub

  Private Sub XpsAbschluss1_ButtonOKClick(sender As Object, e As System.EventArgs) Handles XpsAbschluss1.ButtonOKClick
    Me.DialogResult = Windows.Forms.DialogResult.OK
    Me.Close()
  End Sub

  ''' <summary>
  ''' In single-choice mode, checking one button unchecks the others. Buttons are told apart by
  ''' their Text, not by reference.
  ''' </summary>
  Private Sub chkTextname_CheckedChanged(sender As Object, e As System.EventArgs) Handles chkTextname6.CheckedChanged, chkTextname5.CheckedChanged, chkTextname4.CheckedChanged, chkTextname3.CheckedChanged, chkTextname2.CheckedChanged, chkTextname1.CheckedChanged
    Dim oCheckButton As XPCheckButton

    If mbNurEinTextWaehlbar And mbInSet = False Then
      oCheckButton = sender
      If oCheckButton.Checked Then
        mbInSet = True
        If oCheckButton.Text <> chkTextname1.Text Then chkTextname1.Checked = False
        If oCheckButton.Text <> chkTextname2.Text Then chkTextname2.Checked = False
        If oCheckButton.Text <> chkTextname3.Text Then chkTextname3.Checked = False
        If oCheckButton.Text <> chkTextname4.Text Then chkTextname4.Checked = False
        If oCheckButton.Text <> chkTextname5.Text Then chkTextname5.Checked = False
        If oCheckButton.Text <> chkTextname6.Text Then chkTextname6.Checked = False
        mbInSet = False
      End If
    End If
  End Sub

  ''' <summary>
  ''' A missing file shows a message with the upper-cased path instead of a preview; exceptions from
  ''' LoadFile are swallowed and leave the preview as it was.
  ''' </summary>
  Private Sub LoadTextvorschau(ByVal sPath As String)
    Dim sDatei As String = sPath

    Try
      If sPath.Length > 0 AndAlso RARuntime.Instance.RAFileExist(sPath) = False Then
        sPath = String.Empty
      End If
      If sPath.Length > 0 Then
        RichTextBox1.LoadFile(sPath, RichTextBoxStreamType.RichText)
      Else
        RichTextBox1.Text = "Datei " & sDatei.ToUpper & " nicht vorhanden."
      End If
    Catch ex As System.Exception
    End Try
  End Sub

  ''' <summary>
  ''' Focusing a button previews the file whose path is in its Tag.
  ''' </summary>
  Private Sub chkTextname_GotFocus(sender As Object, e As System.EventArgs) Handles chkTextname6.GotFocus, chkTextname5.GotFocus, chkTextname4.GotFocus, chkTextname3.GotFocus, chkTextname2.GotFocus, chkTextname1.GotFocus
    Dim sDatei As String

    sDatei = CType(sender, XPCheckButton).Tag.ToString
    LoadTextvorschau(sDatei)
  End Sub

  Private Sub XpToolBar1_ButtonHilfeClick(sender As Object, e As System.EventArgs) Handles XpToolBar1.ButtonHilfeClick
    ' Sends F1 so the help provider set up in the constructor opens its topic.
    SendKeys.SendWait("{F1}")
  End Sub

  Private Sub XpToolBar1_ButtonInfoClick(sender As Object, e As System.EventArgs) Handles XpToolBar1.ButtonInfoClick
    Dim oKeys As galvolin.common.ramain.RAclsRAKeys
    Dim sModulname As String = "32word"

    ' Forwards Ctrl+Alt+F1 with module name "32word" to RA_Keys, but only when the main menu was
    ' started.
    If Helper.HauptmenueGestartet() Then
      oKeys = New galvolin.common.ramain.RAclsRAKeys
      oKeys.RA_Keys(False, New KeyEventArgs(Keys.F1 Or Keys.Control Or Keys.Alt), sModulname)
    End If
  End Sub
  ''' <summary>
  ''' One mask entry: Datei is the raw mask line, Pfad the resolved file, and Bezeichnung the title
  ''' read from that file.
  ''' </summary>
  Friend Class Baustein
    Friend Datei As String
    Friend Bezeichnung As String
    Friend Pfad As String
  End Class

  Private Sub frmAutorentexte_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
    Me.Icon = Helper.GetActualIconWord(True)

    If miWindowWidth > 0 Then
      ' Aligns the form's right edge with the caller's right edge, 200 pixels below the caller's
      ' top.
      Dim dLeft As Integer = miWindowLeft + miWindowWidth - Me.Width
      Me.Left = dLeft
      Me.Top = miWindowTop + 200
    End If
  End Sub

  Private Sub frmAutorentexte_Shown(sender As Object, e As EventArgs) Handles Me.Shown
    ' With exactly one text, focus goes to the closing bar's button 7 rather than to a check
    ' button.
    If mlAnzahlTexte = 1 Then
      XpsAbschluss1.Button(7).Focus()
    End If

    ' Only the first enabled button is checked and previewed; each block exits afterwards. The
    ' sixth button is never given focus.
    If chkTextname1.Enabled Then
      chkTextname1.Checked = True
      LoadTextvorschau(chkTextname1.Tag.ToString)
      If mlAnzahlTexte > 1 Then chkTextname1.Focus()
      Exit Sub
    End If
    If chkTextname2.Enabled Then
      chkTextname2.Checked = True
      LoadTextvorschau(chkTextname2.Tag.ToString)
      If mlAnzahlTexte > 1 Then chkTextname2.Focus()
      Exit Sub
    End If
    If chkTextname3.Enabled Then
      chkTextname3.Checked = True
      LoadTextvorschau(chkTextname3.Tag.ToString)
      If mlAnzahlTexte > 1 Then chkTextname3.Focus()
      Exit Sub
    End If
    If chkTextname4.Enabled Then
      chkTextname4.Checked = True
      LoadTextvorschau(chkTextname4.Tag.ToString)
      If mlAnzahlTexte > 1 Then chkTextname4.Focus()
      Exit Sub
    End If
    If chkTextname5.Enabled Then
      chkTextname5.Checked = True
      LoadTextvorschau(chkTextname5.Tag.ToString)
      If mlAnzahlTexte > 1 Then chkTextname5.Focus()
      Exit Sub
    End If
    If chkTextname6.Enabled Then
      chkTextname6.Checked = True
      LoadTextvorschau(chkTextname6.Tag.ToString)
      Exit Sub
    End If
  End Sub
End Class
End Namespace
