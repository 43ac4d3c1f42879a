Namespace Textbausteine.ui
Public Class frmTextbausteine

    ''' <summary>
    ''' FormClose is raised from the FormClosed handler, so subscribers learn about every close,
    ''' whether it comes from the OK button or from anywhere else.
    ''' </summary>
    Public Delegate Sub CloseEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event FormClose As CloseEventHandler
    ''' <summary>
    ''' SelectionEventArgs carries the value of the entry the user double-clicked; for the bound
    ''' lists this is the item's TBSName.
    ''' </summary>
    Public Class SelectionEventArgs
        Inherits System.EventArgs

        Private sParam As String

        Public ReadOnly Property Parameter As String
            Get
                Parameter = sParam
            End Get
        End Property

        Public Sub New(ByVal sParameter As String)
            sParam = sParameter
        End Sub
    End Class
    ''' <summary>
    ''' SelectionDone can fire several times while the form stays open, once per accepted
    ''' double-click.
    ''' </summary>
    Public Delegate Sub SelectionEventHandler(ByVal sender As Object, ByVal e As SelectionEventArgs)
    Public Event SelectionDone As SelectionEventHandler

    ''' <summary>
    ''' iTBSListen is the source of every tab: list i fills tab i, and each list's Gruppe becomes
    ''' that tab's caption.
    ''' </summary>
    Private iTBSListen As ITextbausteine
    ''' <summary>
    ''' iModus records which list class is shown; ChangeTBSListe compares against it to decide
    ''' whether to rebuild the tabs.
    ''' </summary>
    Private iModus As Modus

    Public Enum Modus
        Modus_unbestimmt = 0
        Modus_Stammdaten = 1
        Modus_RechnenTBS = 2
    End Enum
    Public ReadOnly Property FormularModus() As Modus
        Get
            FormularModus = iModus
        End Get
    End Property


    ''' <summary>
    ''' The constructor only stores the lists; tabs are built later, in Load.
    ''' </summary>
    Public Sub New(ByVal iListen As ITextbausteine)

        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        iTBSListen = iListen

        ' This is an exact type check, so a subclass of clsTBSStammdaten is not matched, and a
        ' clsTBSRechnen instance leaves the mode at Modus_unbestimmt here.
        If iListen.GetType Is GetType(clsTBSStammdaten) Then
            iModus = Modus.Modus_Stammdaten
        Else
            iModus = Modus.Modus_unbestimmt
        End If
    End Sub

    ''' <summary>
    ''' ChangeTBSListe swaps in a new set of lists only when that changes the mode; passing another
    ''' instance of the current class keeps the old lists and tabs.
    ''' </summary>
    Public Sub ChangeTBSListe(ByVal iListen As ITextbausteine)
        Dim bReinit As Boolean = False

        Try 'we are retyping this, so whatever happens we can not let the
            'execution end, because the old object will already have 
            'been destroyed


            Me.SuspendLayout()

            'see if we really need to reinit...
            If (iListen IsNot Nothing) AndAlso (iListen.TBSListCount > 0) Then
                ' Nothing, an empty list set, or any class other than the two checked leaves
                ' bReinit False, so the form stays as it is.
                If iListen.GetType Is GetType(clsTBSStammdaten) Then
                    If iModus <> Modus.Modus_Stammdaten Then bReinit = True
                ElseIf iListen.GetType Is GetType(clsTBSRechnen) Then
                    If iModus <> Modus.Modus_RechnenTBS Then bReinit = True
                End If
            End If
            'end of check

            If bReinit Then

                ' Inside this block the type is known to be one of the two checked classes, so the
                ' Else branch always means clsTBSRechnen.
                iTBSListen = iListen
                If iListen.GetType Is GetType(clsTBSStammdaten) Then
                    iModus = Modus.Modus_Stammdaten
                Else
                    iModus = Modus.Modus_RechnenTBS
                End If
                Dim ic As Integer
                ' The loop runs backwards down to index 1, so tab 0 survives; it holds the
                ' designer's XpTBSListe0, which InitTabs reuses and copies.
                For ic = TabControl1.TabPages.Count - 1 To 1 Step -1
                    TabControl1.TabPages.RemoveAt(ic)
                Next ic
                InitTabs()
            End If
        Catch exc As Exception
        Finally
            ' ResumeLayout sits in Finally, so it balances SuspendLayout even when the rebuild
            ' fails and the exception is swallowed.
            Me.ResumeLayout()
        End Try
    End Sub

    Private Sub frmTextbausteine_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        OnClose()
    End Sub

    Private Sub frmTextbausteine_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.Icon = Helper.GetActualIconWord(True)
        ' OK serves as both AcceptButton and CancelButton, so Enter and Esc both close the form
        ' through the OK click handler.
        Me.AcceptButton = Me.XpsAbschluss1.Button(galvolin.ui.XPSAbschluss.btnIds.idOK)
        Me.CancelButton = Me.AcceptButton

        ' With no lists or zero lists, every tab page is removed and the form shows an empty tab
        ' control.
        If Not (iTBSListen Is Nothing) Then
            If iTBSListen.TBSListCount > 0 Then
                InitTabs()
            Else
                Me.TabControl1.TabPages.Clear()
            End If
        Else
            Me.TabControl1.TabPages.Clear()
        End If
    End Sub
    ''' <summary>
    ''' InitTabs requires TBSListCount &gt; 0 and tab 0 to be present; it builds the remaining tabs,
    ''' then binds every list box to its list.
    ''' </summary>
    Private Sub InitTabs()
        Dim i As Integer
        Dim liste As ListBox

        ' Tab 0 and XpTBSListe0 come from the designer, so only the caption is set here.
        Me.TabControl1.TabPages.Item(0).Text = iTBSListen.TBSListe(0).Gruppe    'Objekt klonen?
        ' The loop runs to Count - 2 because tab 0 already exists; with 3 lists, i = 0 and 1 add
        ' tabs for lists 1 and 2.
        For i = 0 To iTBSListen.TBSListCount - 2
            Me.TabControl1.TabPages.Add(New TabPage(iTBSListen.TBSListe(i + 1).Gruppe))
            liste = New ListBox
            Me.TabControl1.TabPages.Item(i + 1).Controls.Add(liste)
            With liste
                .Location = New System.Drawing.Point(Me.XpTBSListe0.Location.X, Me.XpTBSListe0.Location.Y)
                .Size = New System.Drawing.Size(Me.XpTBSListe0.Size.Width, Me.XpTBSListe0.Size.Height)
                ' The name XpTBSListe plus an index is what the binding loop below searches for,
                ' so it must match that pattern exactly.
                .Name = "XpTBSListe" + (i + 1).ToString
                .Anchor = Me.XpTBSListe0.Anchor
                ' Every generated list shares the designer list's double-click handler, which
                ' reads its ListBox from sender.
                AddHandler .DoubleClick, AddressOf XpTBSListe0_DoubleClick
            End With
        Next i

        For i = 0 To iTBSListen.TBSListCount - 1
            ' The search is recursive over the whole tab control and takes the first hit, so each
            ' name must exist exactly once.
            liste = CType(Me.TabControl1.Controls.Find("XpTBSListe" + i.ToString, True)(0), ListBox)
            liste.DataSource = iTBSListen.TBSListe(i)
            liste.DisplayMember = "Textbaustein"
            liste.ValueMember = "TBSName"
        Next i

        ' Help comes from a .chm in the configured help path; each keyword below is passed as a
        ' topic id.
        Me.RaHelpProvider1.HelpNamespace = galvolin.common.ramain.RARuntime.Instance.RAAddBackSlash(galvolin.common.ramain.RARuntime.Instance.RAPlatz.sHelpPath) & "hd-wnprn.chm"
        ' Only the tab selected right after building decides the initial help topic; unknown
        ' captions fall back to the same topic as FREIE VARIABLEN.
        Select Case Me.TabControl1.SelectedTab.Text.Trim.ToUpper
            Case Is = "VORDEFINIERTE VARIABLEN"
                Me.RaHelpProvider1.SetHelpKeyword(Me, "6500 ")
                Me.RaHelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
                Me.RaHelpProvider1.SetShowHelp(Me, True)
            Case Is = "FREIE VARIABLEN"
                Me.RaHelpProvider1.SetHelpKeyword(Me, "6400")
                Me.RaHelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
                Me.RaHelpProvider1.SetShowHelp(Me, True)
            Case Is = "FORMATIERUNGEN/OPERATOREN"
                Me.RaHelpProvider1.SetHelpKeyword(Me, "6600")
                Me.RaHelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
                Me.RaHelpProvider1.SetShowHelp(Me, True)
            Case Is = "AUFTRAGGEBER/1. BETEILIGTER"
                Me.RaHelpProvider1.SetHelpKeyword(Me, "6100 ")
                Me.RaHelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
                Me.RaHelpProvider1.SetShowHelp(Me, True)
            Case Is = "ALLGEMEINE AKTENDATEN"
                Me.RaHelpProvider1.SetHelpKeyword(Me, "6050 ")
                Me.RaHelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
                Me.RaHelpProvider1.SetShowHelp(Me, True)
            Case Is = "BEVOLLMÄCHTIGTER (ADRESSNUMMER 1)"
                Me.RaHelpProvider1.SetHelpKeyword(Me, "6300 ")
                Me.RaHelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
                Me.RaHelpProvider1.SetShowHelp(Me, True)
            Case Is = "GEGNER/1. BETEILIGTER"
                Me.RaHelpProvider1.SetHelpKeyword(Me, "6150 ")
                Me.RaHelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
                Me.RaHelpProvider1.SetShowHelp(Me, True)
            Case Is = "BEVOLLMÄCHTIGTER/GEGNER 2/2. BETEILIGTER"
                Me.RaHelpProvider1.SetHelpKeyword(Me, "6200 ")
                Me.RaHelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
                Me.RaHelpProvider1.SetShowHelp(Me, True)

            Case Else
                Me.RaHelpProvider1.SetHelpKeyword(Me, "6400")
                Me.RaHelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
                Me.RaHelpProvider1.SetShowHelp(Me, True)
        End Select
    End Sub

    Private Sub XpsAbschluss1_ButtonOKClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonOKClick
        Me.Close()
    End Sub
    ''' <summary>
    ''' OnClose and OnSelected are the only places that raise the form's two public events.
    ''' </summary>
    Private Sub OnClose()
        RaiseEvent FormClose(Me, System.EventArgs.Empty)
    End Sub

    Private Sub OnSelected(ByVal sSelected As String)
        RaiseEvent SelectionDone(Me, New SelectionEventArgs(sSelected))

    End Sub

    Private Sub XpTBSListe0_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpTBSListe0.DoubleClick
        Dim liste As ListBox

        liste = CType(sender, ListBox)
        ' A null or empty value is ignored, so double-clicking blank space or an item without a
        ' TBSName raises no event.
        If Not (liste.SelectedValue Is Nothing) Then
            If liste.SelectedValue.ToString.Length > 0 Then
                OnSelected(liste.SelectedValue.ToString)
            End If
        End If
    End Sub

    ''' <summary>
    ''' This keeps F1 help in step with the visible tab.
    ''' </summary>
    Private Sub TabControl1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabControl1.SelectedIndexChanged
        Dim page As String = Nothing    'Kontext für Haupthilfe-Index

        Me.RaHelpProvider1.HelpNamespace = galvolin.common.ramain.RARuntime.Instance.RAAddBackSlash(galvolin.common.ramain.RARuntime.Instance.RAPlatz.sHelpPath) & "hd-wnprn.chm"
        ' Unlike InitTabs, the caption is not trimmed here and there is no fallback case.
        Select Case Me.TabControl1.SelectedTab.Text.ToUpper
            Case Is = "VORDEFINIERTE VARIABLEN"
                page = "6500 "
            Case Is = "FREIE VARIABLEN"
                page = "6400"
            Case Is = "FORMATIERUNGEN/OPERATOREN"
                page = "6600"
            Case Is = "AUFTRAGGEBER/1. BETEILIGTER"
                page = "6100 "
            Case Is = "ALLGEMEINE AKTENDATEN"
                page = "6050 "
            Case Is = "BEVOLLMÄCHTIGTER (ADRESSNUMMER 1)"
                page = "6300 "
            Case Is = "GEGNER/1. BETEILIGTER"
                page = "6150 "
            Case Is = "BEVOLLMÄCHTIGTER/GEGNER 2/2. BETEILIGTER"
                page = "6200 "
        End Select
        ' If the caption is unknown, page stays Nothing and the previous tab's help topic remains
        ' in effect.
        If (page IsNot Nothing) Then
            Me.RaHelpProvider1.SetHelpKeyword(Me, page)
            Me.RaHelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
            Me.RaHelpProvider1.SetShowHelp(Me, True)
        End If
    End Sub


End Class
End Namespace
