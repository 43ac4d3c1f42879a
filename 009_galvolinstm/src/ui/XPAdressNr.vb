' Implements a text box that accepts either an address number or a name search and turns it into a
' validated address number. Leaving the box, Enter or Tab runs UserControl_ExitFocus, which sorts
' the text into empty, search text or number (the Sperren field). Numbers are checked and, when
' bAdresselesen is set, loaded into mAdresse through AdressenClass. Search text goes through
' performSuche and lesenamdatei into colDatenEX, one hit is taken directly, and several hits fill
' a grid shown modally in frmGrid. The grid's commit handlers store the choice in m_AdressInfo,
' and OnAuswahlDialogClosed writes it back into Text and sets the status code m_AdressNummerOk
' that AdressNummerOk, IsOk and the AuswahlErfolgt event rely on.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports galvolin.common.ramain
Imports galvolin.dat.DL
Imports galvolin.ui
Imports galvolin.ui.TEXT

Namespace ui
<ToolboxBitmapAttribute(GetType(ResUIAkten), "XPAdressNr")> _
<Description("SELVOLIO NET AdressenTextBox")> _
Public Class XPAdressNr
    Inherits XPTextBox

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Win32 SendMessage import; LeftPadding uses it to send EM_SETMARGINS straight to the edit
    ''' window handle.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="SendMessage", CharSet:=CharSet.Auto)> _
    Public Shared Function SendMessage(ByVal hWnd As HandleRef, ByVal msg As Int32, ByVal wParam As Int32, ByVal lParam As Int32) As IntPtr
    End Function

    ''' <summary>
    ''' Created on first use in UserControl_ExitFocus and reused afterwards; WithEvents is what
    ''' connects its Before/AfterCommitSelection events to the handlers below.
    ''' </summary>
    Friend WithEvents m_gridForm As frmGrid

    ''' <summary>
    ''' Touch number pad popup; the constructor sets its three button captions and binds it to this
    ''' control.
    ''' </summary>
    Private WithEvents numPad As NumPadTouchPopUp

#End Region

#Region "public events"

    ''' <summary>
    ''' Raised with AuswahlWirdGeöffnet right before the selection dialog is shown and with
    ''' AuswahlWirdGeschlossen right after it closes.
    ''' </summary>
    <Category("galvolin.ui")> _
    Public Event StatusInformation(ByRef lStatus As EnumStatusADR)
    ''' <summary>
    ''' Raised with False from the key press handler for every key other than Enter, Tab and the
    ''' null character.
    ''' </summary>
    <Category("galvolin.ui")> _
    Public Event ButtonZurueckEnabled(ByRef lbEnabled As Boolean)

    ''' <summary>
    ''' Raised from the TextChanged handler, so it only fires when FireTextChangedEvent lets the
    ''' base class raise TextChanged.
    ''' </summary>
    <Category("galvolin.ui")> _
    Public Event Change()

    ''' <summary>
    ''' Raised through raise_auswahl_erfolgt, which drops the event when the text equals the text of
    ''' the previous raise.
    ''' </summary>
    <Category("galvolin.ui")> _
    Public Event AuswahlErfolgt()

    ''' <summary>
    ''' Raised from OnTextChanged on the first text change after AuswahlErfolgt was raised for a
    ''' non-empty text.
    ''' </summary>
    <Category("galvolin.ui")> _
    Public Event AuswahlLeer()

    ''' <summary>
    ''' The handler receives the selected pool address and must write the number of the imported
    ''' copy into NewAdressNr; that number then replaces the selection.
    ''' </summary>
    <Category("galvolin.ui")> _
    Public Event ImportDatenpoolAdresse(ByVal SourceAdressNr As Integer, ByVal SourcePoolPath As String, ByRef NewAdressNr As Integer)

#End Region

    ''' <summary>
    ''' Values passed with StatusInformation to tell the host whether the selection dialog is
    ''' opening or closing.
    ''' </summary>
    Public Enum EnumStatusADR
        AuswahlWirdGeöffnet = 1
        AuswahlWirdGeschlossen
    End Enum

    ''' <summary>
    ''' Chooses what happens when the user picks an address that belongs to a different data pool;
    ''' Default_Renamed is treated like None.
    ''' </summary>
    Public Enum DatenpoolAdrSelectedModeEnum
        None = 0
        Default_Renamed = 1
        ImportAdresseUsingAltA
        ImportAdresseUsingEvent
    End Enum

    ''' <summary>
    ''' Last value sent as the left text margin; the setter of LeftPadding keeps it and the window
    ''' in step.
    ''' </summary>
    Private _left_padding As Integer
    ''' <summary>
    ''' Win32 edit-control message that sets the inner text margins of the box.
    ''' </summary>
    Private Const EM_SETMARGINS As Integer = &HD3

    ''' <summary>
    ''' The padding is applied here rather than in the constructor because the margin message needs
    ''' the window handle that exists once the control is created.
    ''' </summary>
    Protected Overrides Sub OnCreateControl()
        MyBase.OnCreateControl()

        ' Gives the text a 2 pixel gap from the left border.
        Me.LeftPadding = 2
    End Sub

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property LeftPadding() As Integer
        Get
            Return _left_padding
        End Get

        Set(ByVal Value As Integer)
            _left_padding = Value

            ' wParam 3 selects both the left and the right margin; lParam carries the left margin
            ' in its low word and the right margin in its high word, so a value of 2 gives left 2
            ' and right 0.
            XPAdressNr.SendMessage(New HandleRef(Me, MyBase.Handle), EM_SETMARGINS, 3, _left_padding)
        End Set
    End Property

    Public Sub New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        initCtrl()

        ' The pad is built once per control; setting Control to Me routes its input into this text
        ' box.
        numPad = New NumPadTouchPopUp
        numPad.VB0_Text = "¥"
        numPad.VR0_Text = "0-9"
        numPad.VR1_Text = "A-Z"
        numPad.Control = Me

    End Sub

    ''' <summary>
    ''' Creates the address access object and an empty selection holder, and extends the inherited
    ''' context menu with a separator and an operating-hint entry; it relies on the base class
    ''' already providing ContextMenuStrip.
    ''' </summary>
    Protected Sub initCtrl()
        'Private property Adresse wird erst bei Bedarf instanziiert
        'Ziel ist es, die der Aufruf im Designer zu vermeiden, da der Aufruf der
        'Constructor des Adress-Objekts das gesamte Framework lädt
        'und enorm langsam ist

        m_AdressenClass = New AdressenClass
        ' Starts empty so IndexAnsprechpartner and the dialog code can read it before any
        ' selection is made.
        m_AdressInfo = New AdressInfoClass

        Me.ContextMenuStrip.Items.Add("-")

        ' Clicking this entry runs cm_info_click, which shows the usage hint.
        Dim cm_info As New ToolStripMenuItem("Bedienhinweis", My.Resources.selvolio20, AddressOf cm_info_click)
        Me.ContextMenuStrip.Items.Add(cm_info)
    End Sub
    ''' <summary>
    ''' Folds Default_Renamed into None so the commit handlers only have to tell None from the two
    ''' import modes; with the default property value, choosing a foreign pool address is therefore
    ''' refused.
    ''' </summary>
    Private Function DatenpoolAdrSelectedModeInternal() As DatenpoolAdrSelectedModeEnum

        Dim datenpoolAdrSelectedMode = m_datenpoolAdrSelectedMode

        If (datenpoolAdrSelectedMode = XPAdressNr.DatenpoolAdrSelectedModeEnum.Default_Renamed) Then
            datenpoolAdrSelectedMode = XPAdressNr.DatenpoolAdrSelectedModeEnum.None
        End If

        Return datenpoolAdrSelectedMode

    End Function

    ''' <summary>
    ''' True when the text contains a 'z' and starts with a positive number: "123z" gives Val 123
    ''' and returns True, while "z" alone gives Val 0 and returns False.
    ''' </summary>
    Public Function yIstTemporaereAdresse() As Boolean

        Return InStr(Me.Text, "z") > 0 And Val(Me.Text) > 0

    End Function

    ''' <summary>
    ''' Returns the message left by the last run of AdressNummerOk or UserControl_ExitFocus; both
    ''' reset it to empty before checking.
    ''' </summary>
    Public Function AdresseFehlertext() As String
        AdresseFehlertext = m_AdresseFehlerText
    End Function

    ''' <summary>
    ''' Contact person index of the last committed grid selection, or 0 when no selection holder
    ''' exists.
    ''' </summary>
    Public Overloads Function IndexAnsprechpartner() As Integer

        If m_AdressInfo Is Nothing Then
            Return 0
        Else
            Return m_AdressInfo.IndexAnsprechpartner
        End If

    End Function

