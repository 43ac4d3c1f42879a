' Holds the data of one file record (Akte) as a serializable object and, for a few values, derives
' what callers read from runtime configuration rather than returning the stored field. Most
' properties simply wrap a backing field. Collections and helper objects are created lazily on
' first read, so their getters do not hand back Nothing. The short and long names switch between
' two sets of backing fields through IsOnSql, which depends on the runtime conversion state and on
' the Friend flag bAktenAufSQLServerAbgeschaltet. Location, file-marker text, clerk display name,
' currency and retention period are computed or cached on read, partly through mask lookups.
' clsAktenStundensaetze pairs a clerk string with an hourly rate for lstStundensaetze.
Option Strict On
Option Explicit On

Imports galvolin.ui
Imports galvolin.db
Imports talrevik.central.db
Imports galvolin.stm.Akten
Imports galvolin.stm.Sachbearbeiter
Imports galvolin
Imports galvolin.common.contracts
Imports galvolin.common.ramain

''' <summary>
''' Binary serialization of this attribute-marked class includes every instance field, so each field
''' type, including the collections and helper objects, must itself be serializable or serialization
''' fails at runtime.
''' </summary>
<Serializable()> _
Public Class clsAkte


    ''' <summary>
    ''' Sentinel passed as the first argument to the mask-data searches and compared with their
    ''' returned index, where any value above it counts as a hit.
    ''' </summary>
    Private Const CB_ERR As Integer = (-1)
    ''' <summary>
    ''' Tells whether the location in m_AktenStandortAusMaskeAktOrt has already been resolved
    ''' against the locations mask; the sAktenStandort setter clears it so the next resolving read
    ''' runs the lookup again.
    ''' </summary>
    Private m_AktenStandortMaskeAktOrtBeachtet As Boolean = False
    ''' <summary>
    ''' Cached location returned by sAktenStandort(True); it starts as a copy of the stored location
    ''' and may be replaced by the matching full mask entry.
    ''' </summary>
    Private m_AktenStandortAusMaskeAktOrt As String = String.Empty

    ''' <summary>
    ''' Read mode of the record; written only through the Friend property lWieWurdeAkteGelesen and
    ''' exposed to other assemblies read-only through LeseArt.
    ''' </summary>
    Private mlWieWurdeAkteGelesen As clsAktenroutinen.raEnumlleseart

    Public ReadOnly Property LeseArt() As clsAktenroutinen.raEnumlleseart
        Get
            Return mlWieWurdeAkteGelesen
        End Get
    End Property
    Friend Property lWieWurdeAkteGelesen() As clsAktenroutinen.raEnumlleseart
        Get
            Return mlWieWurdeAkteGelesen
        End Get
        Set(ByVal Value As clsAktenroutinen.raEnumlleseart)
            mlWieWurdeAkteGelesen = Value
        End Set
    End Property

    ''' <summary>
    ''' Several members are aliases with the same value: Anwaltsakte, Anwalt and Akte equal
    ''' Rechtsanwaltsakte (1), Notariatsakte, Notariat and taUVFallAkte equal 2, and Insolvenzakte
    ''' and taInsolvenzverfahren equal 3. Comparisons cannot tell aliases apart, and turning such a
    ''' value back into a name may yield any of them.
    ''' </summary>
    Public Enum EnumAktentyp
        Nicht_Definiert = 0
        Anwaltsakte = Rechtsanwaltsakte
        Notariatsakte = Notarakte
        Insolvenzakte = Insolvensakte
        Anwalt = Rechtsanwaltsakte
        Notariat = Notarakte
        Rechtsanwaltsakte = 1
        Notarakte = 2
        Insolvensakte = 3
        Schlichtungsakte = 4
        ''' <summary>
        ''' Shares the value 2 with Notarakte, so a file stored with this type reads back as a
        ''' notary file type in every comparison.
        ''' </summary>
        taUVFallAkte = 2
        taInsolvenzverfahren = Insolvensakte
        Akte = Rechtsanwaltsakte
        ' Kinds of ZV files (fee advice, PZU, to be paid).
        enumAktentypBeratungskosten = 5
        enumAktentypPZU = 6
        enumAktentypZuZahlen = 7
    End Enum


    ''' <summary>
    ''' Backing field shared by sdiktatzeichenerfasser and sDiktatzeichenErsteller; writing either
    ''' property changes what both return.
    ''' </summary>
    Private m_sdiktatzeichenerfasser As String = String.Empty

    ''' <summary>
    ''' Cached clerk display name. The bAktenSBVornameNachname setter fills it as first name then
    ''' last name; otherwise the sAktensachbearbeiterBezeichnung getter fills it lazily as last
    ''' name, comma, first name.
    ''' </summary>
    Private mvarsAktensachbearbeiterBezeichnung As String = String.Empty
    Private mvarbAktenSBVornameNachname As Boolean
    Private m_sHauptAkteZurUnterakte As String = String.Empty
    ''' <summary>
    ''' Created eagerly with the object, unlike the collections below, which their getters create on
    ''' first read.
    ''' </summary>
    Private mclsInfoDatei As New clsInfoDatei
    Private mcolWV As colWiedervorlagen
    Private mcolAktenbeteiligte As colAktenbeteiligte
    Private mcolSBsZurAkte As colSBsZurAkte

    ''' <summary>
    ''' The getter creates an empty collection when the field is Nothing, so assigning Nothing only
    ''' means a fresh empty collection on the next read.
    ''' </summary>
    Public Property colSBsZurAkte() As colSBsZurAkte
        Get
            If mcolSBsZurAkte Is Nothing Then
                mcolSBsZurAkte = New colSBsZurAkte
            End If
            ' Assigning to the property name sets the getter's return value.
            colSBsZurAkte = mcolSBsZurAkte
        End Get
        Set(ByVal value As colSBsZurAkte)
            mcolSBsZurAkte = value
        End Set
    End Property

    ''' <summary>
    ''' Same storage as sDiktatzeichenErsteller further down.
    ''' </summary>
    Public Property sdiktatzeichenerfasser() As String
        Get
            Return m_sdiktatzeichenerfasser
        End Get
        Set(ByVal Value As String)
            m_sdiktatzeichenerfasser = Value
        End Set
    End Property

    Public Property OnlineAufschlagArt() As Integer
        Get
            Return m_OnlineAufschlagArt
        End Get
        Set(ByVal Value As Integer)
            m_OnlineAufschlagArt = Value
        End Set
    End Property
    Dim m_OnlineAufschlagArt As Integer
    Public Property dOnlineAufschlag() As Double
        Get
            Return m_dOnlineAufschlag
        End Get
        Set(ByVal Value As Double)
            m_dOnlineAufschlag = Value
        End Set
    End Property
    Dim m_dOnlineAufschlag As Double
    Public Property bHonorarVereinbarung() As Boolean
        Get
            Return m_bHonorarVereinbarung
        End Get
        Set(ByVal Value As Boolean)
            m_bHonorarVereinbarung = Value
        End Set
    End Property
    Dim m_bHonorarVereinbarung As Boolean
    Public Property bWebAkte() As Boolean
        Get
            Return m_bWebAkte
        End Get
        Set(ByVal Value As Boolean)
            m_bWebAkte = Value
        End Set
    End Property
    Dim m_bWebAkte As Boolean
    Public Property bGegner1_istBevollm() As Boolean
        Get
            Return m_bGegner1_istBevollm
        End Get
        Set(ByVal Value As Boolean)
            m_bGegner1_istBevollm = Value
        End Set
    End Property
    Dim m_bGegner1_istBevollm As Boolean
    Public Property bUnterAktenAlteStruktur() As Boolean
        Get
            Return m_bUnterAktenAlteStruktur
        End Get
        Set(ByVal Value As Boolean)
            m_bUnterAktenAlteStruktur = Value
        End Set
    End Property
    Dim m_bUnterAktenAlteStruktur As Boolean

    Public Property sUnterAkteZurHauptakte() As String
        Get
            Return m_sUnterAkteZurHauptakte
        End Get
        Set(ByVal Value As String)
            m_sUnterAkteZurHauptakte = Value
        End Set
    End Property
    Dim m_sUnterAkteZurHauptakte As String = String.Empty
    Public Property sHauptAkteZurUnterakte() As String
        Get
            Return m_sHauptAkteZurUnterakte
        End Get
        Set(ByVal Value As String)
            m_sHauptAkteZurUnterakte = Value
        End Set
    End Property
    Dim m_bNeueBeteiligte As Boolean
    Public Property bAkteAusDatenImport() As Boolean
        Get
            Return m_bAkteAusDatenImport
        End Get
        Set(ByVal Value As Boolean)
            m_bAkteAusDatenImport = Value
        End Set
    End Property
    Dim m_bAkteAusDatenImport As Boolean
    Public Property bAkteImportiert() As Boolean
        Get
            Return m_bAkteImportiert
        End Get
        Set(ByVal Value As Boolean)
            m_bAkteImportiert = Value
        End Set
    End Property
    Dim m_bAkteImportiert As Boolean
    Public Property bAkteIstAbgelegt() As Boolean
        Get
            Return m_bAkteIstAbgelegt
        End Get
        Set(ByVal Value As Boolean)
            m_bAkteIstAbgelegt = Value
        End Set
    End Property
    Dim m_bAkteIstAbgelegt As Boolean
    Dim m_bAktenKontoStandInEuro As Boolean
    Dim m_bAktenNotizIstRTF As Boolean
    Public ReadOnly Property bAktenNotizIstRTF() As Boolean
        Get
            bAktenNotizIstRTF = m_bAktenNotizIstRTF
        End Get
    End Property
    Dim m_bNotarAkte As Boolean
    Public Property bNotarAkte() As Boolean
        Get
            Return m_bNotarAkte
        End Get
        Set(ByVal Value As Boolean)
            m_bNotarAkte = Value
        End Set
    End Property
    Dim m_bVorsteuerAbzug As Boolean
    Public Property bVorsteuerAbzug() As Boolean
        Get
            Return m_bVorsteuerAbzug
        End Get
        Set(ByVal Value As Boolean)
            m_bVorsteuerAbzug = Value
        End Set
    End Property

    '-------------------------------------------------------------------------------
    ' Eigenschaftname: cAktenumsatz
    ' Datum: 23.07.2020 ; 15:12:29
    '-------------------------------------------------------------------------------
    ' Wvl: 
    ' + [U420 - maske_akt - Akte - Fremdwährung](28%,15h,SCH)Web: daD128/ddD85 bD128
    '-------------------------------------------------------------------------------
    Dim m_dAktenumsatz As Double
    Public Property cAktenumsatz() As Double
        Get
            Return m_dAktenumsatz
        End Get
        Set(ByVal Value As Double)
            m_dAktenumsatz = Value
        End Set
    End Property

    '-------------------------------------------------------------------------------
    ' Eigenschaftname: cGegenstandswert
    ' Datum: 23.07.2020 ; 15:12:20
    '-------------------------------------------------------------------------------
    ' Wvl: 
    ' + [U420 - maske_akt - Akte - Fremdwährung](27%,15h,SCH)Web: daD128/ddD84 bD128
    '-------------------------------------------------------------------------------
    Dim m_dGegenstandswert As Double
    Public Property cGegenstandswert() As Double
        Get
            Return m_dGegenstandswert
        End Get
        Set(ByVal Value As Double)
            m_dGegenstandswert = Value
        End Set
    End Property


    '-------------------------------------------------------------------------------
    ' Eigenschaftname: cStundensatz
    ' Datum: 23.07.2020 ; 15:12:43
    '-------------------------------------------------------------------------------
    ' Wvl: 
    ' + [U420 - maske_akt - Akte - Fremdwährung](29%,15h,SCH)Web: daD128/ddD88 bD128
    '-------------------------------------------------------------------------------
    Dim m_dStundensatz As Double
    Public Property cStundensatz() As Double
        Get
            Return m_dStundensatz
        End Get
        Set(ByVal Value As Double)
            m_dStundensatz = Value
        End Set
    End Property
    ''' <summary>
    ''' An unset Date holds the language default, the minimum date value, rather than Nothing.
    ''' </summary>
    Dim m_dtAblagedatum As Date
    Public Property dtAblagedatum() As Date
        Get
            Return m_dtAblagedatum
        End Get
        Set(ByVal Value As Date)
            m_dtAblagedatum = Value
        End Set
    End Property
    Dim m_dtAnlagedatum As Date
    Public Property dtAnlagedatum() As Date
        Get
            Return m_dtAnlagedatum
        End Get
        Set(ByVal Value As Date)
            m_dtAnlagedatum = Value
        End Set
    End Property
    Dim m_lAblagenummer As Integer
    Public Property lAblagenummer() As Integer
        Get
            Return m_lAblagenummer
        End Get
        Set(ByVal Value As Integer)
            m_lAblagenummer = Value
        End Set
    End Property
    Dim m_lAktenJahrgang As Integer
    Public Property lAktenJahrgang() As Integer
        Get
            Return m_lAktenJahrgang
        End Get
        Set(ByVal Value As Integer)
            m_lAktenJahrgang = Value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to 0, which is Nicht_Definiert, until a type is assigned.
    ''' </summary>
    Dim m_lAktenTyp As EnumAktentyp
    Public Property lAktenTyp() As EnumAktentyp
        Get
            Return m_lAktenTyp
        End Get
        Set(ByVal Value As EnumAktentyp)
            m_lAktenTyp = Value
        End Set
    End Property

    Dim m_lAnzahlAuftraggeber As Integer
    Public Property lAnzahlAuftraggeber() As Integer
        Get
            Return m_lAnzahlAuftraggeber
        End Get
        Set(ByVal Value As Integer)
            m_lAnzahlAuftraggeber = Value
        End Set
    End Property

    Dim m_lLaufendenummer As Integer
    Public Property lLaufendenummer() As Integer
        Get
            Return m_lLaufendenummer
        End Get
        Set(ByVal Value As Integer)
            m_lLaufendenummer = Value
        End Set
    End Property

    Dim m_lMindestZeit As Integer
    Public Property lMindestZeit() As Integer
        Get
            Return m_lMindestZeit
        End Get
        Set(ByVal Value As Integer)
            m_lMindestZeit = Value
        End Set
    End Property
    ''' <summary>
    ''' Aufbewahrungsdauer uses this value as an index into the per-department retention table, but
    ''' only for values from 1 to 99.
    ''' </summary>
    Dim m_lReferat As Integer
    Public Property lReferat() As Integer
        Get
            Return m_lReferat
        End Get
        Set(ByVal Value As Integer)
            m_lReferat = Value
        End Set
    End Property
    Dim m_sAktenArt As String = String.Empty
    Public Property sAktenArt() As String
        Get
            Return m_sAktenArt
        End Get
        Set(ByVal Value As String)
            m_sAktenArt = Value
        End Set
    End Property
    Dim m_sAktenBemerkung As String = String.Empty
    Public Property sAktenBemerkung() As String
        Get
            Return m_sAktenBemerkung
        End Get
        Set(ByVal Value As String)
            m_sAktenBemerkung = Value
        End Set
    End Property
    Dim m_sAktenkennzeichen As String = String.Empty
    Public Property sAktenkennzeichen() As String
        Get
            Return m_sAktenkennzeichen
        End Get
        Set(ByVal Value As String)
            m_sAktenkennzeichen = Value
        End Set
    End Property

    Dim m_sAktenkennzeichenText As String = String.Empty
    Dim m_sAktenkurzbezeichnung As String = String.Empty
    Dim m_sAktenkurzbezeichnung_1 As String = String.Empty
    ''' <summary>
    ''' In SQL mode (IsOnSql) the value is written to m_sAktenkurzbezeichnung_1 and read back
    ''' through AktenKurzbezeichnungKuerzen; otherwise the plain field is used and Nothing becomes
    ''' an empty string. IsOnSql is checked on every access, so a value set in one mode is not seen
    ''' after the mode changes.
    ''' </summary>
    Public Property sAktenkurzbezeichnung() As String
        Get
            If IsOnSql() Then
                Return clsAktenroutinen.AktenKurzbezeichnungKuerzen(m_sAktenkurzbezeichnung_1)
            End If
            If m_sAktenkurzbezeichnung Is Nothing Then
                m_sAktenkurzbezeichnung = String.Empty
            End If
            Return m_sAktenkurzbezeichnung
        End Get
        Set(ByVal Value As String)
            If IsOnSql() Then
                m_sAktenkurzbezeichnung_1 = Value
                Return
            End If
            m_sAktenkurzbezeichnung = Value
        End Set
    End Property
    Dim m_sAktenlangbezeichnung As String = String.Empty
    Dim m_sAktenlangbezeichnung_1 As String = String.Empty
    Public Property sAktenlangbezeichnung() As String
        Get
            If IsOnSql() Then
                ' Only the getter truncates: the full text stays in the field and callers see at
                ' most its first 50 characters, so an 80-character name reads back as its first
                ' 50.
                Return Left$(m_sAktenlangbezeichnung_1, 50)
            End If
            If m_sAktenlangbezeichnung Is Nothing Then
                m_sAktenlangbezeichnung = String.Empty
            End If
            Return m_sAktenlangbezeichnung
        End Get
        Set(ByVal Value As String)
            If IsOnSql() Then
                m_sAktenlangbezeichnung_1 = Value
                Return
            End If
            m_sAktenlangbezeichnung = Value
        End Set
    End Property
    ''' <summary>
    ''' Gives the stored short name without shortening. In SQL mode it reads the _1 field directly,
    ''' with Nothing turned into an empty string; otherwise it delegates to sAktenkurzbezeichnung,
    ''' which then uses the non-SQL field. Both properties therefore always share one storage field
    ''' per mode.
    ''' </summary>
    Public Property sAktenkurzbezeichnung_1() As String
        Get
            If IsOnSql() Then
                If m_sAktenkurzbezeichnung_1 Is Nothing Then
                    m_sAktenkurzbezeichnung_1 = String.Empty
                End If
                Return m_sAktenkurzbezeichnung_1
            Else
                Return Me.sAktenkurzbezeichnung
            End If
        End Get
        Set(ByVal Value As String)
            If IsOnSql() Then
                m_sAktenkurzbezeichnung_1 = Value
            Else
                Me.sAktenkurzbezeichnung = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Untruncated counterpart of sAktenlangbezeichnung: in SQL mode it returns the whole _1 field
    ''' instead of the first 50 characters, and otherwise it delegates to sAktenlangbezeichnung.
    ''' </summary>
    Public Property sAktenlangbezeichnung_1() As String
        Get
            If IsOnSql() Then
                If m_sAktenlangbezeichnung_1 Is Nothing Then
                    m_sAktenlangbezeichnung_1 = String.Empty
                End If
                Return m_sAktenlangbezeichnung_1
            Else
                Return Me.sAktenlangbezeichnung
            End If
        End Get
        Set(ByVal Value As String)
            If IsOnSql() Then
                m_sAktenlangbezeichnung_1 = Value
            Else
                Me.sAktenlangbezeichnung = Value
            End If
        End Set
    End Property
    Dim m_sAktenBezeichnungZusatz As String = String.Empty
    Public Property sAktenBezeichnungZusatz() As String
        Get
            If m_sAktenBezeichnungZusatz Is Nothing Then
                m_sAktenBezeichnungZusatz = String.Empty
            End If
            Return m_sAktenBezeichnungZusatz
        End Get
        Set(ByVal Value As String)
            m_sAktenBezeichnungZusatz = Value
        End Set
    End Property
    Dim m_sAktenNotiz As String = String.Empty
    Public Property sAktenNotiz() As String
        Get
            Return m_sAktenNotiz
        End Get
        Set(ByVal Value As String)
            m_sAktenNotiz = Value
        End Set
    End Property
    ''' <summary>
    ''' Has no initializer and stays Nothing until a number is set. The getter below normalizes it,
    ''' but sAktenkurzinfo and ToString read the raw field.
    ''' </summary>
    Dim m_sAktennummer As String
    Public Property sAktennummer() As String
        Get
            If m_sAktennummer Is Nothing Then
                m_sAktennummer = String.Empty
            End If
            Return m_sAktennummer
        End Get
        Set(ByVal Value As String)
            m_sAktennummer = Value
        End Set
    End Property

    Dim m_sAktensachbearbeiter As String = String.Empty
    Public Property sAktensachbearbeiter() As String
        Get
            If m_sAktensachbearbeiter Is Nothing Then
                m_sAktensachbearbeiter = String.Empty
            End If
            Return m_sAktensachbearbeiter
        End Get
        Set(ByVal Value As String)
            m_sAktensachbearbeiter = Value
        End Set
    End Property
    Dim m_sAktenStandort As String = String.Empty
    ''' <summary>
    ''' Besides storing the value, the setter copies it into the location cache and clears the
    ''' resolved flag, so the next sAktenStandort(True) resolves the new value again.
    ''' </summary>
    Public Property sAktenStandort() As String
        Get
            Return m_sAktenStandort
        End Get
        Set(ByVal Value As String)
            m_sAktenStandort = Value
            m_AktenStandortAusMaskeAktOrt = m_sAktenStandort
            m_AktenStandortMaskeAktOrtBeachtet = False
        End Set
    End Property

    ''' <summary>
    ''' Overload with a parameter: False returns the stored location unchanged, True returns the
    ''' cached location, which is resolved against the locations mask on the first such read after
    ''' each assignment.
    ''' </summary>
    Public ReadOnly Property sAktenStandort(ByVal AktenStandortAusMaskeAktOrtVerwenden As Boolean) As String
        Get
            If AktenStandortAusMaskeAktOrtVerwenden Then
                If Not m_AktenStandortMaskeAktOrtBeachtet Then
                    ' The flag is set before the lookup, so the lookup runs at most once per
                    ' assigned value, even when no mask entry matches or the conversion check
                    ' skips it.
                    m_AktenStandortMaskeAktOrtBeachtet = True
                    ' When RAbWelcherKonvertierungsStand reports Dat307, the same check that
                    ' IsOnSql uses, no lookup happens and the stored location is returned as it
                    ' is.
                    Dim alt As Boolean = RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.Dat307)
                    If Not alt Then
                        ' Only values longer than 15 characters are searched: a 10-character
                        ' location comes back unchanged, while a 20-character one found at index 3
                        ' is replaced by List(3) of the mask.
                        If m_AktenStandortAusMaskeAktOrt.Length > 15 Then
                            ' A new mask-data object is loaded for each resolution; it is not kept
                            ' on the instance.
                            Dim colHacky = New RAclsMaskData
                            colHacky.Maske = XPMasken.XPAL_AKTEN_ORTE
                            Dim index As Integer = colHacky.FindString(CB_ERR, m_AktenStandortAusMaskeAktOrt)
                            If index > CB_ERR Then
                                m_AktenStandortAusMaskeAktOrt = (colHacky.List(index))
                            End If
                        End If
                    End If
                End If
                Return m_AktenStandortAusMaskeAktOrt
            End If
            Return m_sAktenStandort
        End Get
    End Property

    Dim m_sGerichtsstand As String = String.Empty
    Public Property sGerichtsstand() As String
        Get
            Return m_sGerichtsstand
        End Get
        Set(ByVal Value As String)
            m_sGerichtsstand = Value
        End Set
    End Property
    Dim m_sHonorarschlüssel As String = String.Empty
    Public Property sHonorarschlüssel() As String
        Get
            Return m_sHonorarschlüssel
        End Get
        Set(ByVal Value As String)
            m_sHonorarschlüssel = Value
        End Set
    End Property
    Dim m_sInsolvensverfahrensstatus As String = String.Empty
    Public Property sInsolvensverfahrensstatus() As String
        Get
            Return m_sInsolvensverfahrensstatus
        End Get
        Set(ByVal Value As String)
            m_sInsolvensverfahrensstatus = Value
        End Set
    End Property
    Dim m_sMandatsstatus As String = String.Empty
    Public Property sMandatsstatus() As String
        Get
            Return m_sMandatsstatus
        End Get
        Set(ByVal Value As String)
            m_sMandatsstatus = Value
        End Set
    End Property
    Dim m_sVerfahrensstatus As String = String.Empty
    Public Property sVerfahrensstatus() As String
        Get
            Return m_sVerfahrensstatus
        End Get
        Set(ByVal Value As String)
            m_sVerfahrensstatus = Value
        End Set
    End Property
    Dim m_sVorsteuerabzug As String = String.Empty
    Public Property sVorsteuerabzug() As String
        Get
            Return m_sVorsteuerabzug
        End Get
        Set(ByVal Value As String)
            m_sVorsteuerabzug = Value
        End Set
    End Property
    Dim m_sUnterakte As String = String.Empty
    Public Property sUnterakte() As String
        Get
            Return m_sUnterakte
        End Get
        Set(ByVal Value As String)
            m_sUnterakte = Value
        End Set
    End Property
    ''' <summary>
    ''' Unlike the collection getters, this getter does not recreate the object, so after assigning
    ''' Nothing it returns Nothing.
    ''' </summary>
    Public Property clsInfoDatei() As clsInfoDatei
        Get
            Return mclsInfoDatei
        End Get
        Set(ByVal Value As clsInfoDatei)
            mclsInfoDatei = Value
        End Set
    End Property
    Public Property colAktenbeteiligte() As colAktenbeteiligte
        Get
            If mcolAktenbeteiligte Is Nothing Then
                mcolAktenbeteiligte = New colAktenbeteiligte
            End If
            colAktenbeteiligte = mcolAktenbeteiligte
        End Get
        Set(ByVal Value As colAktenbeteiligte)
            mcolAktenbeteiligte = Value
        End Set
    End Property
    Public Property colWiedervorlagen() As colWiedervorlagen
        Get
            If mcolWV Is Nothing Then
                mcolWV = New colWiedervorlagen
            End If
            colWiedervorlagen = mcolWV
        End Get
        Set(ByVal Value As colWiedervorlagen)
            mcolWV = Value
        End Set
    End Property
    Dim m_sDezernat As String = String.Empty
    Public Property sDezernat() As String
        Get
            Return m_sDezernat
        End Get
        Set(ByVal Value As String)
            m_sDezernat = Value
        End Set
    End Property
    Dim m_lFarbeAktennotiz As Integer
    Public Property lFarbeAktennotiz() As Integer
        Get
            Return m_lFarbeAktennotiz
        End Get
        Set(ByVal Value As Integer)
            m_lFarbeAktennotiz = Value
        End Set
    End Property

    Dim m_bRSVDeckungszusage As Boolean
    Public Property bRSVDeckungszusage() As Boolean
        Get
            Return m_bRSVDeckungszusage
        End Get
        Set(ByVal Value As Boolean)
            m_bRSVDeckungszusage = Value
        End Set
    End Property
    Dim m_dtHonorarvereinbarung As Date
    Public Property dtHonorarvereinbarung() As Date
        Get
            Return m_dtHonorarvereinbarung
        End Get
        Set(ByVal Value As Date)
            m_dtHonorarvereinbarung = Value
        End Set
    End Property

    Public Property sDiktatzeichenErsteller() As String
        Get
            Return m_sdiktatzeichenerfasser
        End Get
        Set(ByVal Value As String)
            m_sdiktatzeichenerfasser = Value
        End Set
    End Property
    Dim mcolUnterakten As System.Collections.Generic.List(Of clsUnterakte)
    ''' <summary>
    ''' No lazy creation here: the getter returns Nothing until a list is assigned.
    ''' </summary>
    Public Property colUnterAkteAlteStruktur() As System.Collections.Generic.List(Of clsUnterakte)
        Get
            Return mcolUnterakten
        End Get
        Set(ByVal Value As System.Collections.Generic.List(Of clsUnterakte))
            mcolUnterakten = Value
        End Set
    End Property

    '-------------------------------------------------------------------------------
    ' Eigenschaftname: sAktenkurzinfo
    ' Datum: 06.01.2020 ; 10:42:23
    '-------------------------------------------------------------------------------
    ' Web:
    ' +*TFS13070 Com nach VB asAkte.sAktenkurzinfo in clsAkte.sAktenkurzinfo
    '-------------------------------------------------------------------------------
    Public ReadOnly Property sAktenkurzinfo() As String
        Get
            ' Len treats Nothing as 0, so a file without a number gives an empty string even when
            ' a short name is set; otherwise the result goes through sAktenkurzbezeichnung,
            ' including its shortening in SQL mode.
            If Len(m_sAktennummer) > 0 Then
                sAktenkurzinfo = sAktenkurzbezeichnung
            Else
                sAktenkurzinfo = String.Empty
            End If
        End Get
    End Property

    Public Property bAktenSBVornameNachname() As Boolean
        Get
            Return mvarbAktenSBVornameNachname
        End Get
        Set(ByVal Value As Boolean)
            ' Each assignment clears the cached display name first; with False it stays empty, so
            ' sAktensachbearbeiterBezeichnung later builds the last-name-first form.
            mvarbAktenSBVornameNachname = Value
            mvarsAktensachbearbeiterBezeichnung = String.Empty

            If mvarbAktenSBVornameNachname Then
                ' Reuses colSach when it is already set, otherwise creates it, and keeps it for
                ' later assignments.
                If colSach Is Nothing Then
                    colSach = New colSachbearbeiter
                End If

                ' Reads m_sAktensachbearbeiter at assignment time, so set the clerk before this
                ' flag; changing the clerk afterwards does not refresh the cached name.
                Dim SB As clsSachbearbeiter = colSach.Exists(m_sAktensachbearbeiter, colSachbearbeiter.enumSachbearbeiterArt.AktenSachbearbeiter)

                If SB IsNot Nothing Then
                    ' Trimming drops the blank when a part is empty: an empty first name and the
                    ' last name X give "X".
                    mvarsAktensachbearbeiterBezeichnung = (SB.Vorname & " " & SB.Name).Trim
                End If
            End If
        End Set
    End Property

    '-------------------------------------------------------------------------------
    ' Eigenschaftname: sAktensachbearbeiterBezeichnung
    ' Datum: 09.01.2020 ; 00:27:16
    '-------------------------------------------------------------------------------
    ' Web:
    ' +*TFS13079 Com nach VB asAkte.sAktensachbearbeiterBezeichnung in clsAkte.sAktensachbearbeiterBezeichnung
    ' -*TFS12069 dcAktensachbearbeiter.Sachbearbeiter() aufrufen
    ' +*TFS13112 Com nach VB dcAktensachbearbeiter.Sachbearbeiter() in modAkten.vb (c)
    '-------------------------------------------------------------------------------
    Public ReadOnly Property sAktensachbearbeiterBezeichnung() As String
        Get
            ' This local always starts as Nothing, so while the cache is empty every read builds a
            ' new clerk collection.
            Dim colSetcolSachbearbeiter As colSachbearbeiter = Nothing
            If Len(mvarsAktensachbearbeiterBezeichnung) = 0 Then
                If colSetcolSachbearbeiter Is Nothing Then
                    colSetcolSachbearbeiter = New colSachbearbeiter
                End If
                ' If no clerk matches, the cache stays empty and every later read repeats the
                ' lookup.
                Dim oSachbearbeiter = colSetcolSachbearbeiter.Exists(m_sAktensachbearbeiter, colSachbearbeiter.enumSachbearbeiterArt.AktenSachbearbeiter)
                If Not oSachbearbeiter Is Nothing Then
                    ' No trimming here: last name X with an empty first name gives "X, ".
                    mvarsAktensachbearbeiterBezeichnung = (oSachbearbeiter.Name & ", " & oSachbearbeiter.Vorname)
                End If
            End If
            Return mvarsAktensachbearbeiterBezeichnung
        End Get
    End Property
    '-------------------------------------------------------------------------------
    ' Eigenschaftname: clsAkte.sAktensachbearbeiterBezeichnung
    ' Datum: 09.01.2020 ; 00:27:17
    '-------------------------------------------------------------------------------
    ' Unterabs: dcAkte.Akte_SB()
    '-------------------------------------------------------------------------------

    Public ReadOnly Property sAktenKennzeichenText() As String
        Get
            ' The branch depends on runtime setting 607 containing "A". In that branch the getter
            ' also writes m_sAktenkennzeichen, copying m_sAktenArt into it and dropping the cached
            ' text when they differ, so reading this property can change what sAktenkennzeichen
            ' returns.
            If InStr(RARuntime.Instance.RADat(607), "A") > 0 Then
                If m_sAktenkennzeichen <> m_sAktenArt Then
                    m_sAktenkennzeichenText = String.Empty
                    m_sAktenkennzeichen = m_sAktenArt
                End If
                ' The mask lookup runs only for a non-empty file type without cached text; once
                ' filled, m_sAktenkennzeichenText is returned without another lookup.
                If Len(m_sAktenArt) > 0 And Len(m_sAktenkennzeichenText) = 0 Then
                    Dim sError As String = String.Empty
                    Dim sZeile As String
                    Dim maskAktenkennzeichen As RAclsMaskData
                    Dim iIndex As Integer
                    ' With Resume Next, failures do not throw; Err.Number is checked afterwards,
                    ' and the numbered labels let Erl report the label that was last passed before
                    ' the failure.
                    On Error Resume Next
                    Err.Clear()
