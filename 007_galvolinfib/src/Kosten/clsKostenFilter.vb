' Holds the settings of a Kosten filter: an Akte range, a date range, Kostenart and Kostenunterart
' flags, billing states, SB and Referat lists, and a few settings for opening the registry.
' Callers set the properties. ToString reads them back through the public properties to build a
' multi-line summary and leaves out any criterion still at its default. iAktenValue works out an
' integer Akte range from the string range on its first read and keeps it in m_iAkte. FillList
' turns the checked entries of a combo box into a list whose type matches lstSB or lstRef, and
' clsFilterItem is the generic von/bis pair used for both ranges.
Imports talrevik.business.stammdaten
Imports galvolin.ui
Namespace Kosten
''' <summary>
''' saves the current Kosten registry.filter 
''' </summary>
''' <remarks></remarks>
Public NotInheritable Class clsKostenFilter
    ''' <summary>
    ''' String Akte range. Its von and bis start as Nothing, and the sAkteNr getter replaces them
    ''' with empty strings.
    ''' </summary>
    Private m_sAkte As New clsFilterItem(Of String)
    ''' <summary>
    ''' Holds the integer range that iAktenValue works out. While both bounds are 0, the range is
    ''' recalculated on each read; once either is non-zero, the stored values are returned even if
    ''' sAkteNr changes later.
    ''' </summary>
    Private m_iAkte As New clsFilterItem(Of Integer)

    ''' <summary>Flag, ob alte Aktenstruktur benützt wird</summary>
    ''' <remarks>wird bei der Konvertierung in den Vakwaltungskostenfilter und den Auswahlkostenfilter benötigt</remarks>
    Private _bAltL As Boolean = False
    Private m_dtDatum As New clsFilterItem(Of Date)
    Private m_eKostenart As eKostenArt
    Private m_eKostenunterart As eKostenUnterart
    ''' <summary>
    ''' The default Unchecked makes Abgerechnet report no, and ToString adds no "abgerechneten"
    ''' line.
    ''' </summary>
    Private m_eAbgerechnete As CheckState = CheckState.Unchecked
    Private _Rechnungsnummer As String = String.Empty
    Private _AutoZHLicence As Boolean = False
    ''' <summary>
    ''' The default Checked makes Abrechenbar report yes.
    ''' </summary>
    Private m_eAbrechenbare As CheckState = CheckState.Checked
    Private m_bAbgelegte As Boolean = False
    Private m_bNurArchivierte As Boolean = False
    Private m_bNichtAktenBezogene As Boolean = False
    Private m_bReadOnly As Boolean = False
    ''' <summary>
    ''' Stays Nothing until assigned. ToString adds an SB line only when it is not Nothing, even if
    ''' the list is empty.
    ''' </summary>
    Private _lstSB As List(Of String) = Nothing
    Private _lstRef As List(Of Integer) = Nothing
    Private _lstStdSatz As List(Of String) = Nothing
    Private _lstBemerkung As List(Of String) = Nothing
    Private m_sDZ As String = String.Empty

    Private m_sNameAusKBZ As String = String.Empty
    Private m_iMdAdrNr As Integer = 0
    Private m_iRundungsMinuten As Integer = 0
    Private m_eValueType As eValuesType = eValuesType.vtBetrag

    Public Enum eValuesType
        vtBetrag = 0
        vtMinuten
    End Enum

    Public Enum eYesNoBoth
        no
        yes
        both
    End Enum

    ''' <summary>
    ''' Sets the date range to the full Date span and eKostenart to dtAlle, so ToString adds neither
    ''' a Datum nor a Kostenart line for a new filter.
    ''' </summary>
    Sub New()
        m_dtDatum.von = Date.MinValue
        m_dtDatum.bis = Date.MaxValue

        m_eKostenart = eKostenArt.dtAlle
        m_sDZ = String.Empty
    End Sub

    Public Overloads Overrides Function ToString() As String
        Dim sTemp As String = String.Empty

        ' The sAkteNr getter has already turned a Nothing von into an empty string, so Length is
        ' safe here. An empty von suppresses the Akte line.
        If sAkteNr IsNot Nothing AndAlso sAkteNr.von.Length > 0 Then
            ' Equal bounds give the single form, for example "Akte: 12", while different bounds
            ' give "Akten: 12 - 15".
            If sAkteNr.von <> sAkteNr.bis Then
                sTemp &= vbCrLf & "Akten: " & sAkteNr.von & " - " & sAkteNr.bis
            Else
                sTemp &= vbCrLf & "Akte: " & sAkteNr.von
            End If
        End If

        ' Both bounds must be narrowed. If only von is set and bis is still Date.MaxValue, the
        ' date criterion is not shown at all.
        If dtDatum.von > Date.MinValue And dtDatum.bis < Date.MaxValue Then sTemp &= vbCrLf & "Datum: " & dtDatum.von.ToShortDateString() & " - " & dtDatum.bis.ToShortDateString()

        ' A non-zero bitwise And with dtAlle is treated as True, and in that case the Kostenart
        ' line is skipped entirely.
        If eKostenart And eKostenArt.dtAlle Then

        Else
            sTemp &= vbCrLf & "Kostenart: "

            For Each item In New clsKostenArten(eKostenArt.dtAlle)
                ' An entry is listed only when all of its type bits and all of its subtype bits
                ' are set in the filter. An entry whose eSubType is 0 passes the subtype test
                ' whatever eKostenUnterart holds.
                If (eKostenart And item.eType) = item.eType AndAlso (eKostenUnterart And item.eSubType) = item.eSubType Then sTemp &= item.sKey & ", "
            Next

            ' Cuts the separator after the last key. If no entry matched, the text ends in
            ' "Kostenart: " with nothing removed.
            If sTemp.EndsWith(", ") Then
                sTemp = sTemp.Substring(0, sTemp.LastIndexOf(", "))
            End If
        End If

        If _lstSB IsNot Nothing Then
            sTemp &= vbCrLf & "SB: "

            For Each item In lstSB
                sTemp &= item & ", "
            Next

            If sTemp.EndsWith(", ") Then
                sTemp = sTemp.Substring(0, sTemp.LastIndexOf(", "))
            End If
        End If

        If _lstRef IsNot Nothing Then
            sTemp &= vbCrLf & "Ref: "

            ' Each Integer Referat is converted to String for the concatenation.
            For Each item As String In lstRef
                sTemp &= item & ", "
            Next

            If sTemp.EndsWith(", ") Then
                sTemp = sTemp.Substring(0, sTemp.LastIndexOf(", "))
            End If
        End If

        If bAbgelegteAkten Then sTemp &= vbCrLf & "mit abgelegten Akten"
        ' Both Checked and Indeterminate mean that billed Kosten are included, so either state
        ' produces the same line.
        If eAbgerechnete = CheckState.Indeterminate Or eAbgerechnete = CheckState.Checked Then sTemp &= vbCrLf & "mit abgerechneten Kosten"

        Return sTemp

    End Function


    ''' <summary>
    ''' the Akte(s) whose Kostens shall be presented in Kosten.View
    ''' </summary>
    ''' <value>von/bis Akte</value>
    ''' <returns>von/bis Akte</returns>
    ''' <remarks></remarks>
    Public Property sAkteNr() As clsFilterItem(Of String)
        Get
            ' Normalises Nothing bounds to empty strings, so that callers such as ToString and
            ' iAktenValue can use Length and compare values without a null check.
            If m_sAkte.von Is Nothing Then m_sAkte.von = String.Empty
            If m_sAkte.bis Is Nothing Then m_sAkte.bis = String.Empty

            Return m_sAkte
        End Get
        Set(ByVal Value As clsFilterItem(Of String))
            m_sAkte = Value
        End Set
    End Property

    Public ReadOnly Property iAktenValue() As clsFilterItem(Of Integer)
        Get
            'so kann man im LosFinder ein Number-Feld zur Auswahl anbieten
            'damit würde sich die Konversion darin erledigen
            If m_iAkte.von = 0 And m_iAkte.bis = 0 Then
                ' The lower bound comes from von alone. The upper bound comes from bis, or from
                ' von when bis is empty, plus a suffix. Example: if AkteToVal gives 1200 and
                ' g_bSQLAkten is True with bAltL False, the range is 1200 to 1299.
                m_iAkte.von = AkteToVal(sAkteNr.von)
                Dim iSfx As Integer = 0

                ' With bAltL set, the suffix stays 0, so the upper bound is exactly the converted
                ' bis or von.
                If Not _bAltL Then
                    iSfx = If(g_bSQLAkten, 99, 9)
                End If
                If sAkteNr.bis.Length = 0 Then
                    m_iAkte.bis = AkteToVal(sAkteNr.von) + iSfx
                Else
                    m_iAkte.bis = AkteToVal(sAkteNr.bis) + iSfx
                End If
            End If

            Return m_iAkte
        End Get
    End Property

    Public Property bAltL() As Boolean
        Get
            Return _bAltL
        End Get
        Set(ByVal Value As Boolean)
            _bAltL = Value
        End Set
    End Property

    Public Property dtDatum() As clsFilterItem(Of Date)
        Get
            Return m_dtDatum
        End Get
        Set(ByVal Value As clsFilterItem(Of Date))
            m_dtDatum = Value
        End Set
    End Property

    Public Property eKostenart() As eKostenArt
        Get
            Return m_eKostenart
        End Get
        Set(ByVal value As eKostenArt)
            m_eKostenart = value
        End Set
    End Property

    Public Property eKostenUnterart() As eKostenUnterart
        Get
            Return m_eKostenunterart
        End Get
        Set(ByVal Value As eKostenUnterart)
            m_eKostenunterart = Value
        End Set
    End Property

    Public Property eAbgerechnete() As CheckState
        Get
            Return m_eAbgerechnete
        End Get
        Set(ByVal Value As CheckState)
            m_eAbgerechnete = Value
        End Set
    End Property

    ''' <summary>
    ''' Shows the same field as eAbgerechnete as a three-way value: Checked maps to yes, Unchecked
    ''' to no and Indeterminate to both. Setting either property changes both.
    ''' </summary>
    Public Property Abgerechnet() As eYesNoBoth
        Get
            Select Case m_eAbgerechnete
                Case CheckState.Checked
                    Return eYesNoBoth.yes
                Case CheckState.Unchecked
                    Return eYesNoBoth.no
                Case CheckState.Indeterminate
                    Return eYesNoBoth.both
            End Select
        End Get
        Set(ByVal value As eYesNoBoth)
            Select Case value
                Case eYesNoBoth.yes
                    m_eAbgerechnete = CheckState.Checked
                Case eYesNoBoth.no
                    m_eAbgerechnete = CheckState.Unchecked
                Case eYesNoBoth.both
                    m_eAbgerechnete = CheckState.Indeterminate
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Mirrors eAbrechenbare through the same CheckState-to-eYesNoBoth mapping, over the shared
    ''' field m_eAbrechenbare.
    ''' </summary>
    Public Property Abrechenbar() As eYesNoBoth
        Get
            Select Case m_eAbrechenbare
                Case CheckState.Checked
                    Return eYesNoBoth.yes
                Case CheckState.Unchecked
                    Return eYesNoBoth.no
                Case CheckState.Indeterminate
                    Return eYesNoBoth.both
            End Select
        End Get
        Set(ByVal value As eYesNoBoth)
            Select Case value
                Case eYesNoBoth.yes
                    m_eAbrechenbare = CheckState.Checked
                Case eYesNoBoth.no
                    m_eAbrechenbare = CheckState.Unchecked
                Case eYesNoBoth.both
                    m_eAbrechenbare = CheckState.Indeterminate
            End Select
        End Set
    End Property

    Public Property Rechnungsnummer() As String
        Get
            Return _Rechnungsnummer
        End Get
        Set(ByVal Value As String)
            _Rechnungsnummer = Value
        End Set
    End Property


    Public Property AutoZHLicence() As Boolean
        Get
            Return _AutoZHLicence
        End Get
        Set(ByVal Value As Boolean)
            _AutoZHLicence = Value
        End Set
    End Property

    Public Property eAbrechenbare() As CheckState
        Get
            Return m_eAbrechenbare
        End Get
        Set(ByVal Value As CheckState)
            m_eAbrechenbare = Value
        End Set
    End Property

    Public Property bAbgelegteAkten() As Boolean
        Get
            Return m_bAbgelegte
        End Get
        Set(ByVal Value As Boolean)
            m_bAbgelegte = Value
        End Set
    End Property

    Public Property bNurArchivierte() As Boolean
        Get
            Return m_bNurArchivierte
        End Get
        Set(ByVal Value As Boolean)
            m_bNurArchivierte = Value
        End Set
    End Property


    Public Property bNichtAktenBezogene() As Boolean
        Get
            Return m_bNichtAktenBezogene
        End Get
        Set(ByVal Value As Boolean)
            m_bNichtAktenBezogene = Value
        End Set
    End Property

    Public Property bReadOnly() As Boolean
        Get
            Return m_bReadOnly
        End Get
        Set(ByVal Value As Boolean)
            m_bReadOnly = Value
        End Set
    End Property

    ''' <summary>List erzuegen, je nach dem ob Sb oder Referat</summary>
    ''' <param name="LstType"> mit string oder integer wird bestimmt was rüchgegeben wird</param>
    ''' <param name="Items">Elemente, welche aufgelistet werden sollen</param>
    ''' <returns>Eine List(Of String) bzw. List(Of Integer)</returns>
    ''' <remarks>wird die list leer zurückgeben wird Nothing zurück gegeben.</remarks>
    Public Function FillList(ByVal LstType As System.Type, ByRef Items As ComboBox.ObjectCollection)

        Dim lstSB As List(Of String) = Nothing
        Dim lstRefs As List(Of Integer) = Nothing
        Dim sCheckedFromCombo As String = String.Empty

        If LstType Is GetType(String) Then
            lstSB = New List(Of String)
        ElseIf LstType Is GetType(Integer) Then
            lstRefs = New List(Of Integer)
        End If

        ' Every entry in Items is cast to XPComfoItem, so the collection may contain only that
        ' type.
        For Each item As XPComfoItem In Items
            If item.Checked Then
                'If you select it by hand but not check it , it will not be take into the List
                If item.Text.StartsWith("Alle") Then Exit For
                If item.Text.Contains(vbTab) Then
                    ' Keeps the text before the first tab, without trailing blanks. For example,
                    ' "AB   " followed by a tab and "Text" gives "AB".
                    sCheckedFromCombo = item.Text.Substring(0, item.Text.IndexOf(ControlChars.Tab)).TrimEnd()
                Else
                    sCheckedFromCombo = item.Text
                End If


                If lstSB IsNot Nothing Then

                    lstSB.Add(sCheckedFromCombo)
                ElseIf lstRefs IsNot Nothing Then

                    ' Integer.Parse throws if the text before the tab is not a whole number.
                    lstRefs.Add(Integer.Parse(sCheckedFromCombo))
                End If

            End If
        Next

        If lstSB IsNot Nothing AndAlso lstSB.Count > 0 Then
            Return lstSB
        ElseIf lstRefs IsNot Nothing AndAlso lstRefs.Count > 0 Then
            Return lstRefs
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' List of all SBs whose Kosten shall be selected in Kosten.View
    ''' </summary>
    ''' <value>List (of String)</value>
    ''' <returns>List (of String)</returns>
    ''' <remarks>if the List is empty (I do not know if it can be, I think if there is one SB, the List will contain it, if a referent is selected, the List will be empty) then the Diktatzeichen passed on Kosten.View (if applicable) will select all entries</remarks>
    Public Property lstSB() As List(Of String)
        Get

            ' Returns the stored reference, so changes a caller makes to the list also change this
            ' filter.
            Return Me._lstSB
        End Get
        Set(ByVal Value As List(Of String))

            Me._lstSB = Value
        End Set
    End Property

    ''' <summary>
    ''' List of all referents whose Akten' Kosten shall be selected in Kosten.View
    ''' </summary>
    ''' <value>List (of Integer)</value>
    ''' <returns>List (of Integer)</returns>
    ''' <remarks>if the List is empty (I do not know if it can be, I think if there is one Referent, the List will contain it, if a SB is selected, the List will be empty) then the iDefaultReferat passed on Kosten.View (if applicable) will select all entries</remarks>
    Public Property lstRef() As List(Of Integer)
        Get
            Return Me._lstRef
        End Get
        Set(ByVal Value As List(Of Integer))
            Me._lstRef = Value
        End Set
    End Property
    ''' <summary>
    ''' Not read anywhere else in this class, and ToString does not include it.
    ''' </summary>
    Public Property lstStdSatz() As List(Of String)
        Get
            Return Me._lstStdSatz
        End Get
        Set(ByVal Value As List(Of String))
            Me._lstStdSatz = Value
        End Set
    End Property
    Public Property lstBemerkung() As List(Of String)
        Get
            Return Me._lstBemerkung
        End Get
        Set(ByVal Value As List(Of String))

            Me._lstBemerkung = Value
        End Set
    End Property

    Public Property sDiktatzeichen() As String
        Get
            Return m_sDZ
        End Get
        Set(ByVal Value As String)
            m_sDZ = Value
        End Set
    End Property


