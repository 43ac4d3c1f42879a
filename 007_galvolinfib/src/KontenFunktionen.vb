' Holds account function groups, each a named set of accounts, for the type flags in Type and the
' year in Year. Fill empties the list, loads that year's chart of accounts and builds range-based
' default groups from it. Then, for each flag that is set, it adds BWA groups from saved XML or a
' Jet database, E/Ü form groups from an INI-style file and SB/Ref groups from a fixed-width file.
' Save writes BWA groups back as XML and E/Ü groups to the INI file. Read errors mostly arrive
' through the Exception event or a message box; they are not thrown.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Text.RegularExpressions
Imports System.Xml
Imports System.Data.Common
Imports System.IO
Imports galvolin.common

''' <summary>
''' As a BindingList, an instance can be bound directly to list and grid controls. Each element is a
''' KontenFunktionsGruppe with a Typ, a SubTyp flag set, a Name and a Konten list. Lookups in this
''' class match Name together with SubTyp, so groups with equal names under different sub-types stay
''' separate.
''' </summary>
<Serializable>
Public Class KontenFunktionen
    Inherits BindingList(Of KontenFunktionsGruppe)
    Implements IDisposable

    ''' <summary>
    ''' This is a flag set, not a single value: Fill and Save test each bit with And, so combined
    ''' flags load several kinds of group into one list. Set it before Fill, because changing it
    ''' afterwards reloads nothing.
    ''' </summary>
    Private _Type As KontenFunktionsTyp = KontenFunktionsTyp.Standard
    Public Property Type() As KontenFunktionsTyp
        Get
            Return _Type
        End Get
        Set(ByVal Value As KontenFunktionsTyp)
            _Type = Value
        End Set
    End Property

#Region "read only getter"

    ''' <summary>
    ''' Only the four single values listed get display text. A combination of flags, or any other
    ''' value, yields the unknown-type text.
    ''' </summary>
    Public ReadOnly Property TypName() As String
        Get
            Select Case _Type
                Case KontenFunktionsTyp.Standard : Return "Standard"
                Case KontenFunktionsTyp.BWA : Return "Betriebswirtschaftl. Auswertung"
                Case KontenFunktionsTyp.EUeFormular : Return "E/Ü-Formular"
                Case KontenFunktionsTyp.SBRef : Return "SB/Ref."
                Case Else : Return "<unbekannter Typ>"
            End Select
        End Get
    End Property

#End Region

#Region "custom events"

    ''' <summary>
    ''' The event carries only the exception message. Fill, the XML readers, the BWA database reader
    ''' and the chart loading raise it instead of letting the exception propagate, so a caller that
    ''' wants to see errors must handle this event.
    ''' </summary>
    Public Event Exception(ByVal sText As String)

#End Region

    ''' <summary>
    ''' Chart of accounts for _Year, set by ReadDefaultZuordnungen at the start of Fill.
    ''' AddDefaultGroup and getKontoName read it, which is why Fill loads it before any other group
    ''' source.
    ''' </summary>
    Private _Konten As FibuDataset.KontoTabDataTable
    ''' <summary>
    ''' Defaults to the current calendar year when the instance is created. It picks the chart of
    ''' accounts that Fill loads and the FormularEUR_ section that is read and written for the E/Ü
    ''' form, so set it before Fill and keep it unchanged until Save.
    ''' </summary>
    Private _Year As Integer = Today.Year
    Public Property Year() As Integer
        Get
            Return _Year
        End Get
        Set(ByVal Value As Integer)
            _Year = Value
        End Set
    End Property

