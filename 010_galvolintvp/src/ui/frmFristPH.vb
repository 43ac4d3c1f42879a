' Hosts one dialog with two modes, chosen by whether sAdressenChanged is empty when the form
' loads. In deadline mode it shows a day count and four toggle buttons whose on/off states form an
' I_FORMAT bitmask. Load reads both values from section PH of the INI file given to the
' constructor, and FormClosing writes them back after OK. In address mode, ShowEMailAuswahl or
' ShowEMailAuswahl2 first fills a checked list from a pipe-separated string and sets
' sAdressenChanged to "-" or "+". The OK handler then turns the checked items into a
' semicolon-joined result in that same field, which the calling method trims, returns and clears.
Imports System.Windows.Forms
Imports galvolin.common.ramain
Imports galvolin.common.xptrace
Imports galvolin.common.contracts
Imports galvolin.ui




Namespace ui
Public Class frmFristPH


#Region "Attribute"
  ''' <summary>
  ''' Bit flags that can be combined, for example FETT Or UNTERSTRICHEN = 1 Or 4 = 5; the bit order
  ''' matches Button1 to Button4 as read by Format and set by SetButtonVoreinstellung.
  ''' </summary>
  <Flags()>
  Public Enum I_FORMAT As Integer

    I_FORMAT_NICHTS = 0
    I_FORMAT_FETT = (1 << 0)
    I_FORMAT_KURSIV = (1 << 1)
    I_FORMAT_UNTERSTRICHEN = (1 << 2)
    I_FORMAT_ZENTRIERT = (1 << 3)
    ' The names the deadline placeholder dialog (044) reads the flags by.
    ISBOLD = I_FORMAT_FETT
    ISITALIC = I_FORMAT_KURSIV
    ISUNDERLINED = I_FORMAT_UNTERSTRICHEN
    ISCENTERED = I_FORMAT_ZENTRIERT

  End Enum

  ''' <summary>
  ''' Selects the mode and carries the result: empty means deadline mode, "+" means index results,
  ''' "-" means address results, and after OK it holds the ";"-joined selection.
  ''' </summary>
  Private sAdressenChanged As String = String.Empty
  ''' <summary>
  ''' When True, lstEMailAdresse_ItemCheck keeps at most one item checked; only ShowEMailAuswahl2
  ''' sets it, and it resets it afterwards.
  ''' </summary>
  Private bSelectionModeOne As Boolean = False
  ''' <summary>
  ''' Re-entrancy guard, because SetItemChecked inside the ItemCheck handler raises ItemCheck again.
  ''' </summary>
  Private bIndexUnchecking As Boolean = False
  ''' <summary>
  ''' Salutations kept parallel to the split address string, so list item i pairs with element i +
  ''' 1; the OK handler blanks the entries of unchecked items.
  ''' </summary>
  Private sarrAnrede() As String
  Private sInitFile As String = String.Empty
  Private sAufrufer As String = String.Empty
  Private oXPTrace As XPTrace
#End Region

#Region "Konstruktor"
  Public Sub New(Inifile As String, Optional Aufrufer As String = Nothing)

    'Dieser Aufruf ist für den Designer erforderlich.
    InitializeComponent()

    'Neue XPTrace-Instanz anlegen
    oXPTrace = New XPTrace(Me.Name, XPtraceAssemblyDebug.Textverarbeitung)

    If (oXPTrace IsNot Nothing AndAlso oXPTrace.RADebugFlag(XPtraceSysDebug.NewOperator)) Then
      oXPTrace.Monitor("New", sAufrufer)
    End If

    sInitFile = Inifile

    If (Aufrufer IsNot Nothing) Then sAufrufer = Aufrufer
    ' Sets the help file from the configured help path before the per-control help settings, which
    ' resolve against this namespace.
    RaHelpProvider1.HelpNamespace = RARuntime.Instance.RAAddBackSlash _
      (RARuntime.Instance.RAPlatz.sHelpPath) & "hd-wnprn.chm"
    'Namespace muss vor den SetHelp_Inhalten gesetzt werden
    RaHelpProvider1.SetShowHelp(Me, True)
    RaHelpProvider1.SetHelpNavigator(Me, HelpNavigator.TopicId)
    RaHelpProvider1.SetHelpKeyword(Me, "4100")
    RaHelpProvider1.SetShowHelp(Me, True)

    ' Enter and Escape map to the OK and Abbruch buttons of XpsAbschluss1, so their click handlers
    ' also run for those keys.
    Me.AcceptButton = Me.XpsAbschluss1.Button(XPSAbschluss.btnIds.idOK)
    Me.CancelButton = Me.XpsAbschluss1.Button(XPSAbschluss.btnIds.idAbbruch)

  End Sub
#End Region

#Region "Eigenschaften"
  Public Property AdressenChanged() As String
    Get
      Return sAdressenChanged
    End Get
    Set(Value As String)
      ' A Nothing value is stored as an empty string, which switches the form back to deadline
      ' mode.
      If (Value IsNot Nothing) Then sAdressenChanged = Value Else sAdressenChanged = String.Empty
    End Set
  End Property

  Public ReadOnly Property Frist() As String
    Get
      ' Val reads the leading digits, so "12" gives "12" and an empty box gives "0".
      Frist = Val(txtTage.Text).ToString

    End Get
  End Property

  Public ReadOnly Property Format() As I_FORMAT
    Get
      Dim lRes As Integer = 0
      ' Button i adds bit 2^i when its Tag is "x"; with Button1 and Button3 on, lRes = 1 Or 4 = 5.
      Dim arr As Button() = {Button1, Button2, Button3, Button4}

      For i As Integer = 0 To arr.Length - 1
        If arr(i).Tag.ToString = "x" Then lRes = lRes Or CInt(Math.Pow(2, i))
      Next
      Format = CType(lRes, I_FORMAT)
    End Get
  End Property
  Public ReadOnly Property Anreden() As String()
    Get
      Anreden = sarrAnrede
    End Get
  End Property
#End Region
#Region "Methoden"

  ''' <summary>
  ''' Shows the list in index mode and returns the 0-based list indices of the checked items, for
  ''' example "0;2". It returns "0" when fewer than two addresses are passed, and an empty string on
  ''' cancel or when nothing is checked.
  ''' </summary>
  Public Function ShowEMailAuswahl2(sAdressen As String, Optional bMultiAuswahl As Boolean = False) As String
    Dim sRes As String = String.Empty
    Dim arrMailAdressen() As String
    Dim iIndex As Integer
    Dim iCount As Integer
    Dim arrButtons As Button() = {Button1, Button2, Button3, Button4}
    lstEMailAdresse.IntegralHeight = True
    bSelectionModeOne = Not bMultiAuswahl
    Try
      ' Element 0 of the split is skipped, so "x|a@b|c@d" gives UBound 2 and two list items;
      ' iCount > 1 therefore needs at least two addresses after the first separator.
      arrMailAdressen = Split(sAdressen, "|")
      iCount = UBound(arrMailAdressen)
      If (iCount > 1) Then
        If (oXPTrace IsNot Nothing AndAlso (oXPTrace.RADebugFlag)) Then
          oXPTrace.Monitor("Load", "Modus Email", "Adressen: " & iCount.ToString())
        End If
        'ändert User die Adressen, rückgemeldete Adressen werden mit + initialisiert. 
        '+ bedeutet, dass die vom Auswahldialog (return) zurückgemeldeten Adressen eingesetzt werden ergo 
        'die Adressen bestehen bereits aus frmAdressAdr.rcAddr.selected.SIX(data)
        sAdressenChanged = "+"

        Me.Text = "E-Brief Mandant - Auswahl E-Mailadresse"
        txtTage.Visible = False

        For iIndex = 0 To 3
          arrButtons(iIndex).Visible = False
        Next
        Label1.Visible = False
        For iIndex = 1 To iCount
          lstEMailAdresse.Items.Add(arrMailAdressen(iIndex))
        Next

        Dim f As New Font("Verdana", 14, FontStyle.Regular, GraphicsUnit.Pixel)
        lstEMailAdresse.Font = f
        lstEMailAdresse.BorderStyle = BorderStyle.FixedSingle

        Me.Icon = GetActualIconWord(False)
        Me.ShowDialog()
        ' A length of 1 means "+" was never replaced, because the dialog was cancelled.
        If (sAdressenChanged.Length <= 1) Then sAdressenChanged = String.Empty

      Else
        sAdressenChanged = "0"
      End If

      'wieder abschneiden
      If (sAdressenChanged.StartsWith(";")) Then
        sAdressenChanged = sAdressenChanged.Substring(1)
      End If
      sRes = sAdressenChanged
      ' Clearing the field returns the form to its deadline-mode state before the next call.
      sAdressenChanged = String.Empty
    Catch ex As Exception
      sAdressenChanged = String.Empty
      GenerateError("ShowEMailAuswahl2")
    End Try
    ' Restores multi-check behaviour so later uses of the list are not limited to one item.
    bSelectionModeOne = False
    Return sRes
  End Function
  ''' <summary>
  ''' Shows the list in address mode and returns the checked addresses joined by ";". It rewrites
  ''' sAnreden so that it keeps only the salutations of the checked addresses. sAnreden must split
  ''' into at least as many parts as sAdressen, because both are indexed by the same positions.
  ''' </summary>
  Public Function ShowEMailAuswahl(sAdressen As String, ByRef sAnreden As String, sVorauswahl As String) As String
    Dim arrMailAdressen() As String
    Dim arrVorauswahl() As String = Nothing
    Dim sVal As String
    Dim iCount As Integer
    Dim iIndex As Integer
    Dim iCurrIndex As Integer
    Dim pos As Integer
    Dim arrButtons As Button() = {Button1, Button2, Button3, Button4}
    Dim sEMailname As String = String.Empty
    Dim sRes As String = String.Empty
    lstEMailAdresse.IntegralHeight = True
    Try
      If (sVorauswahl IsNot Nothing) Then
        arrVorauswahl = Split(sVorauswahl, ";")
      End If
      arrMailAdressen = Split(sAdressen, "|")
      iCount = UBound(arrMailAdressen)
      If (iCount > 1) Then
        If (oXPTrace IsNot Nothing AndAlso (oXPTrace.RADebugFlag)) Then
          oXPTrace.Monitor("Load", "Modus Email", "Adressen: " & iCount.ToString())
        End If
        sarrAnrede = Split(sAnreden, "|")


        'ändert User die Adressen, rückgemeldete Adressen werden mit + initialisiert. 
        '+ bedeutet, dass die vom Auswahldialog (return) zurückgemeldeten Adressen eingesetzt werden ergo 
        'die Adressen bestehen bereits aus frmAdressAdr.rcAddr.selected.SIX(data)
        sAdressenChanged = "-"

        Me.Text = "E-Mailadresse Mandanten"
        txtTage.Visible = False

        For iIndex = 0 To 3
          arrButtons(iIndex).Visible = False
        Next
        Label1.Visible = False
        For iIndex = 1 To iCount
          lstEMailAdresse.Items.Add(arrMailAdressen(iIndex))
        Next

        If (arrVorauswahl IsNot Nothing) Then
          ' Each preselection value is matched case-insensitively as a substring, so one value can
          ' check several items; an empty value, as from a trailing ";", matches every item
          ' because IndexOf of an empty string is 0.
          For Each sVal In arrVorauswahl
            iIndex = lstEMailAdresse.Items.Count
            For iCurrIndex = iIndex - 1 To 0 Step -1
              If (lstEMailAdresse.Items(iCurrIndex).ToString().ToLower().IndexOf(sVal.ToLower)) >= 0 Then lstEMailAdresse.SetItemChecked(iCurrIndex, True)
            Next
          Next
        End If

        Me.ShowDialog()
        ' When "-" is still set (cancel), sAnreden is left unchanged. After OK with nothing
        ' checked, the value ";;" falls into the Else branch and is later trimmed to ";".
        If (sAdressenChanged.Length <= 1) Then
          sAdressenChanged = String.Empty
        Else
          'Anreden aktualisieren
          sAnreden = String.Empty
          For iIndex = 1 To iCount
            ' Salutations blanked by the OK handler are dropped, so the rebuilt string keeps the
            ' leading "|" layout for the checked addresses only.
            If (Len(sarrAnrede(iIndex)) > 0) Then sAnreden &= "|" & sarrAnrede(iIndex)
          Next
        End If
      Else

        If (oXPTrace IsNot Nothing AndAlso (oXPTrace.RADebugFlag)) Then
          oXPTrace.Monitor("Load", "Modus Email", "Adressen: " & iCount.ToString())
        End If

        'call vom Ribbon. Anreden strippen, falls vorhanden!
        pos = InStrRev(sAdressen, ": ")
        If (pos <> 0) Then
          'Anzeigen, falls noch nicht in der Anrede stehend!
          If AufParameterAktiv(12019, 0) Then
            sEMailname = sAdressen.Substring(1, pos - 1)
          End If
          ' Mid is 1-based, so starting at pos + 2 skips both characters of ": " and leaves only
          ' the address.
          sAdressen = Mid(sAdressen, pos + 2)
        End If

        sAdressenChanged = sAdressen
      End If
      'wieder abschneiden
      If (sAdressenChanged.StartsWith(";")) Then
        sAdressenChanged = Mid(sAdressenChanged, 2)
      End If

      ' Anzeigename und <Adresse> direkt nach der Auswahl ins Verfassen bringen
      If (AufParameterAktiv(12019, 0) AndAlso sEMailname.Length > 0) Then
        sAdressenChanged = "<" & sAdressenChanged & ">"
        pos = sEMailname.IndexOf("(")
        If (pos > -1) Then sEMailname = sEMailname.Substring(0, pos)
        sAdressenChanged = sEMailname.Trim & " " & sAdressenChanged
      End If

      sRes = sAdressenChanged
      sAdressenChanged = String.Empty
    Catch ex As Exception
      sAdressenChanged = String.Empty
      GenerateError("ShowEMailAuswahl")
    End Try
    Return sRes
  End Function

  ''' <summary>
  ''' Modal deadline mode; it relies on sAdressenChanged being empty so that Load fills the day
  ''' count and the toggles.
  ''' </summary>
  Public Function ShowFristDialog() As DialogResult
    Return ShowDialog()
  End Function
  Public Sub ShowFrist()
    Show()
  End Sub
#End Region

  Private Sub txtTage_GotFocus(sender As Object, e As EventArgs) Handles txtTage.GotFocus
    txtTage.SelectAll()
  End Sub

  ''' <summary>
  ''' Enter moves focus on instead of submitting from inside the box. The four listed character
  ''' codes pass through, and every other character outside "0" to "9" is swallowed.
  ''' </summary>
  Private Sub txtTage_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtTage.KeyPress
    Select Case e.KeyChar
      '2007-02-24: ohne Enter/Tab auch keine Textchanged events: bei leeren Textboxen oder keiner Changed-Wirkung
      ' kann es vorkommen, dass die letzten Änderungen verloren gehen
      Case System.Convert.ToChar(13), System.Convert.ToChar(13)
        txtTage.SelectNextControl(txtTage, True, True, True, True)
        e.Handled = True
      Case System.Convert.ToChar(37), System.Convert.ToChar(39), System.Convert.ToChar(8), System.Convert.ToChar(27)
      Case Else
        If e.KeyChar < System.Convert.ToChar("0") OrElse e.KeyChar > System.Convert.ToChar("9") Then
          e.Handled = True
        End If
    End Select
  End Sub

  'Ausgabe 05/2014/044 (überflüssige Meldung "Frist ungültig" verhindern)
  Private Sub txtTage_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles txtTage.Validating
    Dim Wert As Integer
    ' A result of 0 clears the box, so Frist then reads as "0" through Val.
    Wert = GenericConverter.Instance.TryParse(Of Integer)(txtTage.Text)
    If Wert = 0 Then txtTage.Text = String.Empty
  End Sub

  Private Sub XpsAbschluss1_ButtonAbbruchClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonAbbruchClick
    ' Abort rather than OK, so FormClosing does not save the settings.
    Me.DialogResult = System.Windows.Forms.DialogResult.Abort
  End Sub


  Private Sub XpsAbschluss1_ButtonOKClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonOKClick
    Dim sItem As String
    Dim pos As Integer
    Dim sEMailname As String

    ' A non-empty field means address mode; in deadline mode only the DialogResult is set and
    ' FormClosing saves the settings.
    If Len(sAdressenChanged) Then
      Dim i As Integer
      If sAdressenChanged = "+" Then
        'alle markierten checklistboxitems zurückmelden
        'ändert User die Adressen, rückgemeldete Adressen werden mit + initialisiert. 
        '+ bedeutet, dass die vom Auswahldialog (return) zurückgemeldeten Adressen eingesetzt werden ergo 
        'die Adressen bestehen bereits aus frmAdressAdr.rcAddr.selected.SIX(data)
        sAdressenChanged = String.Empty
        For i = 0 To Me.lstEMailAdresse.Items.Count - 1
          If Me.lstEMailAdresse.GetItemChecked(i) Then
            ' Records the 0-based list position, which is one less than the position in the
            ' caller's split array.
            sAdressenChanged &= ";" & i.ToString
          End If
        Next
      Else
        'alle markierten checklistboxitems zurückmelden
        sAdressenChanged = String.Empty
        For i = 0 To Me.lstEMailAdresse.Items.Count - 1
          If Me.lstEMailAdresse.GetItemChecked(i) Then
            sItem = Me.lstEMailAdresse.Items.Item(i).ToString
            ' Anreden und eMail-Namen strippen, falls vorhanden, in Auswahl
            pos = InStrRev(sItem, ": ")

            If (pos <> 0) Then
              ' pos is 1-based, so a length of pos - 1 takes the text before ":"; for "Max (x):
              ' a@b" this gives "Max (x)", and Mid then gives "a@b".
              sEMailname = sItem.Substring(0, pos - 1)
              sItem = Mid(sItem, pos + 2)
            Else
              sEMailname = String.Empty
            End If

            ' Anzeigename und <Adresse> direkt nach der Auswahl ins Verfassen bringen
            If (AufParameterAktiv(12019, 0)) Then

              If (sItem.Length > 0) Then
                sItem = "<" & sItem & ">"
              End If

              If (sEMailname.Length > 0) Then
                pos = sEMailname.IndexOf("(")
                If (pos > 0) Then
                  sEMailname = sEMailname.Substring(0, pos)
                End If
                sItem = sEMailname.Trim & " " & sItem
              End If
            End If

            sAdressenChanged &= ";" & sItem
          Else
            ' Blanks the salutation of an unchecked item; this fails with an index error if the
            ' salutation array is shorter than the list.
            sarrAnrede(i + 1) = String.Empty
          End If
        Next
        ' ";;" stands for an OK with nothing checked, so the caller can tell it apart from a
        ' cancel, where the field stays at length 1.
        If Len(sAdressenChanged) = 0 Then sAdressenChanged = ";;"
      End If
    End If
    Me.DialogResult = System.Windows.Forms.DialogResult.OK
  End Sub


  Private Sub ButtonChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button4.Click, Button3.Click, Button2.Click, Button1.Click
    Dim btn As Button

    btn = DirectCast(sender, Button)
    ' Any Tag other than "-" counts as on and toggles to off, so the Tag must never be Nothing.
    If btn.Tag.ToString = "-" Then
      btn.Tag = "x"
      btn.BackColor = Color.DarkGray
    Else
      btn.Tag = "-"
      btn.BackColor = Color.White
    End If
  End Sub

  Private Sub frmFristPH_Disposed(sender As Object, e As System.EventArgs) Handles Me.Disposed
    GC.Collect()
  End Sub

  Private Sub frmFristPH_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
    ' Monitor ausgeben
    If (oXPTrace IsNot Nothing AndAlso oXPTrace.RADebugFlag(XPtraceSysDebug.FormClosed)) Then
      oXPTrace.Monitor("FormClosed", sAufrufer)
    End If
  End Sub

  Private Sub frmFristPH_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) _
  Handles Me.FormClosing
    ' Saves only after OK in deadline mode; the address modes clear sAdressenChanged only after
    ' ShowDialog returns, so it is still non-empty when this runs for them.
    If (Me.DialogResult = System.Windows.Forms.DialogResult.OK AndAlso sAdressenChanged.Length = 0) Then
      SetIniEntryFromFile("PH", "FristTage", txtTage.Text, sInitFile)
      SetIniEntryFromFile("PH", "FristOptionen", CInt(Format).ToString(), sInitFile)
    End If
  End Sub


  Private Sub frmFristPH_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
    If e.KeyCode = Keys.Escape Then
      DirectCast(XpsAbschluss1.Button(XPSAbschluss.btnIds.idAbbruch), Button).PerformClick()
    ElseIf e.KeyCode = Keys.Enter Then
      DirectCast(XpsAbschluss1.Button(XPSAbschluss.btnIds.idOK), Button).PerformClick()
    End If
  End Sub

  Private Sub frmFristPH_Load(sender As Object, e As System.EventArgs) Handles Me.Load
    Me.Icon = GetActualIconWord(True)
    If sAdressenChanged.Length = 0 Then
      If (oXPTrace IsNot Nothing AndAlso (oXPTrace.RADebugFlag)) Then
        oXPTrace.Monitor("Load", "Modus Frist")
      End If
      txtTage.Text = RARuntime.Instance.RAGetProfile("PH", "FristTage", "10", sInitFile)
      ' The stored integer string converts straight to the bitmask; the default "0" leaves all
      ' four toggles off.
      Dim sOptions As I_FORMAT = CType(RARuntime.Instance.RAGetProfile("PH", "FristOptionen", "0", sInitFile), I_FORMAT)
      XpsAbschluss1.BackColor = Color.White
      XpToolBar1.BackColor = Color.White
      Me.BackColor = Color.White
      txtTage.BorderStyle = BorderStyle.FixedSingle

      SetButtonVoreinstellung(sOptions, I_FORMAT.I_FORMAT_FETT)
      SetButtonVoreinstellung(sOptions, I_FORMAT.I_FORMAT_KURSIV)
      SetButtonVoreinstellung(sOptions, I_FORMAT.I_FORMAT_UNTERSTRICHEN)
      SetButtonVoreinstellung(sOptions, I_FORMAT.I_FORMAT_ZENTRIERT)
      lstEMailAdresse.Visible = False
      ' 2011-11-23: Form zu hoch nach Entfernung der Checklistbox
      Me.Height -= 99

    Else
      Me.BackColor = Color.White
      lstEMailAdresse.Visible = True
      ' In address mode the list takes the space of the hidden day box and label, and the form
      ' becomes wider and resizable.
      lstEMailAdresse.Top = 34
      lstEMailAdresse.Height += 34
      Me.Width += 200
      Me.Height += 3
      Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable
    End If
  End Sub

  ''' <summary>
  ''' Maps one flag to its button; any flag other than the first three maps to Button4. The Tag is
  ''' set only when the flag is on, so an off button keeps its existing Tag.
  ''' </summary>
  Private Sub SetButtonVoreinstellung(ByVal iOpt As I_FORMAT, ByVal iFormat As I_FORMAT)
    Dim b As Button
    Select Case iFormat
      Case I_FORMAT.I_FORMAT_FETT
        b = Button1
      Case I_FORMAT.I_FORMAT_KURSIV
        b = Button2
      Case I_FORMAT.I_FORMAT_UNTERSTRICHEN
        b = Button3
      Case Else
        b = Button4
    End Select
    b.FlatStyle = FlatStyle.Flat
    If (iOpt And iFormat) Then
      b.Tag = "x"
      b.BackColor = Color.DarkGray
    Else
      b.BackColor = Color.White
    End If
  End Sub

  Private Sub XpToolBar1_ButtonInfoClick(ByVal sender As Object, ByVal e As System.EventArgs) _
                                          Handles XpToolBar1.ButtonInfoClick
    ' Forwards Ctrl+Alt+F1 through RAclsRAKeys only when HauptmenueGestartet returns True.
    If HauptmenueGestartet() Then
      Dim ohk As New RAclsRAKeys
      ohk.RA_Keys(False, New KeyEventArgs(Keys.F1 Or Keys.Control Or Keys.Alt), "32word")
    End If
  End Sub

  Private Sub frmFristPH_Shown(sender As Object, e As EventArgs) Handles Me.Shown
    Me.BringToFront()
    Me.Activate()
    Me.Focus()
  End Sub

  Private Sub lstEMailAdresse_ItemCheck(sender As Object, e As ItemCheckEventArgs) Handles lstEMailAdresse.ItemCheck

    Dim i As Integer

    ' ItemCheck fires before the new state is applied. In single-select mode every other checked
    ' item except SelectedIndex is cleared, with the guard suppressing the nested events.
    If bSelectionModeOne And Not bIndexUnchecking Then
      For i = 0 To Me.lstEMailAdresse.Items.Count - 1
        If Me.lstEMailAdresse.GetItemChecked(i) AndAlso (Not i = Me.lstEMailAdresse.SelectedIndex) Then
          bIndexUnchecking = True
          Me.lstEMailAdresse.SetItemChecked(i, False)
          bIndexUnchecking = False
        End If
      Next
    End If
  End Sub

End Class
End Namespace
