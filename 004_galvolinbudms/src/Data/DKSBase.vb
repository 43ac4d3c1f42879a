' Defines CDKSWeg and DKSDefinition. CDKSWeg is a value class over TEnumDKSWeg (Fax, Post, E-Mail
' and so on) that maps each value to a one-letter storage code and a description. It keeps its
' display list, descriptions and image cache in shared collections. Its shared constructor builds
' them once, and overridden properties hand them to CDKSPrefixBase, each with its own lock.
' DKSDefinition is a set of shared helpers, mostly marked obsolete, that parse and compose DKS key
' strings. They use the ";@" marker to choose between fixed prefix letters and parsing through
' CDKSVonAnValue and CDKSRichtung, and they share a lazily loaded maximum key length and a
' pseudo-key list.
Imports galvolin.common.ramain
Imports galvolin.bu.dms.Data
Imports galvolin.bu.dms.Interfaces
Imports System.Drawing

Namespace Data

''' <summary>
''' Each instance wraps one TEnumDKSWeg value, and all per-type data lives in the shared fields
''' below, so every instance sees the same list, descriptions and cache.
''' </summary>
Public Class CDKSWeg
    Inherits CDKSPrefixBase(Of TEnumDKSWeg)

#Region "Member: Singleton Class Members"
    ''' <summary>
    ''' Guards the one-time setup in Shared Sub New and init.
    ''' </summary>
    Private Shared _generalLock As Object = New Object()
    ''' <summary>
    ''' Singleton kept so that disposing it tears down the shared collections (see Dispose). It is
    ''' built by its field initializer, before the shared constructor body runs.
    ''' </summary>
    Private Shared _lifeCycleObj As CDKSWeg = New CDKSWeg()
#End Region

#Region "Konstanten"
    ''' <summary>
    ''' Handed to the base class through TheStoringPrefix.
    ''' </summary>
    Private Const C_STORING_PREFIX As String = "#"

    ''' <summary>
    ''' One-letter storage codes. translateI and translateII must map them one-to-one, so a new code
    ''' needs a case in both.
    ''' </summary>
    Private Const C_DKS_NONE As String = ""
    Private Const C_DKS_WEG_Fax As String = "f"
    Private Const C_DKS_WEG_Post As String = "p"
    Private Const C_DKS_WEG_Direkt As String = "d"
    Private Const C_DKS_WEG_BeA As String = "b"
    Private Const C_DKS_WEG_WebAkte As String = "w"
    Private Const C_DKS_WEG_GoApp As String = "g"
    Private Const C_DKS_WEG_EBrief As String = "e"
    Private Const C_DKS_WEG_Email As String = "m"
    Private Const C_DKS_WEG_SupportMeldung As String = "s"

    Private Const C_DKS_WEG_beA_Ordner = "bo"
    Private Const C_DKS_WEG_beA_Zertifikat = "bz"

#End Region

#Region "Member: Values Definition, Translation & Initializing Collections & Lockups"

