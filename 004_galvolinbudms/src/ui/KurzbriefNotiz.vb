' Edits a short-letter note in one text box that is made of four parts: a salutation taken from
' the selected recipient's address, a short-letter text and a closing formula loaded from RTF
' files chosen in two combo boxes, and free text typed by the user. Each part is swapped by
' splitting the current note with SplitKurzbrief, replacing one part and joining the parts again
' with BuildKurzbrief. The split only works because the fields m_sEmpfOrig, m_sKBOrig and
' m_sGFOrig still hold exactly what was inserted last. Recipients come from the users of the web
' file for the current file number, through InitWebAktenEmpfaenger and the BeforeAddItem filter.
' Changing Akte re-applies placeholder replacement to any block the user has not edited.
Imports galvolin.common
Imports galvolin.common.contracts
Imports galvolin.common.ramain
Imports galvolin.ui

Namespace ui
Partial Public Class KurzbriefNotiz
    Inherits System.Windows.Forms.UserControl

    '*************************************************
    '* Kurzbrief Editor
    '*************************************************

    Public Class AdresseTextEventArgs
        Inherits System.EventArgs

        ''' <summary>
        ''' Leaves Adresse at 0 and Text at Nothing.
        ''' </summary>
        Sub New()

        End Sub

        Sub New(Adresse As Integer, Text As String)
            Me.Adresse = Adresse
            Me.Text = Text
        End Sub

        ''' <summary>
        ''' In m_tAdr an Adresse of 0 marks an entry as already consumed: BeforeAddItem sets it to 0
        ''' and InitWebAktenEmpfaenger skips such entries.
        ''' </summary>
        Public Adresse As Integer
        ''' <summary>
        ''' Inside m_tAdr this holds name, tab and role; the role is cut off before the text is
        ''' shown or sent with EmpfaengerAdded.
        ''' </summary>
        Public Text As String
    End Class

    ''' <summary>
    ''' Raised once per user edit, after Notiz_TextChanged has normalised the text.
    ''' </summary>
    Public Event Change As EventHandler

    Public Delegate Sub EmpfaengerAddedEventHandler(sender As Object, e As AdresseTextEventArgs)
    ''' <summary>
    ''' Raised for every recipient that BeforeAddItem accepts and for each web file user that
    ''' InitWebAktenEmpfaenger adds.
    ''' </summary>
    Public Event EmpfaengerAdded As EmpfaengerAddedEventHandler

    ''' <summary>
    ''' Web file users for the current file number; rebuilt by InitWebAktenEmpfaenger and used by
    ''' BeforeAddItem as the list of addresses that may be added.
    ''' </summary>
    Private m_tAdr As New List(Of AdresseTextEventArgs)


    ''' <summary>
    ''' The four parts of the note, joined by BuildKurzbrief in the order salutation, short letter,
    ''' free text, closing.
    ''' </summary>
    Private Class t_Kurzbrief
        Public sAnrede As String = String.Empty
        Public sKurzbrief As String = String.Empty
        Public sSonstigerText As String = String.Empty
        Public sGruss As String = String.Empty
    End Class

    Private m_DataSource As galvolin.bu.dms.Data.DataSources.DMSDocumentDataSourceBase
    ''' <summary>
    ''' True only when the DataSource getter created the default source itself, so the setter
    ''' disposes only a source this control owns.
    ''' </summary>
    Private m_MyDataSource As Boolean = False

    ' hier werden die Inhalte gespeichert,
    ' die zwischendurch entfernt wurden zum Suchen,
    ' damit man die gesuchten raus filtern kann
    Private m_sContentGF As String = String.Empty 'Grußformel
    ''' <summary>
    ''' The texts last inserted by SetGF and SetKB; EntferneGF and EntferneKB compare against them
    ''' to tell whether the user left a block unchanged.
    ''' </summary>
    Private m_sContentKB As String = String.Empty 'Kurzbrief

    ''' <summary>
    ''' The salutation last inserted by SetAnrede; plays the same role for EntferneAnrede.
    ''' </summary>
    Private m_sTagAbsenderEmpfaenger As String = String.Empty 'Absender/Empfänger

    ' links freilassen für Layout
    Private m_EditLeftPos As Integer = 0
    ''' <summary>
    ''' File number handed to Tools.PlatzhalterErsetzen whenever a block is inserted.
    ''' </summary>
    Private m_sAkte As String = String.Empty
    ''' <summary>
    ''' The exact block strings SplitKurzbrief searches for in the note; they must match what is in
    ''' the note, or the block is treated as free text.
    ''' </summary>
    Private m_sGFOrig As String = String.Empty
    Private m_sKBOrig As String = String.Empty
    Private m_sEmpfOrig As String = String.Empty

    Public Property EditLeftPos() As Integer
        Get
            Return Me.m_EditLeftPos
        End Get
        Set(ByVal Value As Integer)
            ' Reapplies the column width and visibility at once, so the value can be changed at
            ' run time.
            Me.m_EditLeftPos = Value

            Me.InitControls_Kurzbrief()
        End Set
    End Property
  
    Public Overrides Property Text() As String
        Get
            ' The getter removes the "<WVauto-...>" markers through replaceChars2; the setter
            ' stores the text unchanged.
            Return replaceChars2(Me.Notiz.Text)
        End Get
        Set(ByVal Value As String)
            Me.Notiz.Text = Value
        End Set
    End Property

    Friend Property DataSource() As galvolin.bu.dms.Data.DataSources.DMSDocumentDataSourceBase
        Get
            If Me.m_DataSource Is Nothing Then
                ' Created lazily on first access; the flag records ownership for the setter.
                Me.m_DataSource = galvolin.bu.dms.Data.DataSources.DMSDocumentDataSourceBase.CreateNewDefaultDataSource()
                m_MyDataSource = True
            End If

            Return Me.m_DataSource
        End Get

        Set(ByVal value As galvolin.bu.dms.Data.DataSources.DMSDocumentDataSourceBase)
            If Me.m_MyDataSource Then
                Me.m_DataSource.Dispose()
                Me.m_MyDataSource = False
            End If

            Me.m_DataSource = value
        End Set
    End Property

    Public ReadOnly Property RTFText() As String
        Get
            ' Converts the raw note, so any "<WVauto-...>" markers are still present here, unlike
            ' in Text.
            Return TextConversion.TextToRTF(Me.Notiz.Text)
        End Get
    End Property

    Public ReadOnly Property EingangAusgangModus() As EingangAusgangModi
        Get
            Return Me.AbsenderEmpfaenger1.SelectedEingangAusgang
        End Get
    End Property

    Public ReadOnly Property EmpfaengerArt() As EmpfaengerArt
        Get
            Return Me.AbsenderEmpfaenger1.SelectedEmpfaengerArt
        End Get
    End Property

    Public ReadOnly Property Empfaenger() As String
        Get
            Return Me.AbsenderEmpfaenger1.Text
        End Get
    End Property

    Public Property Akte() As String
        Get
            Return Me.m_sAkte
        End Get

        Set(ByVal value As String)
            ' Normalised first so that the comparison below and the Replace calls work on a real
            ' string.
            value = value.RANoNothing

            ' An unchanged number returns early, so the note is not rebuilt.
            If Me.m_sAkte = value Then
                Exit Property
            End If

            ' The old number is kept so that remembered block contents can be rewritten from the
            ' old number to the new one.
            Dim sAkte As String = Me.m_sAkte
            Me.m_sAkte = value

            ' If the closing formula is still exactly as inserted, it is removed and inserted
            ' again from m_sGFOrig, so SetGF replaces placeholders with the new number. Otherwise
            ' only the remembered content is rewritten: for example, with old "12/24" and new
            ' "13/24", "Az. 12/24" becomes "Az. 13/24".
            If Me.EntferneGF() Then
                Me.SetGF(Me.m_sGFOrig)
            Else
                If Not String.IsNullOrEmpty(sAkte) Then
                    Me.m_sContentGF = Me.m_sContentGF.Replace(sAkte, value)
                End If
            End If
            ' Same handling for the short-letter block.
            If Me.EntferneKB() Then
                Me.SetKB(Me.m_sKBOrig)
            Else
                If Not String.IsNullOrEmpty(sAkte) Then
                    Me.m_sContentKB = Me.m_sContentKB.Replace(sAkte, value)
                End If
            End If

            ' Same handling for the salutation; m_sEmpfOrig is reinserted through SetAnrede, which
            ' does no placeholder replacement.
            If Me.EntferneAnrede() Then
                Me.SetAnrede(Me.m_sEmpfOrig)
            Else
                If Not String.IsNullOrEmpty(sAkte) Then

                    Me.m_sTagAbsenderEmpfaenger = Me.m_sTagAbsenderEmpfaenger.Replace(sAkte, value)
                End If

            End If

            ' The recipient control's Akte is cleared here and set again only by
            ' InitWebAktenEmpfaenger.
            Me.AbsenderEmpfaenger1.Akte = ""

        End Set
    End Property

    Public ReadOnly Property Kurzbrief() As String
        Get
            ' The combo text is read up to the first tab; without a tab the result is empty.
            Dim lPos As Integer = Me.cmbKB.Text.IndexOf(vbTab)
            If lPos >= 0 Then
                Kurzbrief = Me.cmbKB.Text.RALeft(lPos - 1)
            Else
                Kurzbrief = String.Empty
            End If
        End Get
    End Property

    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
    Public Property EmpfaengerAdresse() As Integer
        Get
            ' The getter returns the address number stored at the selected list position, or 0
            ' when nothing is selected.
            If Me.AbsenderEmpfaenger1.ListIndex > -1 Then
                EmpfaengerAdresse = Me.AbsenderEmpfaenger1(Me.AbsenderEmpfaenger1.ListIndex)
            Else
                EmpfaengerAdresse = 0
            End If
        End Get
        Set(ByVal value As Integer)
            ' The setter selects the first entry with that address number; with no match the
            ' selection stays as it was. Unlike SetEmpfaengerListIndex, it does not rebuild the
            ' salutation.
            For i As Integer = 0 To Me.AbsenderEmpfaenger1.ListCount - 1
                If Me.AbsenderEmpfaenger1(i) = value Then
                    Me.AbsenderEmpfaenger1.ListIndex = i
                    Return
                End If
            Next
        End Set
    End Property

    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
    <System.ComponentModel.DefaultValue("")>
    <Obsolete("Stattdessen PoolPath verwenden")>
    Public Property Datenpool() As String
        Get
            ' Reads the field rather than the DataSource property, so asking for the short pool
            ' name never creates a default data source.
            If m_DataSource IsNot Nothing Then
                Return Main.GetShortPool(m_DataSource.DatPath, PoolPath)
            Else
                Return ""
            End If
        End Get
        Set(value As String)
            PoolPath = Main.GetPoolPathFromShort(value)
        End Set
    End Property

    ''' <summary>
    ''' Starts from the workstation's pool path; this initial value is not lowercased or trimmed the
    ''' way the setter does it.
    ''' </summary>
    Private _PoolPath As String = RARuntime.Instance.RAPlatz.sPoolPath
    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
    <System.ComponentModel.DefaultValue("")>
    Public Property PoolPath() As String
        Get
            Return _PoolPath
        End Get
        Set(value As String)
            ' Normalised to lower case without one trailing separator, so "C:\Pool\" is stored as
            ' "c:\pool".
            value = value.RANoNothing.ToLower
            If Not String.IsNullOrEmpty(value) AndAlso value.EndsWith(IO.Path.DirectorySeparatorChar) Then value = value.Substring(0, value.Length - 1)
            If Not _PoolPath.Equals(value) Then
                _PoolPath = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Selects the recipient and then rebuilds the salutation for it; errors are reported and then
    ''' passed on to the caller.
    ''' </summary>
    Public Sub SetEmpfaengerListIndex(lListIndex As Integer)
        Tools.clsDebug.Trace(XPtraceSysDebug.Ereignisse, "KurzbriefNotiz", "SetEmpfaengerListIndex")

        Try

            Me.AbsenderEmpfaenger1.ListIndex = lListIndex

            EmpfaengerListIndexIsSet()

        Catch ex As Exception
            Tools.ErrorMessage(ex, True)
            Throw ex
        Finally

            Tools.clsDebug.Trace(XPtraceSysDebug.Exits, "KurzbriefNotiz", "SetEmpfaengerListIndex")
        End Try
    End Sub

    ''' <summary>
    ''' Loads the users of the web file for the current Akte into m_tAdr, adds them as recipients,
    ''' selects the first recipient and refreshes visibility. With an invalid file number only
    ''' m_tAdr and the show flag change.
    ''' </summary>
    Public Sub InitWebAktenEmpfaenger(Optional bShowEmpfaenger As Boolean = True)
        m_tAdr.Clear()

        ' Recipients are shown only while this flag is true and the list is not empty; see
        ' InitControls_Kurzbrief.
        Me.m_bShowEmpfaenger = bShowEmpfaenger

        Dim Akte As New galvolin.bu.dms.Data.Aktennummer(PoolPath, Me.Akte)

        If Akte.IsValid Then

            ' Reading the DataSource property here makes sure m_DataSource exists before it is
            ' used directly below.
            Dim webakte As galvolin.bu.dms.Data.WebAkte.CWebAkteID = Me.DataSource.WebAkteGetWebAkte(Akte)

            ' Users are only read for a web file with a positive room id; otherwise m_tAdr stays
            ' empty.
            If webakte.RoomID > 0 Then
                Dim webakteuserstmp As galvolin.bu.dms.Data.WebAkteUserCollection = m_DataSource.WebAkteGetWebAkteUserAccess(webakte)
                If webakteuserstmp.Count > 0 Then
                    Dim adr As galvolin.stm.Adresse = Nothing
                    Dim ADO As New galvolin.stm.AdressenClass

                    For Each webaktenuser As Data.WebAkteUser In webakteuserstmp
                        ' Users without an address number are skipped, because 0 means consumed in
                        ' m_tAdr.
                        If webaktenuser.Adresse > 0 Then
                            Dim sType As String
                            ' Maps the user type to a display role; every type not listed,
                            ' including none at all, is shown as "Mandant".
                            Select Case webaktenuser.Type
                                Case galvolin.bu.dms.Data.WebAkteUser.WebAkteUserType.Gegner
                                    sType = "Gegner"
                                Case galvolin.bu.dms.Data.WebAkteUser.WebAkteUserType.Sonstiger
                                    sType = "Sonstiger"
                                Case galvolin.bu.dms.Data.WebAkteUser.WebAkteUserType.Anwalt
                                    sType = "Anwalt"
                                Case galvolin.bu.dms.Data.WebAkteUser.WebAkteUserType.Admin
                                    sType = "Anwalt / Kanzleiadmin"
                                Case Else
                                    sType = "Mandant"
                            End Select

                            adr = New galvolin.stm.Adresse()
                            Call ADO.GetAdresse(webaktenuser.Adresse.ToString, adr, "", "", False, True)
                            ' Stored as "Name<Tab>Role" so the role can be cut off again in the
                            ' loop below.
                            m_tAdr.Add(New AdresseTextEventArgs(webaktenuser.Adresse, adr.Nach_Vorname & vbTab & sType))

                        End If
                    Next

                    adr = Nothing
                    ADO = Nothing

                End If
            End If

            ' Set before the loop so the recipient control works with the current file number
            ' while entries are added.
            Me.AbsenderEmpfaenger1.Akte = m_sAkte

            ' Only entries not already consumed by BeforeAddItem are added here.
            For Each tadr As AdresseTextEventArgs In m_tAdr
                If tadr.Adresse <> 0 Then
                    Dim lpos As Integer = tadr.Text.IndexOf(vbTab)
                    Dim text As String = tadr.Text
                    ' Keeps the text before the tab, so "Name<Tab>Anwalt" becomes the name part. A
                    ' tab at position 0 only drops the first character.
                    If lpos > 0 Then
                        text = text.RALeft(lpos)
                    ElseIf lpos = 0 Then
                        text = text.RARight(text.Length - 1)
                    End If

                    AddEmpfaenger(tadr.Adresse, text)
                    RaiseEvent EmpfaengerAdded(Me, New AdresseTextEventArgs(tadr.Adresse, text))
                End If
            Next

            ' Selecting index 0 through ListIndex does not build a salutation; only
            ' SetEmpfaengerListIndex and a click on the recipient control do that.
            If Me.AbsenderEmpfaenger1.ListCount > 0 Then
                Me.AbsenderEmpfaenger1.ListIndex = 0
            End If

            InitControls_Kurzbrief()
        End If
    End Sub

    Public Sub AddEmpfaenger(lAdresse As Integer, sText As String)
        ' Each added recipient refreshes layout, so the recipient controls appear as soon as the
        ' list is not empty and showing is enabled.
        Me.AbsenderEmpfaenger1.AddItem(sText.RANoNothing, lAdresse)

        InitControls_Kurzbrief()

    End Sub

    Protected Overrides Sub OnEnabledChanged(e As EventArgs)
        MyBase.OnEnabledChanged(e)

        ' Each child is checked for Nothing, so the override does no harm when Enabled changes
        ' before the child controls exist.
        If Me.lblKB IsNot Nothing Then Me.lblKB.Enabled = Me.Enabled

        If Me.lblGF IsNot Nothing Then Me.lblGF.Enabled = Me.Enabled
        If Me.cmbGF IsNot Nothing Then Me.cmbGF.Enabled = Me.Enabled
        If Me.cmbKB IsNot Nothing Then Me.cmbKB.Enabled = Me.Enabled

        If Me.lblNotiz IsNot Nothing Then Me.lblNotiz.Enabled = Me.Enabled
        If Me.Notiz IsNot Nothing Then Me.Notiz.Enabled = Me.Enabled

        If Me.AbsenderEmpfaenger1 IsNot Nothing Then Me.AbsenderEmpfaenger1.Enabled = Me.Enabled
        If Me.lblEmpfaenger IsNot Nothing Then Me.lblEmpfaenger.Enabled = Me.Enabled

    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        Tools.clsDebug.Trace(XPtraceSysDebug.Ereignisse, "KurzbriefNotiz", "OnLoad")
        Try

            MyBase.OnLoad(e)
            ' Takes the parent's colour, so this control needs a parent when it loads.
            Me.BackColor = CType(Me.Parent, Control).BackColor

            ' The recipient controls start hidden; they appear only after InitControls_Kurzbrief
            ' runs with recipients present.
            Call InitControls()

            ' Restores the last short letter and closing chosen by this user for this pool; the
            ' same keys are written by the SelectedIndexChanged handlers.
            Me.cmbKB.Text = Main.Settings.RAGetProfile(RARuntime.Instance.RABenutzer.lNummer.ToString, "Kurzbrief", "", Main.Settings.Item(PoolPath))
            Me.cmbGF.Text = Main.Settings.RAGetProfile(RARuntime.Instance.RABenutzer.lNummer.ToString, "GrussFormel", "", Main.Settings.Item(PoolPath))

            ' Places the caret in front of any closing formula once the control has loaded.
            Call Notiz_GotFocus()

        Catch ex As Exception
            Tools.ErrorMessage(ex, True)
        Finally
            Tools.clsDebug.Trace(XPtraceSysDebug.Exits, "KurzbriefNotiz", "OnLoad")
        End Try

    End Sub

    Private Sub cmbGF_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles cmbGF.MouseDown
        ' Only writes a debug trace.
        Call Tools.EA_DeBug("KurzbriefNotiz", "cmbGF_MouseDown")

    End Sub

#Region "Kurzbriefe"

    ''' <summary>
    ''' Loads the chosen short-letter file, removes the old block and inserts the new one. The new
    ''' text becomes m_sKBOrig, so later splits can find it.
    ''' </summary>
    Private Sub cmbKB_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles cmbKB.SelectedIndexChanged
        Tools.clsDebug.Trace(XPtraceSysDebug.Ereignisse, "KurzbriefNotiz", "cmbKB_SelectedIndexChanged")

        Using New MyWaitCursor(ParentForm)

            Try

                Dim cbo As XPComfo = TryCast(sender, XPComfo)
                ' Index 0 or less gives an empty text, which removes the block without inserting a
                ' new one.
                Dim sText As String = sGetText(cbo, cbo.SelectedIndex)

                Call Tools.EA_DeBug("cmbKB_SelectedIndexChanged", sText.Length.ToString, sText)

                ' Must run before m_sKBOrig is replaced below, because SplitKurzbrief finds the
                ' old block only through the old m_sKBOrig.
                EntferneKB()

                ' The short letter gets a trailing line break so that free text after it starts on
                ' a new line.
                If sText.IsNotEmpty Then sText &= Environment.NewLine

                m_sKBOrig = Me.SetKB(sText)

                ' Wert holen bzw. speichern.
                Main.Settings.RAPutProfile(RARuntime.Instance.RABenutzer.lNummer.ToString, "Kurzbrief", sText, Main.Settings.Item(PoolPath))

            Catch ex As Exception
                Call Tools.ErrorMessageWithMessagebox(ex)

            Finally

                Tools.clsDebug.Trace(XPtraceSysDebug.Exits, "KurzbriefNotiz", "cmbKB_SelectedIndexChanged")
            End Try
        End Using

    End Sub

#End Region

#Region "Grußformeln"


    ''' <summary>
    ''' Same flow as cmbKB_SelectedIndexChanged, but for the closing-formula block.
    ''' </summary>
    Private Sub cmbGF_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles cmbGF.SelectedIndexChanged
        Tools.clsDebug.Trace(XPtraceSysDebug.Ereignisse, "KurzbriefNotiz", "cmbGF_SelectedIndexChanged")
        Using New MyWaitCursor(ParentForm)
            Try

                Dim cbo As XPComfo = TryCast(sender, XPComfo)
                Dim sText As String = sGetText(cbo, cbo.SelectedIndex)

                Tools.EA_DeBug("cmbGF_Click", sText.Length.ToString, sText)

                'Alle Einträge in dieser Maske löschen (nur bei nicht leeren Sachen) im Textobjekt

                Call EntferneGF()

                ' The line break goes in front, separating the closing from the free text above
                ' it.
                If sText.IsNotEmpty Then sText = Environment.NewLine & sText
                m_sGFOrig = Me.SetGF(sText)

                ' Konstantwert holen bzw. speichern.
                Main.Settings.RAPutProfile(RARuntime.Instance.RABenutzer.lNummer, "GrussFormel", sText, Main.Settings.Item(PoolPath))

            Catch ex As Exception
                Call Tools.ErrorMessageWithMessagebox(ex)
            Finally
                Tools.clsDebug.Trace(XPtraceSysDebug.Exits, "KurzbriefNotiz", "cmbGF_SelectedIndexChanged")
            End Try
        End Using
    End Sub

