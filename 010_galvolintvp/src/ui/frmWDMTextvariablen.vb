' Shows the placeholder variables of one or more masks and hands the chosen placeholder to the
' host through events. On Load the comma-separated WDMMaske list is read into the WdmVariables1
' control, and if nothing could be read the form closes itself with DialogResult.Ignore in Shown.
' Before a variable is inserted, BestimmeMaskeWDMfuerAktPos asks the host which mask governs the
' insertion point, and a mismatch reloads the display instead of inserting. The shared state
' sWDMMaske, msSelectedMask, SelectedPoolID and DefaultStatus carries these decisions between the
' event handlers.
Imports galvolin
Imports galvolin.bu
Imports galvolin.bu.wdm
Imports galvolin.common
Imports galvolin.common.std
Imports galvolin.common.dbug
Imports galvolin.common.contracts
Imports galvolin.common.xptrace
Imports galvolin.common.ramain
Imports galvolin.ui
Imports System.Web

Namespace ui
Public Class frmWDMTextvariablen

    ''' <summary>
    ''' Raised ByRef: any text the handler leaves in the argument is shown afterwards in a message
    ''' box by FuegeTextEin, while the dialog is hidden.
    ''' </summary>
    Public Event PlatzhalterZumEinfuegen(ByRef sText As String)
    ''' <summary>
    ''' The handler writes the mask name for the current insertion point into the ByRef argument;
    ''' Nothing or empty means no mask was found there.
    ''' </summary>
    Public Event BestimmeMaskeWDMfuerAktPos(ByRef sMaske As String)

    ''' <summary>
    ''' Set by OnMaskChanged, where a mask ID of -1 stores an empty string, and read by
    ''' PruefeMaskeWDM when the insertion point has no mask of its own.
    ''' </summary>
    Private msSelectedMask As String = Nothing
    Private sAkte As String = ""
    ''' <summary>
    ''' Entries may be a GUID starting with "{", the marker "??", an empty entry meaning all masks,
    ''' or a mask name, with several entries separated by commas.
    ''' </summary>
    Private sWDMMaske As String
    ''' <summary>
    ''' Holds the result of the first display load in Load; Shown closes the form with Ignore when
    ''' it is False.
    ''' </summary>
    Private bOk As Boolean = False
    ''' <summary>
    ''' Stays -1 until OnPoolChanged reports a pool, and is passed unchanged to GetWDMVars when
    ''' printing.
    ''' </summary>
    Private SelectedPoolID As Integer
    Private WDMTrace As XPTrace
    ''' <summary>
    ''' Starts empty; once a mask fails to load it keeps the failure text, and later successful
    ''' reads restore the status bar to that text rather than clearing it.
    ''' </summary>
    Private DefaultStatus As String = String.Empty
    Private msMSGcaption As String = "Einfügen Platzhalter " & Helper.GetCurrentNameForWDM(Helper.WDM_Art.eWDM_kurz)

#Region "Properties"
    Public Property WDMMaske() As String
        Get
            Return sWDMMaske
        End Get
        Set(value As String)
            sWDMMaske = value
        End Set
    End Property
    Public Property Akte() As String
        Get
            Return sAkte
        End Get
        Set(value As String)
            sAkte = value
        End Set
    End Property
