' Shows a modal dialog that searches the variables in the WDM data store for a text and lists each
' hit with its description, type label and the masks that contain it. DoVarSearch must be called
' first: it sets mWDM and the printer, sets up help and then opens the dialog modally. The search
' button handler walks mWDM.Daten and asks Suche whether each variable matches, using the "where"
' options (optWo) and the "how" options (optArt). Double-clicking a hit raises OnInsertVar. The
' mbInSearch and mbCancelSearch flags let the Abbruch button either stop a running search or close
' the dialog.
Imports galvolin.ui
Imports galvolin.ui.PrintKonst
Imports galvolin.common.ramain
Imports galvolin.common.rahelp
Imports System.ComponentModel

Namespace ui
Public Class frmVarSearch

	''' <summary>
	''' Set in the constructor from the value that Add returns; the other handlers look the button
	''' up by its caption "&amp;Suchen" instead.
	''' </summary>
	Private mlXPButtonID_Suchen As Integer								'enthält den Index des Suchen-Buttons auf der Abschlussleiste

	Private mWDM As WDMClass
	Private mRPrinter As New RAPrinter

	''' <summary>
	''' Set for the whole run of the search handler; it decides whether Abbruch asks to stop the
	''' search or closes the dialog.
	''' </summary>
	Private mbInSearch As Boolean										'wird gerade eine Suche durchgeführt?
	''' <summary>
	''' Checked before each variable in the search loop; only the Abbruch handler sets it.
	''' </summary>
	Private mbCancelSearch As Boolean									'wurde der Abbruch einer Suche angefordert?

	Private oSorter As ListViewComparer


    ''' <summary>
    ''' Carries a chosen variable to OnInsertVar handlers. The first constructor describes a result
    ''' with a validity flag and error text and leaves the type at VAR_UNDEFINED. The second sets
    ''' the type and description, leaves IsValid at its default False and sets ErrorMsg to Nothing.
    ''' </summary>
    Public Class VarSearchEventArgs
		Inherits EventArgs

		Private sVarName As String
		Private sBezeichnung As String
		Private bValid As Boolean
		Private sError As String
		Private iVarType As WDMDatenClass.VARTYPES

		Public ReadOnly Property VarType As WDMDatenClass.VARTYPES
			Get
				Return iVarType
			End Get
		End Property

		Public ReadOnly Property VarName As String
			Get
				Return sVarName
			End Get
		End Property

		Public ReadOnly Property Bezeichnung As String
			Get
				Return sBezeichnung
			End Get
		End Property
		Public ReadOnly Property IsValid As Boolean
			Get
				Return bValid
			End Get
		End Property

		Public Property ErrorMsg As String
			Get
				Return sError
			End Get
			Set(value As String)
				sError = value
			End Set
		End Property

		Public Sub New(sName As String, sBez As String, bOK As Boolean, sErr As String)
			sVarName = sName
			sBezeichnung = sBez
			bValid = bOK
			sError = sErr
			iVarType = WDMDatenClass.VARTYPES.VAR_UNDEFINED
		End Sub

		Public Sub New(sName As String, Type As WDMDatenClass.VARTYPES, VarBeschreibung As String)
			sVarName = sName
			iVarType = Type
			sBezeichnung = VarBeschreibung
			sError = Nothing
		End Sub

	End Class


	''' <summary>
	''' These Protected Shadows members hide Show and ShowDialog from code that holds a frmVarSearch
	''' reference, so such callers open the dialog through DoVarSearch.
	''' </summary>
	Protected Overridable Shadows Function ShowDialog() As DialogResult
		Return MyBase.ShowDialog()
	End Function

	Protected Overridable Shadows Function ShowDialog(owner As IWin32Window) As DialogResult
		Return MyBase.ShowDialog(owner)
	End Function

	Protected Overridable Shadows Sub Show(owner As IWin32Window)
		MyBase.Show(owner)
	End Sub

	Protected Overridable Shadows Sub Show()
		MyBase.Show()
	End Sub

	Public Sub DoVarSearch(WDM As WDMClass, Printer As RAPrinter, frmParent As Form)
		mWDM = WDM
		mRPrinter = Printer

		' The help file is looked up in the configured help path, and topic id "147" is shown when
		' F1 is pressed in the dialog.
		HelpProvider1.HelpNamespace = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sHelpPath) & "hd-e25.chm"
		HelpProvider1.SetHelpNavigator(Me, HelpNavigator.TopicId)
		HelpProvider1.SetHelpString(Me, "147")
		HelpProvider1.SetShowHelp(Me, True)

		' Blocks until the dialog sets a DialogResult, for example Cancel from the Abbruch
		' handler.
		Me.ShowDialog(frmParent)
	End Sub

	'feststellen ob sSuchText in WDMVar enthalten ist
	'=================================================
	Private Function Suche(WDMVar As WDMDatenClass, sSuchText As String) As Boolean

		' A single "*" matches every variable, whatever options are set.
		If sSuchText = "*" Then
			Return True
		End If

		' optWo0 searches both the name and the description, optWo1 only the name, and optWo2 only
		' the description; optArt0 accepts a substring and optArt1 needs the whole text. InStr
		' returns a position, so any value above 0 counts as True.
		If optWo0.Checked Or optWo1.Checked Then
			If optArt0.Checked Then
				If InStr(WDMVar.Name, sSuchText) Then		'reicht ein Teilstring?
					Return True
				End If
			ElseIf optArt1.Checked Then
				If WDMVar.Name = sSuchText Then				'nur exakter Text?
					Return True
				End If
			End If
		End If

		If optWo0.Checked Or optWo2.Checked Then
			If optArt0.Checked Then
				' The description is upper-cased before the compare, to match the upper-cased
				' search text. For example, "kund" becomes "KUND", which is found in "KUNDENNAME"
				' with optArt0 but not with optArt1.
				If InStr(UCase(WDMVar.Beschreibung), sSuchText) Then
					Return True
				End If
			ElseIf optArt1.Checked Then
				If UCase(WDMVar.Beschreibung) = sSuchText Then
					Return True
				End If
			End If
		End If

		Return False
	End Function