#Region "--- Member: List4Display"
    Private Shared _lst4DisplayLock As Object = New Object()
    ''' <summary>
    ''' Selectable values in a fixed order, filled by init4Display.
    ''' </summary>
    Private Shared _lst4Display As List(Of CDKSPrefixBase(Of TEnumDKSWeg))
#End Region

#Region "--- Member: Value Descriptions"
    Private Shared _dicDescriptionsLock As Object = New Object()
    Private Shared _dicDescriptions As Dictionary(Of TEnumDKSWeg, String)
#End Region

#Region "--- Member: Display Images Cache"
    Private Shared _dicImageCacheLock As Object = New Object()
    ''' <summary>
    ''' Keyed by display value, not by the enum. reset disposes every image before dropping the
    ''' dictionary.
    ''' </summary>
    Private Shared _dicImageCache As Dictionary(Of String, Image)
#End Region

    #End Region

#Region "Constructors"
    Public Sub New()
        MyBase.New(TEnumDKSWeg.Keine)
    End Sub

    Public Sub New(ByVal eaValue As TEnumDKSWeg)
        MyBase.New(eaValue)
    End Sub

    Public Sub New(ByVal sValue As String)
        MyBase.New(sValue)
    End Sub

#End Region

#Region "Properties"

#Region "--- Member: The Display Image"
    ''' <summary>
    ''' Looks the image up by TheDisplayValue and returns Nothing when the cache has no such key.
    ''' initImageCache creates the cache empty.
    ''' </summary>
    Public Overrides ReadOnly Property TheDisplayImage() As Image
        Get
            If (_dicImageCache.ContainsKey(TheDisplayValue)) Then
                Return _dicImageCache(TheDisplayValue)
            End If
            Return Nothing
        End Get
    End Property
#End Region

#Region "--- Member: The Display Widget Properties "
    ''' <summary>
    ''' Sample text for sizing a display widget: two characters plus a space.
    ''' </summary>
    Friend Overrides ReadOnly Property TheWidestValueText() As String
        Get
            Return "XX "
        End Get
    End Property

    ''' <summary>
    ''' Both minimum sizes return 0.
    ''' </summary>
    Friend Overrides ReadOnly Property TheMinWidthInPixel() As Integer
        Get
            Return 0  ' Not yet defined
        End Get
    End Property
    Friend Overrides ReadOnly Property TheMinHeightInPixel() As Integer
        Get
            Return 0  ' Not yet defined
        End Get
    End Property
#End Region
#End Region

#Region "Member: Values Definition, Translation & Initializing Collections & Lookups"

#Region "--- Member: Value Descriptions"
    ''' <summary>
    ''' These overrides expose the shared collections and their locks to CDKSPrefixBase. Each
    ''' collection is paired with the same lock that reset and its init routine hold.
    ''' </summary>
    Protected Overrides ReadOnly Property TheDicDescriptions() As Dictionary(Of TEnumDKSWeg, String)
        Get
            Return _dicDescriptions
        End Get
    End Property

    Protected Overrides ReadOnly Property TheDicDescriptionsLock() As Object
        Get
            Return _dicDescriptionsLock
        End Get
    End Property
#End Region

#Region "--- Member: The Value Storing List Prefix"
    Protected Overrides ReadOnly Property TheStoringPrefix() As String
        Get
            Return C_STORING_PREFIX
        End Get
    End Property
#End Region

#Region "--- Member: The Value List for Display Purposes"
    Protected Overrides ReadOnly Property TheValueList() As List(Of CDKSPrefixBase(Of TEnumDKSWeg))
        Get
            Return _lst4Display
        End Get
    End Property

    Protected Overrides ReadOnly Property TheValueListLock() As Object
        Get
            Return _lst4DisplayLock
        End Get
    End Property
#End Region

#Region "--- Member: Value <-> String Translator Impl"
    ''' <summary>
    ''' Maps an enum value to its storage code, e.g. Fax gives "f". Values without a case, Keine
    ''' among them, reach Case Else, where a debug build asserts and the empty code is returned.
    ''' </summary>
    Protected Overrides Function translateI(ByVal eaValue As TEnumDKSWeg) As String
        Dim sRet As String = C_DKS_NONE


        Select Case eaValue
            Case TEnumDKSWeg.Fax
                sRet = C_DKS_WEG_Fax
            Case TEnumDKSWeg.Post
                sRet = C_DKS_WEG_Post
            Case TEnumDKSWeg.EMail
                sRet = C_DKS_WEG_Email
            Case TEnumDKSWeg.Direkt
                sRet = C_DKS_WEG_Direkt
            Case TEnumDKSWeg.BeA
                sRet = C_DKS_WEG_BeA
            Case TEnumDKSWeg.WebAkte
                sRet = C_DKS_WEG_WebAkte
            Case TEnumDKSWeg.GoApp
                sRet = C_DKS_WEG_GoApp
            Case TEnumDKSWeg.EBrief
                sRet = C_DKS_WEG_EBrief
            Case TEnumDKSWeg.SupportMeldung
                sRet = C_DKS_WEG_SupportMeldung
            Case Else
                Debug.Assert(False, "Unbeachteter Wert!")
        End Select

        Return sRet
    End Function

    ''' <summary>
    ''' Maps a storage code to its enum value, the inverse of translateI, e.g. "m" gives EMail. Null
    ''' or empty returns Keine before the Select, so no assertion fires. Any other unknown code
    ''' asserts in debug builds and also yields Keine.
    ''' </summary>
    Protected Overrides Function translateII(ByVal sValue As String) As TEnumDKSWeg

        Dim eaRet As TEnumDKSWeg = TEnumDKSWeg.Keine


        If String.IsNullOrEmpty(sValue) Then
            Return eaRet
        End If

        Select Case sValue
            Case C_DKS_WEG_Fax
                eaRet = TEnumDKSWeg.Fax
            Case C_DKS_WEG_Post
                eaRet = TEnumDKSWeg.Post
            Case C_DKS_WEG_Email
                eaRet = TEnumDKSWeg.EMail
            Case C_DKS_WEG_Direkt
                eaRet = TEnumDKSWeg.Direkt
            Case C_DKS_WEG_BeA
                eaRet = TEnumDKSWeg.BeA
            Case C_DKS_WEG_WebAkte
                eaRet = TEnumDKSWeg.WebAkte
            Case C_DKS_WEG_GoApp
                eaRet = TEnumDKSWeg.GoApp
            Case C_DKS_WEG_EBrief
                eaRet = TEnumDKSWeg.EBrief
            Case C_DKS_WEG_SupportMeldung
                eaRet = TEnumDKSWeg.SupportMeldung
            Case Else
                Debug.Assert(False, "Unbeachteter Wert!")
        End Select

        Return eaRet
    End Function

    ''' <summary>
    ''' Keine is the value the parameterless constructor uses and the one translateII falls back to.
    ''' </summary>
    Public Overrides ReadOnly Property TheNoneValue As TEnumDKSWeg
        Get
            Return TEnumDKSWeg.Keine
        End Get
    End Property
#End Region

#End Region

#Region "Member: Display Images Cache Lookup"
    Protected Overrides ReadOnly Property TheImageCacheLock() As Object
        Get
            Return _dicImageCacheLock
        End Get
    End Property

    Protected Overrides ReadOnly Property TheImageCache() As Dictionary(Of String, Image)
        Get
            Return _dicImageCache
        End Get
    End Property
#End Region

#Region "Member: Initializing & Resetting"

    ''' <summary>
    ''' Builds the shared collections once. The Static flag is read and set under _generalLock, so a
    ''' second pass through here returns without calling init.
    ''' </summary>
    Shared Sub New()
        ' Initialize the static global variables
        ' All shared variables are initialized just before
        ' any static member is accessed for the first time,
        ' and in particular, before the shared constructor
        ' itself is called. Obviously here we also have the
        ' opportunity to initialize any other static resources, too.
        Static bInitialized As Boolean = False
        SyncLock _generalLock
            If bInitialized Then
                Return
            End If
            bInitialized = True
            CDKSWeg.init()
        End SyncLock
    End Sub

    ''' <summary>
    ''' reset must come first so each init routine starts from Nothing. All four steps run under
    ''' _generalLock, and each step also takes its own collection lock.
    ''' </summary>
    Private Shared Sub init()
        SyncLock _generalLock
            CDKSWeg.reset()
            CDKSWeg.init4Display()
            CDKSWeg.initDescriptions()
            CDKSWeg.initImageCache()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Takes the three collection locks in a fixed nested order: list, descriptions, image cache.
    ''' Code that needs more than one of them should take them in the same order to avoid deadlock.
    ''' Cached images are disposed before the dictionary is dropped, because setting it to Nothing
    ''' alone would not release them.
    ''' </summary>
    Private Shared Sub reset()
        SyncLock _lst4DisplayLock
            SyncLock _dicDescriptionsLock
                SyncLock _dicImageCacheLock
                    If Not (_lst4Display Is Nothing) Then
                        _lst4Display.Clear()
                    End If
                    _lst4Display = Nothing


                    If Not (_dicDescriptions Is Nothing) Then
                        _dicDescriptions.Clear()
                    End If
                    _dicDescriptions = Nothing


                    If Not (_dicImageCache Is Nothing) Then
                        For Each kvp As KeyValuePair(Of String, Image) In _dicImageCache
                            kvp.Value.Dispose()
                        Next
                    End If
                    _dicImageCache = Nothing


                End SyncLock
            End SyncLock
        End SyncLock
    End Sub


    ''' <summary>
    ''' Keine comes first, then the other values. This list fixes the order of the selectable
    ''' values.
    ''' </summary>
    Private Shared Sub init4Display()
        SyncLock _lst4DisplayLock
            _lst4Display = New List(Of CDKSPrefixBase(Of TEnumDKSWeg))
            With _lst4Display
                .Add(New CDKSWeg(TEnumDKSWeg.Keine))
                .Add(New CDKSWeg(TEnumDKSWeg.BeA))
                .Add(New CDKSWeg(TEnumDKSWeg.Direkt))
                .Add(New CDKSWeg(TEnumDKSWeg.EBrief))
                .Add(New CDKSWeg(TEnumDKSWeg.Fax))
                .Add(New CDKSWeg(TEnumDKSWeg.GoApp))
                .Add(New CDKSWeg(TEnumDKSWeg.EMail))
                .Add(New CDKSWeg(TEnumDKSWeg.Post))
                .Add(New CDKSWeg(TEnumDKSWeg.SupportMeldung))
                .Add(New CDKSWeg(TEnumDKSWeg.WebAkte))
            End With
        End SyncLock
    End Sub

    ''' <summary>
    ''' Keine maps to an empty description. Each of the nine values that translateI handles gets an
    ''' entry here.
    ''' </summary>
    Private Shared Sub initDescriptions()
        SyncLock _dicDescriptionsLock
            _dicDescriptions = New Dictionary(Of TEnumDKSWeg, String)
            With _dicDescriptions
                .Add(TEnumDKSWeg.Keine, String.Empty)
                .Add(TEnumDKSWeg.Fax, "Fax")
                .Add(TEnumDKSWeg.EMail, "E-Mail")
                .Add(TEnumDKSWeg.Post, "Post")
                .Add(TEnumDKSWeg.Direkt, "Direkt, per Boten")
                .Add(TEnumDKSWeg.BeA, "beA")
                .Add(TEnumDKSWeg.WebAkte, "WebAkte")
                .Add(TEnumDKSWeg.GoApp, "APP")
                .Add(TEnumDKSWeg.EBrief, "E-Brief")
                .Add(TEnumDKSWeg.SupportMeldung, "Supportmeldung")
            End With
        End SyncLock
    End Sub


    ''' <summary>
    ''' Created empty; nothing in this class adds images.
    ''' </summary>
    Private Shared Sub initImageCache()
        SyncLock _dicImageCacheLock
            _dicImageCache = New Dictionary(Of String, Image)
        End SyncLock
    End Sub