#Region "public stuff"

    ''' <summary>
    ''' Rebuilds the list from scratch. Default range groups come first, then BWA, E/Ü and SB/Ref
    ''' groups in that order, each only when its flag is set in _Type. Later groups are appended
    ''' after the default groups, which matters because SelectKonto returns the first match in list
    ''' order.
    ''' </summary>
    Public Sub Fill()
        ' ------------------------------------------------------------------------------------------
        ' clear the list from items
        ' ------------------------------------------------------------------------------------------
        Me.Clear()
        ' A failure in any step skips the remaining steps. Groups added so far stay in the list,
        ' and the message goes out through the Exception event.
        Try
            ' -----------------------------------------------------------------------------------------------
            ' read the default account selections for member groups or tree nodes
            ' -----------------------------------------------------------------------------------------------
            ReadDefaultZuordnungen()
            ' -----------------------------------------------------------------------------------------------
            ' read BWA resp EU groupings
            ' -----------------------------------------------------------------------------------------------
            If (_Type And KontenFunktionsTyp.BWA) = KontenFunktionsTyp.BWA Then
                ReadBwaZuordnungen(_Type)
            End If
            ' E/Ü groups come only from the INI file section for _Year; there is no XML source for
            ' them.
            If (_Type And KontenFunktionsTyp.EUeFormular) = KontenFunktionsTyp.EUeFormular Then
                ReadEUEFormularZuordnungen()
            End If
            ' SB/Ref groups are read when the Sachbearbeiter bit is set. The reader then gives
            ' each group either Sachbearbeiter or Referat as its Typ.
            If (_Type And KontenFunktionsTyp.Sachbearbeiter) = KontenFunktionsTyp.Sachbearbeiter Then
                ReadSBRefZuordnungen()
            End If
        Catch ex As Exception
            RaiseEvent Exception(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Writes back only two kinds of group: BWA as XML and the E/Ü form as INI entries. Default
    ''' range groups and SB/Ref groups are not written. The result combines the writers' results
    ''' with And.
    ''' </summary>
    Public Function Save() As Boolean
        ' ------------------------------------------------------------------------------------------
        ' save groups for type + subtype created by the user
        ' ------------------------------------------------------------------------------------------
        Dim bRet As Boolean = True
        ' Every group currently in the list goes into BWA.xml, whatever its Typ, and
        ' DeserializeGroupItems later appends all of them back on Fill.
        If (_Type And KontenFunktionsTyp.BWA) = KontenFunktionsTyp.BWA Then
            bRet = bRet And SerializeGroupItems(KontenFunktionsTyp.BWA)
        End If
        If (_Type And KontenFunktionsTyp.EUeFormular) = KontenFunktionsTyp.EUeFormular Then
            bRet = bRet And WriteEUEFormularZuordnungen()
        End If
        Return bRet
    End Function

    ''' <summary>
    ''' Walks the groups in list order and returns the first Konto whose iNummer equals iKonto, or
    ''' Nothing when no group holds it. Afa (4800-4999) lies inside Aufwand (4000-4999), so with
    ''' both flags set an account such as 4810 is found in the Aufwand group, which is added first.
    ''' </summary>
    Public Function SelectKonto(ByVal iKonto As Integer) As Konto
        ' ------------------------------------------------------------------------------------------
        ' select a specified account number from the account functions list
        ' ------------------------------------------------------------------------------------------
        Dim konto As Konto = Nothing
        For Each Item As KontenFunktionsGruppe In Me.Items
            konto = Item.Konten.Find(Function(x) x.iNummer.Equals(iKonto))
            If konto IsNot Nothing Then
                Exit For
            End If
        Next
        Return konto
    End Function

    ''' <summary>
    ''' Concatenates the accounts of all groups in list order without removing duplicates, so an
    ''' account in two overlapping ranges appears twice. ShortAccountList relies on this count.
    ''' </summary>
    Public Function ToFlatList() As List(Of Konto)
        Dim oList As New List(Of Konto)
        For Each oGruppe As KontenFunktionsGruppe In Me.Items
            For Each oKonto As Konto In oGruppe.Konten
                oList.Add(oKonto)
            Next
        Next
        Return oList
    End Function

#End Region

#Region "public item properties"

    ''' <summary>
    ''' Default indexer, so callers can write list(eType, eSubType). A group matches when its Typ
    ''' equals eType exactly and its SubTyp contains every bit of eSubType, so BWA_Std Or BWA_EA
    ''' matches only groups carrying both bits. The result is a new List: adding to it or removing
    ''' from it leaves this list unchanged, although the group objects are shared.
    ''' </summary>
    Default Public ReadOnly Property getFilteredList(ByVal eType As KontenFunktionsTyp, ByVal eSubType As KontenFunktionsSubTyp) As List(Of KontenFunktionsGruppe)
        Get
            Return Me.Items.Where(Function(x) x.Typ = eType AndAlso (x.SubTyp And eSubType) = eSubType).ToList
        End Get
    End Property

#End Region

#Region "list manipulations"

    ''' <summary>
    ''' Keeps the matching groups but empties their Konten, using the same Typ and SubTyp test as
    ''' the indexer. ClearList removes the groups themselves instead.
    ''' </summary>
    Public Sub ResetList(ByVal eType As KontenFunktionsTyp, ByVal eSubType As KontenFunktionsSubTyp)
        ' ------------------------------------------------------------------------------------------
        ' delete all subitems of the spec groups to reset the subitems to empty groups
        ' ------------------------------------------------------------------------------------------
        For Each free As KontenFunktionsGruppe In Me.Items
            If free.Typ.Equals(eType) AndAlso (free.SubTyp And eSubType) = eSubType Then
                free.Konten.Clear()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Removes every group whose Typ equals eType and whose SubTyp holds all bits of eSubType.
    ''' </summary>
    Public Sub ClearList(ByVal eType As KontenFunktionsTyp, ByVal eSubType As KontenFunktionsSubTyp)
        ' ------------------------------------------------------------------------------------------
        ' delete all items of the spec type and subtype
        ' ------------------------------------------------------------------------------------------
        Dim i As Integer
        ' The index advances only when nothing was removed, because RemoveAt shifts the next item
        ' into position i and incrementing would skip it. Removal goes through the wrapped Items
        ' list, so no ListChanged notification is raised for each removal.
        While i < Me.Items.Count
            If Me.Items.Item(i).Typ.Equals(eType) AndAlso (Me.Items.Item(i).SubTyp And eSubType) = eSubType Then
                Me.Items.RemoveAt(i)
            Else
                i += 1
            End If
        End While
    End Sub

    ''' <summary>
    ''' Only the BWA type is handled; any other eType leaves the list untouched. For each BWA
    ''' sub-type bit set in eSubType, the groups are rebuilt from the built-in name and account
    ''' lists below, in the listed order. The short variant is used when ShortAccountList reports a
    ''' short chart.
    ''' </summary>
    Public Sub ResetToDefaults(ByVal eType As KontenFunktionsTyp, ByVal eSubType As KontenFunktionsSubTyp)
        Select Case eType
            Case KontenFunktionsTyp.BWA
                ' Removal uses the combined eSubType, so a group goes only when its SubTyp holds
                ' all the requested bits.
                ClearList(eType, eSubType)
                ' ------------------------------------------------------------------------------------------
                ' default BWA account function groups
                ' ------------------------------------------------------------------------------------------
                Dim lstGroupValues As New List(Of KeyValuePair(Of String, Integer()))()
                ' Each sub-type bit is tested on its own, so one call can rebuild several
                ' sub-types.
                If (eSubType And KontenFunktionsSubTyp.BWA_Std) = KontenFunktionsSubTyp.BWA_Std Then
                    With lstGroupValues
                        ' The first call in the process fills a temporary list to decide this;
                        ' later calls reuse the cached answer.
                        If KontenFunktionen.ShortAccountList() Then
                            .Add(New KeyValuePair(Of String, Integer())("Umsatzerlöse", {8001, 8002, 8003, 8004, 8005, 8006, 8007, 8008, 8020}))
                            .Add(New KeyValuePair(Of String, Integer())("Betr. Steuern", {}))
                            .Add(New KeyValuePair(Of String, Integer())("Sonstige Kosten", {4900}))
                        Else
                            .Add(New KeyValuePair(Of String, Integer())("Umsatzerlöse", {8001, 8002, 8003, 8004, 8005, 8006, 8007, 8008, 8009, 8020, 8080}))
                            .Add(New KeyValuePair(Of String, Integer())("Veränderungen", {}))
                            .Add(New KeyValuePair(Of String, Integer())("Sonst. Betriebliche Erlöse", {8900}))
                            .Add(New KeyValuePair(Of String, Integer())("Personalkosten", {4120, 4121, 4122, 4125, 4130, 4135, 4138, 4140, 4145, 4170, 4175, 4190, 4199}))
                            .Add(New KeyValuePair(Of String, Integer())("Raumkosten", {4210, 4215, 4230, 4240, 4250, 4260, 4280}))
                            .Add(New KeyValuePair(Of String, Integer())("Betr. Steuern", {}))
                            .Add(New KeyValuePair(Of String, Integer())("Versicherungen/Beiträge", {4360, 4365, 4380}))
                            .Add(New KeyValuePair(Of String, Integer())("Besondere Kosten", {4390, 4699, 4780}))
                            .Add(New KeyValuePair(Of String, Integer())("Kfz-Kosten", {4501, 4502, 4503, 4504, 4505, 4511, 4512, 4513, 4514, 4515, 4521, 4522, 4523, 4524, 4525}))
                            .Add(New KeyValuePair(Of String, Integer())("Werbe- /Reisekosten", {4630, 4640, 4650, 4660, 4670, 4685, 4690, 4695}))
                            .Add(New KeyValuePair(Of String, Integer())("Rep./Instandhaltung", {4800}))
                            .Add(New KeyValuePair(Of String, Integer())("Abschreibungen", {4810, 4815, 4822, 4830, 4835, 4836, 4855}))
                            .Add(New KeyValuePair(Of String, Integer())("Bürokosten", {4910, 4920, 4921, 4930, 4940}))
                            .Add(New KeyValuePair(Of String, Integer())("Sonstige Kosten", {4950, 4955, 4960, 4970, 4980, 4990, 4995}))
                            .Add(New KeyValuePair(Of String, Integer())("Zinsaufwand", {4975}))
                            .Add(New KeyValuePair(Of String, Integer())("Übrige Steuern", {4500, 4510, 4520}))
                            .Add(New KeyValuePair(Of String, Integer())("Sonst. Neutraler Aufwand", {4846, 8810}))
                            .Add(New KeyValuePair(Of String, Integer())("Zinserträge", {8100}))
                            .Add(New KeyValuePair(Of String, Integer())("Sonst. Neutraler Ertrag", {8800, 4845}))
                            .Add(New KeyValuePair(Of String, Integer())("Kalkulatorische Kosten", {}))
                        End If
                    End With
                    ' ------------------------------------------------------------------------------------------
                    ' add new group to list
                    ' ------------------------------------------------------------------------------------------
                    AddAccountGroup(lstGroupValues, KontenFunktionsSubTyp.BWA_Std)
                End If
                If (eSubType And KontenFunktionsSubTyp.BWA_EA) = KontenFunktionsSubTyp.BWA_EA Then
                    With lstGroupValues
                        If KontenFunktionen.ShortAccountList() Then
                            .Add(New KeyValuePair(Of String, Integer())("Erlöse aus betriebl. Tätigkeit", {8001, 8002, 8003, 8004, 8005, 8006, 8007, 8008, 8020}))
                            .Add(New KeyValuePair(Of String, Integer())("Umsatzsteuer", {8000}))
                            .Add(New KeyValuePair(Of String, Integer())("Verschiedene Kosten", {4900}))
                            .Add(New KeyValuePair(Of String, Integer())("Vorsteuer", {4000}))
                            .Add(New KeyValuePair(Of String, Integer())("USt-Zahlungen", {4050}))
                            .Add(New KeyValuePair(Of String, Integer())("- Verr. Kalk. Kosten", {}))
                            .Add(New KeyValuePair(Of String, Integer())("- Zugang Verbindl.", {}))
                        Else
                            .Add(New KeyValuePair(Of String, Integer())("Erlöse aus betriebl. Tätigkeit", {8001, 8002, 8003, 8004, 8005, 8006, 8007, 8008, 8009, 8020, 8080}))
                            .Add(New KeyValuePair(Of String, Integer())("Sonstige Erlöse", {8900, 8810, 8800, 8100}))
                            .Add(New KeyValuePair(Of String, Integer())("Umsatzsteuer", {8000}))
                            .Add(New KeyValuePair(Of String, Integer())("USt-Erstattungen", {}))
                            .Add(New KeyValuePair(Of String, Integer())("Erhaltene Anzahlg.", {}))
                            .Add(New KeyValuePair(Of String, Integer())("- Zugang Forderungen", {}))
                            .Add(New KeyValuePair(Of String, Integer())("Mat. /Wareneinkauf", {4780}))
                            .Add(New KeyValuePair(Of String, Integer())("Fremdleistungen", {}))
                            .Add(New KeyValuePair(Of String, Integer())("Personalkosten", {4120, 4121, 4122, 4125, 4130, 4135, 4138, 4140, 4145, 4170, 4175, 4190, 4199}))
                            .Add(New KeyValuePair(Of String, Integer())("Raumkosten", {4210, 4215, 4230, 4240, 4250, 4260, 4280}))
                            .Add(New KeyValuePair(Of String, Integer())("St. /Vers. /Beitr.", {4360, 4365, 4380, 4520, 4510, 4500}))
                            .Add(New KeyValuePair(Of String, Integer())("Fahrzeugkosten", {4501, 4502, 4503, 4504, 4505, 4511, 4512, 4513, 4514, 4515, 4521, 4522, 4523, 4524, 4525}))
                            .Add(New KeyValuePair(Of String, Integer())("Werbe-/Reisekosten", {4630, 4640, 4650, 4660, 4670, 4685, 4690, 4695, 4699}))
                            .Add(New KeyValuePair(Of String, Integer())("Kosten Warenabgabe", {}))
                            .Add(New KeyValuePair(Of String, Integer())("Instandh. /Werkz.", {4800}))
                            .Add(New KeyValuePair(Of String, Integer())("Abschreibungen", {4810, 4815, 4822, 4830, 4835, 4836, 4855}))
                            .Add(New KeyValuePair(Of String, Integer())("Verschiedene Kosten", {4910, 4920, 4921, 4930, 4940, 4950, 4955, 4960, 4970, 4975, 4980, 4990, 4995, 4390}))
                            .Add(New KeyValuePair(Of String, Integer())("Geleistete Anzahl.", {}))
                            .Add(New KeyValuePair(Of String, Integer())("Buchw. Anlagenabg.", {4845, 4846}))
                            .Add(New KeyValuePair(Of String, Integer())("Sonst. Aufwendungen", {}))
                            .Add(New KeyValuePair(Of String, Integer())("Vorsteuer", {4000}))
                            .Add(New KeyValuePair(Of String, Integer())("USt-Zahlungen", {4040, 4050}))
                            .Add(New KeyValuePair(Of String, Integer())("- Verr. Kalk. Kosten", {}))
                            .Add(New KeyValuePair(Of String, Integer())("- Zugang Verbindl.", {}))
                        End If
                    End With
                    AddAccountGroup(lstGroupValues, KontenFunktionsSubTyp.BWA_EA)
                End If
                ' In the full liquidity list one account can belong to several groups of this
                ' sub-type. For example, 630 appears in two consecutive groups, and the same asset
                ' accounts fill both the additions and the disposals groups.
                If (eSubType And KontenFunktionsSubTyp.BWA_Liq) = KontenFunktionsSubTyp.BWA_Liq Then
                    With lstGroupValues
                        If KontenFunktionen.ShortAccountList() Then
                            .Add(New KeyValuePair(Of String, Integer())("Privateinlagen", {1809}))
                            .Add(New KeyValuePair(Of String, Integer())("- Privatentnahmen", {1800}))
                        Else
                            .Add(New KeyValuePair(Of String, Integer())("+ Abschreibungen (nicht kalkulat.)", {4810, 4815, 4822, 4830, 4835, 4836, 4855}))
                            .Add(New KeyValuePair(Of String, Integer())("+ Aufnahme Darlehen", {630}))
                            .Add(New KeyValuePair(Of String, Integer())("- Tilgung Darlehen", {630}))
                            .Add(New KeyValuePair(Of String, Integer())("- Anlagenzugänge", {11, 27, 50, 200, 320, 321, 330, 331, 400, 420, 425, 450, 480, 550}))
                            .Add(New KeyValuePair(Of String, Integer())("+ Anlagenabgänge", {11, 27, 50, 200, 320, 321, 330, 331, 400, 420, 425, 450, 480, 550}))
                            .Add(New KeyValuePair(Of String, Integer())("+/- Sonstige Posten", {980, 990}))
                            .Add(New KeyValuePair(Of String, Integer())("Privateinlagen", {1809, 1819}))
                            .Add(New KeyValuePair(Of String, Integer())("+ Grundstücksertrag", {}))
                            .Add(New KeyValuePair(Of String, Integer())("- Grundstücksaufwand", {}))
                            .Add(New KeyValuePair(Of String, Integer())("- Privatentnahmen", {1800, 1810}))
                            .Add(New KeyValuePair(Of String, Integer())("- Privatsteuern", {1801, 1811}))
                            .Add(New KeyValuePair(Of String, Integer())("- Sonderausg./Spenden", {1803, 1813}))
                            .Add(New KeyValuePair(Of String, Integer())("- Außergew. Belastung", {}))
                        End If
                    End With
                    AddAccountGroup(lstGroupValues, KontenFunktionsSubTyp.BWA_Liq)
                End If
        End Select
    End Sub

#Region "helpers"

    ''' <summary>
    ''' Decides once per process whether the chart of accounts is the short variant. It fills a
    ''' throwaway instance with only the Aufwand range 4000-4999 for the current year and treats
    ''' exactly three accounts there as short. Example: a range holding 4000, 4050 and 4900 gives
    ''' Checked, and the short lists in ResetToDefaults use exactly those expense accounts.
    ''' </summary>
    Friend Shared Function ShortAccountList() As Boolean
        ' A Static local in a Shared function, so all instances share the cached state.
        ' Indeterminate means no check has run yet, Checked means short and Unchecked means full.
        Static m_berAuswListKurz As CheckState = CheckState.Indeterminate
        If m_berAuswListKurz.Equals(CheckState.Indeterminate) Then
            Using oKtoFunktionen As New KontenFunktionen
                oKtoFunktionen.Type = KontenFunktionsTyp.Aufwand
                oKtoFunktionen.Fill()
                ' ToFlatList counts each account once here because the throwaway list holds only
                ' the Aufwand group.
                m_berAuswListKurz = If(oKtoFunktionen.ToFlatList.Count = 3, CheckState.Checked, CheckState.Unchecked)
            End Using
        End If
        Return m_berAuswListKurz.Equals(CheckState.Checked)
    End Function

#End Region

    ''' <summary>
    ''' Appends one BWA group per name and account list pair, with the given sub-type. Accounts get
    ''' empty names, because this method does not look names up in the chart the way the database
    ''' and XML readers do.
    ''' </summary>
    Private Sub AddAccountGroup(ByVal lst As List(Of KeyValuePair(Of String, Integer())), ByVal eSubType As KontenFunktionsSubTyp)
        For Each pair In lst
            ' AddNew creates the group through the BindingList, which puts it in this list before
            ' its properties are set.
            With AddNew()
                .Typ = KontenFunktionsTyp.BWA
                .SubTyp = eSubType
                .Name = pair.Key
                For Each iAccount As Integer In pair.Value
                    .Konten.Add(New Konto(iAccount, String.Empty))
                Next
            End With
        Next
    End Sub

    ''' <summary>
    ''' Sets Tag to Nothing on every group and on each account it holds. Nothing else in this class
    ''' reads or writes Tag.
    ''' </summary>
    Public Sub ResetTags()
        For Each Item As KontenFunktionsGruppe In Me.Items
            For Each konto As Konto In Item.Konten
                konto.Tag = Nothing
            Next
            Item.Tag = Nothing
        Next
    End Sub

#End Region

#Region "BWA / EU zuordnungen file functionalities"

    ''' <summary>
    ''' Resolves the folder Steuer\KtoFkt below RAPlatz.sPoolPath and creates it on first use. For
    ''' BWA it returns the path of BWA.xml inside that folder; for any other type it returns the
    ''' folder itself.
    ''' </summary>
    Private ReadOnly Property getZuordPathAndFile(ByVal eType As KontenFunktionsTyp) As String
        Get
            Dim sPath As String = Path.Combine(common.ramain.RARuntime.Instance.RAPlatz.sPoolPath, "Steuer\KtoFkt")
            If Not Directory.Exists(sPath) Then Directory.CreateDirectory(sPath)
            If eType = KontenFunktionsTyp.BWA Then
                Return Path.Combine(sPath, "BWA.xml")
            Else
                Return sPath
            End If
        End Get
    End Property

    ''' <summary>
    ''' Writes the wrapped Items list as UTF-16 text, using an XmlSerializer built for the list's
    ''' runtime type. The target file is created or truncated when the writer is opened, before
    ''' serialization starts. Serialization errors go to the Exception event.
    ''' </summary>
    Private Function SerializeGroupItems(ByVal eType As KontenFunktionsTyp) As Boolean
        Dim xmlWriter As XmlWriter = New XmlTextWriter(New FileStream(getZuordPathAndFile(eType), FileMode.Create), System.Text.Encoding.Unicode)
        Try
            Dim serializer As New Xml.Serialization.XmlSerializer(Me.Items.GetType)
            serializer.Serialize(xmlWriter, Me.Items)
        Catch ex As Exception
            RaiseEvent Exception(ex.Message)
        Finally
            ' Closing the writer also closes the FileStream it wraps, which releases the file for
            ' the next Save or Fill.
            xmlWriter.Close()
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Reads BWA.xml into a list of groups and renames a few older group names to their current
    ''' spelling. It then refreshes every account name from the chart for _Year and appends the
    ''' groups to this list. Errors opening the file propagate to Fill; deserialization errors go to
    ''' the Exception event and leave the list unchanged.
    ''' </summary>
    Private Function DeserializeGroupItems(ByVal eType As KontenFunktionsTyp) As Boolean
        ' load all saved groups, create a new list to hold all items for the actual type
        Dim lstGroups As List(Of KontenFunktionsGruppe) = Nothing
        Using fstream As New FileStream(getZuordPathAndFile(eType), FileMode.Open)
            Try
                Dim serializer As New Xml.Serialization.XmlSerializer(Me.Items.GetType)
                lstGroups = serializer.Deserialize(fstream)
                Try
                    ' ------------------------------------------------------------------------------------------
                    ' Temporärer Hack um alte Namen umzubenennen
                    ' ------------------------------------------------------------------------------------------
                    Dim groupItem1 As KontenFunktionsGruppe = lstGroups.Where(Function(x) x.Name.Equals("Mat./Wareneinkauf")).FirstOrDefault
                    Dim groupItem2 As KontenFunktionsGruppe = lstGroups.Where(Function(x) x.Name.Equals("Sonst. Aufwendung.")).FirstOrDefault
                    Dim groupItem3 As KontenFunktionsGruppe = lstGroups.Where(Function(x) x.Name.Equals("Sonst Neutraler Aufwand")).FirstOrDefault
                    Dim groupItem4 As KontenFunktionsGruppe = lstGroups.Where(Function(x) x.Name.Equals("Sonst Neutraler Ertrag")).FirstOrDefault
                    ' The new names are the spellings ResetToDefaults uses, so files saved with
                    ' older names line up with the built-in groups again. Any failure during
                    ' renaming is ignored and loading continues.
                    If groupItem1 IsNot Nothing Then groupItem1.Name = "Mat. /Wareneinkauf"
                    If groupItem2 IsNot Nothing Then groupItem2.Name = "Sonst. Aufwendungen"
                    If groupItem3 IsNot Nothing Then groupItem3.Name = "Sonst. Neutraler Aufwand"
                    If groupItem4 IsNot Nothing Then groupItem4.Name = "Sonst. Neutraler Ertrag"
                    ' ------------------------------------------------------------------------------------------
                Catch exf As Exception
                End Try
            Catch ex As Exception
                RaiseEvent Exception(ex.Message)
            Finally
                fstream.Close()
            End Try
        End Using
        ' reload the accountnames
        ' and add all items to the existing list
        If lstGroups IsNot Nothing Then
            ' Names stored in the file are replaced by the names in the current chart. Renamed
            ' accounts therefore show their current text, and accounts missing from the chart show
            ' the placeholder from getKontoName.
            For Each Item As KontenFunktionsGruppe In lstGroups
                For Each Konto As Konto In Item.Konten
                    Konto.sName = getKontoName(Konto.iNummer)
                Next
                ' Adding through the wrapped Items list appends each group without raising
                ' ListChanged.
                Me.Items.Add(Item)
            Next
        End If
    End Function

#End Region

#Region "initialize and fill offset pools"

    ''' <summary>
    ''' Loads the chart of accounts for _Year, then adds one default group for each flag set in
    ''' _Type, holding every chart account in that flag's fixed number range. Groups are added in
    ''' the order of the checks below, whatever order the flags were combined in.
    ''' </summary>
    Private Sub ReadDefaultZuordnungen()
        ' ------------------------------------------------------------------------------------------
        ' Kalenderjahr!
        ' -----------------------------------------------------------------------------------------
        Try
            ' If loading fails, the error is reported and the method carries on. When no chart has
            ' been loaded yet, the first AddDefaultGroup call then throws, and Fill reports that
            ' as well.
            Using ds = New FibuDataset
                Dim daten As New KontenDaten
                daten.kontenFillBinary(ds, _Year.ToString)
                ' Only the KontoTab table is kept once the dataset leaves scope. Every account
                ' lookup in this class reads from this table.
                _Konten = ds.KontoTab
            End Using
        Catch ex As Exception
            RaiseEvent Exception(ex.Message)
        End Try
        ' ------------------------------------------------------------------------------------------
        ' Bestandskonten
        ' ------------------------------------------------------------------------------------------
        If (_Type And KontenFunktionsTyp.Bestand) = KontenFunktionsTyp.Bestand Then
            AddDefaultGroup(KontenFunktionsTyp.Bestand, "Bestandskonten", 1, 999)
        End If

        ' ------------------------------------------------------------------------------------------
        ' Finanzkonten
        ' ------------------------------------------------------------------------------------------
        If (_Type And KontenFunktionsTyp.Finanzen) = KontenFunktionsTyp.Finanzen Then
            AddDefaultGroup(KontenFunktionsTyp.Finanzen, "Finanzkonten", 1000, 1099)
        End If

        ' ------------------------------------------------------------------------------------------
        ' UmbuchungsKonto
        ' ------------------------------------------------------------------------------------------
        If (_Type And KontenFunktionsTyp.UmbuchungTransit) = KontenFunktionsTyp.UmbuchungTransit Then
            AddDefaultGroup(KontenFunktionsTyp.UmbuchungTransit, "Umbuchungs- und Transitkonten", 1300, 1399)
        End If

        ' ------------------------------------------------------------------------------------------
        ' Auslagen
        ' ------------------------------------------------------------------------------------------
        If (_Type And KontenFunktionsTyp.Auslagen) = KontenFunktionsTyp.Auslagen Then
            AddDefaultGroup(KontenFunktionsTyp.Auslagen, "Auslagen", 1600, 1699)
        End If

        ' ------------------------------------------------------------------------------------------
        ' Fremdgeld
        ' ------------------------------------------------------------------------------------------
        If (_Type And KontenFunktionsTyp.Fremdgeld) = KontenFunktionsTyp.Fremdgeld Then
            AddDefaultGroup(KontenFunktionsTyp.Fremdgeld, "Fremdgeld", 1700, 1799)
        End If

        ' ------------------------------------------------------------------------------------------
        ' Privatkonten
        ' ------------------------------------------------------------------------------------------
        If (_Type And KontenFunktionsTyp.Privat) = KontenFunktionsTyp.Privat Then
            AddDefaultGroup(KontenFunktionsTyp.Privat, "Privatkonten", 1800, 1999)
        End If

        ' ------------------------------------------------------------------------------------------
        ' Aufwand
        ' ------------------------------------------------------------------------------------------
        If (_Type And KontenFunktionsTyp.Aufwand) = KontenFunktionsTyp.Aufwand Then
            AddDefaultGroup(KontenFunktionsTyp.Aufwand, "Aufwand", 4000, 4999)
        End If

        ' ------------------------------------------------------------------------------------------
        ' Ertrag
        ' ------------------------------------------------------------------------------------------
        If (_Type And KontenFunktionsTyp.Erloese) = KontenFunktionsTyp.Erloese Then
            AddDefaultGroup(KontenFunktionsTyp.Erloese, "Erlöse", 8000, 8999)
        End If

        ' ------------------------------------------------------------------------------------------
        ' Afa
        ' ------------------------------------------------------------------------------------------
        If (_Type And KontenFunktionsTyp.Afa) = KontenFunktionsTyp.Afa Then
            ' The Afa range 4800-4999 lies inside the Aufwand range 4000-4999, so with both flags
            ' set those accounts belong to two groups.
            AddDefaultGroup(KontenFunktionsTyp.Afa, "Afa", 4800, 4999)
        End If

    End Sub

    ''' <summary>
    ''' Builds one group of type eTyp holding every chart row whose numeric sSachkonto lies in the
    ''' inclusive range, named with that row's description, and adds it to the list. The range is
    ''' also stored on the group as MinKonto and MaxKonto. Example: for 1000 to 1099, rows 1000,
    ''' 1050 and 1099 are taken and 1100 is not.
    ''' </summary>
    Private Sub AddDefaultGroup(ByVal eTyp As KontenFunktionsTyp, ByVal sName As String, ByVal iMinKonto As Integer, ByVal iMaxKonto As Integer)
        ' ------------------------------------------------------------------------------------------
        ' add a special group with their konto range, so the system can build an account on compile
        ' ------------------------------------------------------------------------------------------
        Dim field As New KontenFunktionsGruppe With {.Typ = eTyp, .Name = sName, .MinKonto = iMinKonto, .MaxKonto = iMaxKonto}
        ' sSachkonto is converted with CInt for both bounds, so a non-numeric account key throws
        ' and ends Fill. Rows keep the chart's order.
        For Each row As FibuDataset.KontoTabRow In _Konten.Where(Function(p) CInt(p.sSachkonto) >= field.MinKonto And CInt(p.sSachkonto) <= field.MaxKonto)
            field.Konten.Add(New Konto(CInt(row.sSachkonto), row.sBezeichnung))
        Next
        ' now add the field with content to our parent datasource
        Me.Add(field)
    End Sub

#End Region

#Region "BWA account functionality"

    ''' <summary>
    ''' A saved BWA.xml takes precedence: when it exists, only that file is read and the database is
    ''' not touched. Otherwise the groups come from bwa.mdb, read row by row into groups keyed by
    ''' name and sub-type, with each account name looked up in the chart.
    ''' </summary>
    Private Sub ReadBwaZuordnungen(ByVal _type As KontenFunktionsTyp)
        ' ------------------------------------------------------------------------------------------
        ' read the saved account functions, if the XML file exists
        ' ------------------------------------------------------------------------------------------
        If File.Exists(getZuordPathAndFile(KontenFunktionsTyp.BWA)) Then
            DeserializeGroupItems(KontenFunktionsTyp.BWA)
            Return
        End If
        ' Creates the shared connection and command through the OleDb provider factory. They stay
        ' open until Dispose.
        InitAdapter("System.Data.OleDb")

        ' Uses the Jet OLE DB 4.0 provider on steuer\mdb\bwa.mdb below the pool path.
        oConn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & Path.Combine(common.ramain.RARuntime.Instance.RAPlatz.sPoolPath, "steuer\mdb\bwa.mdb") & ";"
        Dim sSQL As String = ""
        ' Each of the three selects puts its sub-type name as a text literal in the fourth column,
        ' so every union row carries its BWA variant. The RIGHT JOIN keeps subgroups that have no
        ' accounts; their iKontoNummer is null and they still become empty groups.
        sSQL &= "SELECT tblUntergruppe.iZeile, tblKonto_BWA.iKontoNummer, tblUntergruppe.sUntergruppe, '" & KontenFunktionsSubTyp.BWA_Std.ToString() & "' FROM tblKonto_BWA RIGHT JOIN tblUntergruppe ON tblKonto_BWA.iZeile = tblUntergruppe.iZeile "
        ' UNION also drops identical rows, so an account listed twice for the same subgroup and
        ' variant is read once.
        sSQL = "(" & sSQL & ") UNION (SELECT tblEU_Untergruppe.iZeile, tblKonto_EU_BWA.iKontoNummer, tblEU_Untergruppe.sUntergruppe, '" & KontenFunktionsSubTyp.BWA_EA.ToString() & "' FROM tblKonto_EU_BWA RIGHT JOIN tblEU_Untergruppe ON tblKonto_EU_BWA.iZeile = tblEU_Untergruppe.iZeile) UNION (SELECT tblLiq_Untergruppe.iZeile, tblKonto_Liq_BWA.iKontoNummer, tblLiq_Untergruppe.sUntergruppe, '" & KontenFunktionsSubTyp.BWA_Liq.ToString() & "' FROM tblKonto_Liq_BWA RIGHT JOIN tblLiq_Untergruppe ON tblKonto_Liq_BWA.iZeile = tblLiq_Untergruppe.iZeile) "
        ' Sorting by iZeile across all three variants decides the order in which groups are first
        ' created.
        sSQL &= " ORDER BY iZeile"
        Try
            ' When the mdb file is missing, nothing is read and no error is raised.
            If common.ramain.RARuntime.Instance.RAFileExist(oConn.DataSource) Then
                Dim oDRread As DbDataReader = Fill_Data(sSQL)
                If (oDRread IsNot Nothing) AndAlso (oDRread.HasRows) Then
                    While oDRread.Read()
                        ' Rows without a subgroup line number are skipped.
                        If Not oDRread("iZeile").Equals(DBNull.Value) Then
                            ' Turns the literal from the SQL back into the enum; for example, the
                            ' text of BWA_EA parses to KontenFunktionsSubTyp.BWA_EA.
                            Dim eSubTyp As KontenFunktionsSubTyp = CInt([Enum].Parse(GetType(KontenFunktionsSubTyp), oDRread(3).ToString))
                            ' Finds or creates the group for this name and sub-type, so all
                            ' account rows of one subgroup collect in a single group. Typ, SubTyp
                            ' and Name are set on every row because a newly created group has only
                            ' its Name.
                            Dim oItem As KontenFunktionsGruppe = getItemByName(oDRread("sUntergruppe").ToString, eSubTyp)
                            oItem.Typ = KontenFunktionsTyp.BWA
                            oItem.SubTyp = eSubTyp
                            oItem.Name = oDRread("sUntergruppe").ToString
                            If Not oDRread("iKontonummer").Equals(DBNull.Value) Then
                                ' Pads the text to at least four digits and prefixes a zero before
                                ' converting. For example, "630" becomes "00630" and then 630,
                                ' while empty text becomes "00000" and then 0.
                                Dim iKontonummer As Integer = CInt("0" & oDRread("iKontonummer").ToString.PadLeft(4, "0"c))
                                oItem.Konten.Add(New Konto(iKontonummer, getKontoName(iKontonummer)))
                            End If
                        End If
                    End While
                End If
            End If
        Catch ex As Exception
            RaiseEvent Exception(ex.Message)
        End Try
    End Sub

#End Region

#Region "EU form user defined accounts functionality"

    ''' <summary>
    ''' Reads the user-defined E/Ü form assignments from Steuer\EueR\KtoZuord.ini. Only the section
    ''' [FormularEUR_yy] is used, where yy is the two characters at index 2 and 3 of _Year's text.
    ''' Each key=value line with a non-empty value becomes a group named after the key with Typ
    ''' EUeFormular; the value lists account numbers or free text separated by semicolons.
    ''' </summary>
    Private Sub ReadEUEFormularZuordnungen()
        ' Matches any text that contains four consecutive digits. Matching tokens are treated as
        ' account numbers and all others as free text.
        Dim regex As New Regex("[0-9]{4}")
        Dim strfile_UserdefAccount As String = Path.Combine(common.ramain.RARuntime.Instance.RAPlatz.sPoolPath, "Steuer\EueR\KtoZuord.ini")
        If File.Exists(strfile_UserdefAccount) Then
            ' Splitting on CR and LF as separate characters also produces an empty entry at each
            ' line break. Those empty entries neither match the section header nor contain '=', so
            ' they are passed over.
            Dim strUsersaidFile() As String = FileIO.FileSystem.ReadAllText(strfile_UserdefAccount).Split(vbNewLine.ToCharArray)
            Dim f_gefunden As Boolean = False
            For zl As Integer = strUsersaidFile.GetLowerBound(0) To strUsersaidFile.GetUpperBound(0) - 1
                ' The header must equal the whole line, with no surrounding spaces.
                If strUsersaidFile(zl) = "[FormularEUR_" & _Year.ToString.Substring(2, 2) & "]" Then
                    f_gefunden = True
                ElseIf f_gefunden = True Then
                    ' Any later line mentioning FormularEUR, such as another year's section
                    ' header, ends the section.
                    If strUsersaidFile(zl).Contains("FormularEUR") Then Exit For
                    If strUsersaidFile(zl).Contains("=") Then
                        ' The value is the text between the first '=' and any second one; for
                        ' example, X=4120 gives 4120.
                        Dim suk As String = strUsersaidFile(zl).Split("="c)(1)
                        If suk.Length > 0 Then
                            ' Groups are looked up by key with sub-type None, so repeated keys add
                            ' to one group.
                            Dim oItem As KontenFunktionsGruppe = getItemByName(strUsersaidFile(zl).Split(New Char() {"="c})(0), KontenFunktionsSubTyp.None)
                            oItem.Typ = KontenFunktionsTyp.EUeFormular
                            Dim tokens() As String = suk.Split(";"c)
                            For Each token As String In tokens
                                ' Example: the value 4120;Text gives account 4120 with its chart
                                ' name plus a name-only entry "Text" with number 0, which
                                ' WriteEUEFormularZuordnungen writes back by name.
                                If regex.IsMatch(token) Then
                                    oItem.Konten.Add(New Konto(CInt("0" & token), getKontoName(CInt("0" & token))))
                                Else
                                    oItem.Konten.Add(New Konto With {.sName = token})
                                End If
                            Next
                        End If
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Writes one key per group into the FormularEUR_ section for _Year, through RAPutProfile, with
    ''' the group name as key and its entries joined by semicolons. Every group in the list is
    ''' written, whatever its Typ.
    ''' </summary>
    Private Function WriteEUEFormularZuordnungen() As Boolean
        Dim strAccountsaidfile_path_file As String = Path.Combine(common.ramain.RARuntime.Instance.RAPlatz.sPoolPath, "Steuer\EueR\KtoZuord.ini")
        For Each Item As KontenFunktionsGruppe In Me.Items
            Dim strKontenAusgabe As String = String.Empty
            For Each Konto As Konto In Item.Konten
                ' Number 0 marks a free-text entry, which is written by its name. Numbered
                ' accounts are appended with ';' separators.
                If Konto.iNummer = 0 Then
                    strKontenAusgabe = Konto.sName
                Else
                    strKontenAusgabe &= If(strKontenAusgabe.Length > 0, ";", "") & Konto.sNummer
                End If
            Next
            ' The section name uses the same two year characters as the reader, so a written
            ' section is found again on the next Fill for the same year. An empty group yields an
            ' empty value.
            common.ramain.RARuntime.Instance.RAPutProfile("FormularEUR_" & _Year.ToString.Substring(2, 2), Item.Name, strKontenAusgabe, strAccountsaidfile_path_file)
        Next
        Return True
    End Function

#End Region

#Region "helper funktionality"

    ''' <summary>
    ''' Returns the first group with exactly this name and sub-type. When none exists, AddNew
    ''' appends a new group with only its Name set, so callers must set Typ and, where needed,
    ''' SubTyp themselves.
    ''' </summary>
    Private Function getItemByName(ByVal sName As String, ByVal eSubType As KontenFunktionsSubTyp) As KontenFunktionsGruppe
        Dim oItem As KontenFunktionsGruppe = Me.Items.Where(Function(p) p.Name = sName AndAlso p.SubTyp = eSubType).FirstOrDefault
        If oItem IsNot Nothing Then Return oItem
        Dim oNewGroup As KontenFunktionsGruppe = AddNew()
        oNewGroup.Name = sName
        Return oNewGroup
    End Function

    Private Function getKontoName(ByVal iKonto As Integer) As String
        ' Builds a DataTable filter with the number formatted to at least four digits, such as
        ' sSachkonto=0630 for 630.
        Dim rows As DataRow() = _Konten.Select("sSachkonto=" & iKonto.ToString("0000"))
        ' A name is returned only when exactly one row matches. No match, or several matches, give
        ' the placeholder text.
        If rows.Length = 1 Then
            Return CType(rows(0), FibuDataset.KontoTabRow).sBezeichnung
        End If
        Return "<Konto fehlt>"
    End Function

    ' ------------------------------------------------------------------------------------------
    ' BEGIN ADO.NET 2.0 DB functionaliltiy
    ' ------------------------------------------------------------------------------------------

    Private oConn As DbConnection
    ''' <summary>
    ''' InitAdapter creates oConn and oCmd together; Fill_Data uses them and Dispose closes the
    ''' connection. The command is bound to the connection, so setting ConnectionString on oConn is
    ''' all that is needed before Fill_Data.
    ''' </summary>
    Private oCmd As DbCommand
    Private oDA As DbDataAdapter
    Private oParameter As DbParameter
    Private oDRDaten As DbDataReader

    ''' <summary>
    ''' initialize access to the database using ADO.NET 2.0 database features
    ''' </summary>
    ''' <param name="sProvider">Initializes access to the database using the selected provider (SQLClient/OLEDB)</param>
    ''' <remarks></remarks>
    Private Sub InitAdapter(ByVal sProvider As String)
        If sProvider Is Nothing Then Exit Sub
        ' GetFactory throws when no provider is registered under the invariant name. The calling
        ' reader has no Try around this call, so the exception reaches Fill's handler.
        Dim oDbFac As DbProviderFactory = DbProviderFactories.GetFactory(sProvider)
        'through the factory we could not access to the connection and command
        'object which is strongly typed
        oConn = oDbFac.CreateConnection()
        oCmd = oDbFac.CreateCommand()
        'and we tipped the connect to the command object
        oCmd.Connection = oConn
        'create a data adapter object
        oDA = oDbFac.CreateDataAdapter()
        ' The adapter passes unmapped columns through under their source names and adds key
        ' information to the schema when filling.
        oDA.MissingMappingAction = MissingMappingAction.Passthrough
        oDA.MissingSchemaAction = MissingSchemaAction.AddWithKey
        'create the parameter object
        oParameter = oDbFac.CreateParameter()
    End Sub

    ''' <summary>
    ''' executes the sql-statement to generate a datareader for further processing
    ''' </summary>
    ''' <param name="sSQL">sql-statement</param>
    ''' <returns>Datareader</returns>
    ''' <remarks>In the case of an error a message box is shown</remarks>
    Private Function Fill_Data(ByVal sSQL As String) As DbDataReader
        ' Returns Nothing when InitAdapter has not bound a connection to the command.
        If oCmd.Connection Is Nothing Then Return Nothing
        Try
            With oCmd
                .CommandText = sSQL
                ' The connection opens on first use and stays open; Dispose closes it.
                If oConn.State = ConnectionState.Closed Then
                    oConn.Open()
                End If
                ' The reader is kept in oDRDaten and returned without being closed, so the caller
                ' reads it while the connection stays open.
                oDRDaten = .ExecuteReader()
            End With
        Catch ex As Exception
            ' Errors are shown to the user and not rethrown. The method then returns whatever
            ' oDRDaten held before, which is Nothing on the first call.
            MsgBox(ex.Message)
        End Try
        Return oDRDaten
    End Function

    ' ------------------------------------------------------------------------------------------
    ' END ADO.NET 2.0 DB functionality
    ' ------------------------------------------------------------------------------------------

#End Region

#Region "routines for SB/Ref groups"

    ''' <summary>
    ''' Reads the fixed-width file steuer\faerw. Its first 198 characters are 99 two-character
    ''' codes, with slot i standing for accounts 1601 + i and 1701 + i. Each non-empty code becomes
    ''' a group, and slots sharing a code add their account pairs to one group. When the file is
    ''' exactly 398 characters long, a second block from offset 200 gives each slot a type.
    ''' </summary>
    Private Sub ReadSBRefZuordnungen()
        Dim strSBRefFile As String = Path.Combine(common.ramain.RARuntime.Instance.RAPlatz.sPoolPath, "steuer\faerw")
        Try
            If common.ramain.RARuntime.Instance.RAFileExist(strSBRefFile) Then
                ' The file is decoded with the system default encoding.
                Dim strData As String = FileIO.FileSystem.ReadAllText(strSBRefFile, System.Text.Encoding.Default)
                ' Shorter files are ignored entirely. Longer files are read the same way, but only
                ' a length of exactly 398 enables the type block.
                If strData.Length >= 198 Then
                    For i As Integer = 0 To 98
                        ' Example: slot 0 is characters 0-1 and maps to accounts 1601 and 1701,
                        ' and slot 98 is characters 196-197 and maps to 1699 and 1799.
                        Dim strSBRef As String = strData.Substring(i * 2, 2).Trim
                        If strSBRef.Length > 0 Then
                            Dim oItem As KontenFunktionsGruppe = getItemByName(strSBRef, KontenFunktionsSubTyp.None)
                            oItem.Konten.Add(New Konto(i + 1601, getKontoName(i + 1601)))
                            oItem.Konten.Add(New Konto(i + 1701, getKontoName(i + 1701)))
                            If strData.Length = 398 Then
                                ' The type for slot i sits at offset i * 2 + 200, for example
                                ' characters 200-201 for slot 0. Only "SB" and "RF" set the Typ;
                                ' any other text leaves it unchanged.
                                Dim strType As String = strData.Substring(i * 2 + 200, 2).Trim
                                If strType.Length > 0 Then
                                    Select Case strType
                                        Case "SB" : oItem.Typ = KontenFunktionsTyp.Sachbearbeiter
                                        Case "RF" : oItem.Typ = KontenFunktionsTyp.Referat
                                    End Select
                                Else
                                    ' A blank type falls back to the code itself. Val reads
                                    ' leading digits, so code 12 gives 12 and Referat, while code
                                    ' AB gives 0 and Sachbearbeiter.
                                    If Val(strSBRef) > 0 Then
                                        oItem.Typ = KontenFunktionsTyp.Referat
                                    Else
                                        oItem.Typ = KontenFunktionsTyp.Sachbearbeiter
                                    End If
                                End If
                            Else
                                ' The same fallback applies when the file has no type block.
                                If Val(strSBRef) > 0 Then
                                    oItem.Typ = KontenFunktionsTyp.Referat
                                Else
                                    oItem.Typ = KontenFunktionsTyp.Sachbearbeiter
                                End If
                            End If
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            ' Read errors appear in a message box titled with the file path; they do not go to the
            ' Exception event.
            MsgBox(ex.Message, MsgBoxStyle.Information, "Fehler beim Lesen der Datei: " & strSBRefFile)
        End Try
    End Sub

#End Region

#Region "IDisposable Support"
    ''' <summary>
    ''' Set on the first call so later Dispose calls skip the cleanup.
    ''' </summary>
    Private disposedValue As Boolean ' Zur Erkennung redundanter Aufrufe.

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The only cleanup is closing the connection opened by Fill_Data, and only if it is still
        ' open. Errors while closing are ignored.
        If Not Me.disposedValue Then
            If disposing Then
                If oConn IsNot Nothing Then
                    Try
                        If oConn.State = ConnectionState.Open Then oConn.Close()
                    Catch
                    End Try
                End If
            End If
        End If
        Me.disposedValue = True
    End Sub

    ''' <summary>
    ''' Called by Using blocks such as the one in ShortAccountList. It closes the database
    ''' connection but leaves the list contents in place.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Diesen Code ändern Sie nicht. Fügen Sie oben in Dispose(disposing As Boolean) Bereinigungscode ein.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class