#Region " Initialisierung des Dialogs "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

		'Add any initialization after the InitializeComponent() call

		mlXPButtonID_Suchen = XpsAbschluss1.Add(XPButton.BtnStdType.btnUserdefined, True, False, "&Suchen", Nothing, AddressOf XpsAbschluss1_ButtonSuchenClick)

		' The comparer is bound to lvwFound and is used by the column-click sort.
		oSorter = New ListViewComparer(lvwFound)

		Dim lXaxonParams As Integer = 60024
		' When this parameter is active, the form and its frames get a white background.
		If AufParameterAktiv(lXaxonParams) = True Then
			Me.BackColor = Color.White
			frBegriff.BackColor = Color.White
			frSucheIn.BackColor = Color.White
			frArt.BackColor = Color.White
			XpFrame1.BackColor = Color.White
		End If

	End Sub

	'Tastendruck im Dialog bearbeiten
	'=================================
	Private Sub frmVarSearch_KeyDown(sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

		' RA_Keys maps the key to an action: Ok runs the search if the search button is enabled,
		' and Cancel acts like the Abbruch button.
		Dim iActionCode As MsgBoxResult = New RAclsRAKeys().RA_Keys(False, e)
		Select Case iActionCode
			Case MsgBoxResult.Ok
				e.Handled = True
				If XpsAbschluss1.GetXPButton("&Suchen").Enabled = True Then
					XpsAbschluss1_ButtonSuchenClick(sender, New EventArgs)
				End If
			Case MsgBoxResult.Cancel
				e.Handled = True
				XpsAbschluss1_ButtonAbbruchClick(sender, New EventArgs)
			Case Else
				' Enter in a text box or radio button moves the focus to the next control instead
				' of confirming.
				If e.KeyCode = Keys.Enter Then
					e.Handled = True
					If TypeOf Me.ActiveControl Is XPTextBox Then
						SendKeys.Send("{TAB}")
					ElseIf TypeOf Me.ActiveControl Is XPRadioButton Then
						SendKeys.Send("{TAB}")
					End If
				End If
		End Select

	End Sub
#End Region

	'Suchbutton wurde gedrückt -> Suche starten
	'===========================================
	Private Sub XpsAbschluss1_ButtonSuchenClick(sender As Object, e As EventArgs)
		Dim WDMVar As WDMDatenClass
		Dim WDMMaske As WDMMaskenClass
		Dim lvItem As ListViewItem
		Dim sSuchText As String
		Static sStatus As String

		mbInSearch = True

		' Search and OK stay disabled during the run, and the Refresh makes the disabled state
		' visible right away.
		XpsAbschluss1.GetXPButton("&Suchen").Enabled = False
		XpsAbschluss1.Button(XPSAbschluss.btnIds.OK).Enabled = False
		XpsAbschluss1.Refresh()

		lvwFound.Items.Clear()
		lvwFound.Enabled = False

		' Suche compares against this upper-cased text.
		sSuchText = UCase(txtSearch.Text)

		' Opens a bracket around all IsVarInMaske calls of this search; EndIsVarInMaskeCheck
		' closes it after the loop.
		mWDM.BeginIsVarInMaskeCheck()

		sStatus = "Gesucht wurde nach dem Begriff " & sSuchText &
			IIf(optWo1.Checked, " im Variablenkurznamen", IIf(optWo2.Checked, " in der Variablenbeschreibung", "")).ToString &
			IIf(optArt1.Checked, " mit exaktem Wortlaut", "").ToString


		Application.DoEvents()

		'Datenbeschreibungsspeicher zuerst durchsuchen
		For Each WDMVar In mWDM.Daten.Values

			' The cancel marker becomes a list row of its own, so the count test after the loop
			' also sees it.
			If mbCancelSearch Then			'wurde Abbruch der Suche angefordert
				lvwFound.Items.Add("* Abbruch *")
				Exit For
			End If

			If Suche(WDMVar, sSuchText) Then

				'alle Spalten (Name, Beschreibung) in eine Zeile ausgeben
				lvItem = lvwFound.Items.Add(WDMVar.Name)
				' Three subitems are created up front so that indexes 1 to 3 (description, type,
				' masks) exist before they are written.
				lvItem.SubItems.Add("")
				lvItem.SubItems.Add("")
				lvItem.SubItems.Add("")
				lvItem.SubItems(1).Text = WDMVar.Beschreibung
				' The Tag keeps the raw VarTyp of the hit.
				lvItem.Tag = WDMVar.VarTyp
				
				' Only address, checkbox, date and amount get their own label; every other type is
				' shown as "Text".
				Select Case WDMVar.VarTyp
					Case WDMDatenClass.VARTYPES.VAR_ADRESSE
						lvItem.SubItems(2).Text = "Adressnummer"
									  
					Case WDMDatenClass.VARTYPES.VAR_CHECKBOX
						lvItem.SubItems(2).Text = "Ja/Nein-Checkbox"
						
					Case WDMDatenClass.VARTYPES.VAR_DATUM
						lvItem.SubItems(2).Text = "Datum"
						
					Case WDMDatenClass.VARTYPES.VAR_BETRAG
						lvItem.SubItems(2).Text = "Betrag"
						
					Case Else
						lvItem.SubItems(2).Text = "Text"
						
				End Select

				' Variables flagged as used are shown in blue.
				If WDMVar.Used = True Then
					lvItem.ForeColor = Color.Blue
				End If

				'in welchen Masken ist die Variable eingebaut?
				If (WDMVar.Status And VARSTAT.VIRTUAL) = 0 Then
					For Each WDMMaske In mWDM.Masken.Values
						If WDMMaske.PoolId = mWDM.Daten.PoolID AndAlso mWDM.IsVarInMaske(WDMVar.Name, WDMMaske.MaskenId) Then
							' Adds a separator before every mask after the first, so masks A and B
							' give "A, B".
							If Len(lvItem.SubItems(3).Text) Then
								lvItem.SubItems(3).Text = lvItem.SubItems(3).Text & ", "
							End If

							lvItem.SubItems(3).Text = lvItem.SubItems(3).Text & WDMMaske.Name
						End If
					Next
				Else
					lvItem.SubItems(3).Text = "unbekannt"
				End If
			End If
		Next

		mWDM.EndIsVarInMaskeCheck()

		'Suchergebnis anzeigen
		If lvwFound.Items.Count Then
			lvwFound.Enabled = True
			lvwFound.Focus()
			XpsAbschluss1.Button(XPSAbschluss.btnIds.OK).Enabled = True
		Else
			MsgBox("Zu dem eingegebenen Suchbegriff wurden keine Variablen gefunden.", MsgBoxStyle.Information)
		End If

		' The search button is not re-enabled here; the option and text handlers enable it again.
		mbInSearch = False

	End Sub

	'Abbruchbutton wurde gedrückt -> Dialog beenden oder Suche abbrechen
	'===================================================================
	Private Sub XpsAbschluss1_ButtonAbbruchClick(sender As Object, e As EventArgs) Handles XpsAbschluss1.ButtonAbbruchClick
		'wird gerade eine Suche ausgeführt?
		If mbInSearch Then
			' During a search this only sets the cancel flag, which the loop reads before the next
			' variable.
			If MsgBox("Wollen Sie die Suche wirklich abbrechen?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
				mbCancelSearch = True
			End If
		Else
			' Setting Cancel ends the modal ShowDialog in DoVarSearch, and the form is hidden, not
			' disposed.
			Me.DialogResult = DialogResult.Cancel
			Me.Hide()
		End If
	End Sub

	'eine Spalte im Suchergebnis als Sortierkriterium auswählen
	'===========================================================
	Private Sub lvwFound_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvwFound.ColumnClick
		Dim iOldCol As Integer
		Dim colNew As ColumnHeader

		colNew = Nothing

		With lvwFound
			For Each colNew In .Columns
				colNew.Text = colNew.Text
			Next

			iOldCol = colNew.Index
			oSorter.SortColumn = iOldCol

			'Listview sortieren
			oSorter.SortOrder = IIf(oSorter.SortOrder = SortOrder.Descending, SortOrder.Ascending, SortOrder.Descending)
			lvwFound.Sort()
		End With

	End Sub

    Public Delegate Sub OnInserVarEventHandler (sender As Object, e As VarSearchEventArgs)

    Public Event OnInsertVar As OnInserVarEventHandler

	'eine Variable aus dem Suchergebnis soll eingefügt werden
	'=========================================================
	Private Sub lvwFound_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwFound.DoubleClick
		Dim item				As ListViewItem
		
		' A double click with no selected row does nothing.
		If lvwFound.SelectedItems.Count = 0 Then Exit Sub

		item = lvwFound.SelectedItems(0)
		RaiseEvent OnInsertVar(Me, New VarSearchEventArgs(item.Text, CStr(item.Tag), CBool(item.SubItems(1).Text), Nothing))
	End Sub

    Public Delegate Sub OnUnloadEventHandler (sender As Object, e As EventArgs)

    Public Event OnUnload As OnUnloadEventHandler

	'Art der Suche geändert -> Status des Suchbuttons kontrollieren
	'===============================================================
	Private Sub optArt_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optArt0.CheckedChanged, optArt1.CheckedChanged
		' The search button is enabled only while the search text is not empty; the same rule is
		' applied when any option or the text changes.
		XpsAbschluss1.GetXPButton("&Suchen").Enabled = Len(txtSearch.Text) > 0
	End Sub

	'Ort der Suche geändert -> Status des Suchbuttons kontrollieren
	'===============================================================
	Private Sub optWo_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optWo0.CheckedChanged, optWo1.CheckedChanged, optWo2.CheckedChanged
		XpsAbschluss1.GetXPButton("&Suchen").Enabled = Len(txtSearch.Text) > 0
	End Sub

	'Strg-A im Suchtextfeld -> gesamten Text selektieren
	'====================================================
	Private Sub txtSearch_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtSearch.KeyDown
		If e.KeyCode = Keys.A And e.Control Then
			txtSearch.SelectAll()
		End If
	End Sub

	'der CTRL-A-Piep unterdrücken
	'============================
	Private Sub txtSearch_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtSearch.KeyPress
		' Ctrl+A arrives in KeyPress as character code 1.
		If e.KeyChar = Chr(1) Then
			e.Handled = True
		End If
	End Sub

	'Inhalt des Suchtextfeldes geändert -> Status des Suchbuttons kontrollieren
	'===========================================================================
	Private Sub txtSearch_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSearch.TextChanged
		XpsAbschluss1.GetXPButton("&Suchen").Enabled = Len(txtSearch.Text) > 0
	End Sub

	'Druckbutton wurde gedrückt -> Inhalt der Liste ausdrucken
	'==========================================================
	Private Sub XpsAbschluss1_ButtonDruckerClick(sender As Object, e As EventArgs) Handles XpsAbschluss1.ButtonDruckerClick
		Dim curPrev As Cursor
		Dim iLines As Integer

		MsgBox("Klappt noch nicht")

		' The wait cursor is shown only while the printer header and document are set up, and the
		' previous cursor is put back afterwards.
		curPrev = Me.Cursor
		Me.Cursor = Cursors.WaitCursor

		With mRPrinter
			.HText = "Ausdruck Variablensuchliste     Seite - # -"
			.PStartDoc("SELVOLIO WDM: Variablensuchliste")

			iLines = lvwFound.Items.Count + 3

			.Header = True
		End With

		Me.Cursor = curPrev

	End Sub

	'Hilfebutton gedrückt
	'====================
	Private Sub XpToolBar1_ButtonHilfeClick(sender As Object, e As System.EventArgs) Handles XpToolBar1.ButtonHilfeClick

		' Sending F1 triggers the HelpProvider topic set up in DoVarSearch.
		SendKeys.Send("{F1}")

	End Sub

	'Infobutton gedrückt
	'===================
	Private Sub XpToolBar1_ButtonInfoClick(sender As Object, e As System.EventArgs) Handles XpToolBar1.ButtonInfoClick

		' Passes Alt+F1 through the same key mapping as the dialog's key handler and discards the
		' result.
		Call New RAclsRAKeys().RA_Keys(False, New KeyEventArgs(Keys.F1 Or Keys.Alt))

	End Sub
End Class
End Namespace
