' Keeps one address record in memory: most string setters store Nothing as String.Empty, while
' contact persons, bank connections, passwords, RMO numbers and the DeSync key are loaded on
' demand by module-level loaders keyed by Val(Nr). Each such value pairs a read flag with a change
' flag. The read flag stops repeat loads and is also set by setters, so a later load cannot
' overwrite a new value; the change flag is exposed to saving code through Friend properties.
' GetProperty and SetProperty reach the extension values by name, and identifiers are parsed out
' of Notiz and cached. Set the data pool and SQL switch before the first lazy access, because
' results are cached.
Imports System.Text.RegularExpressions
Imports galvolin.common.contracts
Imports galvolin.common.ramain

''' <summary>
''' Most string fields start as String.Empty, and their setters turn Nothing into String.Empty, so
''' callers can use Len or string comparison without null checks; BeaId and BeaUser are the
''' exceptions and store whatever they are given.
''' </summary>
Public Class Adresse

    ''' <summary>
    ''' The cloud fields have no typed property; they are reached only through the "sCloudAccount",
    ''' "sCloudService" and "bNotifyCloudChanged" keys of GetProperty and SetProperty.
    ''' </summary>
    Private mbNotifyCloudChanged As Boolean = False
    Private msCloudService As String = String.Empty
    Private msCloudAccount As String = String.Empty
    ''' <summary>
    ''' Becomes True after the first contact-person load in colAnsprechpartner, and can be set from
    ''' outside through AnsprechpartnerNichtLesen; while True, that getter never loads again.
    ''' </summary>
    Private mbSchongelesen As Boolean = False
    Private msKennzeichen3 As String = String.Empty
    ''' <summary>
    ''' Passed to every loader that takes it, and also one of the conditions in colBankverbindung
    ''' that decides whether legacy bank fields are filled from the loaded list.
    ''' </summary>
    Private m_bLesenSQLAdressenAbschalten As Boolean = False
    ''' <summary>
    ''' The Gelesen flags make sGBKID and sGovelloID parse Notiz at most once per instance; the
    ''' results are kept in the two string fields below.
    ''' </summary>
    Private mbGBKIDGelesen As Boolean = False
    Private mbGovelloIDGelesen As Boolean = False
    Private msGBKID As String = String.Empty
    Private msGovelloID As String = String.Empty
    ''' <summary>
    ''' Changed, read and send flags for the DeSync e-letter data; the password and its derived key
    ''' are held in msDeSyncEBriefPasswort and msDeSyncEBriefSchluessel.
    ''' </summary>
    Private mbDeSyncEBriefPasswortGeaendert As Boolean
    Private mbDeSyncEBriefPasswortGelesen As Boolean
    Private mbDeSyncEBriefVersand As Boolean
    Private mbEMailAnfragenAutorisierung As Boolean = False
    ''' <summary>
    ''' Passed to the lazy loaders as the data-pool argument; set only through the write-only
    ''' sAlternativerDatenpool property.
    ''' </summary>
    Private msAlternativerDatenpool As String = String.Empty
    Private m_Zustellung As AdressenClass.RAADRZUSTELLUNG
    Private mZustellungsverschluesselung As AdressenClass.RMADRZUSTELLUNGSVERSCHLUESSELUNG = AdressenClass.RMADRZUSTELLUNGSVERSCHLUESSELUNG.RMADR_KEINE_VERSCHLUESSELUNG
    Private m_sErsteAdressZeile As String = String.Empty
    Private m_bLoeschSchutz As Boolean = False
    Private m_bNichtZusammenFassen As Boolean = False
    Private m_bAddressAlreadyUnreadable As Boolean = False


    ''' <summary>
    ''' Every member except KEINE_VORGABE is a distinct power of two, so delivery channels can be
    ''' combined bitwise: TELEFON Or E_MAIL gives 1 + 8 = 9, and a test with And against 8 finds the
    ''' e-mail channel again.
    ''' </summary>
    Enum RAADRZUSTELLUNG
        RAADRZUSTELLUNG_KEINE_VORGABE = 0
        RAADRZUSTELLUNG_TELEFON = 1
        RAADRZUSTELLUNG_MOBILTELEFON = 2
        RAADRZUSTELLUNG_TELEFAX = 4
        RAADRZUSTELLUNG_E_MAIL = 8
        RAADRZUSTELLUNG_RA_E_POST = 16
        RAADRZUSTELLUNG_E_BRIEF_VERSCHLUESSELT = 32
        RAADRZUSTELLUNG_WEB_AKTE = 64
        RAADRZUSTELLUNG_E_BRIEF_UNVERSCHLUESSELT = 128
        RAADRZUSTELLUNG_BEA = 256
        RAADRZUSTELLUNG_RMO_VS = 512

        ''' <summary>
        ''' Zustellung über Mandanten-App
        ''' </summary>
        RAADRZUSTELLUNG_E_MAIL_GO_MANDANTEN_APP = 1024
        RAADRZUSTELLUNG_GO_APP = 2048
        ''' <summary>
        ''' Zustellung per E-Mail unter Nutzung eines alternativen Datenpools
        ''' </summary>
        RAADRZUSTELLUNG_E_MAIL_ALTERNATIV = 4096
        ''' <summary>
        ''' Zustellung in Office-App
        ''' </summary>
        RAADRZUSTELLUNG_OFFICE_APP = 8192
        ''' <summary>Zustellung derzeit nur über Mandanten-App</summary>
        RAADRZUSTELLUNG_E_MANDATENAKTE = 16384

        ''' <summary>
        ''' Zustellung über App-Akte
        ''' </summary>
        RAADRZUSTELLUNG_APP_AKTE = 32768

        ''' <summary>
        ''' Zustellung über OMA-App (Online-Mandanten-Akte)
        ''' </summary>
        RAADRZUSTELLUNG_OMA_APP = 65536
        ''' <summary>
        ''' Zustellung über Dictanet-Portal
        ''' </summary>
        RAADRZUSTELLUNG_DICTANET_APP = 131072

    End Enum

    Private m_sSteuernummer As String = String.Empty
    Private m_Adr1 As String = String.Empty
    Private m_sInternetTelefon As String = String.Empty
    Private m_Alkz As String = String.Empty
    Private m_AnrSchl As String = String.Empty
    Private m_Bem As String = String.Empty
    Private m_Ber As String = String.Empty
    Private m_BLZ As String = String.Empty
    Private m_BNam As String = String.Empty
    Private m_BOrt As String = String.Empty
    Private m_bUSt_ID_NummerVerwenden As Boolean = False
    Private m_bstandardanrede As Boolean = False
    Private m_bVorsteuerabzug As Boolean = False
    Private m_Code As String = String.Empty
    ''' <summary>
    ''' Created on first read of colAnsprechpartner if still Nothing; colAnsprechpartnerIsNothing
    ''' checks it without creating it.
    ''' </summary>
    Private m_colAnsprechpartner As colAnsprechpartner
    ''' <summary>
    ''' Created and filled on first read of colBankverbindung; colBankverbindungIsNothing checks it
    ''' without triggering that load.
    ''' </summary>
    Private mvarcolBankverbindung As colBankverbindung
    Private m_cSelbstbeteiligungsbetrag As Double
    Private m_cStundensatz As Double
    Private m_dPrüfsumme As Double
    Private m_dtÄnderungsdatum As Date
    Private m_dtAnlagedatum As Date
    Private m_fax As String = String.Empty
    Private m_GDat As String = String.Empty
    Private m_GNam As String = String.Empty
    Private m_sGeburtsOrt As String = String.Empty
    Private m_HandelRegisterNr As String = String.Empty
    Private m_HomePage As String = String.Empty
    Private m_IAnr As String = String.Empty
    Private m_sIBAN As String = String.Empty
    Private m_sBIC As String = String.Empty
    Private m_Kto As String = String.Empty


    ''' <summary>
    ''' The key is derived from the password by DeSyncEBriefSchlusselErzeugen whenever a non-empty
    ''' password is set; an empty password clears the key.
    ''' </summary>
    Private msDeSyncEBriefPasswort As String = String.Empty
    Private msDeSyncEBriefSchluessel As String = String.Empty

    Private m_lÄnderungsBenutzerNr As Integer = 0
    Private m_lAnlegeBenutzerNr As Integer = 0
    Private m_lOrginalAdrnummer As Integer = 0
    Private m_lRechtsschutzAdrNr As Integer = 0

    Private m_MAIL As String = String.Empty
    Private m_Nach_Vorname As String = String.Empty
    Private m_Nam As String = String.Empty
    Private m_Notiz As String = String.Empty
    Private m_Nr As String = String.Empty
    Private m_Ort As String = String.Empty
    Private m_OrtNam As String = String.Empty
    Private m_PLZ As String = String.Empty
    Private m_Postfach_Nr As String = String.Empty
    Private m_Postfach_Ort As String = String.Empty
    Private m_Postfach_PLZ As String = String.Empty
    Private m_Registergericht As String = String.Empty
    Private m_RSV As String = String.Empty
    Private m_sAdelsprädikat As String = String.Empty
    Private m_sAkademischerTitel As String = String.Empty
    Private m_sÄnderungsBenutzerName As String = String.Empty
    Private m_sAnlageBenutzerName As String = String.Empty
    Private m_Sel As String = String.Empty
    Private m_Selektion2 As String = String.Empty
    Private m_sKennzifferMahnbescheid As String = String.Empty
    Private m_sKennzifferPBMahnbescheid As String = String.Empty
    Private m_sKontoinhaber As String = String.Empty
    Private m_sLändername As String = String.Empty
    ''' <summary>
    ''' Remembers the Alkz value that m_sLändername was looked up for, so sLänderName can drop the
    ''' cached name as soon as Alkz changes.
    ''' </summary>
    Private msLaenderKennzeichen As String = String.Empty
    Private m_sMobilTelefon As String = String.Empty
    Private m_sRechtsform As String = String.Empty
    Private m_sStaatangehörigkeit As String = String.Empty
    Private m_Stra As String = String.Empty
    Private m_sUSt_ID_Nummer As String = String.Empty
    Private m_Tel As String = String.Empty
    Private m_Tel_2 As String = String.Empty
    Private m_Ver As String = String.Empty
    Private m_Vor As String = String.Empty
    Private m_Vor_Nachname As String = String.Empty
    Private m_Zus As String = String.Empty
    Private m_sVermerkeZusätze As String = String.Empty
    Private msZustellungspasswort As String = String.Empty
    Private m_sEBriefkastenNummer As String = String.Empty
    Private m_bEBriefkasten As Boolean = False
    ''' <summary>
    ''' Separate storage from m_sVermerkeZusätze: the obsolete property and its replacement do not
    ''' share a value.
    ''' </summary>
    Private m_sVermerkeZusaetze As String = String.Empty
    ''' <summary>
    ''' CDate("00:00:00") yields midnight on the default date, the same value as an unset Date,
    ''' until SetProperty stores a real timestamp.
    ''' </summary>
    Private mdtZustellungGeaendert As DateTime = CDate("00:00:00")
    Private mlBenutzerNrZustellungGeaendert As Integer = 0
    ''' <summary>
    ''' The Geaendert/Gelesen/value triples below all follow the same rule: Gelesen blocks the lazy
    ''' load, and Geaendert is raised only when a setter receives a value that differs from the
    ''' stored one.
    ''' </summary>
    Private mbGMAPasswortGeaendert As Boolean = False
    Private mbGMAPasswortGelesen As Boolean = False
    Private msGMAPasswort As String = String.Empty
    Private mbEBriefPasswortGeaendert As Boolean = False
    Private mbEBriefPasswortGelesen As Boolean = False
    Private mbRMOBenutzerNummerGeaendert As Boolean = False
    Private mbRMOBenutzerNummerGelesen As Boolean = False
    Private mbRMOKundenNummerGeaendert As Boolean = False
    Private mbRMOKundenNummerGelesen As Boolean = False
    Private mbZustellungspasswortGeaendert As Boolean
    Private mbZustellungspasswortGelesen As Boolean
    Private msEBriefPasswort As String = String.Empty
    Private msRMOBenutzerNummer As String = String.Empty
    Private msRMOKundenNummer As String = String.Empty
    Private mbGoAppEMailGeaendert As Boolean = False
    Private mbGoAppEMailGelesen As Boolean = False
    Private msGoAppEMail As String = String.Empty
    Private mbRMOBenutzerVornameNachnameGeaendert As Boolean = False
    Private mbRMOBenutzerVornameNachnameGelesen As Boolean = False
    Private msRMOBenutzerVornameNachname As String = String.Empty
    ''' <summary>
    ''' Lazy builds the regular expression text once per instance, on the first SafeID lookup that
    ''' needs it; the default Lazy mode lets only one thread run the factory.
    ''' </summary>
    Private mSafeIdV2Pattern As New Lazy(Of String)(AddressOf BuildSafeIdRegexPattern)
    Private m_beaId As String = String.Empty
    Private m_beaUser As String = String.Empty
    ''' <summary>
    ''' One read flag covers both App Akte values because a single AppAkteDatenLesen call fills the
    ''' e-mail address and the password together.
    ''' </summary>
    Private mbAppAkteDatenGelesen As Boolean
    Private mbAppAkteEMailAdresseGeaendert As Boolean
    Private mbAppAktePasswortGeaendert As Boolean
    Private msAppAkteEMailAdresse As String = String.Empty
    Private msAppAktePasswort As String = String.Empty



    ''' <summary>
    ''' Reads workplace and user settings only when sPoolPath is still Nothing, so later instances
    ''' skip the read once a path is known.
    ''' </summary>
    Public Sub New()
        If modmain_adressen.RAPLATZ.sPoolPath Is Nothing Then
            RARuntime.Instance.RAReadPlatz_Benutzerini()
        End If

    End Sub


    ''' <summary>
    ''' Raised by SetProperty "sGoAppEMail" when the value actually changes; nothing in this class
    ''' sets it back to False.
    ''' </summary>
    Friend ReadOnly Property bGoAppEMailGeaendert As Boolean
        Get
            Return mbGoAppEMailGeaendert
        End Get
    End Property

    Public Property sSteuernummer As String
        Get
            Return m_sSteuernummer
        End Get
        Set(value As String)
            ' Like nearly every string setter in this class, Nothing and empty input both store
            ' String.Empty, so the getter never returns Nothing.
            m_sSteuernummer = If(String.IsNullOrEmpty(value), String.Empty, value)
        End Set
    End Property

    Public Property sInternetTelefon As String
        Get
            Return m_sInternetTelefon
        End Get
        Set(value As String)
            m_sInternetTelefon = If(String.IsNullOrEmpty(value), String.Empty, value)
        End Set
    End Property

    Public Property Adr1 As String
        Get
            Return m_Adr1
        End Get
        Set(value As String)
            m_Adr1 = If(String.IsNullOrEmpty(value), String.Empty, value)
        End Set
    End Property

    Public Property Alkz As String
        Get
            Return m_Alkz
        End Get
        Set(value As String)
            m_Alkz = If(String.IsNullOrEmpty(value), String.Empty, value)
        End Set
    End Property

    Public Property AnrSchl As String
        Get
            Return m_AnrSchl
        End Get
        Set(value As String)
            m_AnrSchl = If(String.IsNullOrEmpty(value), String.Empty, value)
        End Set
    End Property

    Public Property Bem As String
        Get
            Return m_Bem
        End Get
        Set(value As String)
            m_Bem = If(String.IsNullOrEmpty(value), String.Empty, value)
        End Set
    End Property

    Public Property Ber As String
        Get
            Return m_Ber
        End Get
        Set(value As String)
            m_Ber = If(String.IsNullOrEmpty(value), String.Empty, value)
        End Set
    End Property

    Public Property BLZ As String
        Get
            Return m_BLZ
        End Get
        Set(value As String)
            m_BLZ = If(String.IsNullOrEmpty(value), String.Empty, value)
        End Set
    End Property

    Public Property BNam As String
        Get
            Return m_BNam
        End Get
        Set(value As String)
            m_BNam = If(String.IsNullOrEmpty(value), String.Empty, value)
        End Set
    End Property

    Public Property BOrt As String
        Get
            Return m_BOrt
        End Get
        Set(value As String)
            m_BOrt = If(String.IsNullOrEmpty(value), String.Empty, value)
        End Set
    End Property

    Public Property bUSt_ID_NummerVerwenden As Boolean
        Get
            Return m_bUSt_ID_NummerVerwenden
        End Get
        Set(value As Boolean)
            m_bUSt_ID_NummerVerwenden = value
        End Set
    End Property

    Public Property bstandardanrede As Boolean
        Get
            Return m_bstandardanrede
        End Get
        Set(value As Boolean)
            m_bstandardanrede = value
        End Set
    End Property

    Public Property bVorsteuerabzug As Boolean
        Get
            Return m_bVorsteuerabzug
        End Get
        Set(value As Boolean)
            m_bVorsteuerabzug = value
        End Set
    End Property

    Public Property Code As String
        Get
            Return m_Code
        End Get
        Set(value As String)
            m_Code = If(String.IsNullOrEmpty(value), String.Empty, value)
        End Set
    End Property

    ''' <summary>
    ''' Each read rebuilds the caption used for the contact list, then either loads the contacts
    ''' once or saves pending edits. Example: Nr "42", Nam "Muster", sAdelsprädikat "von",
    ''' sAkademischerTitel "Dr." and Vor "Max" give "Adresse 42 (von Muster, Dr. Max)".
    ''' </summary>
    Public Property colAnsprechpartner As colAnsprechpartner
        Get
            Dim sKomplettName As String
            Dim sTitel As String
            Dim sAdel As String

            ' Creating the collection first guarantees that both the caption assignment and the
            ' loader below have an object to work on.
            If m_colAnsprechpartner Is Nothing Then
                m_colAnsprechpartner = New colAnsprechpartner()
            End If

            sKomplettName = Trim(Nam)

            ' With m_bNichtZusammenFassen set, the empty branch keeps the trimmed surname alone,
            ' without particle, title or first name.
            If m_bNichtZusammenFassen Then
            ElseIf Len(sKomplettName) > 0 Then

                sAdel = Trim(sAdelsprädikat)
                If Len(sAdel) > 0 Then
                    sKomplettName = sAdel & " " & sKomplettName
                End If

                Dim sVorname As String = Trim(Vor)
                Dim dl_Vorname As Int64 = Len(sVorname)

                sTitel = Trim(sAkademischerTitel)
                Dim dl_AkademischerTitel As Int64 = Len(sTitel)

                ' The comma is added only when a title or first name follows, so a bare surname
                ' gives "(Muster)" without a trailing comma.
                If dl_Vorname > 0 Or dl_AkademischerTitel > 0 Then
                    sKomplettName = sKomplettName & ","
                    If dl_AkademischerTitel > 0 Then
                        sKomplettName = sKomplettName & " " & sTitel
                    End If
                    If dl_Vorname > 0 Then
                        sKomplettName = sKomplettName & " " & sVorname
                    End If
                End If
            End If

            ' Without any name parts the caption shrinks to "Adresse 42", and to "Adresse" alone
            ' when Nr is also empty.
            If Len(sKomplettName) > 0 Then
                sKomplettName = " (" & sKomplettName & ")"
            End If

            If Len(m_Nr) > 0 Then
                sKomplettName = " " & m_Nr & sKomplettName
            End If

            sKomplettName = "Adresse" & sKomplettName

            m_colAnsprechpartner.sCaptionBezeichnungFürListe = sKomplettName

            ' Loading needs a positive numeric Nr, so new or unnumbered addresses never query
            ' storage. The collection must also be empty and not yet loaded. mbSchongelesen is set
            ' even when nothing was found, so an address without contacts is not queried again on
            ' every read.
            If Val(m_Nr) > 0 And (m_colAnsprechpartner.Count = 0 And Not mbSchongelesen) Then
                ' die Ansprechpartner werden erst beim ersten Zugriff gelesen
                AnsprechpartnerLesen(Val(m_Nr), m_colAnsprechpartner, Me.msAlternativerDatenpool, Me.m_bLesenSQLAdressenAbschalten)
                mbSchongelesen = True
            ElseIf m_colAnsprechpartner.bÄnderungNichtGespeichert Then

                ' Pending contact edits are written only when the list was opened in edit mode and
                ' reports a change; the whole address is then stored through a new AdressenClass
                ' and the list is read back from storage.
                If m_colAnsprechpartner.lEinstellung = colAnsprechpartner.enumAnsprechFenster.AufrufMitAender Then

                    If m_colAnsprechpartner.bGeändert = True Then
                        Dim x As New AdressenClass
                        ' Clearing the flag before PutAdresse means that any read of this property
                        ' during the save fails the ElseIf test and cannot start a second save.
                        m_colAnsprechpartner.bÄnderungNichtGespeichert = False

                        Dim AddressToSave As Adresse
                        AddressToSave = Me
                        Dim ErfolgreichSpeichern As Boolean = False
                        Dim RefreshMask As Boolean = False

                        x.PutAdresse(AddressToSave, ErfolgreichSpeichern, RefreshMask)

                        m_colAnsprechpartner.bÄnderungNichtGespeichert = False
                        AnsprechpartnerLesen(Val(m_Nr), m_colAnsprechpartner, "", Me.m_bLesenSQLAdressenAbschalten)

                    End If
                End If
            End If

            Return m_colAnsprechpartner
        End Get

        Set(value As colAnsprechpartner)
            m_colAnsprechpartner = value
        End Set

    End Property

    ''' <summary>
    ''' Lets callers check whether bank data was ever touched without running the getter, which
    ''' would create and load the collection.
    ''' </summary>
    Public ReadOnly Property colBankverbindungIsNothing() As Boolean
        Get
            Return mvarcolBankverbindung Is Nothing
        End Get
    End Property

    ''' <summary>
    ''' Same purpose as colBankverbindungIsNothing: it avoids the caption building and lazy load
    ''' that the colAnsprechpartner getter performs.
    ''' </summary>
    Public ReadOnly Property colAnsprechpartnerIsNothing() As Boolean
        Get
            Return m_colAnsprechpartner Is Nothing
        End Get
    End Property

    ''' <summary>
    ''' On first read the list is created and loaded, then reconciled with the legacy single fields
    ''' Kto, BLZ, BNam and so on. Depending on the conversion-stage check, either the legacy fields
    ''' are filled from the standard entry or one entry is built from the legacy fields.
    ''' </summary>
    Public Property colBankverbindung As colBankverbindung
        Get
            If mvarcolBankverbindung Is Nothing Then

                mvarcolBankverbindung = New colBankverbindung()

                ' A temporary address (module-wide gbTemporäreAdr) never reads from storage; its
                ' list starts empty and is filled only from the legacy fields.
                If modmain_adressen.gbTemporäreAdr = True Then
                Else
                    ' Bankverbindungen werden erst beim ersten Zugriff gelesen
                    BankLesen(Val(m_Nr), mvarcolBankverbindung, Me.msAlternativerDatenpool, Me.m_bLesenSQLAdressenAbschalten)
                End If

                ' When the Bundesbankenliste conversion-stage check returns True and neither the
                ' SQL switch nor the temporary flag is set, the loaded list is the source and the
                ' legacy fields follow it; in every other case the legacy fields feed the list.
                If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.Bundesbankenliste) And Not Me.m_bLesenSQLAdressenAbschalten And Not modmain_adressen.gbTemporäreAdr Then

                    ' The legacy fields are overwritten only if entries exist and BNam is still
                    ' empty, so a bank name already set on the address is kept.
                    If mvarcolBankverbindung.Count > 0 And Len(m_BNam) = 0 Then

                        Dim ClsBankverbindungMitStdWert As clsBankverbindung = Nothing

                        ' With several entries, the first one flagged bStandardwert is taken; with
                        ' exactly one entry the loop is skipped and that entry is used.
                        If mvarcolBankverbindung.Count > 1 Then

                            For Each oBankverbindung As clsBankverbindung In mvarcolBankverbindung

                                If oBankverbindung.bStandardwert Then
                                    ClsBankverbindungMitStdWert = oBankverbindung
                                    Exit For
                                End If

                            Next
                        End If

                        ' Fallback for a missing standard flag: with three entries and none
                        ' flagged, entry 0 is chosen and flagged so later reads find it. A single
                        ' entry is used without setting its flag.
                        If mvarcolBankverbindung.Count = 1 Or ClsBankverbindungMitStdWert Is Nothing Then
                            ClsBankverbindungMitStdWert = mvarcolBankverbindung(0)
                            If mvarcolBankverbindung.Count > 1 Then
                                ClsBankverbindungMitStdWert.bStandardwert = True
                            End If
                        End If

                        With ClsBankverbindungMitStdWert
                            ' Rückwärtskompatibilität: Standardbankverbindung auch als Einzelfeld "Kto", "BLZ" und "BNam" 
                            m_BLZ = .sBankleitzahl
                            m_BNam = .sBankname
                            m_BOrt = .sBankOrt
                            m_Kto = .sKontonummer
                            ' The account holder goes through its property setter, which
                            ' normalises Nothing; the other values are written straight to the
                            ' backing fields.
                            sKontoinhaber = .sKontoinhaber
                            m_sBIC = .sBIC
                            m_sIBAN = .sIBAN
                        End With
                    End If

                Else

                    ' An entry is built from the legacy fields only when the list is empty and the
                    ' address has a bank name, or a non-empty IBAN together with a BIC or a "DE"
                    ' prefix. An IBAN starting "AT" with no BIC and no bank name therefore creates
                    ' no entry; the same IBAN with a BIC does.
                    If mvarcolBankverbindung.Count = 0 And (Len(m_BNam) > 0 Or ((Len(m_sBIC) > 0 Or Left(m_sIBAN, 2) = "DE") And Len(m_sIBAN) > 0)) Then

                        Dim ClsBankverbindungMitStdWert As New clsBankverbindung

                        With ClsBankverbindungMitStdWert
                            ' bHauptEintrag and bStandardwert mark this reconstructed entry as the
                            ' main and default bank connection, so the standard-entry search above
                            ' would select it.
                            .bHauptEintrag = True
                            .sBankleitzahl = BLZ
                            .sBankname = BNam
                            .sBankOrt = BOrt
                            .sKontonummer = Kto
                            .bStandardwert = True

                            ' BIC als weiteres Feld in der RAKOPF_BANKVERB wird unterstützt
                            .sKontoinhaber = sKontoinhaber
                            .sBIC = sBIC
                            .sIBAN = sIBAN
                        End With
                        mvarcolBankverbindung.AddCls(ClsBankverbindungMitStdWert)
                    End If
                End If

            ElseIf Len(m_BNam) > 0 Or ((Len(m_sBIC) > 0 Or Left(m_sIBAN, 2) = "DE") And Len(m_sIBAN) > 0) Then

                ' Reached only when the list already exists; it uses the same bank-name or
                ' IBAN/BIC condition to decide whether to build an entry from the legacy fields.
                Dim ClsBankverbindungMitStdWert As New clsBankverbindung

                With ClsBankverbindungMitStdWert
                    .bHauptEintrag = True
                    'Hier wird die mit Daten gefüllte Bankverbindung erzeugt, MANDSID darf noch nicht checkbar sein
                    .bMandatsRefNrPruefen = False
                    .sBankleitzahl = BLZ
                    .sBankname = BNam
                    .sBankOrt = BOrt
                    .sKontonummer = Kto
                    .bStandardwert = True

                    ' BIC und IBAN als weiteres Feld in der RAKOPF_BANKVERB wird unterstützt
                    .sKontoinhaber = sKontoinhaber
                    .sBIC = sBIC
                    .sIBAN = sIBAN

                End With
                mvarcolBankverbindung.AddCls(ClsBankverbindungMitStdWert)
            End If

            Return mvarcolBankverbindung
        End Get

        Set(value As colBankverbindung)
            mvarcolBankverbindung = value
        End Set

    End Property

    Public Property cSelbstbeteiligungsbetrag As Double
        Get
            Return m_cSelbstbeteiligungsbetrag
        End Get
        Set(value As Double)
            m_cSelbstbeteiligungsbetrag = value
        End Set
    End Property

    Public Property cStundensatz As Double
        Get
            Return m_cStundensatz
        End Get
        Set(value As Double)
            m_cStundensatz = value
        End Set
    End Property

    Public ReadOnly Property dPrüfsumme As Double
        Get
            Return m_dPrüfsumme
        End Get
    End Property

    Public Property dtÄnderungsdatum As Date
        Get
            Return m_dtÄnderungsdatum
        End Get
        Set(value As Date)
            m_dtÄnderungsdatum = value
        End Set
    End Property

    Public Property dtAnlagedatum As Date
        Get
            Return m_dtAnlagedatum
        End Get
        Set(value As Date)
            m_dtAnlagedatum = value
        End Set
    End Property

    Public Property fax As String
        Get
            Return m_fax
        End Get
        Set(value As String)
            m_fax = If(String.IsNullOrEmpty(value), String.Empty, value)
        End Set
    End Property

    Public Property GDat As String
        Get
            Return m_GDat
        End Get
        Set(value As String)
            m_GDat = If(String.IsNullOrEmpty(value), String.Empty, value)
        End Set
    End Property

    Public Property GNam As String
        Get
            Return m_GNam
        End Get
        Set(value As String)
            m_GNam = If(String.IsNullOrEmpty(value), String.Empty, value)
        End Set
    End Property

    Public Property sGeburtsOrt As String
        Get
            Return m_sGeburtsOrt
        End Get
        Set(value As String)
            m_sGeburtsOrt = If(String.IsNullOrEmpty(value), String.Empty, value)
        End Set
    End Property

    Public Property HandelRegisterNr As String
        Get
            Return m_HandelRegisterNr
        End Get
        Set(value As String)
            m_HandelRegisterNr = If(String.IsNullOrEmpty(value), String.Empty, value)
        End Set
    End Property

    Public Property HomePage As String
        Get
            Return m_HomePage
        End Get
        Set(value As String)
            m_HomePage = If(String.IsNullOrEmpty(value), String.Empty, value)
        End Set
    End Property

    Public Property IAnr As String
        Get
            Return m_IAnr
        End Get
        Set(value As String)
            m_IAnr = If(String.IsNullOrEmpty(value), String.Empty, value)
        End Set
    End Property

    Public Property sIBAN As String
        Get
            Return m_sIBAN
        End Get
        Set(value As String)
            m_sIBAN = If(String.IsNullOrEmpty(value), String.Empty, value)
        End Set
    End Property

    Public Property sBIC As String
        Get
            Return m_sBIC
        End Get
        Set(value As String)
            m_sBIC = If(String.IsNullOrEmpty(value), String.Empty, value)
        End Set
    End Property

    <Obsolete(vbCrLf & "Bitte benutzen Sie 'colBankverbindungen'")>
    Public Property Kto As String
        Get
            Return m_Kto
        End Get
        Set(value As String)
            m_Kto = If(String.IsNullOrEmpty(value), String.Empty, value)
        End Set
    End Property

    Public Property lÄnderungsBenutzerNr As Integer
        Get
            Return m_lÄnderungsBenutzerNr
        End Get
        Set(value As Integer)
            m_lÄnderungsBenutzerNr = value
        End Set
    End Property

    Public Property lAnlegeBenutzerNr As Integer
        Get
            Return m_lAnlegeBenutzerNr
        End Get
        Set(value As Integer)
            m_lAnlegeBenutzerNr = value
        End Set
    End Property

    Public Property lOrginalAdrnummer As Integer
        Get
            Return m_lOrginalAdrnummer
        End Get
        Set(value As Integer)
            m_lOrginalAdrnummer = value
        End Set
    End Property

    Public Property lRechtsschutzAdrNr As Integer
        Get
            Return m_lRechtsschutzAdrNr
        End Get
        Set(value As Integer)
            m_lRechtsschutzAdrNr = value
        End Set
    End Property

    Public Property MAIL As String
        Get
            Return m_MAIL
        End Get
        Set(value As String)
            m_MAIL = If(String.IsNullOrEmpty(value), String.Empty, value)
        End Set
    End Property

    Public Property Nach_Vorname As String
        Get
            Return m_Nach_Vorname
        End Get
        Set(value As String)
            m_Nach_Vorname = If(String.IsNullOrEmpty(value), String.Empty, value)
        End Set
    End Property

    Public Property Nam As String
        Get
            Return m_Nam
        End Get
        Set(value As String)
            m_Nam = If(String.IsNullOrEmpty(value), String.Empty, value)
        End Set
    End Property

    Public Property Notiz As String
        Get
            Return m_Notiz
        End Get
        Set(value As String)
            m_Notiz = If(String.IsNullOrEmpty(value), String.Empty, value)
        End Set
    End Property

    Public Property Nr As String
        Get
            Return m_Nr
        End Get
        Set(value As String)
            m_Nr = If(String.IsNullOrEmpty(value), String.Empty, value)
        End Set
    End Property

    ''' <summary>
    ''' The setter always stores the raw text, then, unless bAdressstrukturInternBestückt is set or
    ''' the conversion-stage check returns True, tries to split a non-empty value into PLZ, OrtNam
    ''' and Alkz.
    ''' </summary>
    Public Property Ort As String
        Get
            Return m_Ort
        End Get
        Set(value As String)
            Dim sPLZ As String
            Dim sOrtnam As String
            Dim sAlkz As String

            sPLZ = String.Empty
            sOrtnam = String.Empty
            sAlkz = String.Empty

            ' Normalising first ensures that m_Ort and OrtSplit never receive Nothing.
            value = If(String.IsNullOrEmpty(value), String.Empty, value)
            m_Ort = value

            If Not bAdressstrukturInternBestückt Then
                If Not RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.Bundesbankenliste) Then
                    If Len(m_Ort) > 0 Then
                        ' A True result from OrtSplit clears PLZ, OrtNam and Alkz. A False result
                        ' with a postal code found fills all three. A False result without a code
                        ' keeps Alkz and PLZ and copies the whole text into OrtNam.
                        If OrtSplit(value, sPLZ, sOrtnam, sAlkz) Then
                            PLZ = String.Empty
                            OrtNam = String.Empty
                            Alkz = String.Empty
                        Else
                            If Len(sPLZ) > 0 Then
                                PLZ = sPLZ
                                OrtNam = sOrtnam
                                Alkz = sAlkz
                            Else
                                OrtNam = m_Ort
                            End If
                        End If
                    End If
                    m_Ort = value
                End If
            End If

        End Set
    End Property

    Public Property OrtNam As String
        Get
            Return m_OrtNam
        End Get
        Set(value As String)
            m_OrtNam = If(String.IsNullOrEmpty(value), String.Empty, value)
        End Set
    End Property

    Public Property PLZ As String
        Get
            Return m_PLZ
        End Get
        Set(value As String)
            m_PLZ = If(String.IsNullOrEmpty(value), String.Empty, value)
        End Set
    End Property

    Public Property Postfach_Nr As String
        Get
            Return m_Postfach_Nr
        End Get
        Set(value As String)
            m_Postfach_Nr = If(String.IsNullOrEmpty(value), String.Empty, value)
        End Set
    End Property

    Public Property Postfach_Ort As String
        Get
            Return m_Postfach_Ort
        End Get
        Set(value As String)
            m_Postfach_Ort = If(String.IsNullOrEmpty(value), String.Empty, value)
        End Set
    End Property

    Public Property Postfach_PLZ As String
        Get
            Return m_Postfach_PLZ
        End Get
        Set(value As String)
            m_Postfach_PLZ = If(String.IsNullOrEmpty(value), String.Empty, value)
        End Set
    End Property

    Public Property Registergericht As String
        Get
            Return m_Registergericht
        End Get
        Set(value As String)
            m_Registergericht = If(String.IsNullOrEmpty(value), String.Empty, value)
        End Set
    End Property

    Public Property RSV As String
        Get
            Return m_RSV
        End Get
        Set(value As String)
            m_RSV = If(String.IsNullOrEmpty(value), String.Empty, value)
        End Set
    End Property

    Public Property sAdelsprädikat As String
        Get
            Return m_sAdelsprädikat
        End Get
        Set(value As String)
            m_sAdelsprädikat = If(String.IsNullOrEmpty(value), String.Empty, value)
        End Set
    End Property

    Public Property sAkademischerTitel As String
        Get
            Return m_sAkademischerTitel
        End Get
        Set(value As String)
            m_sAkademischerTitel = If(String.IsNullOrEmpty(value), String.Empty, value)
        End Set
    End Property

    Public ReadOnly Property sÄnderungsBenutzerName As String
        Get
            Return String.Empty
        End Get
    End Property

    Public ReadOnly Property sAnlageBenutzerName As String
        Get
            Return String.Empty
        End Get
    End Property

    Public Property Sel As String
        Get
            Return m_Sel
        End Get
        Set(value As String)
            m_Sel = If(String.IsNullOrEmpty(value), String.Empty, value)
        End Set
    End Property

    Public Property Selektion2 As String
        Get
            Return m_Selektion2
        End Get
        Set(value As String)
            m_Selektion2 = If(String.IsNullOrEmpty(value), String.Empty, value)
        End Set
    End Property

    Public Property sKennzifferMahnbescheid As String
        Get
            Return m_sKennzifferMahnbescheid
        End Get
        Set(value As String)
            m_sKennzifferMahnbescheid = If(String.IsNullOrEmpty(value), String.Empty, value)
        End Set
    End Property

    Public Property sKennzifferPBMahnbescheid As String
        Get
            Return m_sKennzifferPBMahnbescheid
        End Get
        Set(value As String)
            m_sKennzifferPBMahnbescheid = If(String.IsNullOrEmpty(value), String.Empty, value)
        End Set
    End Property

    Public Property sKontoinhaber As String
        Get
            Return m_sKontoinhaber
        End Get
        Set(value As String)
            m_sKontoinhaber = If(String.IsNullOrEmpty(value), String.Empty, value)
        End Set
    End Property

    ''' <summary>
    ''' Resolves the country name for Alkz from the LAND selection list and caches it. Because the
    ''' cache counts only a non-empty name, a failed or missing lookup is retried on each read.
    ''' </summary>
    Public ReadOnly Property sLänderName As String
        Get
            ' Any change of Alkz since the last lookup discards the cached name, so the name
            ' always belongs to the current code.
            If msLaenderKennzeichen <> Alkz Then
                m_sLändername = String.Empty
                msLaenderKennzeichen = Alkz
            End If

            If Len(Alkz) > 0 And m_sLändername.Length = 0 Then

                ' 03.09.2015
                On Error Resume Next
                ' Under On Error Resume Next, a failure while building the list or searching it
                ' leaves m_sLändername empty instead of raising, and the next read tries again.
                Err.Clear()

                Dim ClsMaskData As New galvolin.ui.RAclsMaskData
                ClsMaskData.Maske = XPMasken.LAND
                ClsMaskData.UseOnlyFirstCol = False

                ' FindStringCol returns the list index of the matching code, and a value above -1
                ' means a match was found.
                Dim Idx As Int32 = ClsMaskData.FindStringCol(-1, msLaenderKennzeichen, 0)

                If Idx > -1 Then

                    Dim sKennzeichenPlusName As String
                    Dim sLaenderName As String = String.Empty

                    ' The list entry holds the country code and name separated by a tab; the name
                    ' is taken from what RASplitABC returns in its second argument.
                    sKennzeichenPlusName = ClsMaskData.List(Idx)
                    RARuntime.Instance.RASplitABC(sKennzeichenPlusName, sLaenderName, vbTab)

                    m_sLändername = sLaenderName

                End If

                ' 03.09.2015
                On Error GoTo 0

            End If

            Return m_sLändername
        End Get
    End Property

    Public Property sMobilTelefon As String
        Get
            Return m_sMobilTelefon
        End Get
        Set(value As String)
            m_sMobilTelefon = If(String.IsNullOrEmpty(value), String.Empty, value)
        End Set
    End Property

    ''' <summary>
    ''' Builds title, particle and surname separated by single spaces, for example "Dr. von Muster",
    ''' with no leading or trailing space when the parts are empty. The order differs from the
    ''' contact caption, where the particle comes before the surname and the title after the comma.
    ''' m_bNichtZusammenFassen returns the surname alone.
    ''' </summary>
    Public ReadOnly Property sNachnameMitAkadUndAdel As String
        Get
            Dim s As String = String.Empty

            If m_bNichtZusammenFassen Then
                s = Nam
            Else
                If sAkademischerTitel.Trim.Length > 0 Then s = sAkademischerTitel & " "
                If sAdelsprädikat.Trim.Length > 0 Then s &= sAdelsprädikat & " "
                s = s & Nam
            End If

            Return s
        End Get
    End Property

    Public Property sRechtsform As String
        Get
            Return m_sRechtsform
        End Get
        Set(value As String)
            m_sRechtsform = If(String.IsNullOrEmpty(value), String.Empty, value)
        End Set
    End Property

    Public Property sStaatangehörigkeit As String
        Get
            Return m_sStaatangehörigkeit
        End Get
        Set(value As String)
            m_sStaatangehörigkeit = If(String.IsNullOrEmpty(value), String.Empty, value)
        End Set
    End Property

    Public Property Stra As String
        Get
            Return m_Stra
        End Get
        Set(value As String)
            m_Stra = If(String.IsNullOrEmpty(value), String.Empty, value)
        End Set
    End Property

    Public Property sUSt_ID_Nummer As String
        Get
            Return m_sUSt_ID_Nummer
        End Get
        Set(value As String)
            m_sUSt_ID_Nummer = If(String.IsNullOrEmpty(value), String.Empty, value)
        End Set
    End Property

    Public Property Tel As String
        Get
            Return m_Tel
        End Get
        Set(value As String)
            m_Tel = If(String.IsNullOrEmpty(value), String.Empty, value)
        End Set
    End Property

    Public Property Tel_2 As String
        Get
            Return m_Tel_2
        End Get
        Set(value As String)
            m_Tel_2 = If(String.IsNullOrEmpty(value), String.Empty, value)
        End Set
    End Property

    Public Property Ver As String
        Get
            Return m_Ver
        End Get
        Set(value As String)
            m_Ver = If(String.IsNullOrEmpty(value), String.Empty, value)
        End Set
    End Property

    Public Property Vor As String
        Get
            Return m_Vor
        End Get
        Set(value As String)
            m_Vor = If(String.IsNullOrEmpty(value), String.Empty, value)
        End Set
    End Property

    Public Property Vor_Nachname As String
        Get
            Return m_Vor_Nachname
        End Get
        Set(value As String)
            m_Vor_Nachname = If(String.IsNullOrEmpty(value), String.Empty, value)
        End Set
    End Property

    Public Property Zus As String
        Get
            Return m_Zus
        End Get
        Set(value As String)
            m_Zus = If(String.IsNullOrEmpty(value), String.Empty, value)
        End Set
    End Property

    <Obsolete(vbCrLf & "Bitte benutzen Sie 'sVermerkezusaetze'")>
    Public Property sVermerkeZusätze As String
        Get
            Return m_sVermerkeZusätze
        End Get
        Set(value As String)
            m_sVermerkeZusätze = If(String.IsNullOrEmpty(value), String.Empty, value)
        End Set
    End Property

    Public Property sZustellungspasswort As String

        Get
            ' GMAPasswortLesen fills both the GMA password and the delivery password in one call,
            ' so a successful load here also marks the GMA password as read. A failed load leaves
            ' both flags False and is retried on the next read.
            If mbZustellungspasswortGelesen = False Then
                mbZustellungspasswortGelesen = GMAPasswortLesen(Nr, msGMAPasswort, "", "", "", msZustellungspasswort, Me.msAlternativerDatenpool)
            End If

            If mbZustellungspasswortGelesen Then
                mbGMAPasswortGelesen = True
            End If

            Return msZustellungspasswort
        End Get

        Set(value As String)

            ' Only a real change has any effect. Marking the value as read stops a later get from
            ' loading the stored password over the new one, and the changed flag tells saving code
            ' to write it.
            If value <> msZustellungspasswort Then
                If mbZustellungspasswortGelesen = False Then
                    mbZustellungspasswortGelesen = True
                End If

                msZustellungspasswort = value
                mbZustellungspasswortGeaendert = True
            End If
        End Set
    End Property

    Public Property bEBriefkasten As Boolean
        Get
            Return m_bEBriefkasten
        End Get
        Set(value As Boolean)
            m_bEBriefkasten = value
        End Set
    End Property

    Public Property sEBriefkastenNummer As String
        Get
            Return m_sEBriefkastenNummer
        End Get
        Set(value As String)
            m_sEBriefkastenNummer = If(String.IsNullOrEmpty(value), String.Empty, value)
        End Set
    End Property

    Public Property sVermerkeZusaetze As String
        Get
            Return m_sVermerkeZusaetze
        End Get
        Set(value As String)
            m_sVermerkeZusaetze = If(String.IsNullOrEmpty(value), String.Empty, value)
        End Set
    End Property


    Friend Property bAddressAlreadyUnreadable As Boolean
        Get
            Return m_bAddressAlreadyUnreadable
        End Get
        Set(value As Boolean)
            m_bAddressAlreadyUnreadable = value
        End Set
    End Property


    ''' <summary>
    ''' Controls whether name parts are combined in the contact caption and in
    ''' sNachnameMitAkadUndAdel.
    ''' </summary>
    Friend Property bNichtZusammenFassen As Boolean
        Get
            Return m_bNichtZusammenFassen
        End Get
        Set(value As Boolean)
            m_bNichtZusammenFassen = value
        End Set
    End Property

    Public Property bLoeschSchutz As Boolean
        Get
            Return m_bLoeschSchutz
        End Get
        Set(value As Boolean)
            m_bLoeschSchutz = value
        End Set
    End Property

    Public Property sErsteAdressZeile As String
        Get
            Return m_sErsteAdressZeile
        End Get
        Set(value As String)
            m_sErsteAdressZeile = If(String.IsNullOrEmpty(value), String.Empty, value)
        End Set
    End Property

    Public Property Zustellung As AdressenClass.RAADRZUSTELLUNG
        Get
            Return m_Zustellung
        End Get
        Set(value As AdressenClass.RAADRZUSTELLUNG)
            m_Zustellung = value
        End Set
    End Property

    Public Property Zustellungsverschluesselung As AdressenClass.RMADRZUSTELLUNGSVERSCHLUESSELUNG
        Get
            Return mZustellungsverschluesselung
        End Get
        Set(value As AdressenClass.RMADRZUSTELLUNGSVERSCHLUESSELUNG)
            mZustellungsverschluesselung = value
        End Set
    End Property

    ''' <summary>
    ''' Write-only: its value is used only as the data-pool argument of the lazy loaders, so it must
    ''' be set before the first lazy read whose result is then cached.
    ''' </summary>
    Friend WriteOnly Property sAlternativerDatenpool() As String
        Set(value As String)
            msAlternativerDatenpool = If(String.IsNullOrEmpty(value), String.Empty, value)
        End Set
    End Property

    ''' <summary>
    ''' Also write-only, and passed on to the loaders; like the data pool it has to be set before
    ''' the first lazy read to take effect for that value.
    ''' </summary>
    Public WriteOnly Property bAdresseLesenSQLAdressenAbschalten As Boolean
        Set(value As Boolean)
            m_bLesenSQLAdressenAbschalten = value
        End Set
    End Property

    Public Property sKennzeichen3 As String
        Get
            Return msKennzeichen3
        End Get
        Set(value As String)
            msKennzeichen3 = If(String.IsNullOrEmpty(value), String.Empty, value)
        End Set
    End Property

    ''' <summary>
    ''' Gives name-keyed read access to values without typed properties. Password and RMO values are
    ''' loaded on first request. Any unknown name returns the number 0, not Nothing.
    ''' </summary>
    Public Function GetProperty(ByVal sPropertyName As String) As Object
        Select Case sPropertyName
            Case "sCloudAccount"
                Return msCloudAccount
            Case "sCloudService"
                Return msCloudService
            Case "bNotifyCloudChanged"
                Return mbNotifyCloudChanged
            Case "bDeSyncEBriefVersand"
                Return mbDeSyncEBriefVersand
            Case "sDeSyncEBriefPasswort"
                ' One DeSyncEBriefPasswortLesen call fills the password and its key;
                ' sDeSyncEBriefSchluesselAsBase64 shares this read flag, so whichever is read
                ' first loads both.
                If Not mbDeSyncEBriefPasswortGelesen Then
                    mbDeSyncEBriefPasswortGelesen = DeSyncEBriefPasswortLesen(Val(m_Nr), msDeSyncEBriefPasswort, msDeSyncEBriefSchluessel, Me.msAlternativerDatenpool, Me.m_bLesenSQLAdressenAbschalten)
                End If
                Return msDeSyncEBriefPasswort
            Case "dtZustellungGeaendert"
                Return mdtZustellungGeaendert

            Case "lBenutzerNrZustellungGeaendert"
                Return mlBenutzerNrZustellungGeaendert

            Case "sEBriefPasswort"
                ' Loads into msEBriefPasswort with the other outputs given as empty literals; its
                ' read flag is independent of the GMA flags, so the same loader can run separately
                ' for each of these keys.
                If Not mbEBriefPasswortGelesen Then
                    mbEBriefPasswortGelesen = GMAPasswortLesen(Val(m_Nr), msEBriefPasswort, "", "", "", "", Me.msAlternativerDatenpool)

                End If
                Return msEBriefPasswort

            Case "sGMAPasswort"

                ' Mirrors the sZustellungspasswort getter: the call fills both passwords, and
                ' success marks both as read.
                If mbGMAPasswortGelesen = False Then
                    mbGMAPasswortGelesen = GMAPasswortLesen(Val(m_Nr), msGMAPasswort, "", "", "", msZustellungspasswort, Me.msAlternativerDatenpool)
                End If

                If mbGMAPasswortGelesen Then
                    mbZustellungspasswortGelesen = True
                End If

                Return msGMAPasswort

            Case "sAppAkteEMailAdresse"

                ' When the conversion-stage check returns True nothing is loaded and the flag
                ' stays False, so this returns the stored field, empty unless SetProperty put a
                ' value there.
                If mbAppAkteDatenGelesen = False Then
                    If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.Bundesbankenliste) Then
                        ' RAMOP-23 Eigene App und App Akte nicht mehr benötigen.
                    Else
                        mbAppAkteDatenGelesen = AppAkteDatenLesen(Val(m_Nr), msAppAktePasswort, msAppAkteEMailAdresse, Me.msAlternativerDatenpool)
                    End If
                End If

                Return msAppAkteEMailAdresse

            Case "sAppAktePasswort"

                If mbAppAkteDatenGelesen = False Then
                    If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.Bundesbankenliste) Then
                        ' RAMOP-23 Eigene App und App Akte nicht mehr benötigen.
                    Else
                        mbAppAkteDatenGelesen = AppAkteDatenLesen(Val(m_Nr), msAppAktePasswort, msAppAkteEMailAdresse, Me.msAlternativerDatenpool)
                    End If
                End If

                Return msAppAktePasswort

            Case "sGoAppEMail"
                ' The four keys sGoAppEMail, sRMOKundenNummer, sRMOBenutzerNummer and
                ' sRMOBenutzerVornameNachname share one loader call that fills all four fields; a
                ' successful load through any of them marks all four as read, so storage is
                ' queried once.
                If mbGoAppEMailGelesen = False Then
                    mbGoAppEMailGelesen = GMAPasswortLesen(Val(m_Nr), msRMOKundenNummer, msRMOBenutzerNummer, msGoAppEMail, msRMOBenutzerVornameNachname, "", Me.msAlternativerDatenpool)
                    If mbGoAppEMailGelesen Then

                        mbRMOKundenNummerGelesen = True
                        mbRMOBenutzerNummerGelesen = True
                        mbRMOBenutzerVornameNachnameGelesen = True

                    End If
                End If
                Return msGoAppEMail

            Case "sRMOKundenNummer"
                If mbRMOKundenNummerGelesen = False Then
                    mbRMOKundenNummerGelesen = GMAPasswortLesen(Val(m_Nr), msRMOKundenNummer, msRMOBenutzerNummer, msGoAppEMail, msRMOBenutzerVornameNachname, "", Me.msAlternativerDatenpool)
                    If mbRMOKundenNummerGelesen Then

                        mbRMOBenutzerNummerGelesen = True
                        mbGoAppEMailGelesen = True
                        mbRMOBenutzerVornameNachnameGelesen = True

                    End If
                End If

                Return msRMOKundenNummer

            Case "sRMOBenutzerNummer"
                If mbRMOBenutzerNummerGelesen = False Then
                    mbRMOBenutzerNummerGelesen = GMAPasswortLesen(Val(m_Nr), msRMOKundenNummer, msRMOBenutzerNummer, msGoAppEMail, msRMOBenutzerVornameNachname, "", Me.msAlternativerDatenpool)

                    If mbRMOBenutzerNummerGelesen Then

                        mbRMOKundenNummerGelesen = True
                        mbGoAppEMailGelesen = True
                        mbRMOBenutzerVornameNachnameGelesen = True

                    End If

                End If
                Return msRMOBenutzerNummer

            Case "sRMOBenutzerVornameNachname"
                If mbRMOBenutzerVornameNachnameGelesen = False Then
                    mbRMOBenutzerVornameNachnameGelesen = GMAPasswortLesen(Val(m_Nr), msRMOKundenNummer, msRMOBenutzerNummer, msGoAppEMail, msRMOBenutzerVornameNachname, "", Me.msAlternativerDatenpool)
                    If mbRMOBenutzerVornameNachnameGelesen Then

                        mbRMOBenutzerNummerGelesen = True
                        mbRMOKundenNummerGelesen = True
                        mbGoAppEMailGelesen = True

                    End If
                End If

                Return msRMOBenutzerVornameNachname

            Case "bEMailAnfragenAutorisierung"
                Return mbEMailAnfragenAutorisierung

            ' Unknown names fall through to 0, so callers that convert the result to String get
            ' "0" rather than an empty string.
            Case Else
                Return 0

        End Select
    End Function


    ''' <summary>
    ''' Name-keyed write access. Each case checks VarType first, so a value of the wrong type is
    ''' ignored without an error; for example an Integer passed for "sCloudAccount", or a Long for
    ''' "lBenutzerNrZustellungGeaendert", leaves the field unchanged. Unknown names are ignored as
    ''' well.
    ''' </summary>
    Public Sub SetProperty(ByVal sPropertyName As String, ByVal vValue As Object)
        Dim s As String

        Select Case sPropertyName
            Case "sCloudAccount"

                If VarType(vValue) = vbString Then
                    msCloudAccount = vValue
                End If

            Case "sCloudService"

                If VarType(vValue) = vbString Then
                    msCloudService = vValue
                End If

            Case "bNotifyCloudChanged"

                If VarType(vValue) = vbBoolean Then
                    mbNotifyCloudChanged = vValue
                End If
            Case "bDeSyncEBriefVersand"

                If VarType(vValue) = vbBoolean Then
                    mbDeSyncEBriefVersand = vValue
                End If

            Case "sDeSyncEBriefPasswort"

                If VarType(vValue) = vbString Then
                    s = vValue
                    ' An unchanged password exits at once and leaves the key and flags untouched.
                    ' A new non-empty password derives a fresh key, an empty one clears the key,
                    ' and either way the changed flag is raised.
                    If s = msDeSyncEBriefPasswort Then Exit Sub
                    If Not mbDeSyncEBriefPasswortGelesen Then mbDeSyncEBriefPasswortGelesen = True
                    msDeSyncEBriefPasswort = s

                    If Len(s) > 0 Then
                        DeSyncEBriefSchlusselErzeugen()
                    Else
                        msDeSyncEBriefSchluessel = String.Empty
                    End If
                    mbDeSyncEBriefPasswortGeaendert = True
                End If
            Case "dtZustellungGeaendert"

                If VarType(vValue) = vbDate Then
                    mdtZustellungGeaendert = vValue
                End If


            Case "lBenutzerNrZustellungGeaendert"

                If VarType(vValue) = vbInteger Then
                    mlBenutzerNrZustellungGeaendert = vValue
                End If

            Case "sEBriefPasswort"

                If VarType(vValue) = vbString Then
                    s = vValue

                    ' For this case and the password and RMO cases below, setting the read flag
                    ' before storing prevents the lazy getter from loading the stored value over
                    ' the new one.
                    If s = msEBriefPasswort Then Exit Sub

                    If Not mbEBriefPasswortGelesen Then mbEBriefPasswortGelesen = True

                    msEBriefPasswort = s
                    mbEBriefPasswortGeaendert = True

                End If

            Case "sGMAPasswort"

                If VarType(vValue) = vbString Then
                    s = vValue.ToString()

                    If s = msGMAPasswort Then Exit Sub

                    If Not mbGMAPasswortGelesen Then mbGMAPasswortGelesen = True

                    msGMAPasswort = s
                    mbGMAPasswortGeaendert = True

                End If

            Case "sAppAkteEMailAdresse"

                If VarType(vValue) = vbString Then
                    s = vValue.ToString()

                    ' Unlike the other cases, an empty value equal to the current one is still
                    ' accepted while the data has not been read. For example, setting "" before
                    ' any load marks the App Akte data as read and changed, so the getter will not
                    ' load the stored address afterwards.
                    If s = msAppAkteEMailAdresse AndAlso (Not String.IsNullOrEmpty(s) OrElse mbAppAkteDatenGelesen) Then Exit Sub

                    If Not mbAppAkteDatenGelesen Then mbAppAkteDatenGelesen = True

                    msAppAkteEMailAdresse = s
                    mbAppAkteEMailAdresseGeaendert = True

                End If

            Case "sAppAktePasswort"

                If VarType(vValue) = vbString Then
                    s = vValue.ToString()

                    ' Same rule as the e-mail address: an empty password before the first load
                    ' counts as a change and blocks the later load of both App Akte values, since
                    ' they share one read flag.
                    If s = msAppAktePasswort AndAlso (Not String.IsNullOrEmpty(s) OrElse mbAppAkteDatenGelesen) Then Exit Sub

                    If Not mbAppAkteDatenGelesen Then mbAppAkteDatenGelesen = True

                    msAppAktePasswort = s
                    mbAppAktePasswortGeaendert = True

                End If

            Case "sGoAppEMail"

                If VarType(vValue) = vbString Then
                    s = vValue

                    If s = msGoAppEMail Then Exit Sub

                    ' Each RMO or GoApp setter marks only its own read flag, while the matching
                    ' getters load all four values together.
                    If Not mbGoAppEMailGelesen Then mbGoAppEMailGelesen = True

                    msGoAppEMail = s
                    mbGoAppEMailGeaendert = True

                End If

            Case "sRMOKundenNummer"

                If VarType(vValue) = vbString Then
                    s = vValue

                    If s = msRMOKundenNummer Then Exit Sub

                    If Not mbRMOKundenNummerGelesen Then mbRMOKundenNummerGelesen = True

                    msRMOKundenNummer = s
                    mbRMOKundenNummerGeaendert = True

                End If

            Case "sRMOBenutzerNummer"

                If VarType(vValue) = vbString Then
                    s = vValue

                    If s = msRMOBenutzerNummer Then Exit Sub
                    If Not mbRMOBenutzerNummerGelesen Then mbRMOBenutzerNummerGelesen = True
                    msRMOBenutzerNummer = s
                    mbRMOBenutzerNummerGeaendert = True
                End If

            Case "sRMOBenutzerVornameNachname"

                If VarType(vValue) = vbString Then
                    s = vValue

                    If s = msRMOBenutzerVornameNachname Then Exit Sub

                    If Not mbRMOBenutzerVornameNachnameGelesen Then mbRMOBenutzerVornameNachnameGelesen = True

                    msRMOBenutzerVornameNachname = s
                    mbRMOBenutzerVornameNachnameGeaendert = True

                End If

            Case "bEMailAnfragenAutorisierung"

                If VarType(vValue) = vbBoolean Then
                    mbEMailAnfragenAutorisierung = vValue
                End If


        End Select

    End Sub

    ''' <summary>
    ''' Raised only when SetProperty receives a different DeSync password; saving code can use it to
    ''' decide whether to write password and key.
    ''' </summary>
    Friend ReadOnly Property bDeSyncEBriefPasswortGeaendert As Boolean
        Get
            Return mbDeSyncEBriefPasswortGeaendert
        End Get
    End Property

    ''' <summary>
    ''' Reads the key derived from the DeSync password, loading password and key together on first
    ''' use; after a password change through SetProperty it holds the newly derived key.
    ''' </summary>
    Public ReadOnly Property sDeSyncEBriefSchluesselAsBase64 As String
        Get
            If Not mbDeSyncEBriefPasswortGelesen Then
                mbDeSyncEBriefPasswortGelesen = DeSyncEBriefPasswortLesen(Val(m_Nr), msDeSyncEBriefPasswort, msDeSyncEBriefSchluessel, Me.msAlternativerDatenpool, Me.m_bLesenSQLAdressenAbschalten)
            End If
            Return msDeSyncEBriefSchluessel
        End Get
    End Property

    Friend ReadOnly Property bEBriefPasswortGeaendert As Boolean
        Get
            Return mbEBriefPasswortGeaendert
        End Get
    End Property

    Friend ReadOnly Property bGMAPasswortGeaendert As Boolean
        Get
            Return mbGMAPasswortGeaendert
        End Get
    End Property

    Friend ReadOnly Property bAppAkteEMailAdresseGeaendert As Boolean
        Get
            Return mbAppAkteEMailAdresseGeaendert
        End Get
    End Property

    Friend ReadOnly Property bAppAktePasswortGeaendert As Boolean
        Get
            Return mbAppAktePasswortGeaendert
        End Get
    End Property


    Friend ReadOnly Property bRMOBenutzerNummerGeaendert As Boolean
        Get
            Return mbRMOBenutzerNummerGeaendert
        End Get
    End Property

    Friend ReadOnly Property bRMOKundenNummerGeaendert As Boolean
        Get
            Return mbRMOKundenNummerGeaendert
        End Get
    End Property


    Friend ReadOnly Property RMOBenutzerVornameNachnameGeaendert As Boolean
        Get
            Return mbRMOBenutzerVornameNachnameGeaendert
        End Get
    End Property

    Friend ReadOnly Property bZustellungspasswortGeaendert As Boolean
        Get
            Return mbZustellungspasswortGeaendert
        End Get
    End Property

    ''' <summary>
    ''' Creates the COM component by its ProgID with late binding and asks it for a base64 key
    ''' derived from msDeSyncEBriefPasswort. Returns True only when both creation and the call left
    ''' Err.Number at 0. If either step fails, the earlier key stays in msDeSyncEBriefSchluessel.
    ''' </summary>
    Private Function DeSyncEBriefSchlusselErzeugen() As Boolean

        Dim bSchlusselErzeugen As Boolean = False
        Dim objRABoxUser As Object

        On Error Resume Next
        objRABoxUser = CreateObject("Selvolio.RaBox.COM.RaBoxUserC")

        If Err.Number = 0 Then
            msDeSyncEBriefSchluessel = objRABoxUser.GetNewKeyAsBase64(msDeSyncEBriefPasswort)
        End If

        If Err.Number = 0 Then
            bSchlusselErzeugen = True
        End If

        ' Dropping the reference releases the COM object before the method returns.
        If Not objRABoxUser Is Nothing Then objRABoxUser = Nothing

        On Error GoTo 0

        Return bSchlusselErzeugen

    End Function

    ''' <summary>
    ''' GBK_ID des Kunden in eLawyer
    ''' </summary>
    ''' <value>beliebige Zeichenkette</value>
    ''' <returns>beliebige Zeichenkette</returns>
    Public ReadOnly Property sGBKID As String
        Get
            If Not mbGBKIDGelesen Then
                If Len(msGBKID) = 0 Then

                    Dim i As Integer = InStr(1, Notiz, "GBK_ID", CompareMethod.Text)

                    If i > 0 Then
                        ' Mid from i + 6 skips exactly the six marker characters. For Notiz
                        ' "GBK_ID 4711", i = 1 and the text starts with " 4711"; it is then cut at
                        ' the line break by RASplitABC and trimmed.
                        msGBKID = Mid(Notiz, i + 6)
                        RARuntime.Instance.RASplitABC(msGBKID, String.Empty, vbCrLf)
                        msGBKID = Trim(msGBKID)
                    End If

                End If
                mbGBKIDGelesen = True
            End If
            Return msGBKID
        End Get
    End Property

    ''' <summary>
    ''' customer_id des Kunden in govello Portal
    ''' </summary>
    ''' <value>beliebige Zeichenkette</value>
    ''' <returns>beliebige Zeichenkette</returns>
    Public ReadOnly Property sGovelloID As String
        Get
            ' A non-blank BeaId always wins and is returned without touching the cache, so the
            ' Notiz parsing below runs only while BeaId is blank.
            If Not String.IsNullOrWhiteSpace(BeaId) Then
                Return BeaId
            End If

            If Not mbGovelloIDGelesen Then
                If Len(msGovelloID) = 0 Then

                    Dim i As Integer = InStr(1, Notiz, "govello_ID", CompareMethod.Text)

                    If i > 0 Then
                        ' Mid from i + 10 skips the ten marker characters. The trimmed value gets
                        ' the fixed prefix unless it already starts with it (InStr = 1); an empty
                        ' result stays empty.
                        msGovelloID = Mid(Notiz, i + 10)
                        RARuntime.Instance.RASplitABC(msGovelloID, String.Empty, vbCrLf)
                        msGovelloID = Trim(msGovelloID)
                        If Len(msGovelloID) > 0 AndAlso InStr(msGovelloID, "govello-") <> 1 Then
                            msGovelloID = "govello-" & msGovelloID
                        End If
                    Else
                        ' Without the marker, the SafeID forms recognised by GetSafeIDFromNotiz
                        ' are tried; that result is cached like the marker result.
                        msGovelloID = GetSafeIDFromNotiz(Notiz)
                    End If

                End If
                mbGovelloIDGelesen = True
            End If
            Return msGovelloID

        End Get
    End Property

    ''' <summary>
    ''' Looks for the first "SAFE_ID" in the note, ignoring case, and accepts three forms after it.
    ''' Example: "SAFE_ID prod-1234567890123-123456789" gives iStart 1 and iMid 14; the 23 digits
    ''' and hyphen match; the text is lowercased and "_id " becomes "-", giving
    ''' "safe-prod-1234567890123-123456789". Any unexpected exception returns String.Empty.
    ''' </summary>
    Private Function GetSafeIDFromNotiz(ByVal sNotiz As String) As String
        Dim iStart As Integer
        Dim iMid As Integer
        Dim sSafeID As String = String.Empty

        Try
            If Len(sNotiz) > 0 Then
                iStart = InStr(1, sNotiz, "SAFE_ID", CompareMethod.Text)
                If iStart > 0 Then
                    ' Namenskürzel "SAFE_ID" gefunden
                    iMid = iStart + Len("SAFE_ID")
                    ' The " sp1-" and " prod-" prefixes are compared in lower case, so "SAFE_ID
                    ' PROD-" is accepted too; iMid then points at the first digit of the number
                    ' part.
                    If LCase(Mid(sNotiz, iMid, 5)) = " sp1-" Then
                        ' Test-Safe
                        iMid = iMid + 5
                    ElseIf LCase(Mid(sNotiz, iMid, 6)) = " prod-" Then
                        ' Prod-Safe
                        iMid = iMid + 6
                    ElseIf Mid(sNotiz, iMid, 1) = " " Then

                        ' A single space followed by anything else tries the regular-expression
                        ' form on the rest of the note. A match is returned as written, without
                        ' lowercasing. Without a match, or after a logged regex exception, the
                        ' digit test below still runs on the same position.
                        iMid = iMid + 1
                        Try
                            Dim sSafeIdAusNotiz As String = Regex.Match(LTrim(Mid(sNotiz, iMid)), "^" & mSafeIdV2Pattern.Value).Value

                            If Not String.IsNullOrEmpty(sSafeIdAusNotiz) Then
                                Return sSafeIdAusNotiz
                            End If

                        Catch ex As Exception
                            modMain_akten.LogDatei("GetSafeIDFromNotiz " & ex.ToString, modMain_akten.LogDateien.Stammdaten, modMain_akten.AktionLog.Kopieren, modMain_akten.StatusLog.Fehler, Nothing)
                        End Try
                    Else
                        ' Nicht mehrere Namenskürzel im Notizfeld
                        iMid = 0
                    End If

                    ' The Like pattern needs exactly 13 digits, a hyphen and 9 digits; the result
                    ' takes everything from the marker through those 23 characters, hence the
                    ' length iMid - iStart + 23.
                    If iMid > 0 AndAlso Mid(sNotiz, iMid, 23) Like "#############-#########" Then
                        sSafeID = LCase(Mid(sNotiz, iStart, iMid - iStart + 23))
                        sSafeID = Replace(sSafeID, "_id ", "-")
                    End If

                End If
            End If
            Return sSafeID
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function


    ''' <summary>
    ''' Joins its parts with literal dots: two letters, any text, five hex groups of 8-4-4-4-12
    ''' separated by hyphens, then four hex digits. For example
    ''' "ab.x.0123abcd-0123-4567-89ab-0123456789ab.beef" matches. Because ".*" is greedy and does
    ''' not cross line breaks, the match runs to the last such hex tail on that line.
    ''' </summary>
    Private Shared Function BuildSafeIdRegexPattern() As String
        Dim hex As String = "[A-Fa-f0-9]"
        Dim group As Func(Of Integer, String) = Function(n) hex & "{" & CStr(n) & "}"

        Return String.Join(
            "\.",
            "[A-Za-z]{2}",
            ".*",
            String.Join("-", group(8), group(4), group(4), group(4), group(12)),
            group(4))
    End Function

    ''' <summary>
    ''' Exposes a shallow copy: strings and flags are copied per field, but the contact list, bank
    ''' list and Lazy pattern object are shared by the copy and the original.
    ''' </summary>
    Public Function MemberwiseClone() As Object
        Return MyBase.MemberwiseClone()
    End Function

    ''' <summary>
    ''' Writes the contact read flag directly. True stops the colAnsprechpartner getter from
    ''' loading; False allows a load again while the list is empty.
    ''' </summary>
    Public WriteOnly Property AnsprechpartnerNichtLesen() As Boolean
        Set(ByVal Value As Boolean)
            ' Beim "AbSpeichernClick" in Masken1_Adresse wird ein neues Object des Typs "AdressenClass" erzeugt, das eine neue AdressenKlasse erzeugt
            ' und dort wird die Property "Ansprechpartner nicht lesen" nicht mehr zurückgesetzt!

            mbSchongelesen = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored exactly as given, Nothing included. Any non-blank value makes sGovelloID return it in
    ''' place of the Notiz parsing.
    ''' </summary>
    Public Property BeaId() As String
        Get
            Return m_beaId
        End Get
        Set(value As String)
            m_beaId = value
        End Set
    End Property

    Public Property BeaUser() As String
        Get
            Return m_beaUser
        End Get
        Set(value As String)
            m_beaUser = value
        End Set
    End Property

    ''' <summary>
    ''' Joins number, full name and town with single spaces, so empty parts leave doubled spaces;
    ''' for example, Nr "42" with both names empty gives "42" followed by two spaces.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return m_Nr & " " & m_Vor_Nachname & " " & m_OrtNam
    End Function

End Class