3000:
                    maskAktenkennzeichen = New RAclsMaskData
                    If Err.Number = 0 Then
3200:
                        maskAktenkennzeichen.Maske = XPMasken.XPAL_AKTENKENNZEICHEN
3300:
                        ' Searches column 0 of the marker mask for the current marker; a result
                        ' above CB_ERR is a match.
                        iIndex = maskAktenkennzeichen.FindStringCol(CB_ERR, m_sAktenkennzeichen, 0)
                        If iIndex > CB_ERR Then
3500:
                            sZeile = maskAktenkennzeichen.List(iIndex)
                            ' The row is handed to RASplitABC with a tab separator together with
                            ' m_sAktenkennzeichenText, and whatever that field holds afterwards is
                            ' returned and kept as cache.
                            Call RARuntime.Instance.RASplitABC(sZeile, m_sAktenkennzeichenText, vbTab)
                        End If
                    Else
                        ' Reached when creating the mask-data object failed; the message names the
                        ' component that could not be initialized.
                        sError = vbCr & "Initialisierung: " & "RAMain.RAclsMaskData DLL: ramain.dll"
                    End If
                    If Err.Number > 0 Then
                        ' Puts the error number, description and Erl label in front of any
                        ' initialization text gathered above.
                        sError = "Fehler: " & Err.Number & vbCr & Err.Description & vbCr & "Zeile: " & Erl() & sError
                    End If
                    On Error GoTo 0
                    If Len(sError) > 0 Then
                        ' The getter itself shows a modal message box; the text remains empty, so
                        ' the next read tries the lookup again.
                        MsgBox(sError, vbInformation Or vbSystemModal, "Eigenschaft: " & "sAktenKennzeichenText")
                    End If
                End If
                sAktenKennzeichenText = m_sAktenkennzeichenText
            ElseIf Len(m_sAktenArt) > 0 Then