#End Region

#Region "Kurzbriefnotiz"

    Private Sub Notiz_KeyDown(sender As Object, e As KeyEventArgs) Handles Notiz.KeyDown
        ' Ctrl+A selects the whole note.
        If e.Control And e.KeyCode = Keys.A Then
            Notiz.SelectAll()
        End If
    End Sub

    Private Sub Notiz_TextChanged(sender As Object, e As EventArgs) Handles Notiz.TextChanged
        ' Static guard: assigning .Text below raises TextChanged again, and the nested call must
        ' return at once instead of recursing.
        Static bProcess As Boolean = False

        ' Möglicherweise Enter-Events ignorieren, falls Text komplett ersetzt wird.
        If bProcess Then Exit Sub

        Try
            bProcess = True

            With Notiz
                ' Selection is saved and restored because assigning Text moves the caret.
                Dim iSelPos As Integer = .SelectionStart

                Dim iSelLen As Integer = .SelectionLength
                ' Line endings are unified and control characters removed on every edit, so pasted
                ' text is normalised too.
                .Text = replaceChars(.Text)

                .SelectionStart = iSelPos

                .SelectionLength = iSelLen
            End With

            RaiseEvent Change(Me, EventArgs.Empty)
        Catch
        Finally
            bProcess = False
        End Try
    End Sub

    ''' <summary>
    ''' Puts the caret at the end of the note or, if the note ends with the closing formula, just in
    ''' front of it. For a 120-character note ending in a 30-character closing, the caret lands at
    ''' 90, so typing goes into the free text.
    ''' </summary>
    Private Sub Notiz_GotFocus()
        'Aufruf der Routine passiert z.B. bei Kurzbrief ändern und neu laden

        Dim nGF As Integer
        Dim nCntGF As Integer
        Dim nContentNetto As Integer
        Dim sNotiznetto As String

        'Bestimmung der Content-Längen
        nCntGF = m_sContentGF.RANoNothing.Length

        nContentNetto = Notiz.Text.RANoNothing.Length
        Notiz.SelectionStart = nContentNetto

        'Sofern Inhalt belegt ist
        If nCntGF > 0 Then

            'Prüfung, ob der Inhalt am Ende der Box liegt
            If Notiz.Text.EndsWith(m_sContentGF) Then

                Notiz.SelectionStart = nContentNetto - nCntGF


                'Scrollen der Anzeige bis zum Notizenanfang
                sNotiznetto = Notiz.Text.RALeft(Notiz.SelectionStart)
                ' Scrolls only when the text before the caret has a carriage return after its
                ' first character, that is, when it spans more than one line.
                If sNotiznetto.IndexOf(vbCr, nGF + 1) >= 0 Then
                    Notiz.ScrollToCaret()
                End If
            End If
        End If

    End Sub

    Private Sub Notiz_GotFocus(sender As Object, e As System.EventArgs) Handles Notiz.GotFocus
        ' Reruns the caret placement each time the note gets focus.
        Call Notiz_GotFocus()
    End Sub

#End Region

#Region "Absender Empfaenger"

    ''' <summary>
    ''' Mit AddEmpfaenger je einen Eintrag im Empfaengerarray vorbereitet und füllt sie dann wieder
    ''' </summary>
    Private Sub AddEmpfaengerToCmb(lAdresse As Integer, sText As String, ByRef Cmb As XPComfo)
        Dim lItem As Integer

        ' The item text has the form "Address<Tab>Text"; the address number is also kept in the
        ' item's ItemData.
        sText = lAdresse.ToString & vbTab & sText

        lItem = Cmb.AddItem(sText)

        CType(Cmb.Items(lItem), CboItem).ItemData = lAdresse
        Cmb.Text = sText

    End Sub

    ''' <summary>
    ''' Replaces only the salutation part of the note and remembers the inserted text in
    ''' m_sTagAbsenderEmpfaenger for EntferneAnrede.
    ''' </summary>
    Private Sub SetAnrede(sText As String)
        Tools.clsDebug.Trace(XPtraceSysDebug.Ereignisse, "KurzbriefNotiz", "SetAnrede")
        Try
            Dim org As t_Kurzbrief = Me.SplitKurzbrief(Notiz.Text)
            org.sAnrede = sText

            Notiz.Text = Me.BuildKurzbrief(org)

            'Aufsammeln der Inhalte (um später Löschvorgänge zu kompensieren)
            m_sTagAbsenderEmpfaenger = sText
        Catch ex As Exception
            Call Tools.ErrorMessageWithMessagebox(ex)
            Throw ex
        Finally
            Call Tools.clsDebug.Trace(XPtraceSysDebug.Exits, "KurzbriefNotiz", "SetAnrede")
        End Try
    End Sub

    ''' <summary>
    ''' Builds the salutation from the selected recipient's address. Nothing changes when no
    ''' recipient is selected.
    ''' </summary>
    Private Sub EmpfaengerListIndexIsSet()
        Dim sText As String

        Dim adr As galvolin.stm.Adresse
        Dim ADO As galvolin.stm.AdressenClass
        Tools.clsDebug.Trace(XPtraceSysDebug.Ereignisse, "KurzbriefNotiz", "EmpfaengerListIndexIsSet")

        Using New MyWaitCursor(ParentForm)

            Try
                If Me.AbsenderEmpfaenger1.ListIndex > -1 Then
                    ADO = New galvolin.stm.AdressenClass()
                    adr = New galvolin.stm.Adresse()
                    Call ADO.GetAdresse(Me.AbsenderEmpfaenger1(Me.AbsenderEmpfaenger1.ListIndex).ToString, adr, "", "", False, True)

                    ' The salutation line is followed by two line breaks here and one more below,
                    ' so three in all.
                    sText = adr.IAnr & Environment.NewLine & Environment.NewLine
                    Call Tools.EA_DeBug("EmpfaengerListIndexIsSet", sText.Length.ToString, sText)

                    ' Must run before m_sEmpfOrig changes, because SplitKurzbrief recognises the
                    ' old salutation only through m_sEmpfOrig.
                    Call EntferneAnrede()

                    If sText.IsNotEmpty Then sText &= Environment.NewLine

                    ' Set before SetAnrede, so the split inside SetAnrede already treats the new
                    ' text as the salutation.
                    m_sEmpfOrig = sText

                    Call SetAnrede(sText)

                    adr = Nothing
                End If

            Catch ex As Exception
                Call Tools.ErrorMessage(ex, True)
                Throw ex
            Finally
                Tools.clsDebug.Trace(XPtraceSysDebug.Exits, "KurzbriefNotiz", "EmpfaengerListIndexIsSet")
            End Try

        End Using


    End Sub

    ''' <summary>
    ''' Cancels by default. An entry with an address is accepted only if that address is still
    ''' unconsumed in m_tAdr, and it is then marked as consumed, so each web file user is accepted
    ''' once per InitWebAktenEmpfaenger. Entries with address 0 are always accepted.
    ''' </summary>
    Private Sub AbsenderEmpfaenger1_BeforeAddItem(sender As Object, e As AbsenderEmpfaenger.BeforeAddItemEventArgs) Handles AbsenderEmpfaenger1.BeforeAddItem
        e.Cancel = True
        If e.Adresse <> 0 Then
            For Each t As AdresseTextEventArgs In Me.m_tAdr
                If t.Adresse = e.Adresse Then
                    t.Adresse = 0
                    RaiseEvent EmpfaengerAdded(Me, New AdresseTextEventArgs(e.Adresse, e.Text))
                    e.Cancel = False
                    Exit For
                End If
            Next
        Else
            RaiseEvent EmpfaengerAdded(Me, New AdresseTextEventArgs(e.Adresse, e.Text))
            e.Cancel = False
        End If

    End Sub

    Private Sub AbsenderEmpfaenger1_ClickAbsenderEmpfaenger(sender As Object, e As EventArgs) Handles AbsenderEmpfaenger1.ClickAbsenderEmpfaenger
        Call Tools.clsDebug.Trace(XPtraceSysDebug.Ereignisse, "KurzbriefNotiz", "AbsenderEmpfaenger1_ClickAbsenderEmpfaenger")
        Try
            ' A click rebuilds the salutation for the current selection.
            Call EmpfaengerListIndexIsSet()
        Finally
            Call Tools.clsDebug.Trace(XPtraceSysDebug.Exits, "KurzbriefNotiz", "AbsenderEmpfaenger1_ClickAbsenderEmpfaenger")
        End Try

    End Sub

#End Region

#Region "Hilfsroutinen"

    Private m_bShowEmpfaenger As Boolean = False

    Private Function SetKB(sText As String) As String
        Tools.clsDebug.Trace(XPtraceSysDebug.Ereignisse, "KurzbriefNotiz", "SetKB, " & sText.Length.ToString)

        Try

            ' The file number is passed for placeholder replacement before the text is stored or
            ' inserted.
            Call Tools.PlatzhalterErsetzen(m_sAkte, sText)

            ' The returned value becomes m_sKBOrig in the caller, so it must be exactly the string
            ' that ends up in the note.
            Dim sOrig As String = sText

            Dim org As t_Kurzbrief = New t_Kurzbrief
            ' The current note is split with the old originals, the short-letter part is replaced,
            ' and the parts are joined again; the other parts stay as they are.
            org = Me.SplitKurzbrief(Notiz.Text)
            org.sKurzbrief = sText

            Notiz.Text = Me.BuildKurzbrief(org)

            'Aufsammeln der Inhalte (um später Löschvorgänge zu kompensieren)
            m_sContentKB = sText

            ' Errors are shown to the user and also passed on to the caller.
            Return sOrig
        Catch ex As Exception
            Call Tools.ErrorMessageWithMessagebox(ex)
            Throw ex
        Finally
            Call Tools.clsDebug.Trace(XPtraceSysDebug.Exits, "KurzbriefNotiz", "SetKB")
        End Try

    End Function

    ''' <summary>
    ''' Counterpart of SetKB for the closing-formula part.
    ''' </summary>
    Private Function SetGF(sText As String) As String
        Tools.clsDebug.Trace(XPtraceSysDebug.Ereignisse, "KurzbriefNotiz", "SetGF, " & sText.Length.ToString)

        Try

            Call Tools.PlatzhalterErsetzen(m_sAkte, sText)

            Dim sOrig As String = sText

            Dim org As t_Kurzbrief = New t_Kurzbrief
            org = Me.SplitKurzbrief(Notiz.Text)
            org.sGruss = sText

            Notiz.Text = Me.BuildKurzbrief(org)

            'Aufsammeln der Inhalte (um später Löschvorgänge zu kompensieren)
            m_sContentGF = sText

            Return sOrig
        Catch ex As Exception
            Call Tools.ErrorMessageWithMessagebox(ex)
            Throw ex
        Finally
            Call Tools.clsDebug.Trace(XPtraceSysDebug.Exits, "KurzbriefNotiz", "SetGF")
        End Try

    End Function

    Private Function sGetText(cbo As galvolin.ui.XPComfo, lIndex As Integer) As String

        Dim sFile As String
        ' zu übergebender String, Rückgabewert sind die Liste der Code-Materialien
        ' "1=Zwischenverfügung 1" & cr & "2=Prozeßkosten" usw
        Dim sText As String = String.Empty

        ' Index 0 and negative indexes give an empty text, which the callers use to clear the
        ' block.
        If lIndex <= 0 Then
            sGetText = sText
        Else
            'Voller Pfadname zur Datei mit den Items
            sFile = cbo.GetItemFilePath(lIndex)
            ' A missing path or missing file also gives an empty text rather than an error.
            If sFile.IsNotEmpty AndAlso RARuntime.Instance.RAFileExist(sFile) Then
                sText = Me.RTFText_in_Text(sFile)
            End If

            sGetText = sText
        End If

    End Function

    ''' <summary>
    ''' Reads the whole file as ASCII, converts the RTF to plain text and then applies replaceChars.
    ''' </summary>
    Private Function RTFText_in_Text(dateiname As String) As String
        Dim folge As String
        Dim sWorkString As String

        ' Datei vollständig einlesen
        Dim sBody = IO.File.ReadAllText(dateiname.RANoNothing, System.Text.Encoding.ASCII)
        ' und RTF nach Text wandeln

        sWorkString = TextConversion.RTFtoText(sBody)

        ' weitere unerwünschte Zeichen
        folge = replaceChars(sWorkString)

        Return folge

    End Function

    Private Function replaceChars(sText As String) As String
        ' Unifies line endings: CRLF and lone CR both become LF first, and every LF then becomes
        ' Environment.NewLine. Without the first step, existing CRLF pairs would be doubled.
        sText = Replace(Replace(Replace(sText.RANoNothing, System.Environment.NewLine, vbLf), vbCr, vbLf), vbLf, System.Environment.NewLine)

        'Entfernen von Steuerzeichen
        sText = sText.Replace(Convert.ToChar(1), String.Empty) 'SOH
        sText = sText.Replace(Convert.ToChar(2), String.Empty) 'STX
        sText = sText.Replace(Convert.ToChar(11), String.Empty) 'VT - vertikaler Tabulator
        sText = sText.Replace(Convert.ToChar(12), String.Empty) 'FF - Seitenvorschub
        sText = sText.Replace(Convert.ToChar(31), String.Empty)
        sText = sText.Replace(Convert.ToChar(150), String.Empty)
        sText = sText.Replace(Convert.ToChar(160), String.Empty)

        Return sText
    End Function

    ''' <summary>
    ''' Removes each "&lt;WVauto-" marker up to the first "&gt;" after it; the search resumes at the
    ''' position where the marker was found.
    ''' </summary>
    Private Function replaceChars2(sText As String) As String

        sText = sText.RANoNothing

        Dim idx As Integer = 0

        Const wvauto8id As String = "<WVauto-"
        While idx >= 0
            idx = sText.IndexOf(wvauto8id, idx)
            If idx >= 0 Then
                Dim idx2 As Integer = sText.IndexOf(">", idx)
                If idx2 >= 0 Then
                    'string wegkappen 
                    sText = sText.RALeft(idx - 1) & sText.RAMid(idx2 + 1)
                End If
            End If

        End While

        Return sText

    End Function

    ''' <summary>
    ''' Always removes the closing part from the note. Returns True only if the removed part is
    ''' non-empty and equal to m_sContentGF, that is, unchanged since it was inserted; the Akte
    ''' setter then reinserts it.
    ''' </summary>
    Private Function EntferneGF() As Boolean
        EntferneGF = False
        ' Alle Einträge in dieser Maske löschen (nur bei nicht leeren Sachen) im Textobjekt

        Dim org As t_Kurzbrief = New t_Kurzbrief
        org = Me.SplitKurzbrief(Notiz.Text)
        EntferneGF = org.sGruss.Equals(Me.m_sContentGF) And Me.m_sContentGF.IsNotEmpty
        org.sGruss = String.Empty

        ' jetzt ist er weg, und kann nicht mehr as mErinnerungssache troch verbleibeben

        Notiz.Text = Me.BuildKurzbrief(org)

    End Function

    ''' <summary>
    ''' Same as EntferneGF for the short-letter part, compared with m_sContentKB.
    ''' </summary>
    Private Function EntferneKB() As Boolean
        EntferneKB = False
        ' Alle Einträge in dieser Maske löschen (nur bei nicht leeren Sachen) im Textobjekt

        Dim org As t_Kurzbrief = New t_Kurzbrief
        org = Me.SplitKurzbrief(Notiz.Text)

        EntferneKB = org.sKurzbrief.Equals(m_sContentKB) And Me.m_sContentKB.IsNotEmpty
        org.sKurzbrief = String.Empty

        Notiz.Text = Me.BuildKurzbrief(org)
    End Function

    ''' <summary>
    ''' Same as EntferneGF for the salutation, compared with m_sTagAbsenderEmpfaenger.
    ''' </summary>
    Private Function EntferneAnrede() As Boolean
        ' Alle Einträge in dieser Maske löschen (nur bei nicht leeren Sachen) im Textobjekt

        Dim org As t_Kurzbrief = New t_Kurzbrief
        org = Me.SplitKurzbrief(Notiz.Text)

        EntferneAnrede = org.sAnrede.Equals(m_sTagAbsenderEmpfaenger) And Me.m_sTagAbsenderEmpfaenger.IsNotEmpty
        org.sAnrede = String.Empty

        Notiz.Text = Me.BuildKurzbrief(org)

    End Function

    ''' <summary>
    ''' versucht den Text in die Bestandteile zu splitten, so dass diese einzeln gelöscht oder verändert werden können
    ''' </summary>
    Private Function SplitKurzbrief(sText As String) As t_Kurzbrief
        Dim pos As Integer

        Dim kb As New t_Kurzbrief()

        ' The salutation is recognised only at the very start of the note.
        If Not String.IsNullOrEmpty(Me.m_sEmpfOrig) AndAlso sText.RALeft(Me.m_sEmpfOrig.Length) = Me.m_sEmpfOrig Then
            kb.sAnrede = Me.m_sEmpfOrig
            sText = sText.RAMid(Me.m_sEmpfOrig.Length)
        End If

        ' The short letter is found by its first occurrence. With an empty m_sKBOrig, IndexOf
        ' returns 0, so no block is taken and the text is unchanged.
        pos = sText.IndexOf(Me.m_sKBOrig)

        If pos >= 0 Then
            kb.sKurzbrief = Me.m_sKBOrig
            sText = sText.RAMid(pos + kb.sKurzbrief.Length)
        End If


        ' The closing is found by its last occurrence, and everything from that point on is taken
        ' as the closing.
        pos = sText.LastIndexOf(Me.m_sGFOrig)
        If pos >= 0 Then
            kb.sGruss = Me.m_sGFOrig
            sText = sText.RALeft(pos)
        End If

        ' Whatever is left becomes the free text, so a block the user edited is kept as free text.
        kb.sSonstigerText = sText

        Return kb
    End Function

    Private Function BuildKurzbrief(kb As t_Kurzbrief) As String
        ' The fixed order here matches the order SplitKurzbrief expects when it splits the note
        ' again.
        Return kb.sAnrede & kb.sKurzbrief & kb.sSonstigerText & kb.sGruss
    End Function

#End Region

    Private Sub InitControls_Kurzbrief()

        ' EditLeftPos drückt durch Benutzung von TableLayoutPanel die restlichen Spalten nach rechts
        Panel1.Visible = EditLeftPos > 0
        ' The first table column is as wide as EditLeftPos and pushes the editor to the right;
        ' Panel1 shows only when the width is positive.
        TableLayoutPanel1.ColumnStyles.Item(0).Width = EditLeftPos

        If AbsenderEmpfaenger1 IsNot Nothing Then
            ' Recipient controls show only when recipients exist and InitWebAktenEmpfaenger
            ' enabled showing them.
            If AbsenderEmpfaenger1.ListCount > 0 And m_bShowEmpfaenger Then
                AbsenderEmpfaenger1.Visible = True
                lblEmpfaenger.Visible = True
            Else
                AbsenderEmpfaenger1.Visible = False
                lblEmpfaenger.Visible = False
            End If
        End If
    End Sub

    Private Sub InitControls()
        ' Layout is suspended so that the width change and hiding the recipients cause a single
        ' layout pass.
        Me.SuspendLayout()

        ' EditLeftPos drückt durch Benutzung von TableLayoutPanel die restlichen Spalten nach rechts
        TableLayoutPanel1.ColumnStyles.Item(0).Width = EditLeftPos

        AbsenderEmpfaenger1.Visible = False
        lblEmpfaenger.Visible = False

        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub

    Private Sub btnExpandEditor_Click(sender As Object, e As EventArgs) Handles btnExpandEditor.Click
        ' Opens the note in a modal editor, with the current text and selection copied in.
        Using texteditor As New TextEditor()
            texteditor.Content = Me.Notiz.Text
            texteditor.SelectionStart = Me.Notiz.SelectionStart
            texteditor.SelectionLength = Me.Notiz.SelectionLength
            ' Uses the parent form's icon, so a parent form is required.
            texteditor.Icon = Me.ParentForm.Icon

            If texteditor.ShowDialog(Me.ParentForm) = Windows.Forms.DialogResult.OK Then
                'Fokus setzen bevor Text ersetzt wird. Sonst verliert sonst TextBox den Fokus
                If Me.Notiz.CanFocus Then Me.Notiz.Focus()
                ' The new text goes through Notiz_TextChanged, which normalises it and raises
                ' Change.
                Me.Notiz.Text = texteditor.Content
            Else
                If Me.Notiz.CanFocus Then Me.Notiz.Focus()
            End If
            ' The selection is taken from the dialog whether it was confirmed or cancelled.
            Me.Notiz.SelectionStart = texteditor.SelectionStart
            Me.Notiz.SelectionLength = texteditor.SelectionLength
        End Using
    End Sub
End Class
End Namespace