#End Region

#Region "Member: Resource Freeing for Singleton Instance"
    ''' <summary>
    ''' Only the singleton clears the shared collections. Other instances, such as those held in
    ''' _lst4Display, just run the base cleanup when disposed.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Run dispose code for singleton instance
        If (Me Is _lifeCycleObj) Then
            CDKSWeg.reset()
        End If

        ' Run dispose code for this class.
        MyBase.Dispose(disposing)
    End Sub
#End Region

End Class

''' <summary>
''' Shared helpers for DKS key strings made of a direction prefix followed by a Kuerzel. A key is
''' either in the old letter-prefix format or in the ";@" format parsed by CDKSVonAnValue.
''' </summary>
Public Class DKSDefinition

#Region "Member: Config Switch"

    ''' <summary>
    ''' A key counts as new format when it contains ";@" anywhere, and null or empty counts as old
    ''' format. For example, "aAB" gives False. Callers use this to choose between fixed prefix
    ''' letters and CDKSVonAnValue parsing.
    ''' </summary>
    Protected Shared Function isNewFormat(ByVal sDKSKeyEx As String) As Boolean
        Dim bRet As Boolean = False

        If (String.IsNullOrEmpty(sDKSKeyEx)) Then
            Return bRet
        End If

        Dim nPos As Integer = sDKSKeyEx.IndexOf(";@")
        bRet = (nPos >= 0)

        Return bRet
    End Function

