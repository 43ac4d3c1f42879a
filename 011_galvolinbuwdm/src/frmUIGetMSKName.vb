''' <summary>
''' Shows a modal dialog that asks for a name and a description, and reshapes itself as a mask-name,
''' variable-name, variable-rename or folder-description prompt. Each public entry method sets the
''' mode flags, adjusts captions and controls, calls ShowDialog, and reads the fields back only when
''' mbReturn was set. The OK handler sets mbReturn after OwnValidate passes, and OwnValidate raises
''' OnValidateVar so the owner can reject the name. Hiding the form ends the modal loop. Each entry
''' method then sets DialogResult to Ignore and hides the form again.
''' </summary>
Public Class frmUIGetMSKName

    ''' <summary>
    ''' Carries the proposed name and description to OnValidateVar subscribers; a subscriber answers
    ''' by writing IsValid and, optionally, ErrorMsg, which OwnValidate reads back after the event
    ''' returns.
    ''' </summary>
    Public Class ValidateVarEventArgs : Inherits System.EventArgs
        Private sVarName As String
        Private sBezeichnung As String
        Private bValid As Boolean
        Private sError As String

        Public ReadOnly Property VarName() As String
            Get
                Return sVarName
            End Get
        End Property

        Public ReadOnly Property Bezeichnung() As String
            Get
                Return sBezeichnung
            End Get
        End Property

        Public Property IsValid() As Boolean
            Get
                Return bValid
            End Get
            Set(ByVal Value As Boolean)
                bValid = Value
            End Set
        End Property

        Public Property ErrorMsg() As String
            Get
                Return sError
            End Get
            Set(ByVal Value As String)
                sError = Value
            End Set
        End Property

        Public Sub New(ByVal sName As String, ByVal sBez As String, ByVal bOK As Boolean, ByVal sErr As String)
            sVarName = sName
            sBezeichnung = sBez
            bValid = bOK
            sError = sErr
        End Sub
    End Class
    ''' <summary>
    ''' Raised only from OwnValidate, and only when m_bAllowNameChange is set; the handler runs
    ''' synchronously while the dialog is still open.
    ''' </summary>
    Public Event OnValidateVar(ByVal sender As Object, ByVal e As ValidateVarEventArgs)

    Const CMDOK As Integer = 0
    Const CMDCANCEL As Integer = 1
    Const CMDHELP As Integer = 2

    ''' <summary>
    ''' Result flag: set True by the OK handler after validation, False by Cancel, and read by the
    ''' entry methods once ShowDialog returns.
    ''' </summary>
    Private mbReturn As Boolean
    ''' <summary>
    ''' When True, txtName_TextChanged also strips every character outside digits, A–Z, Ä, Ö, Ü,
    ''' underscore and hyphen; only GetMaskenName turns it on.
    ''' </summary>
    Private mbMaskNameCheck As Boolean
    ''' <summary>
    ''' Decides whether OwnValidate raises OnValidateVar or accepts the input unchecked.
    ''' </summary>
    Private m_bAllowNameChange As Boolean

    ''' <summary>
    ''' Tracks whether the Referat combo row is currently laid out, so the MitReferateZuweisung
    ''' setter shifts controls only on a real change.
    ''' </summary>
    Dim mbMitReferateZuweisung As Boolean
    ''' <summary>
    ''' Holds the description that was auto-filled from the Referat combo, so a new selection may
    ''' overwrite it without losing text the user typed.
    ''' </summary>
    Dim msOldName As String

    ''' <summary>
    ''' Both ShowDialog overloads and both Show overloads are redeclared as Protected; code outside
    ''' the class is meant to open the dialog through the Get and Rename methods.
    ''' </summary>
    Protected Overridable Overloads Function ShowDialog() As System.Windows.Forms.DialogResult
        Return MyBase.ShowDialog()
    End Function
    Protected Overridable Overloads Function ShowDialog(ByVal owner As System.Windows.Forms.IWin32Window) As System.Windows.Forms.DialogResult
        Return MyBase.ShowDialog(owner)
    End Function
    ''' <summary>
    ''' Empty body: calling Show through this type displays nothing.
    ''' </summary>
    Protected Overridable Overloads Sub Show(ByVal owner As System.Windows.Forms.IWin32Window)

    End Sub
    Protected Overridable Overloads Sub Show()

    End Sub
    ''' <summary>
    ''' Shows or hides the Referat combo row and resizes the form to match.
    ''' </summary>
    Friend Property MitReferateZuweisung() As Boolean
        Get
            MitReferateZuweisung = mbMitReferateZuweisung
        End Get
        Set(ByVal Value As Boolean)
            ' Moves controls only on a False-to-True or True-to-False change, so setting the same
            ' value twice does not shift them twice. Example: with a combo height of 21, turning
            ' it on adds 21 to the form and frame heights and moves the description prompt and box
            ' down by 21; turning it off subtracts the same 21.
            If mbMitReferateZuweisung = False And Value = True Then
                Me.Height = Me.Height + cmbReferate.Height
                frName.Height = frName.Height + cmbReferate.Height
                lblPrompt1.Top = lblPrompt1.Top + cmbReferate.Height
                txtBeschreibung.Top = txtBeschreibung.Top + cmbReferate.Height
            ElseIf mbMitReferateZuweisung = True And Value = False Then
                Me.Height = Me.Height - cmbReferate.Height
                frName.Height = frName.Height - cmbReferate.Height
                lblPrompt1.Top = lblPrompt1.Top - cmbReferate.Height
                txtBeschreibung.Top = txtBeschreibung.Top - cmbReferate.Height
            End If
            mbMitReferateZuweisung = Value
            cmbReferate.Visible = mbMitReferateZuweisung
            lblPrompt2.Visible = mbMitReferateZuweisung
            ' Gives the combo and its label the description prompt's tab index, so they share that
            ' position in the tab order.
            lblPrompt2.TabIndex = lblPrompt1.TabIndex
            cmbReferate.TabIndex = lblPrompt1.TabIndex
        End Set
    End Property
    ''' <summary>
    ''' Folder-description mode: hides the name row, pulls the description row up into its place and
    ''' shrinks the form by the same amount.
    ''' </summary>
    Function GetPoolBeschreibung(ByVal sBeschreibung As String, Optional ByVal lReferat As Integer = 0) As Boolean
        Dim lDiff As Integer
        m_bAllowNameChange = False
        ' lDiff is the pure row spacing. Example: prompt0 at 20 and prompt1 at 60 with a visible
        ' combo of height 21 gives 40 − 21 = 19, because the combo row had already pushed prompt1
        ' down by 21.
        lDiff = lblPrompt1.Top - lblPrompt0.Top
        If mbMitReferateZuweisung Then lDiff = lDiff - cmbReferate.Height

        lblPrompt0.Visible = False
        ' With txtName hidden, txtBeschreibung_TextChanged enables OK on a non-empty description
        ' alone.
        txtName.Visible = False

        ' The second assignment replaces the label text outright, so the final caption is always
        ' "Bezeichnung".
        lblPrompt1.Text = Replace(lblPrompt1.Text, "Masken", "Ordner")
        lblPrompt1.Text = "Bezeichnung"
        frName.Text = Replace(frName.Text, "Masken", "Ordner")
        Me.Text = "WDM-Textvariablen-Datenbank - Ordnerbezeichnung eingeben"
        txtBeschreibung.Top = txtBeschreibung.Top - lDiff
        ' The length limit comes from a WDMTypes instance member, so a throwaway instance is
        ' created just to read it.
        With (New WDMTypes)
            txtBeschreibung.MaxLength = .WDM_LEN_POOLBESCHREIBUNG
        End With
        txtBeschreibung.Text = sBeschreibung

        Me.Height = Me.Height - lDiff

        Me.ShowDialog()
        If mbReturn Then
            sBeschreibung = txtBeschreibung.Text
            If mbMitReferateZuweisung Then
                ' The chosen Referat is the selected item's ItemData, converted with Val.
                lReferat = Val(cmbReferate.Items(cmbReferate.SelectedIndex).ItemData)
            End If
        End If
        GetPoolBeschreibung = mbReturn
        ' The dialog is still owned by the caller after this; resetting DialogResult and hiding
        ' leaves the instance ready for another call.
        Me.DialogResult = Windows.Forms.DialogResult.Ignore
        Me.Hide()
    End Function

    ''' <summary>
    ''' Mask mode: turns on the strict character filter and picks help topic 128 for text masks or
    ''' 132 for graphic masks.
    ''' </summary>
    Public Function GetMaskenName(ByVal sName As String, ByVal sBeschreibung As String, Optional ByVal bIsMaske As Boolean = True, Optional sPoolName As String = Nothing) As Boolean
        Dim lPoolHeightdiff As Integer

        mbMaskNameCheck = True
        mbReturn = False
        m_bAllowNameChange = False
        ' Assigning Text fires txtName_TextChanged with mbMaskNameCheck already True, so the
        ' preset name is uppercased and filtered before the dialog appears.
        txtName.Text = sName
        txtBeschreibung.Text = sBeschreibung

        If bIsMaske Then
            HelpProvider1.SetHelpString(Me, "128")
        Else
            HelpProvider1.SetHelpString(Me, "132")
        End If

        ' Len returns 0 for Nothing, so leaving out sPoolName keeps the folder hint hidden.
        If Len(sPoolName) > 0 Then

            lblPoolbez.Text = "Die " & IIf(bIsMaske, "Textmaske", "Grafikmaske").ToString & " wird im Ordner '" & sPoolName & "' erstellt."
            ' If the hint is wider than the frame minus a left margin on each side, it is made
            ' twice as tall, clipped to that width and switched off AutoSize so it wraps onto two
            ' lines.
            If lblPoolbez.Width > frName.Width - 2 * lblPrompt0.Left Then
                lblPoolbez.Height = lblPoolbez.Height * 2
                lblPoolbez.Width = frName.Width - 2 * lblPrompt0.Left
                lblPoolbez.AutoSize = False
                lPoolHeightdiff = 2 * lPoolHeightdiff
            End If
            lblPoolbez.Visible = True
        End If

        Me.ShowDialog()
        If mbReturn Then
            sName = txtName.Text
            sBeschreibung = txtBeschreibung.Text
        End If

        GetMaskenName = mbReturn
        Me.DialogResult = Windows.Forms.DialogResult.Ignore
        Me.Hide()
    End Function
    ''' <summary>
    ''' Points the help provider at hd-e25.chm in the runtime's help path, opened by topic ID; topic
    ''' 116 is the default until an entry method sets another.
    ''' </summary>
    Sub New()
        MyBase.New()
        InitializeComponent()
        With HelpProvider1
            .HelpNamespace = galvolin.common.ramain.RARuntime.Instance.RAPlatz.sHelpPath + "\hd-e25.chm"
            .SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
            .SetHelpString(Me, "116")
            .SetShowHelp(Me, True)
        End With
        mbMitReferateZuweisung = False
    End Sub
    ''' <summary>
    ''' Rename mode: the name is shown but disabled, so only the description can change;
    ''' m_bAllowNameChange False means OK accepts without raising OnValidateVar.
    ''' </summary>
    Function RenameVar(ByVal sName As String, ByVal sBeschreibung As String) As Boolean
        mbMaskNameCheck = False
        m_bAllowNameChange = False
        mbReturn = False

        ' Captions are switched from the mask wording to the variable wording by text replacement.
        Me.Text = Replace(Me.Text, "Masken", "Variablen")
        lblPrompt0.Text = Replace(lblPrompt0.Text, "Masken", "Variablen")
        lblPrompt1.Text = Replace(lblPrompt1.Text, "Masken", "Variablen")

        ' The field is capped at 20 characters but widened to the current name's length when that
        ' is longer, so an existing long name is not cut off.
        txtName.MaxLength = 20
        txtName.Width = txtName.Width * 2
        If Len(sName) > txtName.MaxLength Then txtName.MaxLength = Len(sName)
        ' txtName is not ReadOnly here, so this assignment still passes through the uppercase and
        ' blank-removal step in txtName_TextChanged.
        txtName.Text = sName
        txtBeschreibung.Text = sBeschreibung
        txtName.Enabled = False

        Me.ShowDialog()
        If mbReturn Then
            sName = txtName.Text
            sBeschreibung = txtBeschreibung.Text
        End If

        RenameVar = mbReturn
        Me.DialogResult = Windows.Forms.DialogResult.Ignore
        Me.Hide()
    End Function
    ''' <summary>
    ''' Variable mode, with ByRef results: on OK, the caller receives the edited name, the
    ''' description and the chosen type, possibly rewritten for checkbox or address variables.
    ''' </summary>
    Function GetVariablenName(ByRef sName As String, ByRef sBeschreibung As String, Optional ByRef lVarType As WDMDatenClass.VARTYPES = WDMDatenClass.VARTYPES.VAR_UNDEFINED, Optional ByVal bAllowNameChange As Boolean = True) As Boolean
        mbMaskNameCheck = False
        mbReturn = False
        m_bAllowNameChange = bAllowNameChange

        Me.Text = Replace(Me.Text, "Masken", "Variablen")
        lblPrompt0.Text = Replace(lblPrompt0.Text, "Masken", "Variablen")
        lblPrompt1.Text = Replace(lblPrompt1.Text, "Masken", "Variablen")

        txtName.MaxLength = 20
        txtName.Width = txtName.Width * 2
        If Len(sName) > txtName.MaxLength Then txtName.MaxLength = Len(sName)
        ' Read-only mode is set before the name is assigned, so txtName_TextChanged leaves the
        ' preset name exactly as passed in; read-only mode also blocks editing of both fields.
        If Not bAllowNameChange Then
            txtName.ReadOnly = True
            txtName.BackColor = Me.BackColor
            txtName.TabStop = False
            txtBeschreibung.ReadOnly = True
            txtBeschreibung.BackColor = Me.BackColor
            txtBeschreibung.TabStop = False
        End If

        txtName.Text = sName
        txtBeschreibung.Text = sBeschreibung

        ' The type frame is used only for a non-negative lVarType; otherwise help topic 129
        ' applies and the returned type comes only from whichever option is already checked.
        If lVarType >= 0 Then
            HelpProvider1.SetHelpString(Me, "130")
            frVarType.Visible = True
            frVarType.Enabled = True

            ' Each known type preselects its option and disables options it may not be changed
            ' into. Checkbox and If-condition types swap the type frame for the checkbox frame,
            ' and the address type swaps it for the address frame.
            If lVarType = WDMDatenClass.VARTYPES.VAR_TEXT_MULTILINE Then
                optVarType1.Checked = True
            ElseIf lVarType = WDMDatenClass.VARTYPES.VAR_CHECKBOX Then
                optVarType2.Checked = True
                frVarCheckbox.Visible = True
                frVarCheckbox.Enabled = True
                frVarType.Visible = False
                frVarType.Enabled = False
            ElseIf lVarType = WDMDatenClass.VARTYPES.VAR_ADRESSE Then
                optVarType0.Enabled = False
                optVarType1.Enabled = False
                optVarType2.Enabled = False
                optVarType3.Enabled = False
                ' The list entries must match the Case labels in the OK mapping below and in
                ' cmbAdressVar_SelectedIndexChanged character for character, since both select by
                ' the displayed text.
                With cmbAdressVar
                    .Add("Adressnummer")
                    .Add("Nachname")
                    .Add("Vorname")
                    .Add("Vor- u. Nachname")
                    .Add("Nach- u. Vorname")
                    .Add("Straße")
                    .Add("Ort")
                    .Add("Ortname")
                    .Add("Länderkennzeichen")
                    .Add("Akademischer Titel")
                    .Add("Adresslayout")
                    .Add("Telefon")
                    .Add("Beruf")
                    .Add("Geburtsdatum")
                    .Add("Geburtsname")
                    .Add("Geburtsort")
                    .Add("Staatsangehörigkeit")
                    .Add("PLZ")
                    .Add("Telefax")
                    .Add("Mobiltelefon")
                    .Add("Postfach-PLZ")
                    .Add("Postfach-Nr.")
                    .Add("Handelsregister-Nr.")
                    .Add("Ist im Handelsregister registriert ?")
                    .Add("Kontonummer")
                    .Add("BLZ")
                    .Add("Kontoinhaber")
                    .Add("vorsteuerabzugsfähig")
                    .Add("RS-Versicherungsscheinnummer")
                    .Add("Selbstbeteiligung")
                    .Add("Selbstbeteiligung vorhanden ?")
                    .Add("Briefanrede")
                    .Add("Anredeschlüssel")
                    .Add("EMail-Adresse")
                    .Add("Bankname")
                    .Add("Anrede des Ansprechpartners")
                    .Add("Name des Ansprechpartners")
                    .Add("Anrede")
                    .Add("Anrede Nominativ")
                    .Text = "Adressnummer"
                End With
                optVarType3.Checked = True
                frVarAdresse.Visible = True
                frVarAdresse.Enabled = True
                frVarType.Visible = False
                frVarType.Enabled = False
            ElseIf lVarType = WDMDatenClass.VARTYPES.VAR_DATUM Then
                optVarType0.Enabled = False
                optVarType1.Enabled = False
                optVarType2.Enabled = False
                optVarType3.Enabled = False
                optVarType6.Enabled = False
                optVarType4.Checked = True
            ElseIf lVarType = WDMDatenClass.VARTYPES.VAR_DATUM4 Then
                optVarType0.Enabled = False
                optVarType1.Enabled = False
                optVarType2.Enabled = False
                optVarType3.Enabled = False
                optVarType6.Enabled = False
                optVarType5.Checked = True
            ElseIf lVarType = WDMDatenClass.VARTYPES.VAR_BETRAG Then
                optVarType2.Enabled = False
                optVarType3.Enabled = False
                optVarType4.Enabled = False
                optVarType5.Enabled = False
                optVarType6.Checked = True
            ElseIf lVarType = WDMDatenClass.VARTYPES.VAR_IFBEDINGUNG Then
                optVarType7.Checked = True
                frVarCheckbox.Text = "Ja/Nein-Checkbox für Textbausteine"
                frVarCheckbox.Visible = True
                frVarCheckbox.Enabled = True
                frVarType.Visible = False
                frVarType.Enabled = False
            Else
                optVarType0.Checked = True
            End If
            ' The If-condition option appears only when the generic type frame is still active and
            ' UIVars.RA2008 is set.
            If frVarType.Enabled Then
                If UIVars.RA2008 Then
                    optVarType7.Visible = True
                End If
            End If
        Else
            HelpProvider1.SetHelpString(Me, "129")
        End If

        Me.ShowDialog()
        If mbReturn Then
            sName = txtName.Text
            sBeschreibung = txtBeschreibung.Text
            ' Maps the checked option back to a type; if none is checked, lVarType keeps the value
            ' passed in.
            If optVarType0.Checked Then
                lVarType = WDMDatenClass.VARTYPES.VAR_TEXT
            ElseIf optVarType1.Checked Then
                lVarType = WDMDatenClass.VARTYPES.VAR_TEXT_MULTILINE
            ElseIf optVarType2.Checked Then
                lVarType = WDMDatenClass.VARTYPES.VAR_CHECKBOX
            ElseIf optVarType3.Checked Then
                lVarType = WDMDatenClass.VARTYPES.VAR_ADRESSE
            ElseIf optVarType4.Checked Then
                lVarType = WDMDatenClass.VARTYPES.VAR_DATUM
            ElseIf optVarType5.Checked Then
                lVarType = WDMDatenClass.VARTYPES.VAR_DATUM4
            ElseIf optVarType6.Checked Then
                lVarType = WDMDatenClass.VARTYPES.VAR_BETRAG
            ElseIf optVarType7.Checked Then
                lVarType = WDMDatenClass.VARTYPES.VAR_IFBEDINGUNG
            End If

            ' The checkbox frame is tested first, so it wins over the address frame; choosing
            ' optCheckbox1 marks the variable with a leading "!" on its name.
            If frVarCheckbox.Enabled Then
                If optCheckbox1.Checked Then
                    sName = "!" & sName
                End If
            ElseIf frVarAdresse.Enabled Then
                ' Except for "Adressnummer", each address field returns a derived variable: a
                ' suffix is appended to the name, the description becomes "NAME: label" and the
                ' type follows the field. Example: name KLAEGER with "Straße" becomes
                ' KLAEGER.Strasse, description "KLAEGER: Straße", type VAR_TEXT; the typed
                ' description is discarded.
                Select Case cmbAdressVar.Text
                    Case "Adressnummer"
                        lVarType = WDMDatenClass.VARTYPES.VAR_ADRESSE
                    Case "Nachname"
                        sBeschreibung = sName & ": Nachname"
                        sName = sName & ".NName"
                        lVarType = WDMDatenClass.VARTYPES.VAR_TEXT
                    Case "Vorname"
                        sBeschreibung = sName & ": Vorname"
                        sName = sName & ".VName"
                        lVarType = WDMDatenClass.VARTYPES.VAR_TEXT
                    Case "Vor- u. Nachname"
                        sBeschreibung = sName & ": Vor- u. Nachname"
                        sName = sName & ".VNName"
                        lVarType = WDMDatenClass.VARTYPES.VAR_TEXT
                    Case "Nach- u. Vorname"
                        sBeschreibung = sName & ": Nach- u. Vorname"
                        sName = sName & ".NVName"
                        lVarType = WDMDatenClass.VARTYPES.VAR_TEXT
                    Case "Straße"
                        sBeschreibung = sName & ": Straße"
                        sName = sName & ".Strasse"
                        lVarType = WDMDatenClass.VARTYPES.VAR_TEXT
                    Case "Ort"
                        sBeschreibung = sName & ": Ort"
                        sName = sName & ".Ort"
                        lVarType = WDMDatenClass.VARTYPES.VAR_TEXT
                    Case "Ortname"
                        sBeschreibung = sName & ": Ortname"
                        sName = sName & ".OrtName"
                        lVarType = WDMDatenClass.VARTYPES.VAR_TEXT
                    Case "Länderkennzeichen"
                        sBeschreibung = sName & ": Länderkennzeichen"
                        sName = sName & ".LKZ"
                        lVarType = WDMDatenClass.VARTYPES.VAR_TEXT
                    Case "Akademischer Titel"
                        sBeschreibung = sName & ": Akademischer Titel"
                        sName = sName & ".AkademTitel"
                        lVarType = WDMDatenClass.VARTYPES.VAR_TEXT
                    Case "Adresslayout"
                        sBeschreibung = sName & ": Adresslayout"
                        sName = sName & ".AdressLayout"
                        lVarType = WDMDatenClass.VARTYPES.VAR_TEXT
                    Case "Telefon"
                        sBeschreibung = sName & ": Telefon"
                        sName = sName & ".Telefon"
                        lVarType = WDMDatenClass.VARTYPES.VAR_TEXT
                    Case "Beruf"
                        sBeschreibung = sName & ": Beruf"
                        sName = sName & ".Beruf"
                        lVarType = WDMDatenClass.VARTYPES.VAR_TEXT
                    Case "Geburtsdatum"
                        sBeschreibung = sName & ": Geburtsdatum"
                        sName = sName & ".Geb"
                        lVarType = WDMDatenClass.VARTYPES.VAR_TEXT
                    Case "Geburtsname"
                        sBeschreibung = sName & ": Geburtsname"
                        sName = sName & ".GebName"
                        lVarType = WDMDatenClass.VARTYPES.VAR_TEXT
                    Case "Geburtsort"
                        sBeschreibung = sName & ": Geburtsort"
                        sName = sName & ".GebOrt"
                        lVarType = WDMDatenClass.VARTYPES.VAR_TEXT
                    Case "Staatsangehörigkeit"
                        sBeschreibung = sName & ": Staatsangehörigkeit"
                        sName = sName & ".Staatsangehörigkeit"
                        lVarType = WDMDatenClass.VARTYPES.VAR_TEXT
                    Case "PLZ"
                        sBeschreibung = sName & ": PLZ"
                        sName = sName & ".PLZ"
                        lVarType = WDMDatenClass.VARTYPES.VAR_TEXT
                    Case "Telefax"
                        sBeschreibung = sName & ": Telefax"
                        sName = sName & ".Fax"
                        lVarType = WDMDatenClass.VARTYPES.VAR_TEXT
                    Case "Mobiltelefon"
                        sBeschreibung = sName & ": Mobiltelefon"
                        sName = sName & ".Mobiltelefon"
                        lVarType = WDMDatenClass.VARTYPES.VAR_TEXT
                    Case "Postfach-PLZ"
                        sBeschreibung = sName & ": Postfach-PLZ"
                        sName = sName & ".PostfachPLZ"
                        lVarType = WDMDatenClass.VARTYPES.VAR_TEXT
                    Case "Postfach-Nr."
                        sBeschreibung = sName & ": Postfach-Nr."
                        sName = sName & ".PostfachNr"
                        lVarType = WDMDatenClass.VARTYPES.VAR_TEXT
                    Case "Handelsregister-Nr."
                        sBeschreibung = sName & ": "
                        sName = sName & ".HandelRegisterNr"
                        lVarType = WDMDatenClass.VARTYPES.VAR_TEXT
                    Case "Ist im Handelsregister registriert ?"
                        sBeschreibung = sName & ": Ist im Handelsregister registriert ?"
                        sName = sName & ".IstImHandelRegister"
                        lVarType = WDMDatenClass.VARTYPES.VAR_CHECKBOX
                    Case "Kontonummer"
                        sBeschreibung = sName & ": "
                        sName = sName & ".KontoNr"
                        lVarType = WDMDatenClass.VARTYPES.VAR_TEXT
                    Case "BLZ"
                        sBeschreibung = sName & ": BLZ"
                        sName = sName & ".BLZ"
                        lVarType = WDMDatenClass.VARTYPES.VAR_TEXT
                    Case "Kontoinhaber"
                        sBeschreibung = sName & ": Kontoinhaber"
                        sName = sName & ".KontoInhaber"
                        lVarType = WDMDatenClass.VARTYPES.VAR_TEXT
                    Case "vorsteuerabzugsfähig"
                        sBeschreibung = sName & ": vorsteuerabzugsfähig"
                        sName = sName & ".Vorsteuer"
                        lVarType = WDMDatenClass.VARTYPES.VAR_CHECKBOX
                    Case "RS-Versicherungsscheinnummer"
                        sBeschreibung = sName & ": RS-Versicherungsscheinnummer"
                        sName = sName & ".VersNr"
                        lVarType = WDMDatenClass.VARTYPES.VAR_TEXT
                    Case "Selbstbeteiligung"
                        sBeschreibung = sName & ": Selbstbeteiligung"
                        sName = sName & ".Selbstbeteiligung"
                        lVarType = WDMDatenClass.VARTYPES.VAR_BETRAG
                    Case "Selbstbeteiligung vorhanden ?"
                        sBeschreibung = sName & ": Selbstbeteiligung vorhanden ?"
                        sName = sName & ".HatSelbstbeteiligung"
                        lVarType = WDMDatenClass.VARTYPES.VAR_CHECKBOX
                    Case "Briefanrede"
                        sBeschreibung = sName & ": Briefanrede"
                        sName = sName & ".Briefanrede"
                        lVarType = WDMDatenClass.VARTYPES.VAR_TEXT
                    Case "Anredeschlüssel"
                        sBeschreibung = sName & ": Anredeschlüssel"
                        sName = sName & ".AnrSchl"
                        lVarType = WDMDatenClass.VARTYPES.VAR_TEXT
                    Case "EMail-Adresse"
                        sBeschreibung = sName & ": EMail-Adresse"
                        sName = sName & ".EMail"
                        lVarType = WDMDatenClass.VARTYPES.VAR_TEXT
                    Case "Bankname"
                        sBeschreibung = sName & ": Bankname"
                        sName = sName & ".BName"
                        lVarType = WDMDatenClass.VARTYPES.VAR_TEXT
                    Case "Anrede des Ansprechpartners"
                        sBeschreibung = sName & ": Anrede des Ansprechpartners"
                        sName = sName & ".AnspAnrede"
                        lVarType = WDMDatenClass.VARTYPES.VAR_TEXT
                    Case "Name des Ansprechpartners"
                        sBeschreibung = sName & ": Name des Ansprechpartners"
                        sName = sName & ".AnspName"
                        lVarType = WDMDatenClass.VARTYPES.VAR_TEXT
                    Case "Anrede"
                        sBeschreibung = sName & ": Anrede"
                        sName = sName & ".Anrede"
                        lVarType = WDMDatenClass.VARTYPES.VAR_TEXT
                    Case "Anrede Nominativ"
                        sBeschreibung = sName & ": Anrede Nominativ"
                        sName = sName & ".AnredeNominativ"
                        lVarType = WDMDatenClass.VARTYPES.VAR_TEXT
                End Select
            End If
        End If
        GetVariablenName = mbReturn
        Me.DialogResult = Windows.Forms.DialogResult.Ignore
        Me.Hide()
    End Function

    ''' <summary>
    ''' Shows help text for the first ten address fields only; every other entry clears the label.
    ''' </summary>
    Private Sub cmbAdressVar_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbAdressVar.SelectedIndexChanged
        Select Case cmbAdressVar.Text
            Case "Adressnummer"
                lblAdrDesc.Text = "Eingabefeld für Adressnummer"
            Case "Nachname"
                lblAdrDesc.Text = "Liefert den zur Adressnummer gespeicherten Nachnamen."
            Case "Vorname"
                lblAdrDesc.Text = "Liefert den zur Adressnummer gespeicherten Vornamen."
            Case "Vor- u. Nachname"
                lblAdrDesc.Text = "Liefert den zur Adressnummer gespeicherten Namen."
            Case "Nach- u. Vorname"
                lblAdrDesc.Text = "Liefert den zur Adressnummer gespeicherten Namen (Nachname ist dem Vornamen vorangestellt)."
            Case "Straße"
                lblAdrDesc.Text = "Liefert die zur Adressnummer gespeicherte Straße."
            Case "Ort"
                lblAdrDesc.Text = "Liefert den zur Adressnummer gespeicherten Ort."
            Case "Telefon"
                lblAdrDesc.Text = "Liefert die zur Adressnummer gespeicherte Telefonnnummer."
            Case "Beruf"
                lblAdrDesc.Text = "Liefert den zur Adressnummer gespeicherten Beruf."
            Case "Geburtsdatum"
                lblAdrDesc.Text = "Liefert das zur Adressnummer gespeicherte Geburtsdatum."
            Case Else
                lblAdrDesc.Text = ""
        End Select
    End Sub

    ''' <summary>
    ''' Before the selection changes, checks whether the description still equals the part of the
    ''' combo text after ": ". If it does, that value is remembered in msOldName as auto-filled, so
    ''' it may be replaced.
    ''' </summary>
    Private Sub cmbReferate_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbReferate.GotFocus
        Dim lPos As Integer
        Dim strName As String
        lPos = InStr(cmbReferate.Text, ": ")
        If lPos > 0 Then
            strName = Trim$(Mid$(cmbReferate.Text, lPos + 2))
        Else
            strName = Nothing
        End If
        If Len(txtBeschreibung.Text) > 0 Then
            If Trim$(txtBeschreibung.Text) = strName Then
                msOldName = strName
            Else
                msOldName = Nothing
            End If
        Else
            msOldName = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Overwrites the description only when it is empty or still holds the auto-filled value.
    ''' Example: selecting "7: Team A" fills in "Team A"; text without ": " clears the description.
    ''' </summary>
    Private Sub cmbReferate_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbReferate.SelectedIndexChanged
        Dim lPos As Integer
        Dim strName As String
        If (Len(txtBeschreibung.Text) > 0 And txtBeschreibung.Text = msOldName) Or Len(txtBeschreibung.Text) = 0 Then
            lPos = InStr(cmbReferate.Text, ": ")
            If lPos > 0 Then
                strName = Trim$(Mid$(cmbReferate.Text, lPos + 2))
                txtBeschreibung.Text = strName
            Else
                txtBeschreibung.Text = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' RA_Keys maps the keystroke to an OK or Cancel meaning. OK runs the OK handler only while its
    ''' button is enabled. A plain Enter inside an XPTextBox is turned into Tab to move to the next
    ''' field.
    ''' </summary>
    Private Sub frmUIGetMSKName_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case (New common.ramain.RAclsRAKeys).RA_Keys(False, e)
            Case MsgBoxResult.Ok
                e.Handled = True
                If XpsAbschluss1.ButtonOKEnabled Then
                    XpsAbschluss1_ButtonOKClick(sender, New System.EventArgs)
                End If
            Case MsgBoxResult.Cancel
                e.Handled = True
                XpsAbschluss1_ButtonAbbruchClick(sender, New System.EventArgs)
            Case Else
                If e.KeyCode = Keys.Enter And Not e.Shift And Not e.Control And Not e.Alt And TypeOf Me.ActiveControl Is galvolin.ui.XPTextBox Then
                    e.Handled = True
                    SendKeys.Send("{TAB}")
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Hiding a form shown with ShowDialog ends the modal loop, so the waiting entry method resumes
    ''' and reads mbReturn.
    ''' </summary>
    Private Sub XpsAbschluss1_ButtonOKClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonOKClick
        If OwnValidate() Then
            mbReturn = True
            Me.Hide()
        End If
    End Sub

    Private Sub XpsAbschluss1_ButtonAbbruchClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonAbbruchClick
        mbReturn = False
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Swallows the Enter character that follows the KeyDown handling, so no newline or beep
    ''' reaches the text box.
    ''' </summary>
    Private Sub frmUIGetMSKName_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        If e.KeyChar = Chr(Keys.Enter) And TypeOf Me.ActiveControl Is galvolin.ui.XPTextBox Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Character 1 is the Ctrl+A control code; it selects the whole description, and marking it
    ''' handled stops the default beep.
    ''' </summary>
    Private Sub txtBeschreibung_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtBeschreibung.KeyPress
        If e.KeyChar = Convert.ToChar(1) Then
            With txtBeschreibung
                .SelectionStart = 0
                .SelectionLength = Len(.Text)
                e.Handled = True
            End With
        End If
    End Sub

    ''' <summary>
    ''' The OK button needs both fields filled while the name row is visible, but only the
    ''' description when the name row is hidden.
    ''' </summary>
    Private Sub txtBeschreibung_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBeschreibung.TextChanged
        If txtName.Visible Then
            XpsAbschluss1.ButtonOKEnabled = Len(txtName.Text) > 0 And Len(txtBeschreibung.Text) > 0
        Else
            XpsAbschluss1.ButtonOKEnabled = Len(txtBeschreibung.Text) > 0
        End If
    End Sub

    ''' <summary>
    ''' Read-only name boxes are left as they are. Otherwise the text is uppercased and stripped of
    ''' blanks, and in mask mode also filtered, before the caret is put back at its old index.
    ''' </summary>
    Private Sub txtName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtName.TextChanged
        Dim lPos As Integer
        Dim sBez As String

        If Not txtName.ReadOnly Then
            With txtName
                lPos = .SelectionStart
                .Text = UCase$(.Text)
                .Text = Replace(.Text, " ", "") ' keine Blanks erlaubt
                If mbMaskNameCheck Then
                    ' Walks from the end so each removal does not shift characters not yet
                    ' checked. Example: "ab c!" becomes "AB C!", then "ABC!", then "ABC".
                    For i As Integer = Len(.Text) To 1 Step -1
                        sBez = Mid(.Text, i, 1)
                        If (sBez < "0" Or sBez > "9") And _
                            (sBez < "A" Or sBez > "Z") And _
                            sBez <> "Ä" And sBez <> "Ö" And sBez <> "Ü" And _
                            sBez <> "_" And sBez <> "-" Then
                            .Text = Strings.Left(.Text, i - 1) & Mid(.Text, i + 1)
                        End If
                    Next
                End If
                .SelectionStart = lPos
            End With
            XpsAbschluss1.ButtonOKEnabled = Len(txtName.Text) > 0 And Len(txtBeschreibung.Text) > 0
        End If
    End Sub

    ''' <summary>
    ''' Sends F1 so the help provider opens the topic currently set for the form.
    ''' </summary>
    Private Sub XpToolBar1_ButtonHilfeClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpToolBar1.ButtonHilfeClick
        SendKeys.Send("{F1}")
    End Sub

    ''' <summary>
    ''' Runs only from the OK path.
    ''' </summary>
    Private Function OwnValidate() As Boolean
        Dim sError As String = Nothing
        If m_bAllowNameChange Then
            ' IsValid starts as the function's own not-yet-set result, which is False, so a
            ' subscriber has to set it True. With no subscriber, OK never closes the dialog in
            ' this mode.
            Dim oArgs As New ValidateVarEventArgs(txtName.Text, txtBeschreibung.Text, OwnValidate, sError)
            RaiseEvent OnValidateVar(Me, oArgs)
            OwnValidate = oArgs.IsValid
            sError = oArgs.ErrorMsg
            If OwnValidate = False Then
                ' A non-empty message is shown, and focus returns to the name box when it can take
                ' focus.
                If Len(sError) Then MsgBox(sError, vbInformation)
                With txtName
                    If .Enabled And .Visible Then .Focus()
                End With
            End If
        Else
            OwnValidate = True
        End If
    End Function

End Class