#Region "ADDONS already made settings for the KostenRegistry to open with"
    Public Property sNameAusKBZ() As String
        Get
            Return m_sNameAusKBZ
        End Get
        Set(ByVal Value As String)
            m_sNameAusKBZ = Value
        End Set
    End Property

    Public Property iMandantAdrNr() As Integer
        Get
            Return m_iMdAdrNr
        End Get
        Set(ByVal Value As Integer)
            m_iMdAdrNr = Value
        End Set
    End Property

    Public Property iRundungsMinuten() As Integer
        Get
            Return m_iRundungsMinuten

        End Get
        Set(ByVal value As Integer)
            m_iRundungsMinuten = value
        End Set
    End Property

    Public Property ValueType() As eValuesType
        Get
            Return m_eValueType
        End Get
        Set(ByVal value As eValuesType)
            m_eValueType = value
        End Set
    End Property
#End Region

End Class

''' <summary>
''' A plain pair of bounds with no check that von is at most bis. Before assignment, the bounds hold
''' the type's default: Nothing for String and 0 for Integer.
''' </summary>
Public NotInheritable Class clsFilterItem(Of T)
    Private _von As T
    Public Property von() As T
        Get
            Return _von
        End Get
        Set(ByVal Value As T)
            _von = Value
        End Set
    End Property

    Private _bis As T
    Public Property bis() As T
        Get
            Return _bis
        End Get
        Set(ByVal Value As T)
            _bis = Value
        End Set
    End Property

End Class
End Namespace