#End Region

#Region "Member: Maximale Länge im Key selbst"

    Private Shared _iDKSLenNoLimit As Int16 = 0
    Private Shared _generalLock As Object = New Object()

    Private Const C_DKS_SelvoLioIntern As String = "RM"

    Private Const C_DKS_MAX_LEN_OLD As Integer = 2
    Private Const C_DKS_MAX_LEN As Integer = 6
    ''' <summary>
    ''' -1 means not yet loaded. TheMaxDKSKeyLen fills it on first read, and chooseMaxDKSKeyLen may
    ''' raise it.
    ''' </summary>
    Private Shared _theMaxDKSLen As Integer = -1

    Public Shared ReadOnly Property TheKuerzelMaskenNr() As Integer
        Get
            Return 157
        End Get
    End Property

    ''' <summary>
    ''' __isDKSLenNoLimit returns True, so the first branch does not run. While _theMaxDKSLen is
    ''' below 0, the getter reads MaxDKSLen from section E-Akte of global.ini with default 6 and
    ''' replaces anything below 1 by 6. Later reads return the cached value. For example, an entry
    ''' of 0 gives 6.
    ''' </summary>
    Friend Shared ReadOnly Property TheMaxDKSKeyLen() As Integer
        Get
            If (Not __isDKSLenNoLimit) Then
                _theMaxDKSLen = C_DKS_MAX_LEN_OLD
            End If

            Dim iRet As Integer = _theMaxDKSLen
            If (_theMaxDKSLen < 0) Then
                _theMaxDKSLen = RARuntime.Instance.RAGetProfileInteger("E-Akte", "MaxDKSLen", C_DKS_MAX_LEN, "global.ini")
                If (_theMaxDKSLen < 1) Then
                    _theMaxDKSLen = C_DKS_MAX_LEN
                End If
                iRet = _theMaxDKSLen
            End If

            Return iRet
        End Get
    End Property

    Friend Shared ReadOnly Property __isDKSLenNoLimit As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Only ever raises the limit. Called with 4 before any read, -1 &lt; 4 stores 4, and
    ''' TheMaxDKSKeyLen then returns 4 without reading global.ini. A later call with 3 changes
    ''' nothing.
    ''' </summary>
    Friend Shared Sub chooseMaxDKSKeyLen(ByVal iMax As Integer)
        If (__isDKSLenNoLimit AndAlso _theMaxDKSLen < iMax) Then _theMaxDKSLen = iMax
    End Sub
#End Region


#Region "Richtung: Prefix der Richtung"
    ''' <summary>
    ''' Old-format direction prefixes. An old key starting with C_DKS_INT_OLD "i" is reported with
    ''' C_DKS_INT "x" by getDKSKeyPrefix.
    ''' </summary>
    Private Const C_DKS_VON As String = "v"
    Private Const C_DKS_AN As String = "a"
    Private Const C_DKS_NONE As String = ""
    Private Const C_DKS_INT_OLD As String = "i"
    Private Const C_DKS_INT As String = "x"
    Private Const C_DKS_AN_WEBAKTE = "w"

    ''' <summary>
    ''' Each of these direction properties builds a CDKSRichtung for one direction and returns its
    ''' display value.
    ''' </summary>
    <Obsolete("Nicht mehr verwenden! Siehe CDKSVonAnValue...!")>
    Public Shared ReadOnly Property TheVonDKSKeyPrefix As String
        Get
            Return (New CDKSRichtung(EingangAusgangModi.Eingang)).TheDisplayValue
        End Get
    End Property
    <Obsolete("Nicht mehr verwenden! Siehe CDKSVonAnValue...!")>
    Public Shared ReadOnly Property TheAnDKSKeyPrefix As String
        Get
            Return (New CDKSRichtung(EingangAusgangModi.Ausgang)).TheDisplayValue
        End Get
    End Property
    <Obsolete("Nicht mehr verwenden! Siehe CDKSVonAnValue...!")>
    Public Shared ReadOnly Property TheInternDKSKeyPrefix As String
        Get
            Return (New CDKSRichtung(EingangAusgangModi.Intern)).TheDisplayValue
        End Get
    End Property
    <Obsolete("Nicht mehr verwenden! Siehe CDKSVonAnValue...!")>
    Public Shared ReadOnly Property TheUnknownDKSKeyPrefix As String
        Get
            Return (New CDKSRichtung(EingangAusgangModi.Unbekannt)).TheDisplayValue
        End Get
    End Property
    <Obsolete("Nicht mehr verwenden! Siehe CDKSVonAnValue...!")>
    Public Shared ReadOnly Property TheAnWebAkteDKSKeyPrefix As String
        Get
            Return C_DKS_AN_WEBAKTE
        End Get
    End Property

    <Obsolete("Nicht mehr verwenden! Siehe CDKSVonAnValue...!")>
    Public Shared ReadOnly Property TheDKSKeyPrefixCount As Integer
        Get
            Return (New CDKSRichtung).TheValueCount
        End Get
    End Property

    <Obsolete("Nicht mehr verwenden! Siehe CDKSVonAnValue...!")>
    Friend Shared ReadOnly Property TheWidestDKSKeyText As String
        Get
            Return C_DKSKey_WidestText
        End Get
    End Property

    <Obsolete("Nicht mehr verwenden! Siehe CDKSVonAnValue...!")>
    Friend Shared ReadOnly Property TheWidestDKSKeyExText As String
        Get
            Return C_DKSKeyEx_WidestText
        End Get
    End Property
#End Region


#Region "Worker: neue DKS-Strings"
    ''' <summary>
    ''' Rewrites a key with the incoming-direction prefix; see toKindOfDKSKey.
    ''' </summary>
    <Obsolete("Nicht mehr verwenden! Siehe CDKSVonAnValue...!")>
    Public Shared Function vonDKSKey(ByVal sDKSKey As String) As String
        Return toKindOfDKSKey(sDKSKey, TheVonDKSKeyPrefix)
    End Function

    <Obsolete("Nicht mehr unterstützt und korrekt, bitte siehe CDKSVonAnValue...!")>
    Public Shared Function isVonDKSKey(ByVal sDKSKeyEx As String) As Boolean
        ' Checks only whether the raw string starts with "v", and the ";@" format is not
        ' considered here.
        Return RANoNothing(sDKSKeyEx).StartsWith(C_DKS_VON)
    End Function

    <Obsolete("Nicht mehr unterstützt und korrekt, bitte siehe CDKSVonAnValue...!")>
    Public Shared Function anDKSKey(ByVal sDKSKey As String) As String
        Return toKindOfDKSKey(sDKSKey, TheAnDKSKeyPrefix)
    End Function

    <Obsolete("Nicht mehr unterstützt und korrekt, bitte siehe CDKSVonAnValue...!")>
    Public Shared Function isAnDKSKey(ByVal sDKSKeyEx As String) As Boolean
        Return RANoNothing(sDKSKeyEx).StartsWith(C_DKS_AN)
    End Function
