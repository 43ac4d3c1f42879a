' Lets the user choose, for three kinds of document, a printer, a tray for the first page and one
' for later pages, and duplex flags, plus the ExtendedPDFPrintControl option and the
' Abschrift/Komplett INI value. The constructor fills the printer lists and reads the settings
' object oEinstellungen. Load binds the controls to that object, hooks Binding_Validate so control
' changes reach it, and reads the INI value into chkSinglePrint. Choosing a printer reloads that
' printer's trays into its two tray boxes. OK writes the object and the INI value to the path from
' GetIniFile and hides the form, Cancel only hides it, and FormClosing unhooks the handlers.
Option Explicit On
Option Infer Off
Imports galvolin.common.xptrace
Imports galvolin.common.contracts
Imports galvolin.ui
Imports galvolin.common.ramain
Imports galvolin.common.[out].Printer

Namespace notariat.ui
Public Class frmNotEinstellungen

    ''' <summary>
    ''' Selects whether Handler adds or removes the Binding_Validate hooks.
    ''' </summary>
    Private Enum HandlerArt
        HandlerArt_Init
        HandlerArt_Remove
    End Enum

    ''' <summary>
    ''' Stays empty unless the constructor gets a caller name, and is only used in the trace output.
    ''' </summary>
    Private sAufrufer As String = String.Empty
    Private oXPTrace As XPTrace
    ''' <summary>
    ''' Cache for GetIniFile, so the INI path is looked up at most once per form while the lookup
    ''' returns a value.
    ''' </summary>
    Private msIniFile As String = Nothing
    Private oPrinter As List(Of String)
    ''' <summary>
    ''' Single object that the bindings edit and that the OK handler writes out.
    ''' </summary>
    Private oEinstellungen As clsNotariatsDaten.WordAutoVollzugEinstellungen

    ''' <summary>
    ''' Both Show overloads are shadowed with empty bodies, so a call bound to them returns without
    ''' showing the form; ShowDialog is not shadowed.
    ''' </summary>
    Protected Overridable Shadows Sub Show(ByVal owner As IWin32Window)
    End Sub

    Protected Overridable Shadows Sub Show()
    End Sub

    Public Sub New(Optional ByVal sAufrufInstanz As String = Nothing)
        InitializeComponent()

        If sAufrufInstanz IsNot Nothing Then
            sAufrufer = sAufrufInstanz
        End If

        ' Trace output is only written when the RADebugFlag check for M41B passes.
        oXPTrace = New XPTrace(Name, XPtraceAssemblyDebug.TVP)

        If (oXPTrace.RADebugFlag(XPtraceSysDebug.M41B)) Then
            oXPTrace.Monitor("New", sAufrufer)
        End If

        'Bekannte Drucker laden
        oPrinter = Printer.GetAvailablePrinters
        ' Bekannte Drucker in Comboboxen laden
        LoadAvailablePrinters(cbPrnEUrkunde, oPrinter)
        ' The same printer list fills all three printer boxes, and each call clears its box first.
        LoadAvailablePrinters(cbPrnUrkunde, oPrinter)
        LoadAvailablePrinters(cbPrnAnschreiben, oPrinter)
        ' The settings are only read here; the controls are bound to them in the Load handler.
        oEinstellungen = clsNotariatsDaten.LeseWordNotariatsEinstellungen
    End Sub

    ''' <summary>
    ''' Weist dem XPComfo alle Drucker zu
    ''' </summary>
    ''' <param name="oXPComfo"></param>
    ''' <param name="oListe"></param>
    ''' <remarks></remarks>
    Private Sub LoadAvailablePrinters(ByVal oXPComfo As XPComfo, ByVal oListe As List(Of String))
        ' Clearing first lets the list be refilled without duplicates.
        oXPComfo.Items.Clear()
        For Each sPrinter As String In oListe
            oXPComfo.Add(sPrinter)
        Next
    End Sub

    ''' <summary>
    ''' Liest die Schächte des Druckers und fügt sie in die XpComfo Box ein
    ''' </summary>
    ''' <param name="oXPComfo"></param>
    ''' <param name="sPrinter"></param>
    ''' <remarks></remarks>
    Private Sub LoadAvailableTrays(ByVal oXPComfo As XPComfo, ByVal sPrinter As String)
        ' Only the tray name is shown, and its SchachtID is kept in ItemData of the added item.
        Dim oSchaechte As List(Of Printer.P_Schacht) = Printer.GetAvailableTrays(sPrinter, False)
        Dim Pos As Integer
        oXPComfo.Items.Clear()
        For Each oSchacht As Printer.P_Schacht In oSchaechte
            Pos = oXPComfo.Add(oSchacht.Schachtname)
            ' Add returns the index of the new item, which is then used to attach the ID to that
            ' same item.
            DirectCast(oXPComfo.Items(Pos), XPComfoItem).ItemData = oSchacht.SchachtID
        Next
    End Sub

    Private Sub XpsAbschluss_AbbruchClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonAbbruchClick
        ' The form is hidden, not closed, so FormClosing and the handler removal do not run here.
        DialogResult = DialogResult.Cancel
        Hide()
    End Sub

    Private Function GetIniFile() As String
        ' If the lookup returns Nothing, the cache stays empty and the next call asks
        ' clsIniPrepare again.
        If msIniFile Is Nothing Then
            Dim sIniFile As String = Nothing
            Using oInit As New clsIniPrepare(Name)
                sIniFile = oInit.sRAWORDiniPfad
            End Using
            msIniFile = sIniFile
        End If
        Return msIniFile
    End Function

    Private Sub XpsAbschluss1_OKClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonOKClick
        Dim sIniFile As String = GetIniFile()
        ' The bound values have already been pushed into oEinstellungen by Binding_Validate or by
        ' the binding's own update.
        oEinstellungen.SchreibeEinstellungen(sIniFile)

        ' Writes "2" when chkSinglePrint is checked and "1" otherwise, which matches the value the
        ' Load handler reads; IIf returns Object, so ToString turns it into the string.
        Helper.SetIniEntryFromFile("Abschrift", "Komplett", IIf(chkSinglePrint.Checked, "2", "1").ToString, sIniFile)

        DialogResult = DialogResult.OK
        Hide()
    End Sub

    ''' <summary>
    ''' One handler serves all three printer boxes and maps the sender to its matching pair of tray
    ''' boxes.
    ''' </summary>
    Private Sub cbPrnEUrkunde_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbPrnAnschreiben.SelectedIndexChanged, cbPrnEUrkunde.SelectedIndexChanged, cbPrnUrkunde.SelectedIndexChanged
        Dim oPrnEUrkunde As XPComfo
        Dim oTray1Urkunde As XPComfo = Nothing
        Dim oTrayFUrkunde As XPComfo = Nothing
        Dim sText As String

        If sender.GetType Is GetType(XPComfo) Then
            oPrnEUrkunde = DirectCast(sender, XPComfo)
            If oPrnEUrkunde Is cbPrnEUrkunde Then
                oTray1Urkunde = cbTray1EUrkunde
                oTrayFUrkunde = cbTrayFEUrkunde
            ElseIf oPrnEUrkunde Is cbPrnUrkunde Then
                oTray1Urkunde = cbTray1Urkunde
                oTrayFUrkunde = cbTrayFUrkunde
            ElseIf oPrnEUrkunde Is cbPrnAnschreiben Then
                oTray1Urkunde = cbTray1Anschreiben
                oTrayFUrkunde = cbTrayFAnschreiben
            End If

            ' The current tray text is saved before LoadAvailableTrays clears the list, so the
            ' same tray can be chosen again on the new printer.
            If oTray1Urkunde IsNot Nothing Then
                sText = oTray1Urkunde.Text
                LoadAvailableTrays(oTray1Urkunde, oPrnEUrkunde.Text)
                InitEntry(oTray1Urkunde, sText)
            End If
            If oTrayFUrkunde IsNot Nothing Then
                sText = oTrayFUrkunde.Text
                LoadAvailableTrays(oTrayFUrkunde, oPrnEUrkunde.Text)
                InitEntry(oTrayFUrkunde, sText)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Example: with the previous text "Schacht 2", a match keeps that entry; with no match, the
    ''' first tray is used; if the printer has no trays, the text becomes empty.
    ''' </summary>
    Private Sub InitEntry(ByVal oXPComfo As XPComfo, ByVal sEintrag As String)
        Dim nRet As Integer = oXPComfo.FindString(0, sEintrag)
        If nRet >= 0 Then
            oXPComfo.Text = oXPComfo.Items(nRet).ToString
        Else
            If oXPComfo.Items.Count > 0 Then
                oXPComfo.Text = oXPComfo.Items(0).ToString
            Else
                oXPComfo.Text = String.Empty
            End If
        End If
    End Sub

    Private Sub frmNotEinstellungen_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Removes the hooks that the Load handler added.
        Handler(HandlerArt.HandlerArt_Remove)
    End Sub

    Private Sub frmNotEinstellungen_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim nVal As Integer
        Dim sIniFile As String

        ' Bindings are attached before Handler adds Binding_Validate, so value changes raised
        ' while binding do not call EndCurrentEdit.
        ErstelleDatenbindung()

        Handler(HandlerArt.HandlerArt_Init)

        sIniFile = GetIniFile()
        ' A missing entry gives the default "1" and non-numeric text gives 0 through Val, so only
        ' an exact 2 counts as checked.
        nVal = CInt(Val(RARuntime.Instance.RAGetProfile("Abschrift", "Komplett", "1", sIniFile)))
        chkSinglePrint.Checked = CBool(IIf(nVal = 2, True, False))
        ' Called directly because setting Checked to its current value raises no event, and the
        ' enabled state of the later-page controls must still be set.
        chkSinglePrint_CheckedChanged(sender, e)

        Me.Icon = Helper.GetActualIconWord(True)

    End Sub

    Private Sub ErstelleDatenbindung()
        ' Each control property is bound to the settings property of the same meaning, and all
        ' bindings share one binding manager.
        chkExtPDFControl.DataBindings.Add("Checked", oEinstellungen, "ExtendedPDFPrintControl")

        cbPrnEUrkunde.DataBindings.Add("Text", oEinstellungen, "PrinterEntwurfUrkunden")
        cbTray1EUrkunde.DataBindings.Add("Text", oEinstellungen, "TrayErsteSeiteEntwurfUrkunden")
        cbTrayFEUrkunde.DataBindings.Add("Text", oEinstellungen, "TrayFolgeSeiteEntwurfUrkunden")
        chkEU1Duplex.DataBindings.Add("Checked", oEinstellungen, "DuplexErsteSeiteEntwurfUrkunde")
        chkEUFDuplex.DataBindings.Add("Checked", oEinstellungen, "DuplexFolgeSeiteEntwurfUrkunde")

        cbPrnUrkunde.DataBindings.Add("Text", oEinstellungen, "PrinterUrkunden")
        cbTray1Urkunde.DataBindings.Add("Text", oEinstellungen, "TrayErsteSeiteUrkunden")
        cbTrayFUrkunde.DataBindings.Add("Text", oEinstellungen, "TrayFolgeSeiteUrkunden")
        chk1UDuplex.DataBindings.Add("Checked", oEinstellungen, "DuplexErsteSeiteUrkunde")
        chkFUDuplex.DataBindings.Add("Checked", oEinstellungen, "DuplexFolgeSeiteUrkunde")

        cbPrnAnschreiben.DataBindings.Add("Text", oEinstellungen, "PrinterAnschreiben")
        cbTray1Anschreiben.DataBindings.Add("Text", oEinstellungen, "TrayErsteSeiteAnschreiben")
        cbTrayFAnschreiben.DataBindings.Add("Text", oEinstellungen, "TrayFolgeSeiteAnschreiben")
        chk1ADuplex.DataBindings.Add("Checked", oEinstellungen, "DuplexErsteSeiteAnschreiben")
        chkFADuplex.DataBindings.Add("Checked", oEinstellungen, "DuplexFolgeSeiteAnschreiben")

        ' Resets the edit state after binding so that the controls start from the values in the
        ' settings object.
        BindingContext(oEinstellungen).CancelCurrentEdit()
    End Sub

    Private Sub Handler(ByVal iArt As HandlerArt)
        ' The printer boxes are not listed, so their Text reaches the object through the binding's
        ' own update or through EndCurrentEdit, which commits every binding of the manager.
        Dim AryCbx() As XPComfo = {cbTray1Anschreiben, cbTrayFAnschreiben, cbTray1Urkunde, cbTrayFUrkunde, cbTray1EUrkunde, cbTrayFEUrkunde}
        Dim AryChk() As System.Windows.Forms.CheckBox = {chk1ADuplex, chk1UDuplex, chkEU1Duplex, chkEUFDuplex, chkFADuplex, chkFUDuplex, chkExtPDFControl}

        For Each oCtl As XPComfo In AryCbx
            ' Each control has its own Try, so one failed hook does not stop the rest; errors are
            ' only traced when the GDA flag is set.
            Try
                If iArt = HandlerArt.HandlerArt_Init Then
                    AddHandler oCtl.SelectedIndexChanged, AddressOf Binding_Validate
                Else
                    RemoveHandler oCtl.SelectedIndexChanged, AddressOf Binding_Validate
                End If
            Catch ex As Exception
                If oXPTrace.RADebugFlag(XPtraceSysDebug.GDA) Then
                    oXPTrace.Monitor("Handler", "Fehler", ex.Message)
                End If
            End Try
        Next

        For Each oCtl As System.Windows.Forms.CheckBox In AryChk
            Try
                If iArt = HandlerArt.HandlerArt_Init Then
                    AddHandler oCtl.CheckedChanged, AddressOf Binding_Validate
                Else
                    RemoveHandler oCtl.CheckedChanged, AddressOf Binding_Validate
                End If
            Catch ex As Exception
                If oXPTrace.RADebugFlag(XPtraceSysDebug.GDA) Then
                    oXPTrace.Monitor("Handler", "Fehler", ex.Message)
                End If
            End Try
        Next

    End Sub

    Private Sub Binding_Validate(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Commits every bound control value into oEinstellungen at once, whichever control raised
        ' the event.
        BindingContext(oEinstellungen).EndCurrentEdit()
    End Sub

    ''' <summary>
    ''' When chkSinglePrint is unchecked, the tray and duplex controls for later pages are disabled
    ''' for all three document kinds; their bound values stay as they are.
    ''' </summary>
    Private Sub chkSinglePrint_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkSinglePrint.CheckedChanged
        cbTrayFEUrkunde.Enabled = chkSinglePrint.Checked
        chkEUFDuplex.Enabled = chkSinglePrint.Checked

        cbTrayFUrkunde.Enabled = chkSinglePrint.Checked
        chkFUDuplex.Enabled = chkSinglePrint.Checked

        cbTrayFAnschreiben.Enabled = chkSinglePrint.Checked
        chkFADuplex.Enabled = chkSinglePrint.Checked
    End Sub
End Class
End Namespace