#End Region

    Private Sub XpsAbschluss1_ButtonAbbruchClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonAbbruchClick
        Me.DialogResult = Windows.Forms.DialogResult.Abort
        Me.Close()
    End Sub
    ''' <summary>
    ''' Has no Handles clause and is only called from the OK button. Any exception, for example a
    ''' selected node without a Tag, is swallowed and traced only when the exceptions debug flag is
    ''' set.
    ''' </summary>
    Private Sub trvRubrum_DblClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim strPlatzhalter As String
            Dim tndTemp As TreeNode

            tndTemp = DirectCast(sender, TreeView).SelectedNode
            If tndTemp IsNot Nothing Then
                strPlatzhalter = tndTemp.Tag.ToString
                tndTemp = Nothing

                If strPlatzhalter.Length > 0 Then
                    FuegeTextEin(strPlatzhalter)
                End If
            End If
        Catch ex As Exception
            If WDMTrace IsNot Nothing AndAlso WDMTrace.RADebugFlag(XPtraceSysDebug.TypeXPtraceExceptionsConst) Then
                WDMTrace.Monitor("trvRubrum", "DblClick", ex.Message)
            End If
        End Try
    End Sub

    Private Sub XpsAbschluss1_ButtonOKClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonOKClick
        ' Passes its own sender into the double-click path, then closes with OK whether or not a
        ' placeholder was inserted.
        trvRubrum_DblClick(sender, e)
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub frmWDMTextvariablen_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        msSelectedMask = Nothing

        Me.Text = Helper.GetCurrentNameForWDM(Helper.WDM_Art.eWDM_var)

        If Helper.IsTouchWanted() Then
            XpsAbschluss1.ButtonMaximizeVisible = True
        End If

        ' Stored so that Shown can close the form once it is visible when loading failed.
        bOk = AktualisiereAnzeige()
        Me.Icon = Helper.GetActualIconWord(False)
        If Helper.AufParameterAktiv(60024, 0) Then
            BackColor = Color.White
            XPStoppStelle.BackColor = Color.White
            WdmVariables1.BackColor = Color.White

            If Helper.IsRMMobilBox() Then
                XpToolBar1.Button(BtnIds.idInfo).Visible = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' An empty result from AktualisiereAnzeige_Neu means success. Chr(255) marks an exception that
    ''' was already traced, so it returns False without a message box; any other text returns False
    ''' and is shown to the user.
    ''' </summary>
    Public Function AktualisiereAnzeige() As Boolean
        Dim rc As String = AktualisiereAnzeige_Neu()

        AktualisiereAnzeige = rc.Length = 0

        If rc.Length > 0 AndAlso rc <> Chr(255) Then
            MsgBox(rc, MsgBoxStyle.OkOnly, Helper.GetCurrentNameForWDM(Helper.WDM_Art.eWDM_kurz) & " Variablen-Liste")
        End If
    End Function

    ''' <summary>
    ''' Returns an empty string on success, user-facing error text when every listed mask is
    ''' missing, or Chr(255) on an exception.
    ''' </summary>
    Private Function AktualisiereAnzeige_Neu() As String
        AktualisiereAnzeige_Neu = String.Empty
        Dim i As Integer
        Dim sMsg As String
        Dim sFirstMask As String = Nothing
        Dim sMSK As String
        Dim aryMsk() As String

        Dim bLeseErfolgreich As Boolean = False
        Dim bNichtAlleMasken As Boolean = False

        Me.XpsAbschluss1.StatusText = "Lese Platzhalternamen ein ..."

        ' The WDM object is created only once, while Initialize and ClearMasken run on every call,
        ' so reloads from PruefeMaskeWDM start from an empty list.
        If WdmVariables1.WDM Is Nothing Then
            WdmVariables1.WDM = New WDM.WDMClass
        End If

        WdmVariables1.Initialize()
        WdmVariables1.ClearMasken()

        Try
            ' The mask and pool lists are loaded only on the first call, when PoolList is still
            ' Nothing.
            If WdmVariables1.WDM.PoolList Is Nothing Then
                WdmVariables1.WDM.RefreshMaskenList(True)
            End If


            ' InStr returns a position, so any nonzero value counts as True. For example, "A, B"
            ' splits into "A" and " B", and the second entry is trimmed at the loop.
            If InStr(sWDMMaske, ",") Then
                aryMsk = Split(sWDMMaske, ",")
            Else
                ReDim aryMsk(0)
                aryMsk(0) = sWDMMaske
            End If

            For i = LBound(aryMsk) To UBound(aryMsk)
                sMSK = Trim(aryMsk(i))
                Me.XpsAbschluss1.StatusText = "Lese Platzhalternamen ein ... " & sMSK
                ' Any success sets bLeseErfolgreich and any failure sets bNichtAlleMasken. The two
                ' flags then pick one of three outcomes below.
                If LiesMaskenVariablen(WdmVariables1.WDM, sMSK, sFirstMask) Then
                    bLeseErfolgreich = True
                    ' LiesMaskenVariablen already stores the mask's own Name on success, so this
                    ' fallback to the entry as typed only applies when that left it empty.
                    If String.IsNullOrEmpty(sFirstMask) Then
                        sFirstMask = sMSK
                    End If
                Else
                    bNichtAlleMasken = True
                End If
            Next i

            ' If every entry failed, the message is returned to the caller and nothing is shown.
            ' For "A,X" with only X missing, a message box appears at once and mask A is
            ' displayed.
            If (bNichtAlleMasken = True) And (bLeseErfolgreich = False) Then
                ' A single-entry list gets the singular wording.
                If LBound(aryMsk) = UBound(aryMsk) Then
                    sMsg = "Die angegebene Maske ist nicht vorhanden." & vbCr & _
                    "Es werden keine maskenrelevanten Daten angezeigt."
                Else
                    sMsg = "Die angegebenen Masken sind nicht vorhanden." & vbCr & _
                    "Es werden keine maskenrelevanten Daten angezeigt."
                End If

                AktualisiereAnzeige_Neu = sMsg
                WdmVariables1.ShowMasken(Nothing)
            Else
                If (bNichtAlleMasken = True) And (bLeseErfolgreich = True) Then
                    sMsg = "Einige der angegebenen Masken sind nicht vorhanden." & vbCr & _
                    "Für die vorhandenen Masken können Sie die Platzhalter einfügen."

                    MsgBox(sMsg, MsgBoxStyle.OkOnly, Helper.GetCurrentNameForWDM(Helper.WDM_Art.eWDM_kurz) & " Variablen-Liste")

                    If String.IsNullOrEmpty(sFirstMask) Then
                        'WDM-Masken sind nun mit der PoolID verknüpft, sodass Masken mit dem selben Namen doppelt vorhanden sein können
                        WdmVariables1.ShowMasken(Nothing)
                    Else
                        ' The name is checked before indexing, so an absent key shows no mask
                        ' instead of throwing.
                        If WdmVariables1.WDM.Masken.ContainsKey(sFirstMask) Then
                            WdmVariables1.ShowMasken(WdmVariables1.WDM.Masken(sFirstMask))
                        Else
                            WdmVariables1.ShowMasken(Nothing)
                        End If
                    End If
                Else
                    If (Not bNichtAlleMasken) And (bLeseErfolgreich) Then
                        Me.XpsAbschluss1.StatusText = String.Empty
                        If String.IsNullOrEmpty(sFirstMask) Then
                            WdmVariables1.ShowMasken(Nothing)
                        Else
                            If WdmVariables1.WDM.Masken.ContainsKey(sFirstMask) Then
                                WdmVariables1.ShowMasken(WdmVariables1.WDM.Masken(sFirstMask))
                            Else
                                WdmVariables1.ShowMasken(Nothing)
                            End If
                        End If
                    End If
                End If
            End If

            'Anordnung der Controls
            Call Me.frmWDMTextvariablen_Resize(Me, EventArgs.Empty)
        Catch exc As Exception
            ' This marker tells AktualisiereAnzeige to skip its message box and return False.
            AktualisiereAnzeige_Neu = Chr(255)
            If WDMTrace IsNot Nothing AndAlso WDMTrace.RADebugFlag(XPtraceSysDebug.TypeXPtraceExceptionsConst) Then
                WDMTrace.Monitor("frmWDMTextvar", "AktualAnz_Neu", exc.Message)
            End If
        End Try

    End Function

    Private Sub WdmVariables1_OnInsertVar(ByVal sender As Object, ByVal e As WDM.ui.WDMVariables.WDMVariablesEventArgs) Handles WdmVariables1.OnInsertVar
        'Eigenen Variablen wird für erstes Einfügen keine Maske zugeordnet, spezielle Eigene Variablen dagegen schon
        'Deswegen wird für diese Variablen die Maskenprüfung nicht vorgenommen

        Dim sPlatzhalter As String = e.VarName
        Dim rc As Integer

        If sPlatzhalter.StartsWith("RAW$") Or
           sPlatzhalter.StartsWith("RAA$") Then
            rc = 0
        Else
            rc = PruefeMaskeWDM()
        End If

        ' Only result 0 inserts. Result 1 means the display was reloaded for another mask and 2
        ' means no mask was found, so the user must try again. For example, VarName "Name" is
        ' inserted as "<Name>".
        If rc = 0 Then
            sPlatzhalter = "<" & sPlatzhalter & ">"
            FuegeTextEin(sPlatzhalter)
        End If
    End Sub

    Private Sub WdmVariables1_OnMaskChanged(ByVal sender As Object, ByVal e As WDM.ui.WDMVariables.WDMVariablesEventArgs) Handles WdmVariables1.OnMaskChanged
        ' An ID of -1 stores an empty string, which PruefeMaskeWDM treats as no selection.
        If e.MaskeID = -1 Then
            msSelectedMask = String.Empty
        Else
            msSelectedMask = WdmVariables1.WDM.Masken.MaskeByID(e.MaskeID).Name
        End If
    End Sub