#End Region

#Region "Worker: Dynamische DKSKey-Strings, mit freien DKSKey-Präfixstrings"
    ''' <summary>
    ''' An empty prefix returns False, because StartsWith("") would match every key.
    ''' </summary>
    <Obsolete("Nicht mehr unterstützt und korrekt, bitte siehe CDKSVonAnValue...!")>
    Public Shared Function isKindOfDKSKey(ByVal sDKSKeyEx As String, ByVal sKindPrefix As String) As Boolean

        ' Initial value
        Dim bRet As Boolean = False

        ' Stop because we have a missing value
        If String.IsNullOrEmpty(sKindPrefix) Then
            Return False
        End If

        ' Everything is ok: do work
        bRet = (RANoNothing(sDKSKeyEx).StartsWith(sKindPrefix))

        Return bRet
    End Function

    <Obsolete("Nicht mehr unterstützt und korrekt, bitte siehe CDKSVonAnValue...!")>
    Public Shared Function toKindOfDKSKey(ByVal sDKSKey As String, ByVal sKindPrefix As String) As String

        ' Parses the key and the prefix separately. It then combines the direction of the prefix
        ' with the Kuerzel of the key, using way Keine, and returns direction display plus Kuerzel
        ' display. Any way present in either input is dropped.
        Dim dvr As CDKSVonAnValue = New CDKSVonAnValue(sDKSKey)
        Dim dvrNew As CDKSVonAnValue = New CDKSVonAnValue(sKindPrefix)
        Dim dvrRet As CDKSVonAnValue = New CDKSVonAnValue(TEnumDKSWeg.Keine, dvrNew.TheRichtung.TheValue, dvr.TheKuerzel.TheDisplayValue)

        Return (dvrRet.TheRichtung.TheDisplayValue & dvrRet.TheKuerzel.TheDisplayValue)
    End Function
#End Region

#Region "Worker: Komposition eines DKS-Strings"
    <Obsolete("Nicht mehr unterstützt und korrekt, bitte siehe CDKSVonAnValue...!")>
    Public Shared Function isDKSKeyPrefixValid(ByVal sCouldDKSKeyPrefix As String) As Boolean
        ' A prefix is valid when CDKSRichtung parses it to something other than Unbekannt.
        Return (New CDKSRichtung(sCouldDKSKeyPrefix).TheValue <> EingangAusgangModi.Unbekannt)
    End Function

    <Obsolete("Nicht mehr unterstützt und korrekt, bitte siehe CDKSVonAnValue...!")>
    Public Shared Function getDKSPrefixText(ByVal sDKSPrefix As String) As String
        Return New CDKSRichtung(sDKSPrefix).TheDescription
    End Function

    <Obsolete("Nicht mehr unterstützt und korrekt, bitte siehe CDKSVonAnValue...!")>
    Public Shared Function getDKSKeyPrefix(ByVal sDKSKeyEx As String) As String

        ' In old format the first matching test wins, in the order an, von, intern, WebAkte, old
        ' intern. An old "i" key yields "x", except the exact pseudo key C_PSEUDO_DKSKEY_INTERN,
        ' which yields the empty string, and keys matching nothing yield the unknown prefix. In
        ' new format the direction is read through CDKSVonAnValue. For example, "aAB" gives "a".
        Dim sRet As String

        If Not isNewFormat(sDKSKeyEx) Then
            If (isAnDKSKey(sDKSKeyEx)) Then
                sRet = C_DKS_AN
            ElseIf (isVonDKSKey(sDKSKeyEx)) Then
                sRet = C_DKS_VON
            ElseIf (isKindOfDKSKey(sDKSKeyEx, TheInternDKSKeyPrefix)) Then
                sRet = C_DKS_INT
            ElseIf (isKindOfDKSKey(sDKSKeyEx, TheAnWebAkteDKSKeyPrefix)) Then
                sRet = C_DKS_AN_WEBAKTE
            ElseIf (isKindOfDKSKey(sDKSKeyEx, C_DKS_INT_OLD)) Then
                If Not (sDKSKeyEx.Equals(C_PSEUDO_DKSKEY_INTERN)) Then
                    sRet = C_DKS_INT
                Else
                    sRet = String.Empty
                End If
            Else
                sRet = TheUnknownDKSKeyPrefix
            End If
        Else
            Dim dvaDummy As New CDKSVonAnValue(sDKSKeyEx)
            sRet = dvaDummy.TheRichtung.TheDisplayValue
        End If

        Return sRet
    End Function

    <Obsolete("Nicht mehr unterstützt und korrekt, bitte siehe CDKSVonAnValue...!")>
    Public Shared Function stripDKSKeyExToDKSKey(ByVal sDKSKeyEx As String) As String

        ' New-format keys are reduced to the Kuerzel by CDKSVonAnValue. For old keys, as many
        ' leading characters are cut as the returned prefix has, rather than the prefix text
        ' itself. This still works when old "i" is reported as "x", since both are one character.
        ' For example, "aAB" gives "AB", and an empty prefix returns the key unchanged.
        If (String.IsNullOrEmpty(sDKSKeyEx)) Then
            Return String.Empty
        End If
        If (isNewFormat(sDKSKeyEx)) Then
            Dim dvaDummy As New CDKSVonAnValue(sDKSKeyEx)
            Return dvaDummy.TheKuerzel.TheDisplayValue
        End If

        Dim sRet As String = sDKSKeyEx

        Dim sPrefix As String = getDKSKeyPrefix(sDKSKeyEx)

        If Not String.IsNullOrEmpty(sPrefix) Then
            sRet = sRet.Substring(sPrefix.Length)
        Else
            Return sRet
        End If

        Return sRet
    End Function

    <Obsolete("Nicht mehr unterstützt und korrekt, bitte siehe CDKSVonAnValue...!")>
    Public Shared Function makeValidDKSKey(ByVal sKey As String) As String

        ' Keeps only the first word separated by spaces or tabs, splits it into prefix and rest,
        ' and joins them again. Truncation runs only when the length limit is active. For example,
        ' "aAB Meier" gives prefix "a" and rest "AB", so the result is "aAB". An all-blank key has
        ' no words and returns empty.
        If String.IsNullOrEmpty(sKey) Then
            Return String.Empty
        End If

        Dim lstWords() As String = sKey.Split(New Char() {vbTab, " "c}, StringSplitOptions.RemoveEmptyEntries)
        If (lstWords.Length > 0) Then
            Dim sNewKey As String = RANoNothing(lstWords(0))


            ' Only the first part to the good format
            Dim sDKSPrefix As String = getDKSKeyPrefix(sNewKey)
            sNewKey = stripDKSKeyExToDKSKey(sNewKey)

            ' Trim to new maximum length
            If (Not __isDKSLenNoLimit AndAlso (sNewKey.Length > TheMaxDKSKeyLen)) Then
                sNewKey = sNewKey.Substring(0, TheMaxDKSKeyLen)
            End If

            sNewKey = sDKSPrefix & sNewKey

            ' return good format
            Return sNewKey
        End If

        Return String.Empty
    End Function

    <Obsolete("Nicht mehr unterstützt und korrekt, bitte siehe CDKSVonAnValue...!")>
    Public Shared Function makeValidDKSDirection(ByVal sDKSDirection As String) As String

        ' Get the display value, empty if there should be a wrong one.
        If String.IsNullOrEmpty(sDKSDirection) Then
            ' Null, empty or all-blank input gives the unknown prefix. Otherwise the result is the
            ' prefix of the first word, by the rules of getDKSKeyPrefix.
            Return TheUnknownDKSKeyPrefix
        End If

        ' Only the first part
        Dim lstWords As String() = sDKSDirection.Split(New Char() {vbTab, " "c}, StringSplitOptions.RemoveEmptyEntries)
        If (lstWords.Length > 0) Then
            Return getDKSKeyPrefix(RANoNothing(lstWords(0)))
        End If

        Return TheUnknownDKSKeyPrefix
    End Function

    <Obsolete("Nicht mehr unterstützt und korrekt, bitte siehe CDKSVonAnValue...!")>
    Public Shared Function getDKSKeyPrefixAt(ByVal idx As Integer) As String

        Dim sRet As String
        ' Indexes into CDKSRichtung's value list. When getValueAt returns Nothing, the result is
        ' the empty string.
        Dim value As CDKSPrefixBase(Of EingangAusgangModi) = New CDKSRichtung().getValueAt(idx)

        If Not (value Is Nothing) Then
            sRet = value.TheDisplayValue
        Else
            sRet = String.Empty
        End If

        Return sRet
    End Function

    <Obsolete("Nicht mehr unterstützt und korrekt, bitte siehe CDKSVonAnValue...!")>
    Public Shared Function getNextDKSPrefixTo(ByVal sDKSPrefix As String) As String

        ' Returns the display value of the direction that CDKSRichtung.getNext gives after the
        ' parsed one.
        Return (New CDKSRichtung(sDKSPrefix).getNext().TheDisplayValue)

    End Function
#End Region


#Region "Pseudo DKS-Sutff"

    Private Shared C_PSEUDO_DKSKEY_IMPOSIBLE As String = "XXX007XXX"   'nichtige DKS
    Friend Shared C_PSEUDO_DKSKEY_INTERN_OLD0 As String = "IN"     'alte interne DKS
    Friend Shared C_PSEUDO_DKSKEY_INTERN_OLD As String = "in"     'alte interne DKS
    Friend Shared C_PSEUDO_DKSKEY_INTERN As String = "In"     'neue interne DKS
    ''' <summary>
    ''' The tab separates the key from its label, so makeValidDKSKey reduces this string to "In".
    ''' </summary>
    Friend Shared C_PSEUDO_DKSKEYEX_INTERN As String = C_PSEUDO_DKSKEY_INTERN & vbTab & "Intern"     'neue interne DKS
    ''' <summary>
    ''' Holds only the empty string after initPseudoDKS, and callers get copies through
    ''' getACopyOfPseudoDKS.
    ''' </summary>
    Friend Shared _lstPseudoDKS As List(Of String)

    Private Const C_DKSKeyEx_MaxCharLen As Integer = 3   ' Maximal drei Buchstaben bei der Richtung.
    Private Const C_DKSKeyEx_WidestText As String = "XXX"
    Private Const C_DKSKey_WidestText As String = "XX"

    ''' <summary>
    ''' _generalLock is already set here, because shared field initializers run before the shared
    ''' constructor body.
    ''' </summary>
    Shared Sub New()
        ' Initialize the static global variables
        ' All shared variables are initialized just before
        ' any static member is accessed for the first time,
        ' and in particular, before the shared constructor
        ' itself is called. Obviously here we also have the
        ' opportunity to initialize any other static resources, too.
        SyncLock _generalLock
            initPseudoDKS()
        End SyncLock

    End Sub

    Private Shared Sub initPseudoDKS()

        ' Clears the list when it exists, so a repeated call leaves exactly one entry, the empty
        ' string.
        If Not (_lstPseudoDKS Is Nothing) Then
            _lstPseudoDKS.Clear()
        Else
            _lstPseudoDKS = New List(Of String)()
        End If

        ' liste mit pseudo ds
        _lstPseudoDKS.Add(String.Empty)

    End Sub

    Friend Shared ReadOnly Property ThePseudoKeyIntern As String
        Get
            Return (C_PSEUDO_DKSKEY_INTERN)
        End Get
    End Property

