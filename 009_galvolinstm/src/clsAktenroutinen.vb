' Holds routines around case files: size limits, caller-set option flags, allocation of free
' Betreff numbers in fixed-length record files, blanking of such records, folder paths for
' per-year status files and warnings about how many files may still be created. The pool directory
' is shared state: msAlternativerPool, when set, replaces RAPLATZ.sPoolPath for the Betreff search
' and the status paths, and changing it also resets the lazily built aktenSql accessor.
' FreiBetreffNr_ermitteln reads the last number from a runtime slot, advances it and writes it
' back. It then maps the number to a file and record through ErmitteleBetreffdatei and checks that
' record. A record found with a trailing null character is first blanked through Betreff_löschen,
' which builds its 227 bytes with ConvertString_ToByteArray.
#If SILVERLIGHT = 0 Then
Imports Selvolio.Adressen.Shared
#End If
Imports System.IO
Imports galvolin.common.ramain
Imports galvolin.common.contracts
Imports galvolin.routines.ramain
Imports galvolin.stm.contracts

<System.Serializable()> Partial Public Class clsAktenroutinen
    ''' <summary>
    ''' Equals Integer.MaxValue; with the "3bz" marker, numbering wraps back to 1 at this value, so
    ''' the increment in FreiBetreffNr_ermitteln can never overflow.
    ''' </summary>
    Private Const _MAXBETREFFNUMMER As Integer = 2147483647
    Private Const _ASCII_048 As String = "0"
    Private Const _ASCII_065 As String = "A"
    Private Const _ASCII_095 As String = "_"
    ''' <summary>
    ''' Stored inverted behind IgVS: IgVS = True means this flag is False.
    ''' </summary>
    Dim _VertrauensstellungenPruefen As Boolean

    Public Const gconstDatenInit As String = "Datensatz INIT"

    ''' <summary>
    ''' Shown by MaxAktenWarnungsText when no files remain and neither the volume nor the economy
    ''' text family applies.
    ''' </summary>
    Public Const gconstMaxAktenText As String = "ACHTUNG:" & Chr(13) &
        "Mit dieser Demonstrationsversion können jetzt keine Akten mehr angelegt werden. Bitte wenden Sie sich so schnell wie möglich an Ihren SELVOLIO Partner, der Ihnen " &
        "diese Version übergeben hat." & Chr(13) & Chr(13) &
        "Ohne Lizenzierung kann SELVOLIO nur noch eingeschränkt eingesetzt werden!" & Chr(13) &
        "Telefon 030 / 123 45 - 678"

    ''' <summary>
    ''' The "$X" placeholder is replaced by MaxAktenWarnungsText with "1 Akte" or with the count
    ''' followed by " Akten".
    ''' </summary>
    Public Const gconstMaxAktenWarnungsText As String = "ACHTUNG:" & Chr(13) &
        "Mit dieser Demonstrationsversion können Sie nur noch $X anlegen. Um mehr Akten anlegen zu können, setzen Sie sich bitte dringend mit Ihrem SELVOLIO Partner in " &
        "Verbindung, der Ihnen diese Version übergeben hat." & Chr(13) & Chr(13) &
        "Ohne Lizenzierung kann SELVOLIO nur noch eingeschränkt eingesetzt werden!" & Chr(13) &
        "Telefon 030 / 123 45 - 678"

    ''' <summary>
    ''' Economy variants, used when the licence level is above 1 and module 93, 94 or 89 is
    ''' licensed.
    ''' </summary>
    Public Const gconstMaxAktenText_economy As String = "ACHTUNG:" & Chr(13) &
        "Mit dieser Economy-Version können jetzt keine Akten mehr angelegt werden. Bitte wenden Sie sich an Ihren SELVOLIO Partner zwecks Lizenzänderung." & Chr(13) &
        "Telefon 030 / 123 45 - 678"

    Public Const gconstMaxAktenWarnungsText_economy As String = "ACHTUNG:" & Chr(13) &
        "Mit dieser Economy-Version können Sie nur noch $X anlegen. Bitte wenden Sie sich an Ihren SELVOLIO Partner zwecks Lizenzänderung." & Chr(13) &
        "Telefon 030 / 123 45 - 678"

    Public Const gcsTEXT_ACHTUNG As String = "Achtung!"
    Public Const gcsTEXT_AKTION As String = " Wenden Sie sich bitte an Ihren SELVOLIO Partner."
    ''' <summary>
    ''' Placeholders that appear in gcsTEXT_VOLUMENLIZENZ_JAHRE.
    ''' </summary>
    Public Const GCSPLATZHALTER_VORJAHRE As String = "$V"
    Public Const GCSPLATZHALTER_AKTUELLESJAHR As String = "$J"
    Public Const gcsTEXT_VOLUMENLIZENZ_2007 As String = "Die Anlage von Akten ist erst ab dem 01.01.2007 möglich!" & Chr(13) &
                                                        "Aktualisieren Sie bitte das Datum Ihres Computers."

    Public Const gcsTEXT_VOLUMENLIZENZ_JAHRE As String = "Die Anlage von Akten ist nur in den Jahrgängen $V und $J möglich!"

    ''' <summary>
    ''' Volume-licence texts; MaxAktenWarnungsText uses them whenever gbVolumenLizenz is set, and
    ''' "$X" is filled in the same way as for the other families.
    ''' </summary>
    Public Const gcsTEXT_AKTENVOLUMEN_LEER As String = "Achtung!" & Chr(13) &
        "Sie können keine Akten mehr anlegen. Wenden Sie sich bitte an Ihren SELVOLIO Partner."

    Public Const gcsTEXT_AKTENVOLUMEN_FASTLEER As String = "Achtung!" & Chr(13) &
        "Sie können nur noch $X anlegen. Wenden Sie sich bitte an Ihren SELVOLIO Partner."

    Const gconstMaxAkten As Integer = 200

    Public Const gconstMaxAkten_kostenlos As Integer = 100

    Public Const gconstMaxAkten_economy_50 As Integer = 200

    ''' <summary>
    ''' Set only through the write-only silentmode property.
    ''' </summary>
    Private m_silentmode As Boolean
    '---------------------------------------------------------------------------
    ' akte_neu_param_function
    ' werden von der AkteNeuDLL und MarginaliesNDLL gesetzt
    '---------------------------------------------------------------------------
    Private mbFastnamMnamG As Boolean
    Private m_SetzeSB_Anlagenummernkreis As String
    Private mbHauptAkteStattUnterAkte As Boolean

    Private mbGetAkteBeteiligteNichtLesen As Boolean
    Private mbNurPRSchreiben As Boolean
    Private mbNamensListenNichtSchreiben As Boolean

    Private mvarclsAkte As clsAkte
    Private gbAktenDLL_DebugMode As Boolean
    Private mbSachbearbeiterZweistellig As Boolean
    Private mbAktenDLL_PutAkteNeueAkte As Boolean
    Private mlLeseArt As raEnumlleseart
    '
    Private mvarAktenDLL_PutAkteZulassen As Boolean

    Private Nullstring As String
    Private mbDebug As Boolean


    ''' <summary>
    ''' 2 ^ 30 is evaluated as a Double and stored as the Integer 1073741824.
    ''' </summary>
    Private Const P_CLIDDATUM As Integer = 2 ^ 30

    ''' <summary>
    ''' When True, every max* property below returns the smaller limit even after conversion state
    ''' NR16 is reached.
    ''' </summary>
    Dim m_bAkten_Auf_SQL_Temporär_abgeschaltet As Boolean
    ''' <summary>
    ''' The Lazy wrapper builds the Akten_SQL object on first read; sAlternativerPool swaps in a new
    ''' wrapper, so the next read builds one for the new pool.
    ''' </summary>
    Private ReadOnly Property aktenSql As Akten_SQL
        Get
            Return _aktenSql.Value
        End Get
    End Property
    Public WriteOnly Property silentmode() As Boolean
        Set(ByVal value As Boolean)
            m_silentmode = value
        End Set
    End Property
    ''' <summary>
    ''' Default indexed property, so obj(jahr, kreis) reads or writes the last issued file number
    ''' for that year and number range through aktenSql; bCommitTrans only matters to the setter.
    ''' </summary>
    Default Public Property LiefereLetzteAktennummer(Jahrgang As Integer, Anlagenummernkreis As Integer, Optional bCommitTrans As Boolean = False) As String
        Get
            Return aktenSql.NummernkreisAkte(Jahrgang, Anlagenummernkreis)
        End Get
        Set(value As String)
            aktenSql.NummernkreisAkte(Jahrgang, Anlagenummernkreis, bCommitTrans) = value
        End Set
    End Property
    ''' <summary>
    ''' All five limit properties follow one rule: the larger value only when NR16 is reached and
    ''' SQL is not switched off. For example, NR16 reached with the flag False gives 80; with the
    ''' flag True it gives 30. And evaluates both operands.
    ''' </summary>
    Public ReadOnly Property maxAktenkurzbezeichnung() As Integer
        Get
            If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.NR16) And m_bAkten_Auf_SQL_Temporär_abgeschaltet = False Then
                maxAktenkurzbezeichnung = 80
            Else
                maxAktenkurzbezeichnung = 30
            End If
        End Get
    End Property
    Public ReadOnly Property maxAktenlangbezeichnung() As Integer
        Get
            If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.NR16) And m_bAkten_Auf_SQL_Temporär_abgeschaltet = False Then
                maxAktenlangbezeichnung = 80
            Else
                maxAktenlangbezeichnung = 50
            End If
        End Get
    End Property
    Public ReadOnly Property maxBeteiligte() As Integer
        Get
            If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.NR16) And m_bAkten_Auf_SQL_Temporär_abgeschaltet = False Then
                maxBeteiligte = 999
            Else
                maxBeteiligte = 30
            End If
        End Get
    End Property
    Public ReadOnly Property maxUnterakten() As Integer
        Get
            If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.NR16) And m_bAkten_Auf_SQL_Temporär_abgeschaltet = False Then
                maxUnterakten = 99
            Else
                maxUnterakten = 9
            End If
        End Get
    End Property
    ''' <summary>
    ''' Gives 9 resubmission dates in the extended case and 2 otherwise.
    ''' </summary>
    Public ReadOnly Property maxWiedervorlagen() As Integer
        Get
            If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.NR16) And m_bAkten_Auf_SQL_Temporär_abgeschaltet = False Then
                maxWiedervorlagen = 9
            Else
                maxWiedervorlagen = 2
            End If
        End Get
    End Property
    Public WriteOnly Property AktenDLL_FASTnamGNamM() As Boolean
        Set(ByVal Value As Boolean)
            mbFastnamMnamG = Value
        End Set
    End Property

    Public Property SetzeSB_Anlagenummernkreis() As String
        Get
            Return m_SetzeSB_Anlagenummernkreis
        End Get
        Set(ByVal value As String)
            m_SetzeSB_Anlagenummernkreis = value
        End Set
    End Property

    Public Property AktenDLL_bHauptAkteStattUnterAkte() As Boolean
        Get
            AktenDLL_bHauptAkteStattUnterAkte = mbHauptAkteStattUnterAkte
        End Get
        Set(ByVal Value As Boolean)
            mbHauptAkteStattUnterAkte = Value
        End Set
    End Property

    ''' <summary>
    ''' The setter acts only on a real change: it clears AufbewahrungsdauerReferateGelesen so that
    ''' data is read again, and it forwards the path to VertrauensstellungenFunc when one exists.
    ''' Assigning the current value keeps the existing SQL accessor.
    ''' </summary>
    Public Property sAlternativerPool() As String
        Get
            Return msAlternativerPool
        End Get
        Set(ByVal value As String)
            If value <> msAlternativerPool Then
                AufbewahrungsdauerReferateGelesen = False
                msAlternativerPool = value
                ' The lambda captures value, so the connection object for the new pool is built on
                ' first use of aktenSql, not here.
                _aktenSql = New Lazy(Of Akten_SQL)(Function() CreateAkten_SQL(value))
                If VertrauensstellungenFunc IsNot Nothing Then
                    VertrauensstellungenFunc.AlternativerPoolPath = msAlternativerPool
                End If
            End If

        End Set
    End Property

    Public Property AktenDLL_KeinenDatensatzLock() As Boolean
        Get
            AktenDLL_KeinenDatensatzLock = m_AktenDLL_KeinenDatensatzLock
        End Get
        Set(ByVal value As Boolean)
            m_AktenDLL_KeinenDatensatzLock = value
        End Set
    End Property

    Public Property AktenDLL_bGetAkteBeteiligteNichtLesen() As Boolean
        Get
            AktenDLL_bGetAkteBeteiligteNichtLesen = mbGetAkteBeteiligteNichtLesen
        End Get
        Set(ByVal Value As Boolean)
            mbGetAkteBeteiligteNichtLesen = Value
        End Set
    End Property

    Public Property AktenDLL_PutAkteNeueAkte() As Boolean
        Get
            AktenDLL_PutAkteNeueAkte = mbAktenDLL_PutAkteNeueAkte
        End Get
        Set(ByVal Value As Boolean)
            mbAktenDLL_PutAkteNeueAkte = Value
        End Set
    End Property


    Public Property AktenDLL_PutAkteZulassen() As Boolean
        Get
            AktenDLL_PutAkteZulassen = mvarAktenDLL_PutAkteZulassen
        End Get
        Set(ByVal Value As Boolean)
            mvarAktenDLL_PutAkteZulassen = Value
        End Set
    End Property

    Public Property bAkten_Auf_SQL_Temporär_abgeschaltet() As Boolean
        Get
            Return m_bAkten_Auf_SQL_Temporär_abgeschaltet
        End Get
        Set(ByVal value As Boolean)
            m_bAkten_Auf_SQL_Temporär_abgeschaltet = value
        End Set
    End Property

    Public Property AktenDLL_DebugMode() As Boolean
        Get
            AktenDLL_DebugMode = gbAktenDLL_DebugMode
        End Get
        Set(ByVal Value As Boolean)
            gbAktenDLL_DebugMode = Value
        End Set
    End Property

    Public Property AktenDLL_bNurPRSchreiben() As Boolean
        Get
            AktenDLL_bNurPRSchreiben = mbNurPRSchreiben
        End Get
        Set(ByVal Value As Boolean)
            mbNurPRSchreiben = Value
        End Set
    End Property

    Public Property AlteAktenkurzbezeichnung As String
        Get
            Return m_AlteAktenkurzbezeichnung
        End Get
        Set(value As String)
            m_AlteAktenkurzbezeichnung = value
        End Set
    End Property

    ''' <summary>
    ''' Hidden from IntelliSense and designers; the getter and setter both invert the stored flag.
    ''' </summary>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never), System.ComponentModel.Browsable(False)>
    Public Property IgVS As Boolean
        Get
            Return (Not _VertrauensstellungenPruefen)
        End Get
        Set(value As Boolean)
            _VertrauensstellungenPruefen = Not value
        End Set
    End Property
    <Obsolete("No op. Connection management is done internally.")>
    Public Sub Close_SQL_Connection()
    End Sub
    ''' <summary>
    ''' Text before the first "/" becomes Mandaten and text after it becomes Gegner; without a
    ''' slash, everything is Mandaten and Gegner is empty.
    ''' </summary>
    Private Sub TeileGegnerMandant(sAktenKurzBez As String, ByRef Gegner As String,
        ByRef Mandaten As String)
        Try
            Dim i As Integer
            i = InStr(sAktenKurzBez, "/")
            If i > 0 Then
                Mandaten = sAktenKurzBez.RASubString(0, i - 1)
                Gegner = sAktenKurzBez.RASubString(i)
            Else
                Mandaten = sAktenKurzBez
                Gegner = String.Empty
            End If

            ' One trailing dot is cut from Mandaten (any slashes left in it are then removed), and
            ' one leading dot is cut from Gegner, before both are trimmed. With this,
            ' "Meier./.Schulz" gives Mandaten "Meier" and Gegner "Schulz".
            If Right(Mandaten, 1) = "." Then
                Mandaten = Mandaten.RASubString(0, (Mandaten.Length - 1)).Replace("/", "")
            End If

            If Gegner.RASubString(0, 1) = "." Then
                Gegner = Gegner.RASubString(1)
            End If
            Mandaten = Mandaten.Trim
            Gegner = Gegner.Trim

        Catch e As Exception
            MsgBox(Err.Number & Chr(13) & "TeileGegnerMandant" & Chr(13) & Erl(), vbSystemModal +
                   vbQuestion + vbCritical, "Information")
        End Try
    End Sub

    ''' <summary>
    ''' Parses the text with CDate and returns its OLE Automation date number. Any exception is
    ''' swallowed and the Double result is then 0, because Nothing converts to 0.0.
    ''' </summary>
    Public Shared Function convertDateString_toBinaryDouble(Ausdruck As String) As Double
        Try
            If Ausdruck.Trim = "" Then Ausdruck = "0"
            Return CDate(Ausdruck).ToOADate
        Catch e As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Picks one of three text families (volume, economy or demo). A count of 0 gives the stop
    ''' text, 1 gives the singular "1 Akte", and any other count, negative ones included, gives the
    ''' plural form (for example 5 gives "5 Akten").
    ''' </summary>
    Public Sub MaxAktenWarnungsText(lAnzahlVerbleibendeAkten As Integer)
        Dim Meldung As String

        If gbVolumenLizenz Then
            Select Case lAnzahlVerbleibendeAkten
                Case 0
                    Meldung = gcsTEXT_AKTENVOLUMEN_LEER
                Case 1
                    Meldung = gcsTEXT_AKTENVOLUMEN_FASTLEER.Replace("$X", "1 Akte")
                Case Else
                    Meldung = gcsTEXT_AKTENVOLUMEN_FASTLEER.Replace("$X", lAnzahlVerbleibendeAkten & " Akten")
            End Select

        Else
            If RARuntime.Instance.RAlLizenz2001 > 1 And (RARuntime.Instance.RAb_ModulIstLizenziert(93) Or RARuntime.Instance.RAb_ModulIstLizenziert(94) Or RARuntime.Instance.RAb_ModulIstLizenziert(89)) Then
                If lAnzahlVerbleibendeAkten = 1 Then
                    Meldung = gconstMaxAktenWarnungsText_economy.Replace("$X", "1 Akte")
                ElseIf lAnzahlVerbleibendeAkten = 0 Then
                    Meldung = gconstMaxAktenText_economy
                Else
                    Meldung = gconstMaxAktenWarnungsText_economy.Replace("$X", lAnzahlVerbleibendeAkten & " Akten")
                End If

            Else
                If lAnzahlVerbleibendeAkten = 1 Then
                    Meldung = gconstMaxAktenWarnungsText.Replace("$X", "1 Akte")
                ElseIf lAnzahlVerbleibendeAkten = 0 Then
                    Meldung = gconstMaxAktenText
                Else
                    Meldung = gconstMaxAktenWarnungsText.Replace("$X", lAnzahlVerbleibendeAkten & " Akten")
                End If
            End If
        End If

        ' A partner.rtf in the data path switches the output to the modal frmpartner dialog;
        ' otherwise a message box is used. Under a volume licence, counts of zero or less get the
        ' exclamation icon.
        If RARuntime.Instance.RAFileExist(RAPLATZ.sDatPath & "\partner.rtf") Then
            Dim Partnerfenster As New galvolin.stm.frmpartner
            Partnerfenster.lblMessage.Text = Meldung
            Partnerfenster.ShowDialog()
        Else
            If gbVolumenLizenz Then
                MsgBox(Meldung, If(lAnzahlVerbleibendeAkten <= 0, vbExclamation, vbInformation), "Hinweis")
            Else
                MsgBox(Meldung, vbSystemModal + vbCritical, "Information")
            End If
        End If
    End Sub

    '-------------------------------------------------------------------
    ' Datm: 22.04.1997
    '-------------------------------------------------------------------
    Public Function FreiBetreffNr_ermitteln(ByRef lNeueBetreffNr As Integer) As Boolean
        ' Allocates the next free Betreff number. The method reads the last number, advances it,
        ' writes it back and inspects the matching record until one is free. It returns True with
        ' lNeueBetreffNr set, and False when the error handler gives up.
        Dim sDateiname As String = String.Empty
        Dim sBetreffpfad, sMsg As String
        Dim strInh As String = String.Empty
        Dim strProtokoll As String = String.Empty
        Dim iFF, iSatzNummer, iDatensatzNummer, iPerformedSleep As Integer
        Dim bDatei, bDatensatz, bDatensatzGelesen, bProtokoll As Boolean
        Dim datenbestand As Betreffs
        Dim iErrorZaehler As Integer

        ' The numbered labels give Erl() a position for the error message built in Fehler.
        On Error GoTo Fehler
1000:       FreiBetreffNr_ermitteln = False
2000:       iErrorZaehler = 0
2100:       Do
2200:           iPerformedSleep = RARuntime.Instance.RADatDollarEx(112, strInh)
2300:           Select Case iPerformedSleep
                Case 70
                    ' Andere Arbeitspfadstation bearbeitet den Datensatz gerade...warten
2500:                   If iErrorZaehler < 3 Then
                        iErrorZaehler = iErrorZaehler + 1
2700:                       RARuntime.Instance.RABSleep(1000)

                        Continue Do
                    End If
                    ' Zu lange gewartet....irgendwas läuft schief:
2900:                   Exit Do
            End Select
3200:           Exit Do
3400:       Loop
3500:       iSatzNummer = Val(strInh)
3600:       If RARuntime.Instance.RADAT(273).Contains("P") Then
            bProtokoll = True
3800:           strProtokoll = "FreiBetreffNr_ermitteln, Letzte Betreffnr.: " & iSatzNummer & " (" & iPerformedSleep & ", " & strInh & ", " & Len(strInh) & ") Benutzer: " & rabenutzer.lNummer & " Zeit: " & Now.ToString("dd.MM.yyyy HH:mm:ss") & " Programm: " & ProgrammNamen()
        Else
            bProtokoll = False
        End If
5000:       bDatensatz = False
5100:       Do
5200:           If iSatzNummer < 0 Then
                iSatzNummer = 1

            ElseIf RARuntime.Instance.RADAT(602).Contains("3bz") Then
                If iSatzNummer < _MAXBETREFFNUMMER Then
                    iSatzNummer = iSatzNummer + 1
                Else
                    iSatzNummer = 1
                End If
            Else
                If iSatzNummer < 9524280 Then
                    iSatzNummer = iSatzNummer + 1
                Else
                    iSatzNummer = 1
                End If
            End If

            ' Neue Betreffnr. zurücksichern:
5300:           RARuntime.Instance.RAWriteDatDollar(112, CStr(iSatzNummer))
            ' Datensatz einlesen und auf Lücke prüfen
6000:           bDatei = False    ' Datei ist nicht geöffnet
6100:           iFF = FreeFile()
6200:           iErrorZaehler = 0
6300:           iDatensatzNummer = ErmitteleBetreffdatei(iSatzNummer, sDateiname)
6400:           If Len(msAlternativerPool) > 0 Then
                sBetreffpfad = msAlternativerPool
            Else
                sBetreffpfad = RAPLATZ.sPoolPath
            End If
6500:           sDateiname = RARuntime.Instance.RAAddBackSlash(sBetreffpfad) & sDateiname
6600:           If gbAktenDLL_DebugMode = True Then MsgBox("Datensatz: " & iDatensatzNummer & Chr(13) & "Datei: " & sDateiname & Chr(13) & "Modus: " & "Random Access Read Write Shared", vbInformation + vbSystemModal, "Test-Modus")
6700:           FileOpen(iFF, sDateiname, OpenMode.Random, OpenAccess.ReadWrite, OpenShare.Shared, 227)
6800:           bDatei = True    ' Datei kurzzeitig geöffnet
6900:           If LOF(iFF) \ 227 < iDatensatzNummer Then
7000:               bDatensatz = True    ' neuer Satz
            Else
7200:               bDatensatzGelesen = True    ' Datensatz ist verfügbar
                iErrorZaehler = 0
                datenbestand.sBetreff = Space(227)

7500:               FileGet(iFF, datenbestand, iDatensatzNummer)
7600:               If bDatensatzGelesen = True Then
7700:                   strInh = Right(Trim(datenbestand.sBetreff), 1)
7800:                   If strInh = vbNullChar Then
                        If Mid(datenbestand.sBetreff, 226, 1) = "#" Then
                            strInh = "#"
                        End If
                    End If
7900:                   If strInh <> "#" Then

8200:                       If strInh = vbNullChar Then
8300:                           FileClose(iFF)
                            bDatei = False    ' Datei geschlossen
8700:                           Betreff_löschen(iSatzNummer)
                        End If
                        bDatensatz = True    ' Satz wird überschrieben
                    End If
                End If
            End If
9400:           If bDatei Then
9500:               FileClose(iFF)
9600:               bDatei = False
            End If
9800:           If bDatensatz = True Then
9900:               lNeueBetreffNr = iSatzNummer
10000:              Exit Do
            End If
10200:      Loop
10300:
11000:      If bProtokoll Then
11100:          strProtokoll = strProtokoll & vbNewLine & "FreiBetreffNr_ermitteln, Neue Betreffnr.: " & lNeueBetreffNr &
                " Benutzer: " & rabenutzer.lNummer & " Zeit: " & Now.ToString("dd.MM.yyyy HH:mm:ss") & " Programm: " & ProgrammNamen() & vbNewLine & New String("-"c, 80)

11200:          BetreffProtokollSchreiben(strProtokoll)
        End If

99000:      FreiBetreffNr_ermitteln = True
        Exit Function

Fehler:
        ' Errors 55 (file already open) and 70 (permission denied) are retried up to ten times
        ' after a short sleep; Resume repeats the failing line. After that, an open file makes the
        ' handler mark the record unread and Resume Next. Otherwise the user may choose Retry,
        ' which resets the counter.
        If Err.Number <> 0 Then
            'Erstelle Fehlernachricht
            sMsg = "Fehler: " & Err.Number & vbCr & Err.Description & vbCr &
                "Zeile: " & Erl() & vbCr &
                "Datei: " & sDateiname
            Select Case Err.Number
                Case 55, 70
                    If iErrorZaehler < 10 Then
                        iErrorZaehler = iErrorZaehler + 1
                        RARuntime.Instance.RABSleep(gconstMaxAkten_kostenlos)
                        Resume
                    Else
                        If bDatei Then
                            bDatensatzGelesen = False
                            Resume Next
                        End If
                        If MsgBox(sMsg, vbRetryCancel + vbSystemModal,
                            "FreiBetreffNr_ermitteln") = vbRetry Then
                            iErrorZaehler = 0
                            Resume
                        End If
                    End If
                ' Any other error is only reported; execution then falls through, closes an open
                ' file and returns False as set at the start.
                Case Else
                    MsgBox(sMsg, vbSystemModal + vbQuestion + vbCritical,
                        "FreiBetreffNr_ermitteln")
            End Select
        End If
        If bDatei Then
            FileClose(iFF)
        End If
        On Error GoTo 0
    End Function

    ''' <summary>
    ''' Each file holds 32000 records: numbers up to 32000 go to "betreff", and up to 64000 to
    ''' "2betreff" at n - 32000. With "3bz", 70000 gives 70000 \ 32000 = 2 with remainder 6000, so
    ''' "3betreff" record 6000. 96000 leaves remainder 0, so "3betreff" record 32000. Without "3bz",
    ''' all higher numbers share "3betreff" at n - 64000.
    ''' </summary>
    Private Function ErmitteleBetreffdatei(lBetreffNr As Integer, ByRef sDateiname As String) As Integer
        Select Case lBetreffNr
            Case Is < 32001
                sDateiname = "betreff"
                Return lBetreffNr
            Case Is < 64001
                sDateiname = "2betreff"
                Return lBetreffNr - 32000
            Case Else
                If RARuntime.Instance.RADAT(602).Contains("3bz") Then
                    Dim lDatei As Integer = 0
                    lDatei = lBetreffNr \ 32000
                    lBetreffNr = lBetreffNr Mod 32000
                    If lBetreffNr = 0 Then
                        lBetreffNr = 32000
                    Else
                        lDatei = lDatei + 1
                    End If

                    sDateiname = String.Concat(lDatei.ToString, "betreff")
                    Return lBetreffNr

                Else
                    sDateiname = "3betreff"
                    Return lBetreffNr - 64000
                End If
        End Select
    End Function

    '-------------------------------------------------------------------
    ' Datm: 04.02.2000
    '       löscht Betreffsatz
    '-------------------------------------------------------------------
    Public Function Betreff_löschen(lng_SatzNr As Integer) As Boolean
        ' Zero is refused with False. Otherwise the record at offset (record - 1) * 227 is
        ' overwritten with 227 spaces; record 5 starts at byte 908. The file is always taken from
        ' RAPLATZ.sPoolPath.
        Dim Datei As String = String.Empty
        Dim StandardDatensatzdaten As String
        Betreff_löschen = False
        If lng_SatzNr = 0 Then
            Exit Function
        End If
        lng_SatzNr = ErmitteleBetreffdatei(lng_SatzNr, Datei)

        Dim fs As System.IO.FileStream
        Dim binWr As System.IO.BinaryWriter
        ' FileMode.Open requires an existing file, and this call sits outside the Try. A missing
        ' file raises to the caller, and in FreiBetreffNr_ermitteln that reaches its On Error
        ' handler.
        fs = New FileStream(RARuntime.Instance.RAAddBackSlash(RAPLATZ.sPoolPath) & Datei, FileMode.Open,
            FileAccess.Write)
        binWr = New BinaryWriter(fs)
        Try
            binWr.BaseStream.Position = (lng_SatzNr - 1) * 227
            'Datensatz schreiben
            StandardDatensatzdaten = New String(" ", 227)
            ' A blanked record trims to an empty string, which has no "#" ending, so
            ' FreiBetreffNr_ermitteln will treat it as free.
            binWr.Write(ConvertString_ToByteArray(StandardDatensatzdaten, 227))
            binWr.Flush()
        Catch ex As Exception
            MsgBox(ex.ToString) : Return False
        Finally
            binWr.Close()
            fs.Close()
        End Try
        Betreff_löschen = True
    End Function

    ''' <summary>
    ''' Returns exactly Anzahl bytes: the first Anzahl characters go through Asc (ANSI code), and
    ''' the rest are padded with spaces. For example, "AB" with 5 gives 65, 66, 32, 32, 32. An empty
    ''' string gives Anzahl spaces, and an empty string with 0 gives Nothing.
    ''' </summary>
    Public Shared Function ConvertString_ToByteArray(Ausdruck As String, Anzahl As Integer) As Byte()
        Dim bAusdruck() As Byte

        Dim i As Integer = 0
        Dim i2 As Integer = 0

        i2 = Ausdruck.Length

        If i2 = 0 And Anzahl = 0 Then
            Return Nothing
        End If
        If i2 > Anzahl Then
            ' Festsetzung der Anzahl
            i2 = Anzahl
        ElseIf i2 = 0 Then
            i2 = Anzahl
            ' Terminbestätigung M $ aus 349: Zeichenkettenverschiebung
            Ausdruck = Space(Anzahl)
        End If
        ReDim bAusdruck(Anzahl - 1)
        ' If Asc yields a value above 255, CByte throws; the message box is shown and the partly
        ' filled array is still returned.
        Try
            For i = 0 To i2 - 1
                bAusdruck(i) = CByte(Asc(Ausdruck.Substring(i, 1)))
            Next
            ' leere Bytes mit Leerzeichen auffüllen
            If i2 < Anzahl Then
                For i = i2 To Anzahl - 1
                    bAusdruck(i) = CByte(32) ' Luecken mit Leerzeichen fuellen
                Next
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
        Return bAusdruck
    End Function

    ''' <summary>
    ''' Builds the folder pr\aktstand\&lt;year&gt; under the active pool. The folder name is the
    ''' two-digit year unless both today and vonjahr are past the cutoff year in the code; then it
    ''' is the four-digit year, and sub-files get a "u" prefix. For example, vonjahr 1998 and number
    ''' 17 give ...\aktstand\98\17.txt. Substring(2, 2) needs a year of at least four digits.
    ''' </summary>
    Private Function LiefereAktStandDateiname(sAktennummer As String, lLfdnummer As Integer,
        vonjahr As Integer, bIsUnterakte As Boolean) As String
        Dim strDateinummer As String = vonjahr.ToString.Substring(2, 2)
        Dim strDateiname As String = lLfdnummer.ToString & ".txt"
        Dim bUnterakte As Boolean = DateTime.Today.Year > 2020 And vonjahr > 2020
        If bUnterakte And (IsUnterAktenNummer(sAktennummer) Or bIsUnterakte) Then
            strDateinummer = vonjahr.ToString
            strDateiname = "u" & lLfdnummer.ToString & ".txt"
        Else
            If DateTime.Today.Year > 2020 And vonjahr > 2020 Then
                strDateinummer = vonjahr.ToString
            End If
        End If

        If Len(msAlternativerPool) > 0 Then
            LiefereAktStandDateiname = Path.Combine(msAlternativerPool, "pr\aktstand\" & strDateinummer)
        Else
            LiefereAktStandDateiname = Path.Combine(RAPLATZ.sPoolPath, "pr\aktstand\" & strDateinummer)
        End If
        ' The folder is created here when missing, so callers get a writable location.
        If RARuntime.Instance.RADirExist(LiefereAktStandDateiname) = 0 Then
            RARuntime.Instance.RACreatePath(LiefereAktStandDateiname)
        End If
        LiefereAktStandDateiname = LiefereAktStandDateiname & "\" & strDateiname
    End Function

    ''' <summary>
    ''' Removes every occurrence of the text followed by a line break; a matching final line without
    ''' a trailing line break stays.
    ''' </summary>
    Private Function LöscheZeile(sSuchText As String, sBuffer As String) As String
        Return sBuffer.Replace(sSuchText & vbNewLine, String.Empty)
    End Function


    ''' <summary>
    ''' Empty input gives an empty name. Otherwise DateinameFürNam gets both the ANSI-converted and
    ''' the original name. Any exception is reported in a message box and the result stays empty.
    ''' </summary>
    Private Function ErstelleDateiNamen(sName As String) As String
        ErstelleDateiNamen = String.Empty
        Try
            If Len(sName) = 0 Then
                Exit Function
            End If

            ErstelleDateiNamen = DateinameFürNam(RARuntime.Instance.RAToAnsi(sName),
                sName)
        Catch e As Exception
            MsgBox(Err.Number & Chr(13) & "ErstelleDateiNamen" & Chr(13) & Erl(), vbSystemModal +
                vbQuestion + vbCritical, "Information")
        End Try
    End Function
End Class
