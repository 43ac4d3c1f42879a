' A user control pairs a print-file number combo box (cboDDNummer) with a format combo box
' (cboFormat). Init fills the number box with one or two entries, and in two-entry mode index 1
' counts as the new file. arrFormat keeps one format index per entry, so switching entries
' restores that entry's format, and the format box is editable only for entry 1. The mbInit flag
' silences autocompletion while code itself changes Text or SelectedIndex, so SelectIndex and
' SetNewDruckdateiNummer set it around such changes. Enter and Click open a dropdown unless the
' DroppedDown flags show it is already open.
Namespace SaveControls
Public Class DDNummerAuswahl

    ''' <summary>
    ''' Gap in pixels between the two boxes, used by the Resize handler.
    ''' </summary>
    Private Const miDistanz As Integer = 3
    ''' <summary>
    ''' While True, ComboBox_TextChanged does nothing, which keeps programmatic text changes from
    ''' starting autocompletion again.
    ''' </summary>
    Private mbInit As Boolean = False
    Private bDroppedDownFormat As Boolean = False
    Private bDroppedDownDDNr As Boolean = False
    ''' <summary>
    ''' Format index per entry of cboDDNummer; two slots because Init adds at most two entries.
    ''' </summary>
    Private arrFormat(1) As Integer
    ''' <summary>
    ''' Requested enabled state; the actual box states also depend on item count and selection.
    ''' </summary>
    Private mbEnabled As Boolean

    ''' <summary>
    ''' Raised after a selection in cboDDNummer; the argument is True for entry 1, or whenever the
    ''' list does not hold exactly two entries.
    ''' </summary>
    Public Event DDNummer_SelectedIndexChanged(ByVal bChoiceNewFile As Boolean)


    Public Sub New()
        InitializeComponent()
        mbEnabled = True
    End Sub
    ''' <summary>
    ''' Eigenschaft liefert den Wert für neue DDNummer
    ''' </summary>
    Public ReadOnly Property PHneueDDNummer() As String
        Get
            Return "<NEU>"
        End Get
    End Property
    ''' <summary>
    ''' Liefert das gewählte Format der Druckdatei
    ''' </summary>
    Public ReadOnly Property SaveFormat() As String
        Get
            Return cboFormat.Text
        End Get
    End Property
    ''' <summary>
    ''' REturn automatische Druckdateinummer
    ''' </summary>
    Public ReadOnly Property Druckdateinummer() As String
        Get
            Dim sDD As String = cboDDNummer.Text
            ' Restores the prefix that GibAnzeigeDD strips for display, e.g. "D42" becomes
            ' "D\D42"; the placeholder and texts already containing a backslash come back
            ' unchanged.
            If Not sDD = PHneueDDNummer AndAlso sDD.Contains("\") = False Then
                sDD = "D\" + sDD
            End If
            Return sDD
        End Get
    End Property
    ''' <summary>
    ''' Liefert, ob vorgeschlagene neue Druckdatei gewählt wurde
    ''' </summary>
    Public ReadOnly Property AuswahlNeueDD() As Boolean
        Get
            ' False only when entry 0 of a two-entry list is selected; no selection or a single
            ' entry counts as new.
            Dim bNeu As Boolean = True
            If Not cboDDNummer.SelectedIndex = -1 Then
                If cboDDNummer.Items.Count = 2 Then
                    bNeu = cboDDNummer.SelectedIndex = 1
                End If
            End If
            Return bNeu
        End Get
    End Property
    ''' <summary>
    '''  komplette Tasteneingabe deaktivieren
    ''' </summary>
    Public Shadows Property Enabled As Boolean
        Get
            Return mbEnabled
        End Get
        Set(value As Boolean)
            mbEnabled = value
            ' Two entries: the number box is usable and the format box only for entry 1; one
            ' entry: the number is fixed and the format is editable; an empty list disables both.
            If mbEnabled Then
                If cboDDNummer.Items.Count = 2 Then
                    cboDDNummer.Enabled = True
                    cboFormat.Enabled = (cboDDNummer.SelectedIndex = 1)
                Else
                    cboDDNummer.Enabled = False
                    cboFormat.Enabled = (cboDDNummer.Items.Count = 1)
                End If
            Else
                cboDDNummer.Enabled = False
                cboFormat.Enabled = False
            End If
        End Set
    End Property
    ''' <summary>
    ''' Initialisiert die Comboboxen für DDNummer und Anzeige Datum, Format
    ''' </summary>
    ''' <param name="sDruckdatei1">Erster Dateiname (ohne Suffix)</param>
    ''' <param name="sEndung">Format</param>
    ''' <param name="sDruckdatei2">Zweite Datei</param>
    Public Sub Init(ByVal sDruckdatei1 As String, ByVal sEndung As String, Optional ByVal sDruckdatei2 As String = Nothing)
        ' An empty first name leaves the list empty and clears mbEnabled, so Enabled reads False
        ' until it is set again.
        cboDDNummer.Items.Clear()
        If String.IsNullOrEmpty(sDruckdatei1) Then
            mbEnabled = False
            cboDDNummer.Enabled = False
            cboFormat.Enabled = False
            Return
        End If

        ' GibAnzeigeDD changes the ByRef argument, so the shortened display text is what gets
        ' added.
        GibAnzeigeDD(sDruckdatei1)
        cboDDNummer.Items.Add(sDruckdatei1)
        ' GetIndexFormat gives 0 for an empty format and -1 for one not in the list.
        arrFormat(0) = GetIndexFormat(sEndung)
        If String.IsNullOrEmpty(sDruckdatei2) Then
            ' Single-entry mode has no dropdown; only the format can be chosen.
            cboDDNummer.DropDownStyle = ComboBoxStyle.Simple
            cboFormat.Enabled = mbEnabled
            SelectIndex(cboFormat, arrFormat(0))
            ' Selecting entry 0 here still raises DDNummer_SelectedIndexChanged with True, since
            ' the list has one item.
            SelectIndex(cboDDNummer, 0)
            cboDDNummer.Enabled = False
        Else
            GibAnzeigeDD(sDruckdatei2)
            cboDDNummer.Items.Add(sDruckdatei2)
            cboDDNummer.Enabled = mbEnabled
            ' Both entries start with the same format. The format box is set by
            ' cboDDNummer_SelectedIndexChanged when the selection below moves away from -1 after
            ' Items.Clear.
            arrFormat(1) = arrFormat(0)
            ' When the second entry is the placeholder, the first entry is preselected; otherwise
            ' the second.
            If sDruckdatei2 = PHneueDDNummer Then
                SelectIndex(cboDDNummer, 0)
            Else
                SelectIndex(cboDDNummer, 1)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Strips "D\" only when a "D" follows, e.g. "D\D42" becomes "D42"; other values stay as they
    ''' are.
    ''' </summary>
    Private Sub GibAnzeigeDD(ByRef sDruckdatei As String)
        If Not String.IsNullOrEmpty(sDruckdatei) Then
            If sDruckdatei.StartsWith("D\D") Then
                sDruckdatei = sDruckdatei.Substring(2)
            End If
        End If
    End Sub
    ''' <summary>
    ''' aktualisiert den Text in der Combobox zur Nummer  nach Save, dabei enthaltenes "D\" wird abgeschnitten!
    ''' vorzeitiges Ende, wenn kein Text erhalten
    ''' </summary>
    ''' <param name="sNewDD"></param>
    Public Function SetNewDruckdateiNummer(ByVal sNewDD As String) As Boolean
        Dim blsApplied As Boolean = False
        ' Expects two entries, because RemoveAt(1) replaces the second one; empty input or the
        ' placeholder leaves the list unchanged and returns False.
        If Not String.IsNullOrEmpty(sNewDD) AndAlso Not sNewDD = PHneueDDNummer Then
            mbInit = True
            Dim iOldIndex As Integer = cboDDNummer.SelectedIndex
            cboDDNummer.Items.RemoveAt(1)
            GibAnzeigeDD(sNewDD)
            cboDDNummer.Items.Add(sNewDD)
            ' Restores the previous position; mbInit keeps autocompletion quiet while the item is
            ' swapped.
            SelectIndex(cboDDNummer, iOldIndex)
            mbInit = False
            blsApplied = True
        End If
        Return blsApplied
    End Function
    Private Sub DDNummerAuswahl_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Sets fixed states on first load, replacing those from Init if Init ran before Load.
        cboDDNummer.Enabled = True
        cboFormat.Enabled = False
    End Sub

    Private Sub DDNummerAuswahl_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' E.g. width 200 and format width 60 give a number box of 137 and a format left edge of
        ' 140.
        cboDDNummer.Width = Me.Width - cboFormat.Width - miDistanz
        cboFormat.Left = cboDDNummer.Width + miDistanz
    End Sub
    ''' <summary>
    ''' Autovervollständigung
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub ComboBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboFormat.TextChanged, cboDDNummer.TextChanged
        If Not mbInit Then
            Dim oCbo As ComboBox = TryCast(sender, ComboBox)
            If Not oCbo Is Nothing Then
                ' Acts only on typed text that matches no item. Each failing pass trims one
                ' character, so the loop ends once the text fits an item or is empty.
                If oCbo.SelectedIndex = -1 Then
                    mbInit = True
                    While Not CboAutoVervollstaendigen(oCbo, True)
                    End While
                    mbInit = False
                End If
            End If
        End If
    End Sub

    Private Sub cboFormat_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboFormat.Leave
        ' Leaving with unmatched format text restores the format stored for the current entry, or
        ' for entry 0 when none is selected.
        If cboFormat.SelectedIndex = -1 Then
            Dim iIndex As Integer = cboDDNummer.SelectedIndex
            If iIndex = -1 Then
                iIndex = 0
            End If
            SelectIndex(cboFormat, arrFormat(iIndex))
        End If
    End Sub
    '19871
    Private Sub cboFormat_DropDown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboFormat.DropDown
        ' The DropDown and DropDownClosed flags let Enter and Click open the list only when it is
        ' not already open.
        bDroppedDownFormat = True
    End Sub
    Private Sub cboFormat_DropDownClosed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboFormat.DropDownClosed
        bDroppedDownFormat = False
    End Sub
    Private Sub cboFormat_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboFormat.Enter
        If Not bDroppedDownFormat Then
            cboFormat.DroppedDown = True
        End If
    End Sub
    Private Sub cboFormat_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboFormat.Click
        If Not bDroppedDownFormat Then
            cboFormat.DroppedDown = True
        End If
    End Sub
    Private Sub cboFormat_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboFormat.SelectedIndexChanged
        ' Stores the chosen format for the selected entry, so switching away and back restores it.
        Dim iIndex As Integer = cboDDNummer.SelectedIndex
        If Not iIndex = -1 Then
            arrFormat(iIndex) = cboFormat.SelectedIndex
        End If
    End Sub
    Private Sub cboDDNummer_DropDown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboDDNummer.DropDown
        bDroppedDownDDNr = True
    End Sub

    Private Sub cboDDNummer_DropDownClosed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboDDNummer.DropDownClosed
        bDroppedDownDDNr = False
    End Sub
    Private Sub cboDDNummer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboDDNummer.Click
        If Not bDroppedDownDDNr Then
            cboDDNummer.DroppedDown = True
        End If
    End Sub

    Private Sub cboDDNummer_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboDDNummer.Enter
        If Not Me.bDroppedDownDDNr Then
            cboDDNummer.DroppedDown = True
        End If
    End Sub

    Private Sub cboDDNummer_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboDDNummer.Leave
        ' Free text that matches no entry falls back to the first entry on leave.
        If cboDDNummer.SelectedIndex = -1 Then
            SelectIndex(cboDDNummer, 0)
        End If
    End Sub
    Private Sub cboDDNummer_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboDDNummer.SelectedIndexChanged
        Dim bNewFile As Boolean = True
        If Not cboDDNummer.SelectedIndex = -1 Then
            ' With one entry, bNewFile stays True and the format box is left untouched.
            If cboDDNummer.Items.Count = 2 Then
                ' Shows the format stored for the chosen entry; it is editable only for entry 1
                ' and only while mbEnabled.
                SelectIndex(cboFormat, arrFormat(cboDDNummer.SelectedIndex))
                bNewFile = (cboDDNummer.SelectedIndex = 1)
                cboFormat.Enabled = bNewFile And mbEnabled
            End If
            RaiseEvent DDNummer_SelectedIndexChanged(bNewFile)
        End If
    End Sub

    Private Function GetIndexFormat(ByVal sFormat As String) As Integer
        Dim iIndex As Integer = 0
        If Not String.IsNullOrEmpty(sFormat) Then
            iIndex = cboFormat.FindStringExact(sFormat)
        End If
        Return iIndex
    End Function

    Private Sub SelectIndex(ByVal oComboBox As ComboBox, ByVal iNewIndex As Integer)
        ' Restores the previous flag instead of clearing it, so calls made inside a flagged
        ' section keep it set.
        Dim bInited As Boolean = mbInit
        mbInit = True
        oComboBox.SelectedIndex = iNewIndex
        mbInit = bInited
    End Sub
    ''' <summary>
    ''' Vollständigt eine Combobox mit 2 Sortimentseinträgen automatisch bei Eingabe
    ''' </summary>
    Private Function CboAutoVervollstaendigen(ByVal oComboBox As ComboBox, Optional ByVal bMussInListeSein As Boolean = False) As Boolean
        Dim i As Integer
        Dim iIndex As Integer
        Dim sText As String
        Dim bOK As Boolean = True
        Dim iMatchCount As Integer = 0
        ' Counts items starting with the typed text, ignoring case. An exact match selects that
        ' item. Otherwise the first prefix match is selected and its remaining tail highlighted,
        ' e.g. "PD" against "PDF" selects "PDF" with "F" marked so typing continues.
        If oComboBox.Text.Length > 0 Then
            sText = oComboBox.Text
            For i = 0 To oComboBox.Items.Count - 1
                If oComboBox.Items(i).ToString.StartsWith(sText, StringComparison.CurrentCultureIgnoreCase) Then
                    iMatchCount += 1
                End If
            Next
            iIndex = oComboBox.FindStringExact(sText)
            If iIndex < 0 Then
                iIndex = oComboBox.FindString(oComboBox.Text)
                If iIndex >= 0 Then
                    SelectIndex(oComboBox, iIndex)
                    oComboBox.SelectionStart = sText.Length
                    oComboBox.SelectionLength = oComboBox.Text.Length - sText.Length
                Else
                    oComboBox.SelectionLength = 0
                End If
            Else
                SelectIndex(oComboBox, iIndex)
                ' For an exact match that other items also start with, the caret goes to the end
                ' with no highlight.
                If iMatchCount > 1 Then
                    oComboBox.SelectionStart = oComboBox.Text.Length
                End If
            End If
            If bMussInListeSein Then
                ' With nothing selected and fewer than two prefix matches, the last character is
                ' dropped and False is returned, so the caller runs another pass.
                If oComboBox.SelectedIndex = -1 AndAlso oComboBox.Text.Length > 0 Then
                    If iMatchCount < 2 Then
                        oComboBox.Text = oComboBox.Text.Substring(0, oComboBox.Text.Length - 1)
                        oComboBox.SelectionLength = sText.Length
                        bOK = False
                    Else
                        bOK = True
                    End If
                End If
            End If
        End If
        Return bOK
    End Function
    
    Private Sub cboDDNummer_EnabledChanged(sender As Object, e As EventArgs) Handles cboDDNummer.EnabledChanged
        ' Clears any text highlight once the number box is disabled.
        If Not cboDDNummer.Enabled Then
            cboDDNummer.SelectionLength = 0
            cboDDNummer.SelectionStart = 0
        End If
    End Sub

End Class

End Namespace