#Region "Konstruktor"
    ''' <summary>
    ''' The trace may be Nothing; every later use checks for that before calling it.
    ''' </summary>
    Public Sub New(HelpFile As String, yXPTrace As XPTrace)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        Me.RaHelpProvider1.HelpNamespace = HelpFile
        ' Together with the TopicId navigator, pressing F1 opens help topic "3600" from the given
        ' help file.
        Me.RaHelpProvider1.SetHelpKeyword(Me, "3600")
        Me.RaHelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
        Me.RaHelpProvider1.SetShowHelp(Me, True)

        Me.WDMTrace = yXPTrace
        SelectedPoolID = -1
    End Sub
#End Region

    Private Sub XpToolBar1_ButtonHilfeClick(sender As Object, e As EventArgs) Handles XpToolBar1.ButtonHilfeClick
        ' Simulates F1 so the help provider configured in the constructor opens the topic.
        SendKeys.Send("{F1}")
    End Sub

    Private Sub XpToolBar1_ButtonInfoClick(sender As Object, e As EventArgs) Handles XpToolBar1.ButtonInfoClick
        ' The key combination Ctrl+Alt+F1 with target "32word" is passed to RA_Keys only while the
        ' main menu is running.
        If Helper.HauptmenueGestartet() Then
            Dim clsKeys As New RAclsRAKeys
            Dim sTarget As String = "32word"
            clsKeys.RA_Keys(False, New System.Windows.Forms.KeyEventArgs(System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.F1), sTarget)
        End If
    End Sub

#Region "WDM-Variablen und Maskenlisten"


#Region "WDM Maskenvariablen füllen"

    ''' <summary>
    ''' Resolves one list entry in four ways: a GUID lookup when it starts with "{", all masks of
    ''' the file's Referat for "??", every mask for an empty entry, or an upper-cased name lookup.
    ''' It returns True when at least one mask was added, and sets sFirstMask only while it is still
    ''' empty.
    ''' </summary>
    Private Function LiesMaskenVariablen(ByVal WDM As WDM.WDMClass, ByVal sMaskenName As String, ByRef sFirstMask As String) As Boolean
        Dim bOk As Boolean = False
        Dim CurMaske As WDM.WDMMaskenClass = Nothing

        Try
            If sMaskenName.StartsWith("{") Then
                CurMaske = WDM.Masken.MaskeByGUID(sMaskenName)
            Else
                ' "??" is only special when sAkte contains "/"; otherwise it falls through to a
                ' plain name lookup of "??".
                If sMaskenName = "??" AndAlso sAkte.Contains("/") Then
                    Dim lRef As Integer = 0
                    Dim bRefFound As Boolean = False

                    Dim akt As stm.clsAkte
                    Dim akro As stm.clsAktenroutinen
                    Dim LeseArt As galvolin.stm.clsAktenroutinen.raEnumlleseart
                    ' The parameter selects between two ways of reading the file record. The
                    ' second path reads without a record lock.
                    If Helper.AufParameterAktiv(20365, 0) Then
                        akt = (New AktenLesenMitVertrauensstellung With {.NurAktendatenLesen = True}).GetAkte(sAkte)
                    Else
                        akro = New stm.clsAktenroutinen
                        akro.AktenDLL_KeinenDatensatzLock = True
                        LeseArt = stm.clsAktenroutinen.raEnumlleseart.RaAlleDatenLesen Or
                                              stm.clsAktenroutinen.raEnumlleseart.RaLeseBetreff Or
                                              stm.clsAktenroutinen.raEnumlleseart.RaLeseInfo
                        akt = akro.getakte_net(sAkte, LeseArt, False)
                    End If

                    If akt Is Nothing Then
                        ' CurMaske is still Nothing here, so the jump lands in the failure branch
                        ' and sets the failure status.
                        GoTo NichtGelesen
                    End If

                    lRef = akt.lReferat

                    ' Adds every mask whose Referat equals the file's lReferat, so one "??" entry
                    ' can add several masks.
                    For Each CurMaske In WDM.Masken.Values
                        If CurMaske.Referat = lRef Then
                            WdmVariables1.Add(CurMaske)
                            If String.IsNullOrEmpty(sFirstMask) Then sFirstMask = CurMaske.Name
                            bRefFound = True
                        End If
                    Next

                    If bRefFound Then
                        Me.XpsAbschluss1.StatusText = Me.DefaultStatus
                        bOk = True
                    End If
                    ' Returns before NichtGelesen, so a file with no matching masks yields False
                    ' without changing the status text.
                    Return bOk
                End If

                If sMaskenName.Length = 0 Then
                    'Alle Masken hinzufügen
                    For Each CurMaske In WDM.Masken.Values
                        WdmVariables1.Add(CurMaske)
                        If String.IsNullOrEmpty(sFirstMask) Then sFirstMask = CurMaske.Name
                    Next
                    bOk = True
                    Return bOk
                End If

                ' Mask keys are looked up upper-cased, so "klage" and "KLAGE" find the same mask.
                If WDM.Masken.ContainsKey(UCase$(sMaskenName)) Then
                    CurMaske = WDM.Masken.Item(UCase$(sMaskenName))
                Else
                    CurMaske = Nothing
                End If
            End If

NichtGelesen:
            If CurMaske IsNot Nothing Then
                WdmVariables1.Add(CurMaske)

                If String.IsNullOrEmpty(sFirstMask) Then
                    sFirstMask = CurMaske.Name
                End If

                Me.XpsAbschluss1.StatusText = Me.DefaultStatus
                CurMaske = Nothing
                bOk = True
            Else
                DefaultStatus = "Nicht alle angegebenen Masken sind vorhanden."
                Me.XpsAbschluss1.StatusText = Me.DefaultStatus
                bOk = False
            End If
        Catch exc As Exception
            ' An exception shows its message and returns the current bOk, which is False unless a
            ' mask was already added.
            MsgBox(exc.Message, , "LiesMaskenVariablen")
        End Try

        Return bOk
    End Function


#End Region

    ''' <summary>
    ''' Returns 0 when insertion may proceed, 1 when the insertion point belongs to a different mask
    ''' and the display was reloaded, and 2 when no mask is known. If the host reports the same mask
    ''' ignoring case, for example "klage" against "KLAGE", no branch assigns a value and the
    ''' default 0 is returned.
    ''' </summary>
    Private Function PruefeMaskeWDM() As Integer
        'Prüfen , ob Einfügeposition im Dokument einer Maske zugeordnet ist.
        'Prüfen , ob ausgewählte Maske mit dieser Maske identisch ist.
        'Nach Aktualisierung der Variablen-Anzeige die Einfügeposition in dieser Maske bestimmen und dann WDM-Var. einfügen.

        Dim sNeueMaske As String = Nothing

        RaiseEvent BestimmeMaskeWDMfuerAktPos(sNeueMaske)

        If Not String.IsNullOrEmpty(sNeueMaske) Then

            If Not sWDMMaske.ToUpper = sNeueMaske.ToUpper Then
                'neue Maske
                'Maske hat sich geändert
                If sWDMMaske.Length > 0 Then
                    ' The warning appears only if a mask was set before; in both cases the display
                    ' is reloaded for the new mask.
                    MsgBox("Der Verweis auf eine " & Helper.GetCurrentNameForWDM(Helper.WDM_Art.eWDM_kurz) & "-Maske hat sich geändert." & vbCr & _
                           "Versuchen Sie es nach Aktualisierung der Ansicht bitte nochmal.", MsgBoxStyle.Exclamation, msMSGcaption)
                End If
                sWDMMaske = sNeueMaske
                AktualisiereAnzeige()
                PruefeMaskeWDM = 1
            End If
        Else
            'Keine Maske für Einfügeposition gefunden
            'ausgewählte Maske wird als Maske für Einfügeposition hinzugefügt
            If Not String.IsNullOrEmpty(msSelectedMask) Then
                ' First inserts a "&&*Maske: " reference for the selected mask at the insertion
                ' point and reloads the display for it. The function then returns 0, so the
                ' variable is inserted under that mask.
                Dim strTempMaske As String = "&&*Maske: " & msSelectedMask
                RaiseEvent PlatzhalterZumEinfuegen(strTempMaske)
                sWDMMaske = msSelectedMask
                AktualisiereAnzeige()
                PruefeMaskeWDM = 0
            Else
                MsgBox("Es wurde für die Einfügeposition kein Verweis auf eine " & Helper.GetCurrentNameForWDM(Helper.WDM_Art.eWDM_kurz) & "-Maske gefunden." & vbCr & _
                    "Bitte tragen Sie diesen zuerst ein bzw. gehen Sie an eine andere Stelle im Dokument.", MsgBoxStyle.Exclamation, msMSGcaption)
                PruefeMaskeWDM = 2
            End If
        End If
    End Function

#Region "Platzhaltertext einfügen"
    ''' <summary>
    ''' The placeholder goes to the host by ByRef. Any text returned is shown while the form is
    ''' hidden, and the form is then reopened with ShowDialog. Errors are passed to GenerateError.
    ''' </summary>
    Private Sub FuegeTextEin(ByVal vsPlatzhalter As String)
        Try
            Dim sNewVarText As String

            RaiseEvent PlatzhalterZumEinfuegen(vsPlatzhalter)
            sNewVarText = vsPlatzhalter

            If Len(sNewVarText) <> 0 Then
                'Maskenname spielt beim Erstinserat keine Rolle
                'Zum Einfügen der Variablen Fenster unsichtbar machen
                Me.Hide()
                MsgBox(sNewVarText, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, msMSGcaption)
                Me.ShowDialog()
            End If
        Catch
            GenerateError("frm_WDMVar - FuegeTextEin")
        End Try
    End Sub

#End Region

    Private Sub frmWDMTextvariablen_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Stretches the variable control down to 4 pixels above the closing bar.
        ' AktualisiereAnzeige_Neu also calls this after every load.
        WdmVariables1.Height = XpsAbschluss1.Top - WdmVariables1.Top - 4
    End Sub

#Region "Events von ui.WDMVariables"
    ''' <summary>
    ''' Merken, welcher Pool angezeigt wird
    ''' </summary>
    Private Sub WdmVariables1_OnPoolChanged(ByVal sender As Object, ByVal e As WDM.ui.WDMVariables.WDMVariablesEventArgs) Handles WdmVariables1.OnPoolChanged
        SelectedPoolID = e.PoolID
    End Sub


    Private Sub WdmVariables1_OnPrintVarList(ByVal sender As Object, ByVal e As System.EventArgs) Handles WdmVariables1.OnPrintVarList
        Dim pr As New WDM_Print(WDMTrace)
        Me.Enabled = False

        ' GetWDMVars receives SelectedPoolID, which is -1 while no pool has been chosen. The form
        ' is disabled during printing.
        pr.PrintVariablenListe(WdmVariables1.GetWDMVars(SelectedPoolID), Me.Font, sAkte)
        Me.Enabled = True

    End Sub
#End Region

#End Region

    Private Sub frmWDMTextvariablen_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' The form closes here rather than in Load because Load has already run the display load.
        ' The caller then sees DialogResult.Ignore.
        If bOk = False Then
            DialogResult = Windows.Forms.DialogResult.Ignore
            Me.Close()
        End If
    End Sub

End Class
End Namespace