#End Region


#Region "Member: Gültigkeit einer zugewiesenen DKS sichern"

#Region "Konstanten, die wir weiterhin noch brauchen..."

    ''' <summary>
    ''' These three obsolete helpers no longer correct anything. The first two return sDefault, and
    ''' autoCorrectAssigmentDKSKeyEx leaves both ByRef arguments unchanged and returns False.
    ''' </summary>
    <Obsolete("Nicht mehr unterstützt und korrekt, bitte siehe CDKSVonAnValue...!")>
    Public Shared Function getAutoAssignedDKSDirectionToKey(ByVal sDKSDirection As String, ByVal sDefault As String) As String
        Return sDefault
    End Function
    <Obsolete("Nicht mehr unterstützt und korrekt, bitte siehe CDKSVonAnValue...!")>
    Public Shared Function getAutoAssignedDKSKeyToDirection(ByVal sDKSKey As String, ByVal sDefault As String) As String
        Return sDefault
    End Function
    <Obsolete("Nicht mehr unterstützt und korrekt, bitte siehe CDKSVonAnValue...!")>
    Public Shared Function autoCorrectAssigmentDKSKeyEx(ByRef sDKSPrefix As String,
                                                        ByRef sDKSKey As String) As Boolean
        Return False
    End Function
    Public Shared Function getACopyOfPseudoDKS() As List(Of String)
        ' Returns a new list, so callers cannot change the shared one.
        Return New List(Of String)(_lstPseudoDKS)
    End Function
    <Obsolete("Nicht mehr unterstützt und korrekt, bitte siehe CDKSVonAnValue...!")>
    Public Shared Function isDKSValueFullset(ByVal sDKSKeyEx As String) As Boolean
        ' Delegates to CDKSVonAnValue.isFullSet on the parsed key.
        Dim dvKeyEx As CDKSVonAnValue = New CDKSVonAnValue(sDKSKeyEx)
        Return dvKeyEx.isFullSet()
    End Function
#End Region

#End Region



#Region "Geheime Interface-Funktionen"
    Friend Shared Function autoCorrectAssignment(ByRef eaRichtung As EingangAusgangModi, ByRef sDKSKey As String) _
        As Boolean

        ' An intern direction carries no key, so sDKSKey is cleared through ByRef and True reports
        ' the change. Other directions return False and leave both arguments as they were.
        If (eaRichtung = EingangAusgangModi.Intern) Then
            sDKSKey = String.Empty
            Return True
        End If
        Return False
    End Function
#End Region

End Class

End Namespace