#Region "normal ui properties"

    ''' <summary>
    ''' Loaded address record; Adr creates it on first read outside design mode and GetAdresse fills
    ''' it for a validated number.
    ''' </summary>
    Private mAdresse As Adresse = Nothing
    Private m_AdressInfo As AdressInfoClass
    ''' <summary>
    ''' Set by AfterCommitSelection and read, then reset to False, by OnAuswahlDialogClosed; it
    ''' separates a confirmed choice from a closed or cancelled dialog.
    ''' </summary>
    Private m_selectionCommitted As Boolean

    ''' <summary>
    ''' In design mode the getter returns Nothing instead of creating an Adresse, so the designer
    ''' does not load the address framework.
    ''' </summary>
    <Category("galvolin.ui")> _
    <DefaultValue(CType(Nothing, Object))> _
    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property Adr() As Adresse
        Get
            If Not MyBase.DesignMode Then
                If mAdresse Is Nothing Then
                    mAdresse = New Adresse
                End If
            End If
            Return mAdresse
        End Get
        Set(ByVal Value As Adresse)
            mAdresse = Value
        End Set
    End Property

    ''' <summary>
    ''' Backing field for DatenpoolAdrSelectedMode; starts as Default_Renamed, which the commit
    ''' handlers treat like None.
    ''' </summary>
    Dim m_datenpoolAdrSelectedMode As DatenpoolAdrSelectedModeEnum = DatenpoolAdrSelectedModeEnum.Default_Renamed
    <Category("galvolin.ui")> _
    <DefaultValue(DatenpoolAdrSelectedModeEnum.Default_Renamed)> _
    Public Property DatenpoolAdrSelectedMode() As DatenpoolAdrSelectedModeEnum
        Get
            Return m_datenpoolAdrSelectedMode
        End Get
        Set(ByVal value As DatenpoolAdrSelectedModeEnum)
            m_datenpoolAdrSelectedMode = value
        End Set
    End Property

    '--------------------------------------------------------------------
    ' Zulässigkeit von Adressnummern mit mehr als 5 Stellen
    '--------------------------------------------------------------------
    <Category("galvolin.ui")> _
    <DefaultValue(False)> _
    Public Property AdrNrSechsstelligzulaessig() As Boolean
        Get
            ' Plain read of the stored flag.
            AdrNrSechsstelligzulaessig = m_AdrNrSechsstelligzulaessig
        End Get
        Set(ByVal Value As Boolean)
            m_AdrNrSechsstelligzulaessig = Value
        End Set
    End Property

    ''' <summary>
    ''' Copied into AdressenClass.GetrennteAusgabedesNamens before each GetAdresse call, so it
    ''' affects how the loaded name is returned.
    ''' </summary>
    Dim m_GetrennteAusgabedesNamens As Boolean = False
    <Category("galvolin.ui")> _
    <DefaultValue(False)> _
    Public WriteOnly Property bGetrennteAusgabedesNamens() As Boolean
        Set(ByVal Value As Boolean)
            m_GetrennteAusgabedesNamens = Value
        End Set
    End Property

    ''' <summary>
    ''' Passes straight through to the address access object; reads give False and writes are
    ''' dropped while that object does not exist.
    ''' </summary>
    <Category("galvolin.ui")> _
    <DefaultValue(False)> _
    Public Property AnsprechpartnerBeruecksichtigen() As Boolean
        Get
            If Not m_AdressenClass Is Nothing Then
                AnsprechpartnerBeruecksichtigen = m_AdressenClass.bAnsprechpartnerBeruecksichtigen
            Else
                AnsprechpartnerBeruecksichtigen = False
            End If
        End Get
        Set(ByVal Nr As Boolean)
            If Not m_AdressenClass Is Nothing Then
                m_AdressenClass.bAnsprechpartnerBeruecksichtigen = Nr
            End If
        End Set
    End Property

    ''' <summary>
    ''' Default value constant for AdressNummer.
    ''' </summary>
    Const m_def_AdressNummer As Short = 0

    ''' <summary>
    ''' True once mAdresse holds the record for the current text; the TextChanged handler clears it
    ''' so the next validation reads the address again.
    ''' </summary>
    Dim _Adresseschongelesen As Boolean

    ''' <summary>
    ''' Getter derives the number from the current text instead of the stored field: digits only
    ''' (plus 'z' when temporary addresses are allowed) are parsed, negatives turned positive,
    ''' anything unparsable gives 0. Text "42" returns 42; text "12345678" parses but is above
    ''' m_def_MaxAdressnummer, so the stored m_AdressNummer is returned; text "Meier" or empty
    ''' returns 0.
    ''' </summary>
    <Category("galvolin.ui")> _
    <DefaultValue(0)> _
    Public Property AdressNummer() As Integer
        Get
            Dim AdressNummerLoc As Integer
            AdressNummerLoc = m_AdressNummer
            If Not bEnthältBuchstaben(Me.Text) Then
                Try
                    If Integer.Parse(Me.Text) <= m_def_MaxAdressnummer Then
                        AdressNummerLoc = Integer.Parse(Me.Text)
                    End If
                    If AdressNummerLoc < 0 Then AdressNummerLoc = 0 - AdressNummerLoc
                    ' Inside a Get, assigning to the property name sets the return value; it does
                    ' not call the setter.
                    AdressNummer = AdressNummerLoc
                Catch
                    AdressNummer = 0
                End Try
            Else
                AdressNummer = 0
            End If
        End Get
        Set(ByVal Nr As Integer)
            ' Writes are ignored while m_SucheGestartet is True, which is the case while Enter,
            ' Tab or leaving the control runs UserControl_ExitFocus.
            If Not m_SucheGestartet Then
                m_AdressNummer = Nr
                If m_AdressNummer > 0 Then
                    ' A positive number replaces the text and marks the entry valid; 0 or a
                    ' negative value clears the text and marks it invalid.
                    Me.Text = m_AdressNummer
                    ' Temporary addresses get their trailing 'z' back, so 42 is shown as "42z".
                    If m_bIstTemporaereAdresse Then
                        Me.Text = Me.Text & "z"
                    End If
                    m_AdressNummerOk = 1
                Else
                    Me.Text = String.Empty
                End If
                If m_AdressNummer = 0 Then
                    m_AdressNummerOk = 0
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Default status constant; status codes are 0 invalid, 1 valid number, 2 search text pending,
    ''' 3 dialog closed without a selection.
    ''' </summary>
    Const m_def_AdressNummerOk As Short = 0
    <Category("galvolin.ui")> _
    <DefaultValue(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    <Browsable(False)> _
    <Obsolete("" & vbCrLf & _
              "Bitte benutzen Sie 'IsOk' um die Eingabe entsprechend der Properties und Daten zu überprüfen." & vbCrLf & _
              "Sie können aber auch direkt 'AdressFehlerNummer' und 'AdressFehlerText' nutzen.")> _
    Public Property AdressNummerOk() As Byte
        Get
            ' Re-checks the current text on every read and returns the status code, setting
            ' m_AdresseFehlerText for a rejection; any runtime error jumps to the label at the
            ' end, which records "Adressnummer falsch" and returns 0.
            On Error GoTo ErrAdressNummerOk
            'AENDERUNG-------28.10.2015------------------------
            m_AdresseFehlerText = String.Empty
            '=========================8<---------------------
            If m_AdressNummerOk <> 3 Then
                If Me.Text = "0" Then
                    Me.Text = ""
                End If
                If Len(Me.Text) > 0 Then
                    ' Text becomes search text when it has no leading number (except "0z") or
                    ' contains characters other than digits; "Meier" and "12a" are search text,
                    ' "123" is a number.
                    If Val(Me.Text) = 0 And Me.Text <> "0z" Or bEnthältBuchstaben(Me.Text) = True Then
                        'Wenn Adressnummer nicht numerisch, Adress-FTS finden.
                        Sperren = 1
                    Else
                        Sperren = 2
                    End If
                Else
                    Sperren = 0
                End If
            Else
                m_AdresseFehlerText = "Es wurde keine Adresse gewählt."
                AdressNummerOk = m_AdressNummerOk
                Exit Property
            End If

            ' Sperren 0 is empty input, 1 is search text and 2 is a number; the status follows
            ' from that.
            Select Case Sperren
                Case 0
                    ' Empty input is only valid when KeineAdressNummerZulaessig is set; otherwise
                    ' it fails with "Adressnummer fehlt".
                    m_AdressNummerOk = 1
                    If Not m_KeineAdressNummerZulaessig Then
                        'AENDERUNG-------28.10.2015------------------------
                        m_AdresseFehlerText = "Adressnummer fehlt"
                        '=========================8<---------------------
                        m_AdressNummerOk = 0
                    End If
                Case 1
                    m_AdressNummerOk = 2
                Case 2
                    m_AdressNummerOk = 1
                    If m_TemporaereAdresseZulaessig Then
                        ' InStr is 1-based, so 'z' is accepted only when its position equals the
                        ' text length, i.e. it is the last character: "12z3" is rejected.
                        Dim it As Integer = InStr(Me.Text, "z")
                        If it <> Len(Me.Text) And it > 0 Then
                            'AENDERUNG-------28.10.2015------------------------
                            m_AdresseFehlerText = "'z' nur am Ende zulässig"
                            '=========================8<---------------------
                            m_AdressNummerOk = 0
                        End If
                    End If
                    If Not m_RAMICADRZulassen Then
                        ' Numbers from 100000 to 199999 are refused unless RAMICADRZulassen is
                        ' set; "150000" fails here, "200000" passes this check.
                        If Math.Abs(Val(Me.Text)) > 99999 And Math.Abs(Val(Me.Text)) < 200000 Then
                            'AENDERUNG-------28.10.2015------------------------
                            m_AdresseFehlerText = "Adressnummer falsch"
                            '=========================8<---------------------
                            m_AdressNummerOk = 0
                        End If
                    End If
                    ' Numbers above 9999999, the largest that fits the seven digits allowed while
                    ' typing, are rejected.
                    If Math.Abs(Val(Me.Text)) > m_def_MaxAdressnummer Then
                        'AENDERUNG-------28.10.2015------------------------
                        m_AdresseFehlerText = "Adressnummer falsch"
                        '=========================8<---------------------
                        m_AdressNummerOk = 0
                    Else
                        m_AdressNummer = Integer.Parse(Me.Text)
                        If m_AdressNummer < 0 Then m_AdressNummer = 0 - m_AdressNummer
                    End If

                    If m_adresselesen Then
                        If m_AdressNummer > 0 Then
                            ' A mismatch between the number and the loaded record forces a new
                            ' read even if the text did not change.
                            If mAdresse Is Nothing OrElse m_AdressNummer.ToString() <> mAdresse.Nr Then _Adresseschongelesen = False

                            If Not _Adresseschongelesen Then
                                m_AdressenClass.GetrennteAusgabedesNamens = m_GetrennteAusgabedesNamens
                                m_AdressenClass.GetAdresse(Me.Text, mAdresse, "", "", True, True)
                            End If
                            ' Marked as loaded so repeated reads of AdressNummerOk for the same
                            ' text do not hit the data source again.
                            _Adresseschongelesen = True
                            ' A read that returns a record with a different number means no
                            ' address exists under this number.
                            If Val(mAdresse.Nr) <> m_AdressNummer Then
                                'AENDERUNG-------28.10.2015------------------------
                                m_AdresseFehlerText = "Adresse nicht angelegt"
                                '=========================8<---------------------
                                m_AdressNummerOk = 0
                            End If
                        End If
                    End If
            End Select

            ' Only reached on the normal path; the error path leaves the return value at its
            ' default of 0.
            AdressNummerOk = m_AdressNummerOk

            Exit Property

ErrAdressNummerOk:
            'AENDERUNG-------28.10.2015------------------------
            m_AdresseFehlerText = "Adressnummer falsch"
            '=========================8<---------------------
            m_AdressNummerOk = 0
        End Get
        Set(ByVal ok As Byte)
            ' Stores a status code directly without validating it.
            m_AdressNummerOk = ok
        End Set
    End Property

    <Category("galvolin.ui")> _
        <DefaultValue(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property IsOk() As Boolean
        Get
            ' Reading IsOk runs the full AdressNummerOk check, including loading the address when
            ' bAdresselesen is set; only status 1 counts as valid.
            Return (Me.AdressNummerOk = 1)
        End Get
    End Property

    ''' <summary>
    ''' When True, a trailing 'z' is accepted as a digit by bEnthältBuchstaben and by the key
    ''' filter.
    ''' </summary>
    Dim m_TemporaereAdresseZulaessig As Boolean
    <Category("galvolin.ui")> _
    <DefaultValue(False)> _
    Public WriteOnly Property bTemporaereAdresseZulaessig() As Boolean
        Set(ByVal Nr As Boolean)
            ' Write-only; the flag is read only inside this control.
            m_TemporaereAdresseZulaessig = Nr
        End Set
    End Property

    ''' <summary>
    ''' When True, an empty box counts as valid instead of failing with "Adressnummer fehlt".
    ''' </summary>
    <Category("galvolin.ui")> _
    Public Property KeineAdressNummerZulaessig() As Boolean
        Get
            KeineAdressNummerZulaessig = m_KeineAdressNummerZulaessig
        End Get
        Set(ByVal Nr As Boolean)
            m_KeineAdressNummerZulaessig = Nr
        End Set
    End Property

    ''' <summary>
    ''' Kept for compatibility: always reads False and ignores writes.
    ''' </summary>
    <Category("galvolin.ui")> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <DefaultValue(False)> _
        <Browsable(False)> _
        <Obsolete("Veraltet. Bitte benutzen Sie direkt den Font. Dieser hat eine Erweiterung SetBold. Diese Eigenschaft wird bald entfernt.")> _
    Public Property FontBold() As Boolean
        Get
            Return False
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property

    ''' <summary>
    ''' Kept for compatibility: always reads 0 and ignores writes.
    ''' </summary>
    <Category("galvolin.ui")> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <DefaultValue(0)> _
        <Browsable(False)> _
        <Obsolete("Veraltet. Bitte benutzen Sie direkt den Font. Diese Eigenschaft wird bald entfernt.")> _
    Public Property FontSize() As Single
        Get
            Return 0
        End Get
        Set(ByVal Value As Single)
        End Set
    End Property

    ''' <summary>
    ''' Caption handed to the Alt+A dialog and to the Alt+A based pool import.
    ''' </summary>
    <Category("galvolin.ui")> _
    <DefaultValue("")> _
    Public Property alt_a_Caption() As String
        Get
            alt_a_Caption = m_alt_a_Caption
        End Get
        Set(ByVal Value As String)
            m_alt_a_Caption = Value
        End Set
    End Property

    ''' <summary>
    ''' When True, the Alt+A key combination is not handled by this control.
    ''' </summary>
    <Category("galvolin.ui")> _
    <DefaultValue(False)> _
    Public Property kein_alt_a() As Boolean
        Get
            kein_alt_a = m_kein_alt_a
        End Get
        Set(ByVal Value As Boolean)
            m_kein_alt_a = Value
        End Set
    End Property

    ''' <summary>
    ''' Selects the data pool that searches and lookups use; the setter also pushes the resulting
    ''' path into the address access object.
    ''' </summary>
    <Category("galvolin.ui")> _
    <DefaultValue("")> _
    Public Property andererpoolpath() As String
        Get
            Return m_AndererPoolpath
        End Get
        Set(ByVal Nr As String)
            ' A rooted path is kept as given, a bare folder name is placed under the runtime data
            ' path, and a relative path containing a backslash is discarded; "Pool2" becomes the
            ' data path combined with "Pool2", while "sub\Pool2" becomes empty.
            If String.IsNullOrEmpty(Nr) Then
                m_AndererPoolpath = ""
            Else
                If IO.Path.IsPathRooted(Nr) Then
                    ' Fully qualified path is given, we can eventually check it on existence
                    m_AndererPoolpath = Nr
                Else
                    If Not Nr.Contains("\") Then
                        ' Valid relative path and no fully qualified path
                        m_AndererPoolpath = IO.Path.Combine(RARuntime.Instance.RAPlatz.sDatPath, Nr)
                    Else
                        ' Path is relative and contains '\' - not allowed. Leave it as it is (empty)
                        m_AndererPoolpath = ""
                    End If
                End If
            End If

            ' An empty result falls back to the default pool path, so setting "" switches back to
            ' the standard pool.
            If Not String.IsNullOrEmpty(m_AndererPoolpath) Then
                m_PoolPath = m_AndererPoolpath
            Else
                m_PoolPath = modmain_adressen.RAPLATZ.sPoolPath
            End If

            ' Requires m_AdressenClass, which initCtrl creates in the constructor.
            m_AdressenClass.AdressDLL_NeuerDatenPath = m_PoolPath

        End Set
    End Property

    ''' <summary>
    ''' When True, validated numbers are also read into mAdresse through GetAdresse.
    ''' </summary>
    <Category("galvolin.ui")> _
    <DefaultValue(False)> _
    Public Property bAdresselesen() As Boolean
        Get
            bAdresselesen = m_adresselesen
        End Get
        Set(ByVal Value As Boolean)
            m_adresselesen = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the text only when it was last classified as search text (Sperren 1); in every other
    ''' state it returns an empty string.
    ''' </summary>
    <Category("galvolin.ui")> _
    <DefaultValue(False)> _
    Public Property AdressName() As String
        Get
            m_AdressName = String.Empty
            If Sperren = 1 Then
                m_AdressName = Me.Text
            End If
            AdressName = m_AdressName
        End Get
        Set(ByVal Value As String)
            ' Setting a name writes it into the box and marks the text as a number (Sperren 2), so
            ' a following read of AdressName returns empty until the text is classified again.
            m_AdressName = Value
            Me.Text = m_AdressName
            Sperren = 2

        End Set
    End Property

    ''' <summary>
    ''' Allows numbers from 100000 to 199999, which AdressNummerOk otherwise rejects.
    ''' </summary>
    <Category("galvolin.ui")> _
    <DefaultValue(False)> _
    Public Property RAMICADRZulassen() As Boolean
        Get
            RAMICADRZulassen = m_RAMICADRZulassen
        End Get
        Set(ByVal Nr As Boolean)
            m_RAMICADRZulassen = Nr
        End Set
    End Property

    ''' <summary>
    ''' Inverse alias of ShowSearchResults: True here means no search and no results window on
    ''' leaving.
    ''' </summary>
    <Category("galvolin.ui")> _
        <DefaultValue(False)> _
        <Obsolete("Bitte benutzen Sie die Eigenschaft 'ShowSearchResults'). Beachten Sie bitte dabei, dass die Logik umgekehrt ist.")> _
        <Description("Gibt zurück oder legt fest, KeinGridbeiLostfocus.")> _
        Public Property KeinGridbeiLostfocus() As Boolean
        Get
            Return (Not _showSearchResults)
        End Get
        Set(ByVal value As Boolean)
            _showSearchResults = Not value
        End Set
    End Property


    ''' <summary>
    ''' When False, search text is classified on leaving but no search is started and no results
    ''' window appears.
    ''' </summary>
    Private _showSearchResults As Boolean = True
    <Category("galvolin.ui")> _
    <DefaultValue(True)> _
    <Description("Gibt zurück oder legt fest, ob im Zweifel der eingegebene Text gesucht werden soll. Das Ergebnis der Suche wird dann in einem Ergebnisfenster angezeigt.")> _
    Public Property ShowSearchResults() As Boolean
        Get
            Return _showSearchResults
        End Get
        Set(ByVal value As Boolean)
            _showSearchResults = value
        End Set
    End Property

    ''' <summary>
    ''' When True, leaving the box by any means other than Enter clears the text instead of
    ''' evaluating it.
    ''' </summary>
    <Category("galvolin.ui")> _
    <DefaultValue(False)> _
    Public Property JustKeyEnterConfirms() As Boolean
        Get
            Return _just_key_enter_confirms
        End Get
        Set(ByVal value As Boolean)
            _just_key_enter_confirms = value
        End Set
    End Property

    Const m_def_WelcherAdressbereich As Short = 0
    Const m_def_AdrNrSechsstelligzulaessig As Boolean = False
    Const m_def_KeineAdressNummerZulaessig As Boolean = False
    ''' <summary>
    ''' Seven digits, matching the MaxLength set while typing a number.
    ''' </summary>
    Const m_def_MaxAdressnummerLength As Integer = 7
    ''' <summary>
    ''' Upper bound for a valid address number, used by AdressNummer, AdressNummerOk and
    ''' OnAuswahlDialogClosed.
    ''' </summary>
    Const m_def_MaxAdressnummer As Integer = 9999999
    Const DATAKEY_BASEVALUE As Short = 1

    ''' <summary>
    ''' Last value given to or read from AdressName.
    ''' </summary>
    Dim m_AdressName As String = String.Empty
    Dim m_AndererPoolpath As String = String.Empty
    ''' <summary>
    ''' Only read by the AdressNummer setter, where it adds the trailing 'z'.
    ''' </summary>
    Dim m_bIstTemporaereAdresse As Boolean = False
    Dim m_WelcherAdressbereich As Byte = m_def_WelcherAdressbereich
    Dim m_kein_alt_a As Boolean = False
    Dim m_alt_a_Caption As String = String.Empty
    Dim m_AdrNrSechsstelligzulaessig As Boolean = m_def_AdrNrSechsstelligzulaessig
    Dim m_RAMICADRZulassen As Boolean = False
    ''' <summary>
    ''' Number of hits of the last search; 0 triggers the "Keine Adresse gefunden" row, 1 takes the
    ''' hit directly, more open the dialog.
    ''' </summary>
    Dim m_anzahlgefunden As Integer
    Dim m_AdressNummer As Integer = 0
    ''' <summary>
    ''' Shared status code: 0 invalid, 1 valid number, 2 search pending, 3 dialog closed without a
    ''' choice.
    ''' </summary>
    Dim m_AdressNummerOk As Byte = 0
    Dim m_KeineAdressNummerZulaessig As Boolean = False ' Kein Überprüfung auf Adressnummer inkl. "keine Adressnummer eingegeben"
    Dim m_AdresseFehlerText As String = String.Empty
    Dim m_PoolPath As String
    ''' <summary>
    ''' True while listeErneutAnzeigen shows the list, so UserControl_ExitFocus does not start
    ''' another evaluation.
    ''' </summary>
    Dim m_ListeWirdAngezeigt As Boolean
    ''' <summary>
    ''' Grid row selected when the dialog opens; performSuche sets it to 1, the second row.
    ''' </summary>
    Dim m_LetzteRowInListe As Integer
    Dim initialSortColumnIndex As Integer
    ''' <summary>
    ''' -1 means the sort column has not yet been read from the settings; afterwards it remembers
    ''' the column the user last sorted by.
    ''' </summary>
    Dim lastSortColumnIndex As Integer = -1
    Dim m_SortColumnDirection As System.Windows.Forms.SortOrder = SortOrder.Ascending
    ''' <summary>
    ''' Blocks the AdressNummer setter while Enter, Tab or leaving the box evaluates the input.
    ''' </summary>
    Dim m_SucheGestartet As Boolean
    ''' <summary>
    ''' Search text of the last search; shown, shortened, in the dialog caption.
    ''' </summary>
    Dim m_lastSearchpattern As String
    Dim m_AdressenClass As AdressenClass
    ''' <summary>
    ''' Input class shared by the key filter, UserControl_ExitFocus, AdressNummerOk and AdressName:
    ''' 0 empty, 1 search text, 2 number.
    ''' </summary>
    Dim Sperren As Byte
    Dim _just_key_enter_confirms As Boolean = False
    ''' <summary>
    ''' Set only when Enter triggered the evaluation; the next key press resets it.
    ''' </summary>
    Dim _key_enter_pressed As Boolean = False

    ''' <summary>
    ''' The base OnTextChanged, which raises TextChanged and so runs tbEingabe_TextChanged, is only
    ''' called while this is True.
    ''' </summary>
    Public FireTextChangedEvent As Boolean

#End Region

#Region "internal properties"

    ''' <summary>
    ''' Backing field for bAdresselesen.
    ''' </summary>
    Dim m_adresselesen As Boolean = False

#End Region


    ''' <summary>
    ''' Lays out the result grid in one of two forms: a compact eight-column list when runtime entry
    ''' 260 contains "AOCX", otherwise eighteen columns in exactly the order
    ''' PopulateAuswahlDialogListe adds its values. It also sets the default sort column and
    ''' restores saved column sizes.
    ''' </summary>
    Private Sub InitialisiereGrid(ByRef grid As XPGrid)

        grid.ColumnCount = 8

        'spalten-captions setzen
        gridCaption(grid, 0, "Adressnr", 55, DataGridViewContentAlignment.MiddleRight)
        ' Integer values make the number column sort numerically rather than as text.
        grid.Columns(0).ValueType = GetType(Integer)


        ' Column 1 of the compact list shows the place when entry 111 contains "O", the street
        ' when it contains "S", and the postcode otherwise.
        If RARuntime.Instance.RADat(260).Contains("AOCX") Then
            ' Für Adress-OCX die vereinfachte Liste

            If RARuntime.Instance.RADat(111).Contains("O") Then
                gridCaption(grid, 1, "ORT", 85)
            Else
                If RARuntime.Instance.RADat(111).Contains("S") Then
                    gridCaption(grid, 1, "Straße", 100)
                Else
                    gridCaption(grid, 1, "PLZ", 38)
                End If
            End If
            gridCaption(grid, 2, "K1", 22, DataGridViewContentAlignment.MiddleCenter)
            gridCaption(grid, 3, "K2", 22, DataGridViewContentAlignment.MiddleCenter)
            gridCaption(grid, 4, "K3", 22, DataGridViewContentAlignment.MiddleCenter)
            gridCaption(grid, 5, "Pool", 150)
            If RARuntime.Instance.RADat(246).Contains("W") Then
                ' Spezialfall für eine Steuerkanzlei, dort Spaltenbreite fixieren
                grid.Columns(5).Width = 50
            Else
                If Not RARuntime.Instance.RADat(111).Contains("A") Then
                    grid.Columns(5).Visible = False
                End If
            End If


            gridCaption(grid, 6, "Name, Telefon, Fax", 200)
            ' The name, phone and fax column is the fallback sort column for the compact list.
            initialSortColumnIndex = 6

            grid.Columns(7).Visible = False

        Else
            'Anzahl Spalten korrigieren
            grid.ColumnCount = 18

            gridCaption(grid, 1, "Pool", 35)
            If Not RARuntime.Instance.RADat(111).Contains("A") Then
                grid.Columns(1).Visible = False
            End If

            gridCaption(grid, 2, "Name", 115)
            ' In the full layout the surname column is the fallback sort column.
            initialSortColumnIndex = 2

            gridCaption(grid, 3, "Vorname", 90)
            gridCaption(grid, 4, "PLZ", 38)
            gridCaption(grid, 5, "Ort", 85)
            gridCaption(grid, 6, "Straße", 100)
            gridCaption(grid, 7, "K1", 22, DataGridViewContentAlignment.MiddleCenter)
            gridCaption(grid, 8, "K2", 22, DataGridViewContentAlignment.MiddleCenter)
            gridCaption(grid, 9, "K3", 22, DataGridViewContentAlignment.MiddleCenter)
            gridCaption(grid, 10, "Adresszusatz", 90)
            gridCaption(grid, 11, "Telefon 1", 80)
            gridCaption(grid, 12, "Telefax", 80)
            gridCaption(grid, 13, "Telefon 2", 80)
            gridCaption(grid, 14, "Mobil", 80)
            gridCaption(grid, 15, "geb.", 63, DataGridViewContentAlignment.MiddleCenter)
            gridCaption(grid, 16, "Mail", 80)

            ' Hidden column holding the long pool name, the eighteenth value added for each hit.
            gridCaption(grid, 17, "Pool", 150)
            grid.Columns(17).Visible = False

        End If

        ' Each layout has its own settings key, so column widths saved for one layout never apply
        ' to the other.
        If InStr(RARuntime.Instance.RADat(260), "AOCX") > 0 Then
            stm_akten_ui_info_ini.LeseGroesse("Adressen", grid)
        Else
            stm_akten_ui_info_ini.LeseGroesse("AdressenNeu", grid)
        End If

    End Sub

    ''' <summary>
    ''' The column Name set here is what GetColumnIndex later finds by case-insensitive comparison.
    ''' </summary>
    Private Sub gridCaption(ByRef grid As XPGrid, ByVal col As Integer, ByVal name As String, ByVal width As Integer, Optional ByVal align As DataGridViewContentAlignment = DataGridViewContentAlignment.MiddleLeft)
        grid.Columns(col).Name = name
        grid.Columns(col).Width = width
        grid.Columns(col).DefaultCellStyle.Alignment = align
    End Sub

    ''' <summary>
    ''' Shows the result dialog modally below the control and then evaluates the outcome. The sort
    ''' order is restored from the settings on the first call only; later calls reuse the column
    ''' chosen in the previous dialog.
    ''' </summary>
    Private Sub DisplayAuswahlDialog(ByRef gridForm As frmGrid)

        Dim grid As XPGrid

        RaiseEvent StatusInformation(EnumStatusADR.AuswahlWirdGeöffnet)

        Me.Enabled = True
        Me.Focus()

        grid = gridForm.XpGrid1

        If (lastSortColumnIndex = -1) Then

            lastSortColumnIndex = stm_akten_ui_info_ini.GridSortColumnIndex("Adressen")
            If (stm_akten_ui_info_ini.GridSortDescending("Adressen") = True) Then
                m_SortColumnDirection = SortOrder.Descending
            Else
                m_SortColumnDirection = SortOrder.Ascending
            End If

            ' Stored indexes of 0 or below, or past the last column, fall back to the layout
            ' default: with 18 columns a stored 20 becomes 2.
            If (lastSortColumnIndex <= 0 OrElse lastSortColumnIndex >= grid.ColumnCount) Then
                lastSortColumnIndex = initialSortColumnIndex
            End If

        End If

        If (m_SortColumnDirection = SortOrder.Ascending) Then
            grid.Sort(grid.Columns(lastSortColumnIndex), ComponentModel.ListSortDirection.Ascending)
        ElseIf (m_SortColumnDirection = SortOrder.Descending) Then
            grid.Sort(grid.Columns(lastSortColumnIndex), ComponentModel.ListSortDirection.Descending)
        End If

        SetGridFormListSelection(grid)
        SetGridFormCaption(gridForm, m_lastSearchpattern)

        ' Clears the previous choice, so a dialog closed without selecting cannot pick up an older
        ' address.
        m_AdressInfo.Reset()

        gridForm.Width = 600

        ' Opens directly under the text box by converting its lower-left corner to screen
        ' coordinates.
        gridForm.Location = Me.PointToScreen(New Point(0, Me.Height))
        gridForm.mnuAbgelegte.Visible = False

        gridForm.ShowDialog()

        RaiseEvent StatusInformation(EnumStatusADR.AuswahlWirdGeschlossen)

        ' Runs after ShowDialog returns, so the commit handlers have already stored any selection.
        OnAuswahlDialogClosed(grid)

    End Sub

    ''' <summary>
    ''' Rebuilds the grid from the stored search data and shows the dialog again. In both modes a
    ''' failing statement is skipped and execution continues with the next one.
    ''' </summary>
    Private Sub listeErneutAnzeigen(ByRef gridForm As frmGrid)

        Dim grdAuswahl As XPGrid = gridForm.XpGrid1

        ' Makes UserControl_ExitFocus return early while the list is on screen.
        m_ListeWirdAngezeigt = True

        If stm_akten_ui_info_ini.IsInDebugMode Then
            On Error GoTo ErrHandler
        Else
            ' Nur wenn wir nicht im Debug-Mode sind, dürfen Fehler unterdrückt werden.
            On Error Resume Next
        End If

        InitialisiereGrid(grdAuswahl)
        PopulateAuswahlDialogListe(grdAuswahl)
        DisplayAuswahlDialog(gridForm)

        m_ListeWirdAngezeigt = False

        Exit Sub

ErrHandler:
        Resume Next
    End Sub

    ''' <summary>
    ''' Uses the shared default background when enabled and the light control colour when disabled,
    ''' matching the Enabled setter.
    ''' </summary>
    Private Sub adrfarbe()

        If Me.Enabled Then
            Me.BackColor = galvolin.stm.Contracts.DefaultBackcolor
        Else
            Me.BackColor = System.Drawing.SystemColors.ControlLight
        End If

    End Sub

    ''' <summary>
    ''' Builds the address info for the selected grid row and returns a fresh empty info when
    ''' nothing is selected or no data is present, so the result is never Nothing.
    ''' </summary>
    Private Function GetGridSelectedAdressInfo(ByRef gridForm As frmGrid) As AdressInfoClass

        Dim gridAdressInfo As New AdressInfoClass
        Dim grid As XPGrid = gridForm.XpGrid1

        If grid.SelectedRows.Count > 0 Then
            Dim row As Integer = gridForm.GetSelectedRowIndex()

            If InStr(RARuntime.Instance.RADat(260), "AOCX") > 0 Then
                gridAdressInfo.AdressNummer = Convert.ToInt32(grid.Rows(row).Cells(0))
                gridAdressInfo.Poolpath = grid.Rows(row).Cells(6).ToString
            Else
                If Not Me.colDatenEX Is Nothing Then
                    ' Row Tag holds the 1-based position in colDatenEX set by
                    ' PopulateAuswahlDialogListe, so the right record is found even after the user
                    ' re-sorts; Tag 1 maps to item 0.
                    Dim index As Integer = DirectCast(grid.Rows(row).Tag, Integer) - 1
                    If index >= 0 Then
                        Dim adrInfo As clsAdrInfo = Me.colDatenEX.Item(index)

                        gridAdressInfo = New AdressInfoClass()
                        gridAdressInfo.AdressNummer = adrInfo.lAdressnummer
                        gridAdressInfo.Poolpath = adrInfo.sDatenpoolbezeichnung_lang
                        ' A non-numeric contact person index is stored as 0.
                        If IsNumeric(adrInfo.sIndexAnsprechpartner) Then
                            gridAdressInfo.IndexAnsprechpartner = Convert.ToInt32(adrInfo.sIndexAnsprechpartner)
                        Else
                            gridAdressInfo.IndexAnsprechpartner = 0
                        End If
                    End If
                End If
            End If
        End If

        Return gridAdressInfo

    End Function

    ''' <summary>
    ''' Set while DoCompleteAdressSuche runs; UserControl_ExitFocus then returns once and clears it,
    ''' which stops a nested focus change from starting a second search.
    ''' </summary>
    Dim noresize As Boolean
    Dim gridanzeige As Boolean
    ''' <summary>
    ''' Prepares the search text and runs the surname search, which fills colDatenEX. When entry 283
    ''' contains the listed flag, all trailing '*' are removed first.
    ''' </summary>
    Private Sub lesenamdatei(ByRef adresssuch As String)

        Dim pro(11) As Integer

        If stm_akten_ui_info_ini.IsInDebugMode Then
            On Error GoTo ErrHandler
        Else
            ' Nur wenn wir nicht im Debug-Mode sind, dürfen Fehler unterdrückt werden.
            On Error Resume Next
        End If

        'AENDERUNG-------07.10.2013------------------------
        '=========================8<---------------------

        If Not String.IsNullOrEmpty(adresssuch) Then
            If RARuntime.Instance.RADat(283).Contains("TFS45145X") Then
                If adresssuch.EndsWith("*") Then
                    adresssuch = adresssuch.TrimEnd("*".ToCharArray())
                End If
            Else
                If InStr(1, adresssuch, "*") = adresssuch.Length - 1 AndAlso adresssuch.Length > 1 Then
                    adresssuch = adresssuch.Substring(0, adresssuch.Length - 1)
                End If
            End If
        End If


        Dim adrsuch As String = adresssuch

        ' "Surname, Forename" is rewritten into field syntax: "Meier, Hans" becomes
        ' "[NACHNAME=Meier[VORNAME=Hans"; without a space after the comma only the prefix is
        ' added.
        If InStr(adrsuch, ",") Then
            adrsuch = Replace("[NACHNAME=" & adrsuch, ", ", "[VORNAME=")
        End If

        ' In the compact "AOCX" mode no search is run here and colDatenEX is left as it is.
        If InStr(RARuntime.Instance.RADat(260), "AOCX") > 0 Then
            Exit Sub
        End If

        'alle Daten für Nachname lesen, Ergebnis wird im Kollektionsvariable colDatenEX zurückgegeben.
        If Not m_AdressenClass.AdressDLL_SucheNachnamenEx(adrsuch, colDatenEX) Then Exit Sub
        '-----------------------------------------------

        Exit Sub

ErrHandler:
        Resume Next
    End Sub

    Dim zeit As Integer
    ''' <summary>
    ''' Tab-separated result lines used by the compact "AOCX" grid.
    ''' </summary>
    Dim dicdaten As List(Of String)
    ''' <summary>
    ''' Result records of the last surname search; grid rows point back into it through their Tag.
    ''' </summary>
    Dim colDatenEX As colSuchNachnamenEx

    ''' <summary>
    ''' Refills the grid from the last search result, tags each row with its 1-based record position
    ''' and colours rows: a reddish tone for addresses from another pool, light blue for contact
    ''' persons in the current pool.
    ''' </summary>
    Private Sub PopulateAuswahlDialogListe(ByRef grid As XPGrid)
        Dim Zeile As String
        Dim tomZeile As String
        Dim suchzeit As Integer
        Dim zeit As Integer

        If stm_akten_ui_info_ini.IsInDebugMode Then
            On Error GoTo ErrHandler
        Else
            ' Nur wenn wir nicht im Debug-Mode sind, dürfen Fehler unterdrückt werden.
            On Error Resume Next
        End If

        grid.SuspendLayout()
        ' Clearing first keeps the row index equal to the record index while rows are added, which
        ' the colouring by grid.Rows(zeit) depends on.
        grid.Rows.Clear()

        m_anzahlgefunden = 0

        If RARuntime.Instance.RADat(260).Contains("AOCX") Then
            For zeit = 0 To dicdaten.Count - 1
                Zeile = dicdaten.Item(zeit)
                suchzeit = -1
                While Zeile.IndexOf(vbTab, suchzeit + 1) > 0
                    suchzeit = Zeile.IndexOf(vbTab, suchzeit)
                End While
                tomZeile = Zeile.Substring(0, suchzeit - 1)

                grid.Rows.Add(tomZeile)
                grid.Rows(grid.RowCount - 1).Tag = 1 + zeit

                'Dieser Part werkelt falsch, sobald die Position der Spalte geändert wird
                If Not Me.colDatenEX.Item(zeit).bAktuellerDatenpool Then
                    grid.Rows(zeit).DefaultCellStyle.BackColor = System.Drawing.Color.FromArgb(255, 128, 128)
                Else
                    If Me.colDatenEX.Item(zeit).bAnsprechpartner Then
                        grid.Rows(zeit).DefaultCellStyle.BackColor = System.Drawing.Color.FromArgb(218, 236, 254)
                    End If
                End If
            Next
        Else
            For zeit = 0 To Me.colDatenEX.Count - 1
                Dim adrInfo As clsAdrInfo = Me.colDatenEX.Item(zeit)

                ' Eighteen values, one per column created by InitialisiereGrid in the full layout.
                grid.Rows.Add(adrInfo.lAdressnummer, _
                              adrInfo.sDatenpoolbezeichnung, _
                              adrInfo.sNachname, _
                              adrInfo.sVorname, _
                              adrInfo.sPostleitzahl, _
                              adrInfo.sOrt, _
                              adrInfo.sStraße, _
                              adrInfo.sSelektionskennzeichen, _
                              adrInfo.sKennzeichen2, _
                              adrInfo.sKennzeichen3, _
                              adrInfo.sAdresszusatz, _
                              adrInfo.sTelefon1, _
                              adrInfo.sTelefax, _
                              adrInfo.sTelefon2, _
                              adrInfo.sMobil, _
                              adrInfo.sGebDat, _
                              adrInfo.sEMail, _
                              adrInfo.sDatenpoolbezeichnung_lang)


                'Spaltensortierung ist zulässig --> Datenzugriff auf die einzelnen Zellen muss geändert werden.
                grid.Rows(grid.RowCount - 1).Tag = 1 + zeit
                If Not adrInfo.bAktuellerDatenpool Then
                    grid.Rows(zeit).DefaultCellStyle.BackColor = System.Drawing.Color.FromArgb(255, 128, 128)
                Else
                    If adrInfo.bAnsprechpartner Then
                        grid.Rows(zeit).DefaultCellStyle.BackColor = System.Drawing.Color.FromArgb(218, 236, 254)
                    End If
                End If

                adrInfo = Nothing
            Next
        End If

        ' The hit count is taken from the grid rows actually added.
        m_anzahlgefunden = grid.RowCount

        grid.ResumeLayout()

        Exit Sub

ErrHandler:
        Resume Next
    End Sub
    ''' <summary>
    ''' Turns the dialog outcome into text and status: a committed positive number is written into
    ''' the box with status 1, a closed dialog without a choice clears the text with status 3, and
    ''' anything else gives status 0. It also remembers the sort column and direction for the next
    ''' dialog.
    ''' </summary>
    Private Sub OnAuswahlDialogClosed(ByVal grid As XPGrid)
        'AENDERUNG-------07.11.2014------------------------
        'included in:
        'AKTENNR.OCX
        'AKTENNR.OCX 33.2
        'CHKADR.OCX
        'MANDNR.OCX
        'PASSNR.OCX
        '=========================8<---------------------

        If stm_akten_ui_info_ini.IsInDebugMode Then
            On Error GoTo ErrHandler
        Else
            ' Nur wenn wir nicht im Debug-Mode sind, dürfen Fehler unterdrückt werden.
            On Error Resume Next
        End If

        ' Remembered so DisplayAuswahlDialog can reapply the same sort next time.
        lastSortColumnIndex = grid.SortedColumn.Index()
        m_SortColumnDirection = grid.SortOrder

        If stm_akten_ui_info_ini.IsInDebugMode Then
            On Error GoTo ErrHandler
        Else
            ' Nur wenn wir nicht im Debug-Mode sind, dürfen Fehler unterdrückt werden.
            On Error Resume Next
        End If

        If (Not m_selectionCommitted) Or (m_AdressInfo Is Nothing) Then
            ' Setting Text to Nothing leaves the box empty.
            Me.Text = Nothing
        Else
            If m_AdressInfo.AdressNummer > 0 Then
                Me.Text = m_AdressInfo.AdressNummer.ToString()
            Else
                Me.Text = Nothing
            End If
        End If

        ' Val of the new text: empty text is 0, a committed number falls into 1 to 9999999.
        Select Case Val(Me.Text)

            Case 0
                If Val(Me.Text) = 0 And Not m_selectionCommitted Then
                    If Len(Me.Text) = 0 Then
                        ' Status 3 lets AdressNummerOk report "Es wurde keine Adresse gewählt."
                        ' without re-checking the empty box.
                        m_AdressNummerOk = 3
                    Else
                        m_AdressNummerOk = 0
                    End If
                    raise_auswahl_erfolgt()
                Else
                    m_AdressNummerOk = 0
                End If
            Case 1 To m_def_MaxAdressnummer
                m_AdressNummerOk = 1
            Case Else
                m_AdressNummerOk = 0
        End Select

        ' Reset so the next dialog starts without a committed choice.
        m_selectionCommitted = False

        Exit Sub

ErrHandler:
        Resume Next
    End Sub


    ''' <summary>
    ''' Text at the last AuswahlErfolgt; OnTextChanged resets it to empty on every change.
    ''' </summary>
    Dim old_text As String
    ''' <summary>
    ''' Raises AuswahlErfolgt only when the text differs from the text at the previous raise, so
    ''' repeated Enter on "42" raises once. VB compares Nothing and "" as equal, so an empty box
    ''' after a reset does not raise.
    ''' </summary>
    Private Sub raise_auswahl_erfolgt()
        If old_text = Me.Text Then
            Return
        Else
            old_text = Me.Text
        End If

        RaiseEvent AuswahlErfolgt()
    End Sub

    ''' <summary>
    ''' Selection read in BeforeCommitSelection and reused by AfterCommitSelection for the same
    ''' commit.
    ''' </summary>
    Dim selAddressinfo As AdressInfoClass

#Region "Grid Dialog Events"

    ''' <summary>
    ''' Finishes a confirmed grid choice: an address from another pool is imported through Alt+A or
    ''' the ImportDatenpoolAdresse event and replaced by the number of the imported copy. In any
    ''' other mode newAdresseNr stays 0, which OnAuswahlDialogClosed treats as invalid.
    ''' </summary>
    Private Sub m_gridForm_AfterCommitSelection() Handles m_gridForm.AfterCommitSelection
        Dim newAdresseNr As Integer
        Dim message As String
        Dim number As Integer
        Dim source As String

        On Error GoTo ErrHandler

        ' Only reached without a preceding BeforeCommitSelection; then the row is read here.
        If selAddressinfo Is Nothing Then
            selAddressinfo = New AdressInfoClass
            selAddressinfo = GetGridSelectedAdressInfo(m_gridForm)
        End If

        If selAddressinfo.IsDatenPoolAdresse() Then

            Select Case Me.DatenpoolAdrSelectedModeInternal()

                Case DatenpoolAdrSelectedModeEnum.ImportAdresseUsingAltA

                    stm_akten_ui_info_ini.ImportDatenPoolAdresseUsingAlta(selAddressinfo, Me.alt_a_Caption, newAdresseNr)

                Case DatenpoolAdrSelectedModeEnum.ImportAdresseUsingEvent

                    RaiseEvent ImportDatenpoolAdresse(selAddressinfo.AdressNummer, selAddressinfo.Poolpath, newAdresseNr)

                Case Else

            End Select

            ' Keeps only the new number, so pool path and contact index of the source address are
            ' dropped.
            selAddressinfo.Reset()
            selAddressinfo.AdressNummer = newAdresseNr

        End If

        ' Stored for OnAuswahlDialogClosed, which runs after the dialog closes.
        m_AdressInfo = selAddressinfo
        m_selectionCommitted = True

        Exit Sub

' Any error shows a message box and leaves the selection uncommitted.
ErrHandler:
        message = Err.Description
        number = Err.Number
        source = Err.Source
        MsgBox("Operation aborted." & vbCrLf & vbCrLf & _
            "Application error message : " & vbCrLf & _
            "Error (" & Err.Number & ") (0x" & Err.Number.ToString("X8") & ") " & " : " & message & vbCrLf & _
            "Error Stack Information : " & vbCrLf & vbCrLf & _
            "Project Name : (Aktennrocx)" & vbCrLf & _
            "Module Name : (AdrControl)" & vbCrLf & _
            "Routine Name : (m_gridFormEvents_AfterCommitSelection)" & vbCrLf & _
            source, MsgBoxStyle.Exclamation)

    End Sub

    ''' <summary>
    ''' Reads the selected row and vetoes the commit for an address from another pool unless one of
    ''' the two import modes is active; with None or the default mode the user gets a notice and the
    ''' dialog stays open.
    ''' </summary>
    Private Sub m_gridForm_BeforeCommitSelection(ByRef Cancel As Boolean) Handles m_gridForm.BeforeCommitSelection
        Dim message As String
        Dim number As Integer
        Dim source As String

        On Error GoTo ErrHandler

        selAddressinfo = GetGridSelectedAdressInfo(m_gridForm)

        If selAddressinfo Is Nothing Then
            Cancel = True
            Return
        End If

        If selAddressinfo.IsDatenPoolAdresse() Then

            Dim suppressMessage As Boolean

            Select Case Me.DatenpoolAdrSelectedModeInternal()
                Case DatenpoolAdrSelectedModeEnum.None
                    suppressMessage = False
                Case DatenpoolAdrSelectedModeEnum.ImportAdresseUsingAltA, _
                     DatenpoolAdrSelectedModeEnum.ImportAdresseUsingEvent
                    suppressMessage = True
                Case Else
                    suppressMessage = False
            End Select

            If (Not suppressMessage) Then
                MsgBox("Adressen können nur in dem Datenpool aufgerufen werden, in dem sie gespeichert sind.", MsgBoxStyle.Information, "Information")
                Cancel = True
            End If

        End If

        Exit Sub

ErrHandler:
        message = Err.Description
        number = Err.Number
        source = Err.Source
        MsgBox("Operation aborted." & vbCrLf & vbCrLf & _
            "Application error message : " & vbCrLf & _
            "Error (" & Err.Number & ") (0x" & Err.Number.ToString("X8") & ") " & " : " & message & vbCrLf & _
            "Error Stack Information : " & vbCrLf & vbCrLf & _
            "Project Name : (Aktennrocx)" & vbCrLf & _
            "Module Name : (AdrControl)" & vbCrLf & _
            "Routine Name : (m_gridFormEvents_BeforeCommitSelection)" & vbCrLf & _
            source, MsgBoxStyle.Exclamation)

    End Sub

#End Region

    ''' <summary>
    ''' Central evaluation when input is finished, called from the Enter/Tab key path, OnLeave and
    ''' ZeigeGrid. It classifies the text, starts the search for search text and parses and
    ''' optionally loads a number. In both error modes a failing statement is skipped and execution
    ''' continues with the next one.
    ''' </summary>
    Private Sub UserControl_ExitFocus()
        If stm_akten_ui_info_ini.IsInDebugMode Then
            On Error GoTo ErrHandler
        Else
            ' Nur wenn wir nicht im Debug-Mode sind, dürfen Fehler unterdrückt werden.
            On Error Resume Next
        End If

        ' With JustKeyEnterConfirms, leaving by anything but Enter discards the input without
        ' evaluation.
        If _just_key_enter_confirms And (Not _key_enter_pressed) Then
            Text = ""
            Return
        Else
            ' A call arriving while DoCompleteAdressSuche is running is swallowed once, and the
            ' flag is cleared.
            If gridanzeige Then
                gridanzeige = False
                Exit Sub
            End If

            If m_ListeWirdAngezeigt Then
                Exit Sub
            End If

            'AENDERUNG-------28.10.2015------------------------
            m_AdresseFehlerText = String.Empty
            '=========================8<---------------------
            If Me.Enabled = True Then
                ' A lone "0" counts as empty input.
                If Me.Text = "0" Then
                    Me.Text = ""
                End If
                If Not String.IsNullOrEmpty(Me.Text) Then
                    ' Search text goes to case 1, digits (with an allowed trailing 'z') to case 2.
                    If Me.IsAdressSucheErforderlich() Then
                        ' Ausscheidung per Vergleichsoperator, bestimmte Zeichen oder Strings
                        Sperren = 1
                    Else
                        Sperren = 2
                    End If
                Else
                    Sperren = 0
                End If

                ' The grid form is created once and reused for every later search.
                If m_gridForm Is Nothing Then
                    m_gridForm = New frmGrid()
                End If

                Select Case Sperren

                    Case 1
                        ' Adressen unscharf suchen und VERGLEICHSANTEILE ('*' oder '°') entfernen.
                        ' Adressen mit TAB und Adressnamen(mit und ohne Wildcards) auf
                        ' ungültige Zeichen prüfen.
                        If _showSearchResults = True Then
                            ' Search text with ShowSearchResults off leaves the status unchanged
                            ' and starts no search.
                            DoCompleteAdressSuche(m_gridForm)
                        End If
                        Exit Sub
                    Case 2
                        m_AdressNummerOk = 1
                        ' Negative input is stored as its absolute value.
                        m_AdressNummer = Integer.Parse(Me.Text)
                        If m_AdressNummer < 0 Then m_AdressNummer = 0 - m_AdressNummer

                        If m_adresselesen Then
                            If m_AdressNummer > 0 Then
                                ' The address is read only once per text; tbEingabe_TextChanged
                                ' clears the flag when the text changes.
                                If Not _Adresseschongelesen Then
                                    _Adresseschongelesen = True
                                    m_AdressenClass.GetrennteAusgabedesNamens = m_GetrennteAusgabedesNamens
                                    m_AdressenClass.GetAdresse(Me.Text, mAdresse, "", "", True, True)
                                End If
                            End If
                        End If

                        Exit Sub
                End Select
            End If
        End If

        Exit Sub

ErrHandler:
        Resume Next
    End Sub

    ''' <summary>
    ''' Runs on every text change: the base handler and thus TextChanged run only when
    ''' FireTextChangedEvent is True, but AuswahlLeer and the reset of old_text happen regardless.
    ''' </summary>
    Protected Overrides Sub OnTextChanged(ByVal e As System.EventArgs)

        If FireTextChangedEvent Then
            MyBase.OnTextChanged(e)
        End If

        ' Raised on the first change after a non-empty selection was reported; with old_text
        ' reset, the next selection is reported again even with the same number.
        If Not String.IsNullOrEmpty(old_text) Then
            RaiseEvent AuswahlLeer()
        End If
        old_text = ""
    End Sub

    ''' <summary>
    ''' Runs the search for the current text and acts on the number of hits: one current-pool hit is
    ''' written into the box with status 1, several fill and show the selection dialog. Errors are
    ''' raised again with this routine's name and the error line added to the source.
    ''' </summary>
    Private Sub DoCompleteAdressSuche(ByRef gridForm As frmGrid)

        On Error GoTo ErrHandler

        Dim gridCtrl As XPGrid = gridForm.XpGrid1
        Dim message As String
        Dim number As Integer
        Dim source As String

        ' Makes UserControl_ExitFocus ignore nested calls until the search and dialog have
        ' finished.
        Me.gridanzeige = True
        ' Status 2 stays in place when no hit or a single foreign-pool hit is found.
        m_AdressNummerOk = 2

        stm_akten_ui_info_ini.gyAktenanzeige = 10

        InitialisiereGrid(gridCtrl)

        PerformAdressSuche()

        If RARuntime.Instance.RADat(260).Contains("AOCX") Then
            m_anzahlgefunden = dicdaten.Count
        Else
            m_anzahlgefunden = colDatenEX.Count
        End If

        'Eintragen nur wenn mehrere Adressen gefunden

        If m_anzahlgefunden > 1 Then
            PopulateAuswahlDialogListe(gridCtrl)
        End If

        Dim selectedInfo As New AdressInfoClass

        If m_anzahlgefunden = 1 Then
            If RARuntime.Instance.RADat(260).Contains("AOCX") Then
                Dim zeile As String = dicdaten.Item(0)
                Dim suchzeit As Integer = -1
                While zeile.IndexOf(vbTab, suchzeit + 1) > 0
                    suchzeit = zeile.IndexOf(vbTab, suchzeit)
                End While
                ' The fields before the last tab hold the number in field 0 and the pool path in
                ' field 6.
                Dim elemente As String() = zeile.Substring(0, suchzeit - 1).Split(vbTab)

                selectedInfo.AdressNummer = elemente(0)
                selectedInfo.Poolpath = (elemente(6))
            Else
                If Not Me.colDatenEX Is Nothing Then
                    selectedInfo = New AdressInfoClass
                    selectedInfo.AdressNummer = Me.colDatenEX.Item(0).lAdressnummer
                    selectedInfo.Poolpath = Me.colDatenEX.Item(0).sDatenpoolbezeichnung_lang

                    If IsNumeric(Me.colDatenEX.Item(0).sIndexAnsprechpartner) Then
                        selectedInfo.IndexAnsprechpartner = Convert.ToInt32(Me.colDatenEX.Item(0).sIndexAnsprechpartner)
                    Else
                        selectedInfo.IndexAnsprechpartner = 0
                    End If
                End If
            End If
        Else
            selectedInfo = GetGridSelectedAdressInfo(gridForm)
            gridCtrl.Rows(0).Selected = True
        End If


        ' A single hit from another pool is not applied directly; the text and status 2 are left
        ' as they are.
        If selectedInfo.IsDatenPoolAdresse() = False Then
            If m_anzahlgefunden = 1 Then
                Me.Text = selectedInfo.AdressNummer.ToString()
                m_AdressNummerOk = 1
            End If

        End If

        If m_anzahlgefunden > 1 Then
            DisplayAuswahlDialog(gridForm)
        End If
        ' Cleared after the dialog has returned, so later focus changes are evaluated again.
        Me.gridanzeige = False



        Exit Sub

ErrHandler:
        message = Err.Description
        number = Err.Number
        source = Err.Source

        source = "Aktennrocx.AdrControl.DoCompleteAdressSuche" & CStr(IIf(Erl() <> 0, " on line " & Erl(), "")) & vbCrLf & source

        Err.Raise(number, source, message)
    End Sub


    ''' <summary>
    ''' Records the search text for the dialog caption, sets the row to select in the list and runs
    ''' the search.
    ''' </summary>
    Private Sub performSuche()

        m_LetzteRowInListe = 1 ' Anzeige Rückwärtssuche

        m_lastSearchpattern = Me.Text

        lesenamdatei(m_lastSearchpattern)

    End Sub


    Private Sub PerformAdressSuche()
        performSuche()
    End Sub

    ''' <summary>
    ''' Decides if the text needs a name search: "Meier" (no leading number) and "12a" (contains a
    ''' letter) do, "123" and "0z" do not.
    ''' </summary>
    Private Function IsAdressSucheErforderlich() As Boolean

        Dim lsEingabe As String
        Dim liRet As Boolean

        lsEingabe = Me.Text

        'AENDERUNG-------07.02.2014------------------------
        ' Bei Val(lsEingabe) = 0 ohne Test, ob vorhandene Zeichen > 0 zulassen, fehlermeldung der ungültigen Adressnummer
        If (Val(lsEingabe) = 0 And (lsEingabe <> "0z")) Then
            liRet = True
        ElseIf bEnthältBuchstaben(lsEingabe) Then
            liRet = True
        Else
            liRet = False
        End If

        Return liRet

    End Function
    ''' <summary>
    ''' True when any character is outside 0 to 9, except 'z' while temporary addresses are allowed;
    ''' "-5" counts as containing letters because of the minus sign, and an empty string returns
    ''' False.
    ''' </summary>
    Private Function bEnthältBuchstaben(ByVal lsEingabe As String) As Boolean

        Dim i As Integer
        Dim ascCode As Integer

        For i = 1 To Len(lsEingabe)
            ascCode = Asc(Mid(lsEingabe, i, 1))


            If (ascCode < Asc("0") Or ascCode > Asc("9")) _
            And Not (ascCode = Asc("z") And m_TemporaereAdresseZulaessig) Then
                bEnthältBuchstaben = True
                Exit Function
            End If
        Next i

        bEnthältBuchstaben = False

    End Function

    ''' <summary>
    ''' Forces the search and results window on for one evaluation and then restores the caller's
    ''' ShowSearchResults setting.
    ''' </summary>
    Public Function ZeigeGrid() As Boolean

        Dim showSearchResultsOriginal As Boolean

        showSearchResultsOriginal = _showSearchResults
        _showSearchResults = True

        Call UserControl_ExitFocus()

        _showSearchResults = showSearchResultsOriginal

    End Function

    ''' <summary>
    ''' When nothing was found, puts "Keine Adresse gefunden" into the name column (column 0 if that
    ''' column is missing) and then selects row m_LetzteRowInListe.
    ''' </summary>
    Private Sub SetGridFormListSelection(ByRef grid As XPGrid)
        Dim nameColumnIndex As Integer

        If grid.RowCount = 0 AndAlso m_anzahlgefunden = 0 Then
            Dim suchspalte As String
            If InStr(RARuntime.Instance.RADat(260), "AOCX") > 0 Then
                suchspalte = "Name, Telefon, Fax"
            Else
                suchspalte = "Name"
            End If
            nameColumnIndex = GetColumnIndex(grid, suchspalte)
            If nameColumnIndex <= 0 Then
                nameColumnIndex = 0
            End If
            grid.Rows(0).Cells(nameColumnIndex).Value = "Keine Adresse gefunden"
        End If
        grid.Rows(m_LetzteRowInListe).Selected = True

    End Sub

    ''' <summary>
    ''' Case-insensitive search of the column names set by gridCaption; returns -1 when none
    ''' matches.
    ''' </summary>
    Private Function GetColumnIndex(ByRef grid As XPGrid, ByVal strColumnName As String) As Integer
        Dim i As Integer

        For i = 0 To grid.ColumnCount - 1
            If StrComp(grid.Columns(i).Name, strColumnName, vbTextCompare) = 0 Then
                GetColumnIndex = i
                Exit Function
            End If
        Next i

        GetColumnIndex = -1

    End Function

    ''' <summary>
    ''' Texts longer than five characters are cut: "Müllermann" is shown as "Mülle...".
    ''' </summary>
    Private Sub SetGridFormCaption(ByRef gridForm As frmGrid, ByVal lsText As String)
        If Len(lsText) > 5 Then
            lsText = lsText.Substring(0, 5) & "..."
        End If
        gridForm.Text = "Auswahl der gefundenen Adressen (" & lsText & ")"
    End Sub
    Private Sub XPAdressNr_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.GotFocus
        Call adrfarbe()
    End Sub

    ''' <summary>
    ''' Alt+A (also with Ctrl, since e.Alt alone already satisfies the test) opens the Alt+A dialog
    ''' unless kein_alt_a is set; the address is then loaded when reading is enabled, and
    ''' AuswahlErfolgt is raised for a text number from 1 to 9999999.
    ''' </summary>
    Private Sub tbEingabe_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If (e.Alt Or e.Alt And e.Control) And e.KeyCode = Keys.A And Not m_kein_alt_a Then
            Dim ausnr As Boolean = False
            stm_akten_ui_info_ini.startalta(Me, m_alt_a_Caption, ausnr)
            If m_adresselesen Then
                If m_AdressNummer > 0 Then
                    _Adresseschongelesen = True
                    m_AdressenClass.GetrennteAusgabedesNamens = m_GetrennteAusgabedesNamens
                    m_AdressenClass.GetAdresse(Me.Text, mAdresse, "", "", True, True)
                End If
            End If

            If Val(Me.Text) > 0 And Val(Me.Text) < 10000000 Then
                Call raise_auswahl_erfolgt()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Filters typed characters and keeps Sperren and MaxLength in step with the input: a digit
    ''' typed into digit-only text keeps number mode with at most 7 characters, anything else
    ''' switches to search mode with up to 25. When the whole text is selected the key replaces it,
    ''' so the class becomes empty.
    ''' </summary>
    Private Sub tbEingabe_KeyPress1(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress

        _key_enter_pressed = False

        If e.KeyChar <> ControlChars.Cr And _
                e.KeyChar <> ControlChars.Tab And _
                e.KeyChar > ControlChars.NullChar Then

            RaiseEvent ButtonZurueckEnabled(False) 'demnächst löschen
        End If

        ' Any key press invalidates the previous result until the input is evaluated again.
        m_AdressNummerOk = 0
        If SelectionLength <> Me.Text.Length Then
            If bEnthältBuchstaben(Me.Text) = False AndAlso _
                Asc(e.KeyChar) >= Asc("0") AndAlso _
                Asc(e.KeyChar) <= Asc("9") Then
                Sperren = 2
                Me.MaxLength = 7
            Else
                Sperren = 1
                Me.MaxLength = 25
            End If
        Else
            Sperren = 0
        End If


        Select Case Asc(e.KeyChar)

            Case Asc("*")
            ' Star, digits and Backspace pass unchanged.
            Case Asc("0") To Asc("9"), Keys.Back
            ' Enter and Tab evaluate the input right away with the AdressNummer setter blocked,
            ' and then either report the selection or clear the text when the status is neither 1
            ' nor 3.
            Case Asc(ControlChars.Cr), Asc(ControlChars.Tab)
                '12-02-2020 Tab Benutzung muss weiterhin gehen
                m_SucheGestartet = True
                _key_enter_pressed = (Asc(e.KeyChar) = Asc(ControlChars.Cr))
                UserControl_ExitFocus()
                e.Handled = True
                m_SucheGestartet = False

                If ((m_AdressNummerOk = 1) Or (m_AdressNummerOk = 3)) Then
                    raise_auswahl_erfolgt()
                Else
                    Me.Text = ""
                End If

                Exit Sub
            ' Letters, some punctuation and accented character codes: accepted in search mode; in
            ' number mode they are dropped, except a single 'z' when temporary addresses are
            ' allowed.
            Case 38 To 41, 43, 45, 47, 65 To 90, 96 To 122, 180, 196, 214, 220, 223, _
                 224, 225, 228, 232, 233, 242, 243, 246, 249, 250, 252
                If Sperren <> 2 Then Exit Sub
                If Me.m_TemporaereAdresseZulaessig Then
                    '' AENDERUNG-------08.05.2014------------------------
                    If InStr(Me.Text, "z") > 0 Then
                        ' A second 'z' is refused because the text already has one.
                        e.Handled = True
                        e.KeyChar = ControlChars.NullChar
                    End If
                    '=========================8<---------------------
                    If Asc(e.KeyChar) = Asc("z") Then Exit Sub
                End If
                e.KeyChar = ControlChars.NullChar
                Exit Sub
            ' Space, period and comma are needed for "Surname, Forename" searches but are refused
            ' as the first character.
            Case Asc(" "), Asc("."), Asc(",") 'zulässig bei Nachname, Vorname
                If SelectionStart < 1 Then
                    e.Handled = True
                    e.KeyChar = ControlChars.NullChar
                End If
            ' Every other character is discarded.
            Case Else
                e.Handled = True
                e.KeyChar = ControlChars.NullChar
        End Select


    End Sub

    ''' <summary>
    ''' Reached only through the base TextChanged event, so it depends on FireTextChangedEvent.
    ''' </summary>
    Private Sub tbEingabe_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.TextChanged

        RaiseEvent Change()
        ' Forces the next validation to read the address again for the new text.
        _Adresseschongelesen = False

    End Sub

#Region "Ausgefiltert zur Reduzierung des Umfangs"


    ''' <summary>
    ''' Hides the inherited Enabled so that disabling also removes the tab stop and greys the
    ''' background; calls made through a base-class reference bypass it.
    ''' </summary>
    Public Shadows Property Enabled() As Boolean  '' Adr Contro, Aktenbereich, Aktendatum, AktennrOcx, Jurnr, Mandnr, PassNr, SammelknotenNr, Zeiterfassung
        Get
            Enabled = MyBase.Enabled
        End Get
        Set(ByVal Nr As Boolean)
            MyBase.Enabled = Nr
            MyBase.TabStop = Nr
            If Nr Then
                Me.BackColor = galvolin.stm.Contracts.DefaultBackcolor
            Else
                Me.BackColor = System.Drawing.SystemColors.ControlLight
            End If
        End Set
    End Property

    ''' <summary>
    ''' Leaving the control evaluates the input like Enter or Tab does: the status decides whether
    ''' the selection is reported or the text is cleared, and only then is the base handler called.
    ''' </summary>
    Protected Overrides Sub OnLeave(ByVal e As System.EventArgs)

        m_SucheGestartet = True
        Call UserControl_ExitFocus()
        m_SucheGestartet = False
        If ((m_AdressNummerOk = 1) Or (m_AdressNummerOk = 3)) Then

            Me.raise_auswahl_erfolgt()
        Else
            Me.Text = ""
        End If
        MyBase.OnLeave(e)

    End Sub

#Region "enable/disable NumPadTouchPopUp"

    ''' <summary>
    ''' Shows the operating hint for this control from the context menu entry added in initCtrl.
    ''' </summary>
    Private Sub cm_info_click(sender As Object, ea As EventArgs)
        MigrationHelp.Bedienhinweis("Eingabe einer Adressnummer oder Eingabe eines Nachnamens mit <ENTER> oder Doppelklick bestätigen." & vbCrLf & "Auswahlliste mit Adressnummern wird angezeigt.", "Bedienhinweis")
    End Sub
#End Region

#End Region

End Class
End Namespace