539:
                Dim aKz As New ColAktenkennzeichen(True)
                Dim k As ClsAktenkennzeichen = aKz.Find(m_sAktenArt)
                If Not k Is Nothing Then
                    sAktenKennzeichenText = k.Bezeichnung
                Else
                    sAktenKennzeichenText = String.Empty
                End If
            End If
        End Get
    End Property

    '-------------------------------------------------------------------------------
    ' Eigenschaftname: colError
    ' Datum: 20.07.2021 ; 21:45:52
    '-------------------------------------------------------------------------------
    Dim mvarcolError As colError
    ''' <summary>
    ''' Lazily created error collection; after assigning Nothing, the next read yields a new empty
    ''' one.
    ''' </summary>
    Public Property colError() As colError
        Get
            If mvarcolError Is Nothing Then
                mvarcolError = New colError
            End If
            colError = mvarcolError
        End Get
        Set(ByVal Value As colError)
            mvarcolError = Value
        End Set
    End Property

    Dim m_sPasswort As String = String.Empty
    Public Property sPasswort() As String
        Get
            Return m_sPasswort
        End Get
        Set(ByVal Value As String)
            m_sPasswort = Value
        End Set
    End Property

    Dim m_yAkteMitPasswort As Byte
    Public Property yAkteMitPasswort() As Byte
        Get
            Return m_yAkteMitPasswort
        End Get
        Set(ByVal Value As Byte)
            m_yAkteMitPasswort = Value
        End Set
    End Property

    Dim m_lstStundensaetze As System.Collections.Generic.List(Of clsAktenStundensaetze)
    ''' <summary>
    ''' Lazily created list of clsAktenStundensaetze entries; it never returns Nothing.
    ''' </summary>
    Public Property lstStundensaetze() As System.Collections.Generic.List(Of clsAktenStundensaetze)
        Get
            If m_lstStundensaetze Is Nothing Then m_lstStundensaetze = New System.Collections.Generic.List(Of clsAktenStundensaetze)
            Return m_lstStundensaetze
        End Get
        Set(ByVal value As System.Collections.Generic.List(Of clsAktenStundensaetze))
            m_lstStundensaetze = value
        End Set
    End Property
    Dim mlAufbewahrungsdauer As Integer
    '-------------------------------------------------------------------------------
    ' Eigenschaftname: Aufbewahrungsdauer
    ' Datum: 31.01.2022 ; 12:49:47
    '-------------------------------------------------------------------------------
    ' Wvl: 
    ' + TFS23575 # RAMAIN / Aktenbestand -- im Referat / RAclsAkte.Aufbewahrungsdauer
    ' + #228170# // TFS32996 Masken muessen schreibgeschuetzt dargestellt werden
    '-------------------------------------------------------------------------------
    Public ReadOnly Property Aufbewahrungsdauer() As Integer
        Get
            ' An explicit lAufbewahrungsfrist other than 0, negative values included, is returned
            ' directly. Otherwise the per-department table is read once, a positive entry for
            ' departments 1 to 99 is used, and the fallback is 7 for notary files and 6 for all
            ' others. Example: deadline 0, department 12 with table entry 10 gives 10; department
            ' 0 gives 6 or 7.
            Dim lNummer As Integer = lAufbewahrungsfrist
            If lNummer = 0 Then
                If Not AufbewahrungsdauerReferateGelesen Then
                    'TFS23575
                    Call AufbewahrungsdauerReferateLesen()
                End If
                ' The range check keeps the index inside 1 to 99 before the table is read.
                If (m_lReferat > 0 And m_lReferat < 100) Then
                    If AufbewahrungsdauerReferate(m_lReferat) > 0 Then
                        lNummer = AufbewahrungsdauerReferate(m_lReferat)
                    End If
                End If
                If lNummer = 0 Then
                    ' The fallback depends on the bNotarAkte flag, not on lAktenTyp.
                    If m_bNotarAkte Then
                        'TFS23575: Recht RAB215A
                        lNummer = 7
                    Else
                        'TFS23575: Recht RAB215
                        lNummer = 6
                    End If
                End If
            End If

            Return lNummer
        End Get
    End Property

    Dim m_Vertrauensstellung As CVertrauensstellung
    Public ReadOnly Property Vertrauensstellung() As CVertrauensstellung
        Get
            ' Created on first read and never replaced, since there is no setter.
            If m_Vertrauensstellung Is Nothing Then m_Vertrauensstellung = New CVertrauensstellung()
            Return m_Vertrauensstellung
        End Get
    End Property

    ''' <summary>
    ''' SQL mode needs both the Dat307 conversion state and the Friend switch left off; this decides
    ''' which name fields the bezeichnung properties use.
    ''' </summary>
    Private Function IsOnSql() As Boolean
        Return RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.Dat307) AndAlso Not bAktenAufSQLServerAbgeschaltet
    End Function

    Public Overrides Function ToString() As String
        ' Returns the raw field rather than the normalizing property, so before a number is set
        ' the result is Nothing.
        Return m_sAktennummer
    End Function

    Dim m_sWaehrung As String = String.Empty
    Public Property sWaehrung() As String
        Get
            ' The field is never Nothing, because of its initializer and because the setter maps
            ' Nothing to "EUR", so reading Length here works. The getter writes its normalized
            ' result back to the field.
            Dim iLength As Integer = m_sWaehrung.Length
            If iLength = 0 Then
                m_sWaehrung = "EUR"
            End If
            ' When runtime data 283 contains the marker string, codes longer than 3 are cut to 3
            ' and shorter ones become "EUR"; without it, every value becomes "EUR". Example:
            ' "USDX" gives "USD" with the marker and "EUR" without it.
            If RARuntime.Instance.RADat(283).Contains("TFS17663") Then
                If iLength > 3 Then
                    m_sWaehrung = Left$(m_sWaehrung, 3)
                ElseIf iLength < 3 Then
                    m_sWaehrung = "EUR"
                End If
            Else
                If m_sWaehrung <> "EUR" Then
                    m_sWaehrung = "EUR"
                End If
            End If
            Return m_sWaehrung
        End Get
        Set(ByVal Value As String)
            ' Applies the same rules when writing: a value shorter than 3 characters or a missing
            ' marker gives "EUR", and a marked longer value is cut to its first 3 characters.
            If Len(Value) < 3 Or Not RARuntime.Instance.RADat(283).Contains("TFS17663") Then
                Value = "EUR"
            End If
            If RARuntime.Instance.RADat(283).Contains("TFS17663") AndAlso Len(Value) > 3 Then
                Value = Left$(Value, 3)
            End If
            m_sWaehrung = Value
        End Set
    End Property

    Dim _bAktenAufSQLServerAbgeschaltet As Boolean
    ''' <summary>
    ''' Friend switch read by IsOnSql; turning it on sends the name properties back to the non-SQL
    ''' fields, so values written in SQL mode are no longer returned.
    ''' </summary>
    Friend Property bAktenAufSQLServerAbgeschaltet() As Boolean
        Get
            Return _bAktenAufSQLServerAbgeschaltet
        End Get
        Set(ByVal value As Boolean)
            _bAktenAufSQLServerAbgeschaltet = value
        End Set
    End Property
    Dim _bIsUnterakte As Boolean
    Friend Property bIsUnterakte() As Boolean
        Get
            Return _bIsUnterakte
        End Get
        Set(ByVal value As Boolean)
            _bIsUnterakte = value
        End Set
    End Property

    Dim _dtEAkteArchivierung As Date
    Public Property dtEAkteArchivierung() As Date
        Get
            Return _dtEAkteArchivierung
        End Get
        Set(ByVal value As Date)
            _dtEAkteArchivierung = value
        End Set
    End Property

    Dim _lAufbewahrungsfrist As Integer
    ''' <summary>
    ''' An explicit retention deadline; any value other than 0 overrides the department and
    ''' file-type fallback in Aufbewahrungsdauer.
    ''' </summary>
    Public Property lAufbewahrungsfrist() As Integer
        Get
            Return _lAufbewahrungsfrist
        End Get
        Set(ByVal value As Integer)
            _lAufbewahrungsfrist = value
        End Set
    End Property

    Dim _bLoeschschutz As Boolean
    Public Property bLoeschschutz() As Boolean
        Get
            Return _bLoeschschutz
        End Get
        Set(ByVal value As Boolean)
            _bLoeschschutz = value
        End Set
    End Property

    Dim _lPruefungGwG As Integer
    Public Property lPruefungGwG() As Integer
        Get
            Return _lPruefungGwG
        End Get
        Set(ByVal value As Integer)
            _lPruefungGwG = value
        End Set
    End Property
End Class
''' <summary>
''' One entry of lstStundensaetze, pairing a clerk string with a single-precision hourly rate.
''' </summary>
Public Class clsAktenStundensaetze
    Public Property Sachbearbeiter As String
    Public Property Stundensatz As Single

    ''' <summary>
    ''' Leaves Sachbearbeiter as Nothing and Stundensatz as 0.
    ''' </summary>
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Copies both arguments unchanged; no validation of the clerk string or the rate is done.
    ''' </summary>
    Public Sub New(ByVal sSachbearbeiter As String, ByVal fStundensatz As Single)
        Me.Sachbearbeiter = sSachbearbeiter
        Me.Stundensatz = fStundensatz
    End Sub
End Class
