' Holds the criteria for selecting case files and tests one clsAkte against them in Check. Check
' returns False at the first criterion the file fails, and True only when all of them pass. Most
' criteria left at their Clear defaults (empty strings, zero numbers, the minimum and maximum
' dates, empty lists) skip their test. Multi-value criteria exist both as legacy VB Collections
' and as typed lists, and ChooseList decides which of the two Check reads. Assign copies another
' filter's settings and list contents through the properties, and Clone builds a fresh filter and
' assigns into it.
Imports galvolin.common
Imports System.Text

Public Class clsFilter
    Implements ICloneable

    ''' <summary>
    ''' Sentinel bounds for unset date ranges. Check applies a range only when both ends have a year
    ''' of at least 1970 (above 1900 for follow-up dates), so Date.MinValue, with year 1, keeps a
    ''' range switched off.
    ''' </summary>
    Private ReadOnly DefaultVonDatum As Date = Date.MinValue
    Private ReadOnly DefaultBisDatum As Date = Date.MaxValue

    Private m_sBisAktennummer As String
    Private m_sArtInsolvenzakte As String
    Private m_sAktenStandort As String
    Private m_lVonReferat As Integer
    Private m_lLeseArt As clsAktenroutinen.raEnumlleseart
    Private m_lInfoNummer As Integer
    Private m_lBisReferat As Integer
    Private m_lAktenTyp As Integer
    Private m_lAdressnummerBeteiligter As Integer
    Private m_dtVonAnlagedatum As Date
    Private m_dtVonAblagedatum As Date
    Private m_dtBisAnlagedatum As Date
    Private m_dtBisAblagedatum As Date
    Private m_dGegenstandswert As Double
    Private m_bNurAktenOhneWiedervorlage As Boolean
    Private m_bNurAbgelegteAkten As Boolean
    Private m_bMitAbgelegtenAkten As Boolean
    Private m_bAdressenurMandant As Boolean
    Private m_sBisSachbearbeiter As String
    Private m_sMandant_Aktenkurz As String
    Private m_sMandantoGegner_Aktenkurz As String
    Private m_sSachstand As String
    Private m_sVonAktennummer As String
    Private m_sVonSachbearbeiter As String
    Private m_bMitMonat As Boolean
    Private m_bMitQuartal As Boolean
    Private m_dtVonWVDatum As Date
    Private m_dtBisWVDatum As Date
    Private m_lWVGrund As Integer
    Private m_bZweiteWVAnzeigen As Boolean
    Private m_bZukueftigeWVAnzeigen As Boolean
    Private m_sVerfahrensstatus As String
    Private m_bNurAktenOhneWVoderNurMitAbgelaufenerWV As Boolean
    ''' <summary>
    ''' Legacy multi-value criteria. ChooseList reads them only when the matching typed list is
    ''' empty, and Clear sets them to Nothing.
    ''' </summary>
    Private m_colSachbearbeiter As Collection
    Private m_colWVSachbearbeiter As Collection
    Private m_colReferat As Collection
    Private m_colInfo As Collection
    Private m_colAktenkennzeichen As Collection

    Public Sub New()
        Clear()
    End Sub

    ''' <summary>
    ''' Each Get function below gives Check the effective list for one criterion: the typed list if
    ''' it has entries, otherwise the converted legacy Collection, otherwise an empty list.
    ''' </summary>
    Friend Function GetWVSachbearbeiter() As IList(Of String)
        Return ChooseList(colWVSachbearbeiter, WVSachbearbeiter)
    End Function

    Friend Function GetSachbearbeiter() As IList(Of String)
        Return ChooseList(colSachbearbeiter, Sachbearbeiter)
    End Function

    Friend Function GetAktenkennzeichen() As IList(Of String)
        Return ChooseList(colAktenkennzeichen, Aktenkennzeichen)
    End Function

    Friend Function GetInfos() As IList(Of Integer)
        Return ChooseList(colInfo, Infos)
    End Function

    Friend Function GetReferate() As IList(Of Integer)
        Return ChooseList(colReferat, Referate)
    End Function

    ''' <summary>
    ''' Returns the typed list itself, not a copy, so changing the result changes the filter. An
    ''' empty typed list counts as unset, so a populated legacy Collection still applies. With
    ''' neither one present the result is a new empty list, which Check reads as no restriction.
    ''' </summary>
    Friend Function ChooseList(Of T)(collection As Collection, list As IList(Of T)) As IList(Of T)
        If (list IsNot Nothing) AndAlso (list.Count > 0) Then
            Return list
        ElseIf (collection IsNot Nothing) AndAlso (collection.Count > 0) Then
            Return ConvertVbCollectionToList(Of T)(collection)
        End If

        Return New List(Of T)()
    End Function

    ''' <summary>
    ''' Converts a VB Collection into a typed list. Any exception is logged through LogDatei and
    ''' answered with an empty list, which Check then treats as no restriction.
    ''' </summary>
    Private Function ConvertVbCollectionToList(Of T)(collection As Collection) As IList(Of T)
        Try
            Dim elementType As Type = GetType(T)

            ' Case 1: T = String → Collection enthält wahrscheinlich Strings
            If elementType Is GetType(String) Then
                ' OfType(Of Object) drops Nothing entries, and each remaining element becomes text
                ' through ToString, so a number stored in the Collection comes back in string
                ' form: 7 becomes "7".
                Return collection.OfType(Of Object).Select(Function(x) x.ToString()).OfType(Of T).ToList()
            End If

            ' Case 2: T = Integer → Versuche, nur echte Integers zu übernehmen
            Dim result As New List(Of T)()

            For Each item As Object In collection
                If item Is Nothing Then
                    Continue For
                End If

                Dim itemType = item.GetType()

                ' Only an exact runtime type match is taken, so for T = Integer a Long or Short
                ' element is skipped. Example: {"12", 7, "x", Nothing} yields {12, 7}.
                If itemType Is elementType Then
                    result.Add(CType(item, T))

                ElseIf itemType Is GetType(String) AndAlso elementType Is GetType(Integer) Then
                    Dim parsedString = DirectCast(item, String)

                    Dim parsedInt As Integer
                    If Integer.TryParse(parsedString, parsedInt) Then
                        ' Boxing through CObj lets the parsed Integer be cast to the generic T,
                        ' which on this branch is known to be Integer.
                        result.Add(DirectCast(CObj(parsedInt), T))
                    End If
                    ' sonst wird der Wert ignoriert
                End If
            Next

            Return result

        Catch ex As Exception
            LogDatei("ex lstcnv " & ex.Message, LogDateien.Stammdaten, AktionLog.Kopieren, StatusLog.Fehler, Nothing)
            Return New List(Of T)()
        End Try
    End Function

    Public Property bAdressenurMandant() As Boolean
        Get
            Return m_bAdressenurMandant
        End Get
        Set(value As Boolean)
            m_bAdressenurMandant = value
        End Set
    End Property

    Public Property bMitAbgelegtenAkten() As Boolean
        Get
            Return m_bMitAbgelegtenAkten
        End Get
        Set(value As Boolean)
            m_bMitAbgelegtenAkten = value
        End Set
    End Property

    ''' <summary>
    ''' Takes precedence over bMitAbgelegtenAkten: when this is set, only archived files pass Check.
    ''' </summary>
    Public Property bNurAbgelegteAkten() As Boolean
        Get
            Return m_bNurAbgelegteAkten
        End Get
        Set(value As Boolean)
            m_bNurAbgelegteAkten = value
        End Set
    End Property

    ''' <summary>
    ''' When set, Check rejects any file that has at least one follow-up entry.
    ''' </summary>
    Public Property bNurAktenOhneWiedervorlage() As Boolean
        Get
            Return m_bNurAktenOhneWiedervorlage
        End Get
        Set(value As Boolean)
            m_bNurAktenOhneWiedervorlage = value
        End Set
    End Property

    ''' <summary>
    ''' ChooseList still reads these obsolete Collection properties, so setting one still filters in
    ''' Check as long as the matching typed list stays empty.
    ''' </summary>
    <Obsolete("Use Aktenkennzeichen instead.")>
    Public Property colAktenkennzeichen() As Collection
        Get
            Return m_colAktenkennzeichen
        End Get
        Set(value As Collection)
            m_colAktenkennzeichen = value
        End Set
    End Property

    <Obsolete("Use Infos instead.")>
    Public Property colInfo() As Collection
        Get
            Return m_colInfo
        End Get
        Set(value As Collection)
            m_colInfo = value
        End Set
    End Property

    <Obsolete("Use Referate instead.")>
    Public Property colReferat() As Collection
        Get
            Return m_colReferat
        End Get
        Set(value As Collection)
            m_colReferat = value
        End Set
    End Property

    <Obsolete("Use Sachbearbeiter instead.")>
    Public Property colSachbearbeiter() As Collection
        Get
            Return m_colSachbearbeiter
        End Get
        Set(value As Collection)
            m_colSachbearbeiter = value
        End Set
    End Property

    <Obsolete("Use WVSachbearbeiter instead.")>
    Public Property colWVSachbearbeiter() As Collection
        Get
            Dim lstcoll As Collection
            lstcoll = m_colWVSachbearbeiter
            Return lstcoll
        End Get
        Set(value As Collection)
            m_colWVSachbearbeiter = value
        End Set
    End Property

    ' --- SPEZIELLE DATENFILTER (STRINGLIST)
    Private ReadOnly _sachbearbeiter As IList(Of String) = New List(Of String)()
    Private ReadOnly _wvSachbearbeiter As IList(Of String) = New List(Of String)()
    Private ReadOnly _referate As IList(Of Integer) = New List(Of Integer)()
    Private ReadOnly _infos As IList(Of Integer) = New List(Of Integer)()
    Private ReadOnly _aktenkennzeichen As IList(Of String) = New List(Of String)()

    ''' <summary>
    ''' The typed lists are read-only references that live as long as the filter. Callers fill them
    ''' in place, and Clear and Assign empty and refill them without replacing the instance, so
    ''' references held elsewhere stay current.
    ''' </summary>
    Public ReadOnly Property Sachbearbeiter() As IList(Of String)
        Get
            Return _sachbearbeiter
        End Get
    End Property

    Public ReadOnly Property WVSachbearbeiter() As IList(Of String)
        Get
            Return _wvSachbearbeiter
        End Get
    End Property

    Public ReadOnly Property Referate() As IList(Of Integer)
        Get
            Return _referate
        End Get
    End Property

    Public ReadOnly Property Infos() As IList(Of Integer)
        Get
            Return _infos
        End Get
    End Property

    Public ReadOnly Property Aktenkennzeichen() As IList(Of String)
        Get
            Return _aktenkennzeichen
        End Get
    End Property

    Public Property dGegenstandswert() As Double
        Get
            Return m_dGegenstandswert
        End Get
        Set(value As Double)
            m_dGegenstandswert = value
        End Set
    End Property

    Public Property dtBisAblagedatum() As Date
        Get
            Return m_dtBisAblagedatum
        End Get
        Set(value As Date)
            m_dtBisAblagedatum = value
        End Set
    End Property

    Public Property dtBisAnlagedatum() As Date
        Get
            Return m_dtBisAnlagedatum
        End Get
        Set(value As Date)
            m_dtBisAnlagedatum = value
        End Set
    End Property

    Public Property dtVonAblagedatum() As Date
        Get
            Return m_dtVonAblagedatum
        End Get
        Set(value As Date)
            m_dtVonAblagedatum = value
        End Set
    End Property

    Public Property dtVonAnlagedatum() As Date
        Get
            Return m_dtVonAnlagedatum
        End Get
        Set(value As Date)
            m_dtVonAnlagedatum = value
        End Set
    End Property

    Public Property lAdressnummerBeteiligter() As Integer
        Get
            Return m_lAdressnummerBeteiligter
        End Get
        Set(value As Integer)
            m_lAdressnummerBeteiligter = value
        End Set
    End Property

    Public Property lAktenTyp() As Integer
        Get
            Return m_lAktenTyp
        End Get
        Set(value As Integer)
            m_lAktenTyp = value
        End Set
    End Property

    ''' <summary>
    ''' Upper end of the referat range. Check applies the range only when this value and lVonReferat
    ''' are both above zero, and the test is inclusive at both ends.
    ''' </summary>
    Public Property lBisReferat() As Integer
        Get
            Return m_lBisReferat
        End Get
        Set(value As Integer)
            m_lBisReferat = value
        End Set
    End Property

    Public Property lInfoNummer() As Integer
        Get
            Return m_lInfoNummer
        End Get
        Set(value As Integer)
            m_lInfoNummer = value
        End Set
    End Property

    Public Property lLeseArt() As clsAktenroutinen.raEnumlleseart
        Get
            Return m_lLeseArt
        End Get
        Set(value As clsAktenroutinen.raEnumlleseart)
            m_lLeseArt = value
        End Set
    End Property

    Public Property lVonReferat() As Integer
        Get
            Return m_lVonReferat
        End Get
        Set(value As Integer)
            m_lVonReferat = value
        End Set
    End Property

    ''' <summary>
    ''' The getter returns lower case for the case-insensitive comparison in Check. The setter and
    ''' Clear keep the field from ever being Nothing, so ToLower never meets a null reference.
    ''' </summary>
    Public Property sAktenStandort() As String
        Get
            Return m_sAktenStandort.ToLower()
        End Get
        Set(value As String)
            m_sAktenStandort = If(String.IsNullOrEmpty(value), String.Empty, value)
        End Set
    End Property

    ''' <summary>
    ''' Compared exactly, case included, against akte.sInsolvensverfahrensstatus, and only for files
    ''' that Check classes as type 3.
    ''' </summary>
    Public Property sArtInsolvenzakte() As String
        Get
            Return m_sArtInsolvenzakte
        End Get
        Set(value As String)
            m_sArtInsolvenzakte = If(String.IsNullOrEmpty(value), String.Empty, value)
        End Set
    End Property

    Public Property sBisAktennummer() As String
        Get
            Return m_sBisAktennummer
        End Get
        Set(value As String)
            m_sBisAktennummer = If(String.IsNullOrEmpty(value), String.Empty, value)
        End Set
    End Property

    Public Property sBisSachbearbeiter() As String
        Get
            Return m_sBisSachbearbeiter
        End Get
        Set(value As String)
            m_sBisSachbearbeiter = If(String.IsNullOrEmpty(value), String.Empty, value)
        End Set
    End Property

    ''' <summary>
    ''' Unlike the other lower-casing getters, this one also guards against a Nothing field by
    ''' itself.
    ''' </summary>
    Public Property sMandant_Aktenkurz() As String
        Get
            Return If((m_sMandant_Aktenkurz Is Nothing), String.Empty, m_sMandant_Aktenkurz.ToLower())
        End Get
        Set(value As String)
            m_sMandant_Aktenkurz = If(String.IsNullOrEmpty(value), String.Empty, value)
        End Set
    End Property

    ''' <summary>
    ''' Check matches this as a substring anywhere in the whole short name. sMandant_Aktenkurz, by
    ''' contrast, only looks at the part before the first slash.
    ''' </summary>
    Public Property sMandantoGegner_Aktenkurz() As String
        Get
            Return m_sMandantoGegner_Aktenkurz.ToLower()
        End Get
        Set(value As String)
            m_sMandantoGegner_Aktenkurz = If(String.IsNullOrEmpty(value), String.Empty, value)
        End Set
    End Property

    ''' <summary>
    ''' Lower-cased here, then compared in Check for exact equality with the file's lower-cased
    ''' remark after RASplitABC has processed it.
    ''' </summary>
    Public Property sSachstand() As String
        Get
            Return m_sSachstand.ToLower()
        End Get
        Set(value As String)
            m_sSachstand = If(String.IsNullOrEmpty(value), String.Empty, value)
        End Set
    End Property

    Public Property sVonAktennummer() As String
        Get
            Return m_sVonAktennummer
        End Get
        Set(value As String)
            m_sVonAktennummer = If(String.IsNullOrEmpty(value), String.Empty, value)
        End Set
    End Property

    Public Property sVonSachbearbeiter() As String
        Get
            Return m_sVonSachbearbeiter
        End Get
        Set(value As String)
            m_sVonSachbearbeiter = If(String.IsNullOrEmpty(value), String.Empty, value)
        End Set
    End Property

    Public Property bMitQuartal() As Boolean
        Get
            Return m_bMitQuartal
        End Get
        Set(value As Boolean)
            m_bMitQuartal = value
        End Set
    End Property

    Public Property bMitMonat() As Boolean
        Get
            Return m_bMitMonat
        End Get
        Set(value As Boolean)
            m_bMitMonat = value
        End Set
    End Property

    ''' <summary>
    ''' Follow-up date range. Check applies it only when both years are above 1900, and then
    ''' requires at least one follow-up entry dated inside the inclusive range.
    ''' </summary>
    Public Property dtVonWVDatum() As Date
        Get
            Dim valuecopy As Date = m_dtVonWVDatum
            Return valuecopy
        End Get
        Set(value As Date)
            m_dtVonWVDatum = value
        End Set
    End Property

    Public Property dtBisWVDatum() As Date
        Get
            Dim valuecopy As Date = m_dtBisWVDatum
            Return valuecopy
        End Get
        Set(value As Date)
            m_dtBisWVDatum = value
        End Set
    End Property

    ''' <summary>
    ''' Zero means any reason. A positive value requires a follow-up entry with exactly this reason
    ''' code.
    ''' </summary>
    Public Property lWVGrund() As Integer
        Get
            Dim valuecopy As Integer = m_lWVGrund
            Return valuecopy
        End Get
        Set(value As Integer)
            m_lWVGrund = value
        End Set
    End Property

    Public Property bZukueftigeWVAnzeigen() As Boolean
        Get
            Dim valuecopy As Boolean = m_bZukueftigeWVAnzeigen
            Return valuecopy
        End Get
        Set(value As Boolean)
            m_bZukueftigeWVAnzeigen = value
        End Set
    End Property

    Public Property bZweiteWVAnzeigen() As Boolean
        Get
            Dim valuecopy As Boolean = m_bZweiteWVAnzeigen
            Return valuecopy
        End Get
        Set(value As Boolean)
            m_bZweiteWVAnzeigen = value
        End Set
    End Property

    Public Property sVerfahrensstatus() As String
        Get
            Return m_sVerfahrensstatus
        End Get
        Set(value As String)
            m_sVerfahrensstatus = If(String.IsNullOrEmpty(value), String.Empty, value)
        End Set
    End Property

    Public Property bNurAktenOhneWVoderNurMitAbgelaufenerWV() As Boolean
        Get
            Return m_bNurAktenOhneWVoderNurMitAbgelaufenerWV
        End Get
        Set(value As Boolean)
            m_bNurAktenOhneWVoderNurMitAbgelaufenerWV = value
        End Set
    End Property

    ''' <summary>
    ''' Shows only the file-number range, e.g. "100-200". A freshly cleared filter gives "-".
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim sb As New StringBuilder
        sb.AppendFormat("{0}-{1}", sVonAktennummer, sBisAktennummer)
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Resets the criteria to the values the constructor starts from. Under these values Check
    ''' skips most of its tests.
    ''' </summary>
    Public Sub Clear()
        m_sBisAktennummer = String.Empty
        m_sArtInsolvenzakte = String.Empty
        m_sAktenStandort = String.Empty
        m_lVonReferat = 0
        m_lLeseArt = clsAktenroutinen.raEnumlleseart.RaLesePB
        m_lInfoNummer = 0
        ' An upper referat bound of 99 has no effect while lVonReferat stays 0, because Check
        ' needs both bounds above zero.
        m_lBisReferat = 99
        m_lAktenTyp = 0
        m_lAdressnummerBeteiligter = 0
        ' From dates get Date.MinValue and To dates get Date.MaxValue, so the year tests in Check
        ' see year 1 and skip the range.
        m_dtVonAnlagedatum = DefaultVonDatum
        m_dtVonAblagedatum = DefaultVonDatum
        m_dtBisAnlagedatum = DefaultBisDatum
        m_dtBisAblagedatum = DefaultBisDatum
        m_dGegenstandswert = 0
        m_colSachbearbeiter = Nothing
        m_colWVSachbearbeiter = Nothing
        m_colReferat = Nothing
        m_colInfo = Nothing
        m_colAktenkennzeichen = Nothing
        ' KEIN clsAktennotiz
        m_bNurAktenOhneWiedervorlage = False
        m_bNurAbgelegteAkten = False
        m_bMitAbgelegtenAkten = False
        m_bAdressenurMandant = False
        m_sBisSachbearbeiter = String.Empty
        m_sMandant_Aktenkurz = String.Empty
        m_sMandantoGegner_Aktenkurz = String.Empty
        m_sSachstand = String.Empty
        m_sVonAktennummer = String.Empty
        m_sVonSachbearbeiter = String.Empty
        m_bMitMonat = False
        m_bMitQuartal = False
        m_dtVonWVDatum = DefaultVonDatum
        m_dtBisWVDatum = DefaultBisDatum
        m_lWVGrund = 0
        m_bZweiteWVAnzeigen = False
        m_bZukueftigeWVAnzeigen = False
        m_sVerfahrensstatus = String.Empty

        m_sSachstand = String.Empty
        m_sMandant_Aktenkurz = String.Empty
        m_sMandantoGegner_Aktenkurz = String.Empty

        ' Cleared in place rather than reassigned, because the list fields are ReadOnly and other
        ' code may hold the instances.
        _sachbearbeiter.Clear()
        _wvSachbearbeiter.Clear()
        _referate.Clear()
        _infos.Clear()
        _aktenkennzeichen.Clear()
    End Sub

    ''' <summary>
    ''' Copies values through the public properties, so the setters turn Nothing into empty strings.
    ''' Because the source getters lower-case them, sAktenStandort, sSachstand and both short-name
    ''' fields arrive here in lower case. Matching is unchanged, because those getters lower-case
    ''' the values anyway.
    ''' </summary>
    Public Sub Assign(source As clsFilter)
        sBisAktennummer = source.sBisAktennummer
        sArtInsolvenzakte = source.sArtInsolvenzakte
        sAktenStandort = source.sAktenStandort
        lVonReferat = source.lVonReferat
        lLeseArt = source.lLeseArt
        lInfoNummer = source.lInfoNummer
        lBisReferat = source.lBisReferat
        lAktenTyp = source.lAktenTyp
        lAdressnummerBeteiligter = source.lAdressnummerBeteiligter
        dtVonAnlagedatum = source.dtVonAnlagedatum
        dtVonAblagedatum = source.dtVonAblagedatum
        dtBisAnlagedatum = source.dtBisAnlagedatum
        dtBisAblagedatum = source.dtBisAblagedatum
        dGegenstandswert = source.dGegenstandswert
        bNurAktenOhneWiedervorlage = source.bNurAktenOhneWiedervorlage
        bNurAbgelegteAkten = source.bNurAbgelegteAkten
        bMitAbgelegtenAkten = source.bMitAbgelegtenAkten
        bAdressenurMandant = source.bAdressenurMandant

        sBisSachbearbeiter = source.sBisSachbearbeiter
        sMandant_Aktenkurz = source.sMandant_Aktenkurz
        sMandantoGegner_Aktenkurz = source.sMandantoGegner_Aktenkurz
        sSachstand = source.sSachstand
        sVonAktennummer = source.sVonAktennummer
        sVonSachbearbeiter = source.sVonSachbearbeiter
        bMitMonat = source.bMitMonat
        bMitQuartal = source.bMitQuartal
        dtVonWVDatum = source.dtVonWVDatum
        dtBisWVDatum = source.dtBisWVDatum
        lWVGrund = source.lWVGrund
        bZweiteWVAnzeigen = source.bZweiteWVAnzeigen
        bZukueftigeWVAnzeigen = source.bZukueftigeWVAnzeigen
        sVerfahrensstatus = source.sVerfahrensstatus

        sSachstand = source.sSachstand
        sMandant_Aktenkurz = source.sMandant_Aktenkurz
        sMandantoGegner_Aktenkurz = source.sMandantoGegner_Aktenkurz

        ' List contents are copied element by element, so the two filters keep separate list
        ' instances. Clearing first stops entries from piling up when Assign is called on a filter
        ' that already holds values.
        Sachbearbeiter.Clear()
        For Each value In source.Sachbearbeiter
            Sachbearbeiter.Add(value)
        Next
        WVSachbearbeiter.Clear()
        For Each value In source.WVSachbearbeiter
            WVSachbearbeiter.Add(value)
        Next
        Referate.Clear()
        For Each value In source.Referate
            Referate.Add(value)
        Next
        Infos.Clear()
        For Each value In source.Infos
            Infos.Add(value)
        Next
        Aktenkennzeichen.Clear()
        For Each value In source.Aktenkennzeichen
            Aktenkennzeichen.Add(value)
        Next
    End Sub

    ''' <summary>
    ''' The new filter starts from Clear's defaults and then takes this filter's values through
    ''' Assign.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        Dim newFilter As New clsFilter
        newFilter.Assign(Me)
        Return newFilter
    End Function

    '-----------------------------------------------------------------------
    Public Function Check(akte As clsAkte) As Boolean
        ' Check evaluates the criteria in a fixed order and leaves with False at the first one
        ' that fails. Archive handling: with neither flag set, archived files are rejected;
        ' bNurAbgelegteAkten admits only archived files; bMitAbgelegtenAkten alone admits both.
        If Not bMitAbgelegtenAkten AndAlso Not bNurAbgelegteAkten AndAlso akte.bAkteIstAbgelegt Then Return False
        If bNurAbgelegteAkten AndAlso Not akte.bAkteIstAbgelegt Then Return False

        ' The creation-date range is tested only when both bounds have a year of 1970 or later. A
        ' range with only one bound set is ignored completely. Both bounds are inclusive.
        If dtBisAnlagedatum.Year >= 1970 Then
            If dtVonAnlagedatum.Year >= 1970 Then
                ' Prüfe Anlagedatum VON-BIS
                If akte.dtAnlagedatum < dtVonAnlagedatum OrElse akte.dtAnlagedatum > dtBisAnlagedatum Then Return False
            End If
        End If

        ' The threshold here is a year above 1900 rather than 1970, so follow-up ranges that start
        ' between 1901 and 1969 are still applied.
        If dtBisWVDatum.Year > 1900 AndAlso dtVonWVDatum.Year > 1900 Then
            ' Prüfe Wiedervorlagedatum 
            If akte.colWiedervorlagen.Count = 0 Then Return False
            ' The empty check just above is needed, because an empty collection would skip this
            ' loop and let the file pass. The loop stops at the first entry inside the range.
            ' Reaching the last index without a match rejects the file; with two entries both
            ' outside the range, the rejection happens at index 1.
            For indexWV As Integer = 0 To akte.colWiedervorlagen.Count - 1
                If akte.colWiedervorlagen(indexWV).dtWiedervorlagedatum >= dtVonWVDatum AndAlso akte.colWiedervorlagen(indexWV).dtWiedervorlagedatum <= dtBisWVDatum Then Exit For
                If indexWV = akte.colWiedervorlagen.Count - 1 Then Return False
            Next
        End If

        If lWVGrund > 0 Then
            ' Prüfe Wiedervorlagegrund
            If akte.colWiedervorlagen.Count = 0 Then Return False
            ' Same first-match pattern as the date loop, here looking for a follow-up whose reason
            ' equals lWVGrund.
            For indexWV As Integer = 0 To akte.colWiedervorlagen.Count - 1
                If akte.colWiedervorlagen(indexWV).lWiedervorlageGrund = lWVGrund Then Exit For
                If indexWV = akte.colWiedervorlagen.Count - 1 Then Return False
            Next
        End If

        '---
        If dtBisAblagedatum.Year >= 1970 Then
            ' Filing-date range, with the same 1970 rule and inclusive bounds as the creation-date
            ' range.
            If dtVonAblagedatum.Year >= 1970 Then
                ' Prüfe Ablagedatum VON-BIS
                If akte.dtAblagedatum < dtVonAblagedatum OrElse akte.dtAblagedatum > dtBisAblagedatum Then Return False
            End If
        End If

        '-----------------------------------------------------------------------
        ' Referate bitte noch prüfen im Lauf der Zeit
        Dim referateList = GetReferate()
        ' Effective referat list from ChooseList. An empty list means any referat is accepted.
        If ((referateList IsNot Nothing) AndAlso (referateList.Count > 0)) AndAlso (Not referateList.Contains(akte.lReferat)) Then Return False

        Dim sbaList = GetSachbearbeiter()
        ' Clerk names match here ignoring case, through an ordinal comparer.
        If ((sbaList IsNot Nothing) AndAlso (sbaList.Count > 0)) AndAlso (Not sbaList.Contains(akte.sAktensachbearbeiter, StringComparer.OrdinalIgnoreCase)) Then Return False

        Dim akzList = GetAktenkennzeichen()
        ' File markers, unlike clerk names, must match case-exactly.
        If ((akzList IsNot Nothing) AndAlso (akzList.Count > 0)) AndAlso (Not akzList.Contains(akte.sAktenkennzeichen, StringComparer.Ordinal)) Then Return False

        '-----------------------------------------------------------------------
        If lAktenTyp > 0 Then
            ' Prüfe Aktentyp
            Dim aktentyp As Integer = CType(akte.lAktenTyp, Integer)
            ' Files already typed 1 to 4 keep their type. Any other value is classified here: an
            ' insolvency status of S, G or T makes the file type 3; otherwise a marker of exactly
            ' "N" makes it type 2, and anything else makes it type 1.
            Select Case aktentyp
                Case 1 ' Prozessakten
                Case 2 ' Sonderakten
                Case 3 ' Insolvenzakten
                Case 4
                Case Else
                    aktentyp = 0 ' Egal
                    Select Case akte.sInsolvensverfahrensstatus
                        Case "S", "G", "T" ' Erkennt, welche als Insolvenzakte geführt sind und sonst nicht als solche gekennzeichnet sind
                            aktentyp = 3 ' Insolvenzakte
                    End Select
                    If aktentyp = 0 Then
                        If akte.sAktenkennzeichen = "N" Then
                            aktentyp = 2
                        Else
                            aktentyp = 1
                        End If
                    End If
            End Select
            ' lAktenTyp is a bit mask: bit 1 admits type 1, bit 2 admits type 2, bit 4 admits type
            ' 3. Example: lAktenTyp = 5 admits types 1 and 3, while a type 2 file fails because 5
            ' And 2 is 0. A file of type 4 has no case here and passes whatever the mask is.
            Select Case aktentyp
                Case 1 ' Prozessakten
                    If (lAktenTyp And 1) <> 1 Then Return False
                Case 2 ' Sonderakten
                    If (lAktenTyp And 2) <> 2 Then Return False
                Case 3 ' Insolvenzakten
                    If (lAktenTyp And 4) <> 4 Then Return False
                    ' For insolvency files, an optional status filter must equal the file's status
                    ' exactly, case included.
                    If Not String.IsNullOrEmpty(sArtInsolvenzakte) Then
                        If sArtInsolvenzakte <> akte.sInsolvensverfahrensstatus Then Return False
                    End If
            End Select
        End If
        '-----------------------------------------------------------------------
        If lAdressnummerBeteiligter > 0 Then
            ' Prüfe Beteiligte
            If akte.colAktenbeteiligte.Count = 0 Then Return False
            ' Same pattern as the follow-up loops: the preceding empty check rejects files without
            ' participants, and the loop rejects only after the last participant fails to match
            ' the address number.
            For indexBTLG As Integer = 0 To akte.colAktenbeteiligte.Count - 1
                If akte.colAktenbeteiligte(indexBTLG).lAdressnummer = lAdressnummerBeteiligter Then Exit For
                If indexBTLG = akte.colAktenbeteiligte.Count - 1 Then Return False
            Next
        End If
        '-----------------------------------------------------------------------
        ' nur Akte ohne WV

        If bNurAktenOhneWiedervorlage AndAlso akte.colWiedervorlagen.Count > 0 Then Return False

        '-----------------------------------------------------------------------
        ' Mandant-Akten-Kurzbezeichnung, 2021-01-27
        '-----------------------------------------------------------------------
        If sMandant_Aktenkurz.Length > 0 Then
            ' The short name is trimmed and split at "/", and only the first segment, lower-cased,
            ' must contain the filter text. Example: filter "ab" accepts "ABC/xyz" but rejects
            ' "xyz/ABC". An empty short name is rejected.
            Dim aktenkurz As String = akte.sAktenkurzbezeichnung.Trim
            If aktenkurz.Length > 0 Then
                Dim kurzArray = Split(aktenkurz, "/")
                If UBound(kurzArray) > -1 Then
                    If kurzArray(0).ToLower.Contains(sMandant_Aktenkurz) Then
                    Else
                        Return False
                    End If
                Else
                    Return False
                End If
            Else
                Return False
            End If
        End If
        '-----------------------------------------------------------------------
        ' Mandant/Gegner-Akten-Kurzbezeichnung
        '-----------------------------------------------------------------------
        If sMandantoGegner_Aktenkurz.Length > 0 Then
            ' Substring test over the whole, untrimmed short name, so text on either side of the
            ' slash can match.
            Dim aktenkurz As String = akte.sAktenkurzbezeichnung
            If Not aktenkurz.ToLower.Contains(sMandantoGegner_Aktenkurz) Then
                Return False
            End If
        End If
        '-----------------------------------------------------------------------
        If lBisReferat > 0 AndAlso lVonReferat > 0 Then
            ' Prüfe Gerichtsreferate
            If akte.lReferat < lVonReferat OrElse akte.lReferat > lBisReferat Then Return False
        End If
        '-----------------------------------------------------------------------

        '---20 Sachstandswert auswerten
        ' Zum Sachstand gehören Sachstand, weitere Buchstaben, die oft nicht belegt sind, und die Uhrzeit
        If sSachstand.Length > 0 Then
            ' The remark is lower-cased and passed to RASplitABC with a tab separator. The value
            ' left in strPruef must then equal sSachstand exactly, so a partial state text does
            ' not match.
            Dim strPruef As String = akte.clsInfoDatei.sBemerkung.ToLower
            Dim strRest As String = String.Empty
            galvolin.common.ramain.RARuntime.Instance.RASplitABC(strPruef, strRest, vbTab)
            If sSachstand <> strPruef Then Return False
        End If
        '-----------------------------------------------------------------------
        ' Akte, wo die (aktuelle) Akte steht, wo die Akte angefordert werden kann
        If sAktenStandort.Length > 0 Then
            ' The location must match as a whole, ignoring case, since both sides are lower-cased.
            If sAktenStandort <> akte.sAktenStandort.ToLower Then Return False
        End If
        ' Prüfe Infos
        '-----------------------------------------------------------------------
        If lInfoNummer > 0 Then
            ' A positive lInfoNummer requires at least one info entry whose type equals it.
            If akte.clsInfoDatei.colInfoDatei.Count = 0 Then Return False
            If akte.clsInfoDatei.colInfoDatei.FindAll(Function(c As clsInfo) c.lInfoTyp = lInfoNummer).Count = 0 Then Return False
        End If

        '-----------------------------------------------------------------------
        ' altes Vorgehen, Akten bedingt durch die Objektstruktur, laufen extrem in den Speicher, 
        ' es werden tonnenweise Dateien gelesen, Akten, Aktennotizen ...
        ' also Filterung hier vorgeben ... Das ist langsamer, muß aber hier in Kauf genommen werden, 
        ' bis Objektstruktur bereinig ist.
        If Sachbearbeiter?.Count > 0 Then
            ' Second check on the typed clerk list, applied whenever it has entries. Besides
            ' passing the case-insensitive test above, the name must appear here case-exactly,
            ' because List.Contains uses default string equality.
            If Not Sachbearbeiter.Contains(akte.sAktensachbearbeiter) Then Return False
        End If

        ' The file passes if any of its follow-up entries names a clerk from the list. A file
        ' without follow-ups gives an empty join and is rejected.
        Dim wvSachbearbeiterList = GetWVSachbearbeiter()
        If ((wvSachbearbeiterList IsNot Nothing) AndAlso (wvSachbearbeiterList.Count > 0)) Then
            If (From w In wvSachbearbeiterList
                From s In akte.colWiedervorlagen
                Where w = s.sWiedervorlageSB
                Select w).Count = 0 Then Return False
        End If

        ' Repeats the referat membership test on the typed list. When that list has entries,
        ' ChooseList above already returned it, so this adds no further restriction.
        If Referate?.Count > 0 Then
            If Not Referate.Any(Function(r As Integer) r = akte.lReferat) Then Return False
        End If

        If Aktenkennzeichen?.Count > 0 Then
            If Not Aktenkennzeichen.Any(Function(a As String) a = akte.sAktenkennzeichen) Then Return False
        End If

        ' At least one of the file's info entries must carry a type from the list. A file with no
        ' info entries is rejected.
        Dim infosList = GetInfos()
        If ((infosList IsNot Nothing) AndAlso (infosList.Count > 0)) Then
            If (From i In infosList
                From a In akte.clsInfoDatei.colInfoDatei
                Where i = a.lInfoTyp
                Select i).Count = 0 Then Return False
        End If

        ' Every criterion passed.
        Return True
    End Function
End Class
