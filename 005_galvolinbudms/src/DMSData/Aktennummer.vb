' Represents a case file number (number, year and optional sub-file) together with the data pool
' it belongs to. It parses and formats that number, and it compares and orders instances by a
' pool-qualified sort key. Most descriptive properties go through CheckAktenProperties. That
' method loads the case file record from the pool and caches the result for five minutes in a
' shared dictionary keyed by SortKey, so all instances with the same key share one entry. Changing
' the number, year, sub-file or pool changes SortKey and so selects another cache entry. Shared
' flags decide whether the Vertrauensstellung check in isBerechtigt runs while loading.
Imports System.Text.RegularExpressions
Imports galvolin.common.ramain
Imports galvolin.bu.dms.General

Namespace DMSData


''' <summary>
''' Repräsentiert eine Aktennummer.
'''  Zur Aktennummer gehört der Pool, also nicht nur Nummer/Jahrgang-Unterakte !
''' </summary>
''' <remarks></remarks>
<Serializable()> _
Public Class Aktennummer
    Implements System.IEquatable(Of Aktennummer)
    Implements System.Collections.Generic.IComparer(Of Aktennummer)
    Implements IComparable(Of Aktennummer)

    ''' <summary>
    ''' Raised by the setters of PoolPath, Jahrgang2, Jahrgang4, UnterAkte and Akte when the value
    ''' actually changes; the Nummer setter does not raise it.
    ''' </summary>
    Public Event DataChanged As EventHandler

    Private Shared ReadOnly Property modTracer As CTraceNet = New CTraceNet("Aktennummer")

    ''' <summary>
    ''' A year below 1900 is read as two digits: 0 to 50 becomes 20xx and anything else gets 1900
    ''' added, e.g. 24 gives 2024, 87 gives 1987, while 1998 is kept. The pool stays at the field's
    ''' default.
    ''' </summary>
    Public Sub New(ByVal iNummer As Integer, ByVal shJahgang As Short, ByVal yUnterAkte As Byte)
        m_iNummer = iNummer
        If (shJahgang) < 1900 Then
            If shJahgang <= 50 Then
                shJahgang += CType(2000, Short)
            Else
                shJahgang += CType(1900, Short)
            End If
        End If
        m_shJahrgang = shJahgang
        m_yUnterAkte = yUnterAkte
    End Sub

    Public Sub New(ByVal poolpath As String, ByVal iNummer As Integer, ByVal shJahgang As Short, ByVal yUnterAkte As Byte)
        Call Me.New(iNummer, shJahgang, yUnterAkte)
        Me.PoolPath = poolpath
    End Sub

    ''' <summary>
    ''' Copies number, year, sub-file and pool; a Nothing argument leaves all fields zero with the
    ''' default pool.
    ''' </summary>
    Public Sub New(ByVal cAktennummer As Aktennummer)
        If cAktennummer IsNot Nothing Then
            m_iNummer = cAktennummer.Nummer
            m_shJahrgang = cAktennummer.Jahrgang4
            m_yUnterAkte = cAktennummer.UnterAkte
            Me._PoolPath = cAktennummer.PoolPath
        End If
    End Sub

    ''' <summary>
    ''' Parses the text through the Akte setter, so the same regex and year rules apply; the pool
    ''' keeps its default.
    ''' </summary>
    Public Sub New(ByVal sAktennummer As String)
        Me.Akte(False) = sAktennummer
    End Sub

    ''' <summary>
    ''' The pool is set before parsing, so DataChanged can fire twice, once for the pool and once
    ''' for the number.
    ''' </summary>
    Public Sub New(ByVal poolpath As String, ByVal sAktennummer As String)
        Me.PoolPath = poolpath
        Me.Akte(False) = sAktennummer
    End Sub

    ''' <summary>
    ''' With Nummer 0 the Akte text is empty and SortKey uses the zeroed year form.
    ''' </summary>
    Public Sub New()
        m_iNummer = 0
        m_shJahrgang = 0
        m_yUnterAkte = 0
    End Sub

    ''' <summary>
    ''' The default is the current workstation's pool path in lower case; unlike the PoolPath
    ''' setter, no trailing separator is removed here.
    ''' </summary>
    Private _PoolPath As String = RARuntime.Instance.RAPlatz.sPoolPath.ToLower

    Private Shared _AktennummerRegex As Regex
    Shared Sub New()
        ' When the feature is active, the module's own public key token is stored for the
        ' comparison in __xVSx61032Proc and the check starts switched on.
        If IsVSXParamActive Then
            __xVSx61032 = Reflection.Assembly.GetExecutingAssembly.GetName.GetPublicKeyToken
            __bApplyVSX = True
        Else
            __xVSx61032 = Nothing
            __bApplyVSX = False
        End If
        SachbearbeiterListe = New galvolin.stm.Sachbearbeiter.colSachbearbeiter
        ' Matches 1-6 digits, a slash, 1-4 year digits and an optional dash with 1-3 digits; it is
        ' anchored only at the start, so trailing text is ignored.
        _AktennummerRegex = New Regex("^(?<nummer>\d{1,6})/(?<jahrgang>\d{1,4})(-(?<unterakte>\d{1,3}))?")
    End Sub

    Private Const _ciAKTENINFO_LIFETIME_MINUTES = 5
    ''' <summary>
    ''' Shared by all instances, with one AktenInfos per SortKey, so instances with equal keys see
    ''' the same loaded data.
    ''' </summary>
    Private Shared __AktenInfos__ As New ResetableSharedObject(Of Dictionary(Of String, AktenInfos))
    Private Shared Property _AktenInfos As Dictionary(Of String, AktenInfos)
        Get
            Return __AktenInfos__.Value
        End Get
        Set(value As Dictionary(Of String, AktenInfos))
            __AktenInfos__.Value = value
        End Set
    End Property

    <Obsolete("Stattdessen PoolPath verwenden")>
    Public Property Datenpool As String
        Get
            ' Converts between the pool path and its short name through CDatenPool in both
            ' directions.
            Return RAM.CDatenPool.GetShortPool(PoolPath)
        End Get
        Set(value As String)
            PoolPath = RAM.CDatenPool.GetPoolPathFromShort(value)
        End Set
    End Property
    ''' <summary>
    ''' Liefert das Kurzkürzel des Pools, wenn dieser registriert ist. Wenn nicht registriert, ist der Wert string.Empty.
    ''' </summary>
    ReadOnly Property ShortDatenpool As String
        Get
            Return RAM.CDatenPool.GetShortPool(PoolPath)
        End Get
    End Property

    ''' <summary>
    ''' Serializes loading and dictionary changes in CheckAktenProperties; Refresh reads the
    ''' dictionary without taking this lock.
    ''' </summary>
    Private Shared _CheckAktenPropertiesLock As New Object
    ''' <summary>
    ''' Liefert alle Infos über die Akte. DIese werden nur einmal geladen und stehen dann für ein und dieselbe Akte immer zur Verfügung.
    ''' </summary>
    ''' <returns></returns>
    Private Function CheckAktenProperties() As AktenInfos
        SyncLock _CheckAktenPropertiesLock
            Dim sKey As String = Me.SortKey
            Dim bCheck As Boolean = True

            Dim inf As AktenInfos = Nothing

            ' On first use, the dictionary is seeded with a default entry under the key of an
            ' empty Aktennummer, so lookups for Nummer 0 in the default pool return that entry
            ' without loading.
            If _AktenInfos.Count = 0 Then
                inf = New AktenInfos
                _AktenInfos.Add(New Aktennummer().SortKey, inf)
            End If

            ' TryGetValue leaves inf as Nothing when the key is missing, which is why it is
            ' created below.
            Dim bIsNew As Boolean = Not _AktenInfos.TryGetValue(sKey, inf)

            ' An existing entry is reloaded only when older than five minutes: stamped 10:00, it
            ' is reused at 10:04 and reloaded in place at 10:06 (6 > 5).
            If Not bIsNew Then bCheck = Now.Subtract(inf.TimeStamp).TotalMinutes > _ciAKTENINFO_LIFETIME_MINUTES
            If bCheck Then
                If inf Is Nothing Then inf = New AktenInfos

                ' With an empty Akte text, a default-valued AktenInfos is returned and not stored.
                If Not String.IsNullOrEmpty(Me.Akte(False)) Then
                    ' For an invalid pool only the timestamp is set, so the entry stays cached
                    ' with IsValid False for five minutes.
                    If Me.IsPoolValid Then
                        ' User files are not loaded. They are marked valid and not archived, but
                        ' their TimeStamp keeps its initial value, so every access enters this
                        ' branch again.
                        If Not Me.IstBenutzerAkte Then
                            Dim oAkte As galvolin.stm.clsAkte = __vsxGetAkte(Me, Me.Akte(False), Me.PoolPath)
                            ' If "123/24-2" is requested and the loaded record is "123/24", the
                            ' main file's record is replaced by an empty one, so IsValid becomes
                            ' False instead of showing main-file data.
                            If Not String.IsNullOrEmpty(oAkte.sAktennummer) AndAlso Me.Akte(False).Contains("-") AndAlso Not oAkte.sAktennummer.Contains("-") Then
                                oAkte = New galvolin.stm.clsAkte
                            End If
                            With oAkte
                                ' Reset first so that a reload whose participants lack a client
                                ' clears the earlier value.
                                inf.MandantNr = 0
                                If .colAktenbeteiligte IsNot Nothing Then
                                    ' Takes the first participant of kind Mandant; its address
                                    ' number becomes MandantNummer.
                                    Dim akt As galvolin.stm.clsAktenbeteiligter = .colAktenbeteiligte.LiefereBeteiligten(galvolin.stm.RABeteiligtenArt.Mandant, 1)
                                    If akt IsNot Nothing Then
                                        inf.MandantNr = akt.lAdressnummer
                                    End If
                                    inf.Beteiligte = .colAktenbeteiligte
                                End If

                                inf.Info = getAktenKurzInfo(oAkte)
                                inf.Sachbearbeiter = .sAktensachbearbeiter
                                inf.SachbearbeiterBezeichnung = .sAktensachbearbeiterBezeichnung
                                inf.BezeichnungLang = .sAktenlangbezeichnung
                                inf.BezeichnungLangExtended = .sAktenlangbezeichnung_1
                                inf.BezeichnungKurz = .sAktenkurzbezeichnung
                                inf.BezeichnungKurzExtended = .sAktenkurzbezeichnung_1
                                inf.IstAbgelegt = .bAkteIstAbgelegt
                                ' The entry counts as valid exactly when the loaded record carries
                                ' a non-empty number.
                                inf.IsValid = Not String.IsNullOrEmpty(.sAktennummer)
                                inf.TimeStamp = Now
                                inf.Aktentyp = .lAktenTyp
                                inf.Aktenkennzeichen = .sAktenkennzeichen
                                inf.Referat = .lReferat
                                inf.Gegenstandswert = .cGegenstandswert
                                inf.clsAkte = oAkte
                                inf.Ablagedatum = .dtAblagedatum

                                ' Without the check applied, bInVertrauensStellung keeps its
                                ' default True (or the earlier value on a reload), and
                                ' bHasVertrauensStellung stays False.
                                If IsVSXApplied Then
                                    inf.bInVertrauensStellung = isBerechtigt(oAkte, inf)
                                    inf.bHasVertrauensStellung = oAkte.sPasswort.StartsWith("@")
                                End If

                                ' Makes sure a loaded entry has a non-null array; for user files,
                                ' invalid pools and empty numbers it stays Nothing.
                                If inf.CoSachbearbeiterUserIds Is Nothing Then inf.CoSachbearbeiterUserIds = New Integer() {}
                            End With
                            oAkte = Nothing
                        Else
                            inf.IsValid = True
                            inf.IstAbgelegt = False
                        End If
                    Else
                        inf.TimeStamp = Now
                    End If
                    ' Only new keys are added; an expired existing entry has already been updated
                    ' in place.
                    If bIsNew Then _AktenInfos.Add(sKey, inf)
                End If
            End If
            Return inf
        End SyncLock
    End Function

    ''' <summary>
    ''' Returns True unless the file's password starts with "@". In that case access needs one of
    ''' the file's assigned Sachbearbeiter accounts to map to the logged-in user's number, or the
    ''' fallback below, or the global right at the end.
    ''' </summary>
    Private Function isBerechtigt(caseFile As galvolin.stm.clsAkte, ai As AktenInfos) As Boolean
        Dim bRet As Boolean = True
        If IsVSXParamActive Then
            Dim iUser As Integer = 0
            If caseFile.sPasswort.StartsWith("@") Then
                bRet = False
                For Each sb As galvolin.stm.clsSBsZurAkte In caseFile.colSBsZurAkte
                    Dim sKonto As String = sb.sAktensachbearbeiter
                    Dim cSB As galvolin.stm.Sachbearbeiter.clsSachbearbeiter = SachbearbeiterListe.Exists(sKonto, galvolin.stm.Sachbearbeiter.colSachbearbeiter.enumSachbearbeiterArt.Aktensachbearbeiter)
                    ' An account not found in SachbearbeiterListe maps to user 0.
                    iUser = If(cSB Is Nothing, 0, cSB.iBenutzerNr)
                    If iUser = RARuntime.Instance.RABenutzer.lNummer Then
                        bRet = True
                        Exit For
                    End If
                Next
            End If
            ' Fallback: characters 2 to 4 of the password are read as a user number (e.g. "@042…"
            ' gives 42, non-digits give 0), and that number is recorded as the only co-user id.
            If Not bRet AndAlso caseFile.sPasswort.Length > 3 Then
                If Not Integer.TryParse(caseFile.sPasswort.Substring(1, 3), iUser) Then iUser = 0
                If iUser = RARuntime.Instance.RABenutzer.lNummer Then bRet = True
                ai.CoSachbearbeiterUserIds = New Integer() {iUser}
            End If
        End If
        ' This right grants access to every file, whatever the password says.
        If Not bRet AndAlso RARuntime.Instance.RAIsRecht(galvolin.common.contracts.Rechtvariable.AlleAktenInVertrauensstellung) Then bRet = True
        Return bRet
    End Function

    ''' <summary>
    ''' Either the single id from isBerechtigt's fallback, an empty array after a normal load, or
    ''' Nothing where no record was loaded.
    ''' </summary>
    Public ReadOnly Property CoSachbearbeiterUserIds As Integer()
        Get
            Return CheckAktenProperties.CoSachbearbeiterUserIds
        End Get
    End Property

    ''' <summary>
    ''' One cached snapshot of a case file record; TimeStamp controls expiry, and Ablagedatum stays
    ''' MaxValue when nothing was loaded.
    ''' </summary>
    Private Class AktenInfos
        Public MandantNr As Integer = 0
        Public Info As String = String.Empty
        Public Sachbearbeiter As String = String.Empty
        Public SachbearbeiterBezeichnung As String = String.Empty
        Public BezeichnungLang As String = String.Empty
        Public BezeichnungLangExtended As String = String.Empty
        Public BezeichnungKurz As String = String.Empty
        Public BezeichnungKurzExtended As String = String.Empty
        Public IstAbgelegt As Boolean = False
        Public TimeStamp As Date
        Public IsValid As Boolean = False
        Public Aktentyp As galvolin.bu.stm.AktenTyp
        Public Aktenkennzeichen As String
        Public Referat As Integer
        Public Gegenstandswert As Double
        Public Beteiligte As galvolin.stm.colAktenbeteiligte
        Public clsAkte As galvolin.stm.clsAkte
        Public Ablagedatum As Date = Date.MaxValue
        ''' <summary>
        ''' True by default, so IsInVertrauensStellung reports True whenever isBerechtigt was not
        ''' run.
        ''' </summary>
        Public bInVertrauensStellung As Boolean = True
        Private _CoSachbearbeiterUserIds As Integer()
        Public Property CoSachbearbeiterUserIds As Integer()
            Get
                Return _CoSachbearbeiterUserIds
            End Get
            Set(value As Integer())
                _CoSachbearbeiterUserIds = value
            End Set
        End Property
        Private _bHasVertrauensStellung As Boolean = False
        Public Property bHasVertrauensStellung As Boolean
            Get
                Return _bHasVertrauensStellung
            End Get
            Set(value As Boolean)
                _bHasVertrauensStellung = value
            End Set
        End Property
    End Class


    ''' <summary>
    ''' Created in the shared constructor; isBerechtigt uses it to map a Sachbearbeiter account to a
    ''' user number.
    ''' </summary>
    Public Shared ReadOnly Property SachbearbeiterListe As galvolin.stm.Sachbearbeiter.colSachbearbeiter
    Protected Overridable Sub showVSXMessage(sAkte As String, sPoolpath As String, sMsg2Show As String)
    End Sub

    Private Shared _bSurpressVSXMessage As Boolean = False
    Public Shared Property SurpressVSXMessage() As Boolean
        Get
            Return _bSurpressVSXMessage
        End Get
        Set(ByVal value As Boolean)
            _bSurpressVSXMessage = value
        End Set
    End Property

#Region "Sicherheits Akteure"

    ''' <summary>
    ''' Sets the apply flag and returns its previous value, logging the calling assembly. When the
    ''' feature is inactive, it does nothing and returns False.
    ''' </summary>
    Public Shared Function __xVSx__79798__OnOff(bOn As Boolean) As Boolean
        If Not IsVSXParamActive Then Return False
        Dim bCheck As Boolean = __bApplyVSX
        Dim rCaller As Reflection.AssemblyName = Reflection.Assembly.GetCallingAssembly().GetName()
        modTracer.logInfo("{0}: xVSx ON: {1} --- Old Status: {2}", rCaller.Name, bOn, bCheck)
        __bApplyVSX = bOn
        Return bCheck
    End Function


    ''' <summary>
    ''' Public key token of this assembly; Nothing when the feature is inactive, which turns
    ''' __xVSx61032Proc into a no-op.
    ''' </summary>
    Private Shared __xVSx61032() As Byte
    ''' <summary>
    ''' Überprüft ob die Assembly berechtigt ist, auf In VS gehende Akten zuzugreifen
    ''' </summary>
    ''' <remarks></remarks>
    Friend Shared Sub __xVSx61032Proc()
        ' Compares the calling assembly's public key token with this assembly's byte by byte. Any
        ' mismatch at the same length is logged and throws AccessViolationException. A missing
        ' token or a different length returns without change, and a full match clears __bApplyVSX
        ' for later loads.
        If Not IsVSXParamActive Then Exit Sub
        If __xVSx61032 Is Nothing Then Exit Sub
        Dim axn As Reflection.AssemblyName = Reflection.Assembly.GetCallingAssembly.GetName()
        Dim Check() As Byte = axn.GetPublicKeyToken
        If Check Is Nothing OrElse Check.Length <> __xVSx61032.Length Then Exit Sub
        For ixa As Integer = 0 To Check.Length - 1
            If Check(ixa) <> __xVSx61032(ixa) Then
                Dim sMsg As String = String.Format("Unberechtigte Assembly: {0}", axn.Name)
                modTracer.logErr(sMsg)
                Throw New AccessViolationException(sMsg)
            End If
        Next
        __bApplyVSX = False 'Alle Checks bestanden -> Wert kann getrost auf False gesetzt werden..
    End Sub

    Private Shared __bApplyVSX As Boolean
    Public Shared ReadOnly Property IsVSXApplied As Boolean
        Get
            ' False whenever the feature is inactive, whatever value __bApplyVSX holds.
            If Not IsVSXParamActive Then Return False
            Return __bApplyVSX
        End Get
    End Property

    ''' <summary>
    ''' Cached tri-state: 0 not yet read, 1 inactive, 2 active, so the runtime setting is read only
    ''' once per process.
    ''' </summary>
    Private Shared __iVSXParamActive As Short = 0
    Public Shared ReadOnly Property IsVSXParamActive As Boolean
        Get
            If __iVSXParamActive = 0 Then
                ' Active when this runtime setting contains a fixed marker text.
                If RARuntime.Instance.RADat(635).Contains("2023.03.24") Then
                    __iVSXParamActive = 2
                Else
                    __iVSXParamActive = 1
                End If
            End If
            Return __iVSXParamActive = 2
        End Get
    End Property


    Private Shared Function __vsxGetAkte( _
          ByVal inst As Aktennummer, _
                ByVal sAkte As String, _
                ByVal sPoolPath As String) As galvolin.stm.clsAkte

        ' Exceptions from getakte_net propagate to CheckAktenProperties; the Finally block only
        ' drops the reference.
        modTracer.logInfo("Akte={0}, Pool={1}", sAkte, sPoolPath)
        Dim aktenkontrolle As New galvolin.stm.clsAktenroutinen
        Dim akt As galvolin.stm.clsAkte = Nothing
        Try
            ' Points the routine at this number's pool, so the record comes from PoolPath rather
            ' than the workstation's default pool.
            aktenkontrolle.sAlternativerPool = sPoolPath
            akt = aktenkontrolle.getakte_net(sAkte, galvolin.stm.clsAktenroutinen.raEnumlleseart.getakte_ohne_einbehalt, False)
        Finally
            aktenkontrolle = Nothing
        End Try

        Return akt
    End Function
#End Region


    ''' <summary>
    ''' Liefert die Beschreibung der Akte, wie sie in RAM/RAM100/Aktenansicht in der Überschrift angezeht wird.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function getAktenKurzInfo(cAkte As galvolin.stm.clsAkte) As String
        ' A Static local is initialized on the first call only, so a later change of the setting
        ' is not seen during the process.
        Static bAlternativeKurzInfoHoch As Boolean = RARuntime.Instance.RADat(693).Contains("C")
        If bAlternativeKurzInfoHoch Then
            Return cAkte.sAktenkurzbezeichnung_1
        Else
            Return cAkte.sAktenkurzbezeichnung
        End If
    End Function

    ''' <summary>
    ''' Liefert die aktuellen Akteninfos zur Aktennummer
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Refresh()

        ' Only marks the entry as expired; the reload happens on the next CheckAktenProperties
        ' call. If there is no entry for the key, nothing happens.
        Dim ai As AktenInfos = Nothing
        If _AktenInfos.TryGetValue(Me.SortKey, ai) Then
            ai.TimeStamp = Date.MinValue 'die akte wird als veraltet markiert. Sobald die Eigenschaft KurzInfo wieder ausgewertet wird, werden neue infos geladen.
            Exit Sub
        End If

    End Sub

    Public Overrides Function ToString() As String
        ' Returns the four-digit form, e.g. "4711/1998-3", or empty when Nummer is 0 or less.
        If Me.Akte(False) Is Nothing Then Return String.Empty
        Return Me.Akte(True)
    End Function


    Private m_iNummer As Integer
    Private m_shJahrgang As Short
    Private m_yUnterAkte As Byte
    Private m_bDirty_AkteChanged As Boolean = False

    ''' <summary>
    ''' Other types are compared by text, so the string "4711/1998-3" equals that number in any
    ''' pool, while "4711/98-3" does not.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Dim cOther As Aktennummer = TryCast(obj, Aktennummer)
        If (cOther IsNot Nothing) Then
            Return Me.Equals(cOther)
        ElseIf obj Is Nothing Then
            Return False
        Else
            Return Me.ToString.Equals(obj.ToString)
        End If
    End Function

    Public Overrides Function GetHashCode() As Integer
        ' Built only from the digits of ToString, so the pool has no effect; objects equal by
        ' SortKey share number, year and sub-file and therefore the hash.
        Return Me.ToString.RAReplace(New Char() {"/"c, "-"c}, "").RAToInteger(0)
    End Function

    ''' <summary>
    ''' Equal when pool, year, number and sub-file agree through SortKey; with Nummer 0 the year is
    ''' ignored.
    ''' </summary>
    Public Overloads Function Equals(other As Aktennummer) As Boolean Implements System.IEquatable(Of Aktennummer).Equals
        If other Is Nothing Then Return False
        Return String.Equals(Me.SortKey, other.SortKey)
    End Function

    ''' <summary>
    ''' String comparison of SortKeys orders by pool, then year, number and sub-file; Nothing sorts
    ''' before any key.
    ''' </summary>
    Public Function Compare(x As Aktennummer, y As Aktennummer) As Integer Implements System.Collections.Generic.IComparer(Of Aktennummer).Compare
        Dim sK1 As String = Nothing : If x IsNot Nothing Then sK1 = x.SortKey
        Dim sK2 As String = Nothing : If y IsNot Nothing Then sK2 = y.SortKey
        Return String.Compare(sK1, sK2)
    End Function

    Public Function CompareTo(ByVal other As Aktennummer) As Integer Implements System.IComparable(Of Aktennummer).CompareTo
        Return Compare(Me, other)
    End Function


    <System.Xml.Serialization.XmlIgnore()> _
    Public ReadOnly Property SortKey As String
        Get
            Dim sRet As String
            ' Built from the pool's short name, e.g. pool "ab" with 4711/1998-3 gives
            ' "P-ab.1998.004711.003". Zero padding makes text order follow numeric order.
            Dim sPool As String = RAM.CDatenPool.GetShortPool(Me.PoolPath).TrimStart

            ' A leading directory separator is dropped so that both spellings of the short name
            ' yield the same key.
            If sPool.StartsWith(System.IO.Path.DirectorySeparatorChar) Then sPool = sPool.Substring(1)

            ' With Nummer 0 the year is written as 0000, so empty numbers of any year share one
            ' key per pool and sub-file.
            If m_iNummer = 0 Then
                sRet = String.Format("P-{0}.{1:0000}.{2:000000}.{3:000}", sPool, 0, 0, m_yUnterAkte)
            Else
                sRet = String.Format("P-{0}.{1:0000}.{2:000000}.{3:000}", sPool, m_shJahrgang, m_iNummer, m_yUnterAkte)
            End If
            Return sRet
        End Get
    End Property

    Public Property PoolPath As String
        Get
            Return _PoolPath
        End Get
        Set(value As String)
            ' Normalized to lower case with one trailing directory separator removed, so
            ' "X:\Pool\" and "x:\pool" count as the same pool and raise no event.
            value = value.RANoNothing.ToLower
            If Not String.IsNullOrEmpty(value) AndAlso value.EndsWith(System.IO.Path.DirectorySeparatorChar) Then _
                value = value.Substring(0, value.Length - 1)
            value = value.ToLower
            If Not _PoolPath.Equals(value) Then
                _PoolPath = value
                RaiseEvent DataChanged(Me, EventArgs.Empty)
                m_bDirty_AkteChanged = True
            End If
        End Set
    End Property

    Public ReadOnly Property IsPoolValid As Boolean
        Get
            ' Delegates to CDatenPool; an invalid pool makes CheckAktenProperties skip loading.
            Return RAM.CDatenPool.IsPoolValid(Me.PoolPath)
        End Get
    End Property


    ''' <summary>
    ''' Gibt an, ob sich die Akte in Vertrauensstellung befindet, d. h., vom aktuell angemeldeten ZB nicht bearbeitet werden darf.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.Xml.Serialization.XmlIgnore()> _
    Public ReadOnly Property IsInVertrauensStellung As Boolean
        Get
            ' Returns the cached result of isBerechtigt: True when the user may access the file,
            ' or the default True when the check was not run.
            Return CheckAktenProperties.bInVertrauensStellung
        End Get
    End Property

    Public ReadOnly Property HasVertrauensStellung As Boolean
        Get
            Return CheckAktenProperties.bHasVertrauensStellung
        End Get
    End Property


    ''' <summary>
    ''' Die Akte im Sinne */nnnn/jjjj-unter
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property Nummer() As Integer
        Get
            Return m_iNummer
        End Get
        Set(ByVal Value As Integer)
            ' Unlike the other setters, this one does not raise DataChanged.
            If m_iNummer <> Value Then
                m_iNummer = Value
                m_bDirty_AkteChanged = True
            End If
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnore()> _
    Public Property Jahrgang2() As Short
        Get
            ' 2024 gives 24 and 1987 gives 87; years of 1900 or below are returned unchanged.
            If (m_shJahrgang) >= 2000 Then Return CShort(m_shJahrgang - 2000) 'ideal. Jahr incl. 2000-jahrtausendwende.
            If (m_shJahrgang) <= 1900 Then Return m_shJahrgang
            Return CShort(m_shJahrgang - 1900)
        End Get
        Set(ByVal Value As Short)
            ' Expects two digits: 24 becomes 2024, 87 becomes 1987.
            Value = If(Value <= 50, CShort(2000 + Value), If(Value > 50, CShort(1900 + Value), Value))
            If (m_shJahrgang) <> Value Then
                m_shJahrgang = Value
                m_bDirty_AkteChanged = True
                RaiseEvent DataChanged(Me, EventArgs.Empty)
            End If

        End Set
    End Property

    <System.Xml.Serialization.XmlIgnore()> _
    Public Property Jahrgang4() As Short
        Get
            Return m_shJahrgang
        End Get
        Set(ByVal value As Short)
            ' Stored as given, without the two-digit year rules.
            If m_shJahrgang <> value Then
                m_shJahrgang = value
                m_bDirty_AkteChanged = True

                RaiseEvent DataChanged(Me, EventArgs.Empty)

            End If
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnore()> _
    Public Property UnterAkte() As Byte
        Get
            Return m_yUnterAkte
        End Get
        Set(ByVal value As Byte)
            If m_yUnterAkte <> value Then
                m_yUnterAkte = value
                m_bDirty_AkteChanged = True
                RaiseEvent DataChanged(Me, EventArgs.Empty)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Liefert die Kurzinfo in der Darstellung, wie sei im RAM100 in der Überschriftszeile gezeigt wird
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property AktenKurzInfo As String
        Get
            ' Holds either the short or the extended short description, as chosen by
            ' getAktenKurzInfo.
            Return CheckAktenProperties.Info
        End Get
    End Property
    ''' <summary>
    ''' Liefert das Kurzkonto des aktuell aktiven Sachbearbeiters (Aktensachbearbeiter)
    ''' </summary>
    Public ReadOnly Property AktenSachbearbeiter As String
        Get
            Return CheckAktenProperties.Sachbearbeiter
        End Get
    End Property
    ''' <summary>
    ''' Liefert die umfassende Bezeichnung des Aktensachbearbeiters (Langbezeichnung)
    ''' </summary>
    Public ReadOnly Property AktenSachbearbeiterBezeichnung As String
        Get
            Return CheckAktenProperties.SachbearbeiterBezeichnung
        End Get
    End Property

    Public ReadOnly Property AktenBezeichnungLang As String
        Get
            Return CheckAktenProperties.BezeichnungLang
        End Get
    End Property

    Public ReadOnly Property AktenBezeichnungKurz As String
        Get
            Return CheckAktenProperties.BezeichnungKurz
        End Get
    End Property

    Public ReadOnly Property AktenBezeichnungLangExtended As String
        Get
            Return CheckAktenProperties.BezeichnungLangExtended
        End Get
    End Property

    Public ReadOnly Property AktenBezeichnungKurzExtended As String
        Get
            Return CheckAktenProperties.BezeichnungKurzExtended
        End Get
    End Property


    Public ReadOnly Property AktenTyp As galvolin.bu.stm.AktenTyp
        Get
            Return CheckAktenProperties.Aktentyp
        End Get
    End Property

    Public ReadOnly Property Aktenkennzeichen As String
        Get
            Return CheckAktenProperties.Aktenkennzeichen
        End Get
    End Property

    Public ReadOnly Property Referat As Integer
        Get
            Return CheckAktenProperties.Referat
        End Get
    End Property

    ReadOnly Property Referatbezeichnung As String
        Get
            ' Looks up the cached Referat in the Referat table; an unknown Referat gives an empty
            ' string.
            Return If(galvolin.stm.ReferatArten.ReferatArtenController.GetReferatArten().ContainsKey(Referat), galvolin.stm.ReferatArten.ReferatArtenController.GetReferatArten()(Referat).Kontobezeichnung, String.Empty)
        End Get
    End Property

    Public ReadOnly Property Gegenstandswert As Double
        Get
            Return CheckAktenProperties.Gegenstandswert
        End Get
    End Property

    Public ReadOnly Property Beteiligte() As galvolin.stm.colAktenbeteiligte
        Get
            Return CheckAktenProperties.Beteiligte
        End Get
    End Property

    Public ReadOnly Property clsAkte() As galvolin.stm.clsAkte
        Get
            Return CheckAktenProperties.clsAkte
        End Get
    End Property

    Public ReadOnly Property MandantNummer As Integer
        Get
            Return CheckAktenProperties.MandantNr
        End Get
    End Property

    ''' <summary>
    ''' Liefert oder setzt den Wert der Akte, wie sie z.B. in der Verarbeitung gebraucht wird.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Akte(Optional ByVal b4Stelling As Boolean = False) As String
        Get
            ' b4Stelling chooses between "4711/98-3" and "4711/1998-3".
            Return GetAkteString(m_iNummer, m_shJahrgang, m_yUnterAkte, b4Stelling)
        End Get
        Set(ByVal value As String)

            value = value.RANoNothing
            Dim bRaise As Boolean = False
            ' Compares against the two-digit form before parsing, so "4711/1998" counts as a
            ' change and raises DataChanged even when the number is the same.
            If Me.Akte = value Then
            Else
                modTracer.logInfo("Akte.Akte Set=""{0}""", value)
                m_bDirty_AkteChanged = True
                bRaise = True
            End If


            ' "4711/98-3" yields 4711, 98 and 3, and the year then becomes 1998; a sub-file of
            ' "999" fails Byte parsing (maximum 255) and becomes 0.
            Dim m As Match = _AktennummerRegex.Match(value)

            If m.Success Then
                If Not Integer.TryParse(m.Groups("nummer").Value, m_iNummer) Then m_iNummer = 0
                If Not Short.TryParse(m.Groups("jahrgang").Value, m_shJahrgang) Then m_shJahrgang = 0
                If m.Groups("unterakte").Success Then
                    If Not Byte.TryParse(m.Groups("unterakte").Value, m_yUnterAkte) Then m_yUnterAkte = 0
                Else
                    m_yUnterAkte = 0
                End If
            Else
                ' Text that does not match clears every field; the year 0 then becomes 2000 below,
                ' while the Akte text stays empty because Nummer is 0.
                m_iNummer = 0
                m_shJahrgang = 0
                m_yUnterAkte = 0
            End If
            ' 0 to 50 adds 2000, 51 to 99 adds 1900, and four-digit years such as 1998 stay as
            ' they are.
            Select Case m_shJahrgang
                Case Is <= 50
                    m_shJahrgang += CShort(2000)
                Case Is > 50
                    If m_shJahrgang < 100 Then m_shJahrgang += CShort(1900)
                Case Else
            End Select

            ' Raised after the fields are updated, so handlers see the new values.
            If (bRaise) Then
                RaiseEvent DataChanged(Me, EventArgs.Empty)
            End If

        End Set
    End Property


    ''' <summary>
    ''' Liefert True, wenn sich die Akte2 nach der Akte1 angelegt wurde.
    ''' </summary>
    ''' <param name="Akte1"></param>
    ''' <param name="Akte2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Operator <(ByVal Akte1 As Aktennummer, ByVal Akte2 As Aktennummer) As Boolean
        ' Ignores the pool and orders by year, then number, then sub-file; equal numbers give
        ' False.
        If Akte1.Jahrgang4 = Akte2.Jahrgang4 Then
            If Akte1.Nummer = Akte2.Nummer Then
                If Akte1.UnterAkte = Akte2.UnterAkte Then
                    Return False
                Else
                    Return (Akte1.UnterAkte < Akte2.UnterAkte)
                End If
            Else
                Return (Akte1.Nummer < Akte2.Nummer)
            End If
        Else
            Return (Akte1.Jahrgang4 < Akte2.Jahrgang4)
        End If
    End Operator

    Public Shared Operator >(ByVal Akte1 As Aktennummer, ByVal Akte2 As Aktennummer) As Boolean
        ' Defined through < with swapped operands, so the pool is ignored here too.
        Return (Akte2 < Akte1)
    End Operator


    Public ReadOnly Property IsValid As Boolean
        Get
            ' True only after a load found the record, or for a user file.
            Return CheckAktenProperties.IsValid
        End Get
    End Property

    ''' <summary>
    ''' Hier kann geprüft werden, ob die Einzelakte abgelegt ist.
    ''' </summary>
    Public ReadOnly Property IstAbgelegt As Boolean
        Get
            Return CheckAktenProperties.IstAbgelegt
        End Get
    End Property

    ReadOnly Property IstBenutzerAkte As Boolean
        Get
            ' True for a two-digit year of 50, e.g. "12/50" becomes 2050; a year of 1950 also
            ' gives 50.
            Return Me.Jahrgang2 = 50
        End Get
    End Property

    Public Shared ReadOnly Property IstBenutzerAkte(sAkte As String) As Boolean
        Get
            ' Parses the text with the default pool; no record is loaded.
            Return New Aktennummer(sAkte).IstBenutzerAkte
        End Get
    End Property


    ReadOnly Property AblageDatum As Date
        Get
            ' Date.MaxValue when no record was loaded.
            Return CheckAktenProperties.Ablagedatum
        End Get
    End Property

    Private Function GetAkteString(ByVal iNummer As Integer, ByVal shJahrgang As Short, ByVal yUnterAkte As Byte, _
                                   Optional ByVal b4Stelling As Boolean = False) As String
        Dim sRet As String = String.Empty

        ' Nummer 0 or below yields an empty string, and the sub-file is appended only when it is
        ' above 0, e.g. 4711, 1998, 0 gives "4711/98".
        If (iNummer > 0) Then
            Dim sJahre4 As String = shJahrgang.ToString
            ' The two-digit form takes the last two characters of the year text.
            If Not b4Stelling Then sJahre4 = shJahrgang.ToString.Substring(sJahre4.Length - 2)
            sRet = iNummer & "/" & sJahre4
            If (yUnterAkte > 0) Then
                sRet = sRet & "-" & yUnterAkte
            End If
        End If

        Return sRet.RANoNothing
    End Function

End Class
End Namespace
