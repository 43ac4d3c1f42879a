Imports galvolin.common.ramain

'''''Parent : Application
'''''Klasse: WDMMaskenClass
Public Class WDMMaskenClass
    Implements IWDMMaske
    '{  Attribut-Deklarationen
    ''        Diese Klasse entspricht der Tabelle rtesttab in SELVOLIODS
    ''        Sie wird aufgerufen, wenn Daten aus dem WDM geladen werden
    '
    Private mlMaskenId As Integer
    Private msMaskenGUID As String
    Private msName As String
    Private msBeschreibung As String
    Private mlPoolID As Integer
    Private msPoolGUID As String
    Private mlReferat As Integer
    Private mbIsText As Boolean
    Private mlStatus As eMSKSTATUS
    Private msPublisher As String
    Private mLastChanged As Object
    Private mlBenutzerNr As Integer
    '
    '''''Neue Eigenschaft MaskenId () As Integer
    '''''Gibt die Temp-ID eines Wdms zurück         /    Let: Temp-ID setzen
    '''''Datentyp    : Integer
    '''''Zugriff     : Public

    Public Property MaskenId() As Integer Implements IWDMMaske.MaskenId
        Get
            Return mlMaskenId
        End Get
        Set(vNewValue As Integer)
            mlMaskenId = vNewValue
        End Set
    End Property

    ''' <summary>
    ''' GUIDs are stored in upper case, so the stored form does not depend on the casing passed
    ''' in.
    ''' </summary>
    Public Property MaskenGUID() As String Implements IWDMMaske.MaskenGUID
        Get
            Return msMaskenGUID
        End Get
        Set(ByVal vNewValue As String)
            msMaskenGUID = UCase(vNewValue)
        End Set
    End Property
    '
    '''''Neue Eigenschaft Name () As String
    '''''Gibt den Namen des Wdm zurück     /    Let: Wdm-Namen setzen
    '''''Datentyp    : String
    '''''Zugriff     : Public   

    Public Property Name() As String Implements IWDMMaske.Name
        Get
            Name = msName
        End Get
        Set(ByVal vNewValue As String)
            msName = vNewValue
        End Set
    End Property
    '
    '''''Neue Eigenschaft Beschreibung () As String
    '''''Gibt die Beschreibung des Wdm zurück     /    Let: Beschreibung setzen
    '''''Datentyp    : String
    '''''Zugriff     : Public    

    Public Property Beschreibung() As String Implements IWDMMaske.Beschreibung
        Get
            Beschreibung = msBeschreibung
        End Get
        Set(vNewValue As String)
            msBeschreibung = vNewValue
        End Set
    End Property
    '
    '''''Neue Eigenschaft PoolId () As Integer
    '''''Gibt die Temp-ID d. Pools in dem der Wdm liegt zurück  /    Let: Temp-ID setzen
    '''''Datentyp    : Integer
    '''''Zugriff     : Public  
    Public Property PoolId() As Integer Implements IWDMMaske.PoolId
        Get
            Return mlPoolID
        End Get
        Set(ByVal vNewValue As Integer)
            mlPoolID = vNewValue
        End Set
    End Property
    '
    '''''Neue Eigenschaft PoolGUID () As String
    '''''Gibt die GUID d. Pools in dem der Wdm liegt zurück  /    Let: GUID setzen
    '''''Datentyp    : String
    '''''Zugriff     : Public   

    Public Property PoolGUID() As String
        Get
            PoolGUID = msPoolGUID
        End Get
        Set(ByVal vNewValue As String)
            ' Upper-cased like MaskenGUID, so pool GUIDs are kept in the same form.
            msPoolGUID = UCase(vNewValue)
        End Set
    End Property

    Public Property Referat() As Integer Implements IWDMMaske.Referat
        Get
            Referat = mlReferat
        End Get
        Set(ByVal lReferat As Integer)
            mlReferat = lReferat
        End Set
    End Property

    Public Property IsText() As Boolean Implements IWDMMaske.IsText
        Get
            IsText = mbIsText
        End Get
        Set(ByVal bIsText As Boolean)
            mbIsText = bIsText
        End Set
    End Property
    '
    '''''Neue Eigenschaft Status () As String
    '''''Gibt den Status des Wdm zurück     /    Let: Status setzen
    '''''Datentyp    : String
    '''''Zugriff     : Public   
    <Flags>
    Public Enum eMSKSTATUS
        '{ bitweise verknüpf bar (Bin1_1Ndig) : in VB kein Prob mit unveränderbar
        MSKSTAT_WRITEPROTECT = 1  'Schreib bzw = 1 Geschützt
        MSKSTAT_EURO = 2
        '} bitweise verknüpf bar (Bin1_1Ndig)
    End Enum

    ''' <summary>
    ''' Holds any combination of eMSKSTATUS flags. Nothing checks which bits are set.
    ''' </summary>
    Public Property Status() As eMSKSTATUS Implements IWDMMaske.Status
        Get
            Return mlStatus
        End Get
        Set(ByVal vNewValue As eMSKSTATUS)
            mlStatus = vNewValue
        End Set
    End Property

    Public Property Publisher() As String Implements IWDMMaske.Publisher
        Get
            Return msPublisher
        End Get
        Set(ByVal vNewValue As String)
            msPublisher = vNewValue
        End Set
    End Property
    '
    '''''Neue Eigenschaft LastChanged () As Date
    '''''Zeigt das Änderungsdatum des Wdm an   /    Let: Änderungsdatum setzen
    '''''Datentyp    : Date
    '''''Zugriff     : Public

    Public Property LastChanged() As Object Implements IWDMMaske.LastChanged
        Get
            Return mLastChanged
        End Get
        Set(ByVal vNewValue As Object)
            mLastChanged = vNewValue
        End Set
    End Property
    '
    '''''Neue Eigenschaft BenutzerNr () As Integer
    '''''Gibt die BN-Nummer des Wdm zurück     /    Let: BN-Nummer setzen
    '''''Datentyp    : Integer
    '''''Zugriff     : Public

    Public Property BenutzerNr() As Integer
        Get
            Return mlBenutzerNr
        End Get
        Set(ByVal lBenutzerNr As Integer)
            mlBenutzerNr = lBenutzerNr
        End Set
    End Property

    ''' <summary>
    ''' Distinct from wdm.MaskenText(MaskenId), which the template lookups below read.
    ''' </summary>
    Friend Property MaskenText As String Implements IWDMMaske.MaskenText

    ''''' <summary>
    ''''' Hier werden alle Variablen geholt, die in der Maske als Template vorhanden sind (Datenquelle: Maske)
    ''''' Vorsicht: Die Variablen müssen also nicht zum Pool hinzugefügt sein
    ''''' </summary>
    Friend Function GetAllVariableNamesFromTemplate(ByVal wdm As WDMClass) As IEnumerable(Of String)

        If IsText Then
            Return DBTemplate._GetVariablesFromMask(wdm.MaskenText(MaskenId))
        Else

            Dim old As Selvolio.Designer.OldFormLoader.OldForm = New Selvolio.Designer.OldFormLoader.OldForm()
            old.Load(wdm.MaskenText(MaskenId).RAToInteger(0), wdm.ProgMode2Kennzeichen, False, PoolId, MaskenId)

            ' Copied to an array, so callers get a fixed list rather than a view on the loaded
            ' form.
            Return old.AllVariablesNames.ToArray
        End If
    End Function

    ''' <summary>
    ''' The interface members delegate to the Friend methods, so internal callers and interface
    ''' callers share one implementation.
    ''' </summary>
    Private Function IWDMMaske_GetAllVariableNamesFromTemplate(ByVal wdm As WDMClass) As IEnumerable(Of String) Implements IWDMMaske.GetAllVariableNamesFromTemplate
        Return GetAllVariableNamesFromTemplate(wdm)
    End Function

    ''' <summary>
    ''' Hier werden alle Variablen geholt, die wirklich in der Maske 'benutzt' sind (Datenquelle: Pool)
    ''' </summary>
    Friend Function GetAllVariableNames(ByVal wdm As WDMClass) As IEnumerable(Of String)
        ' Begin and End must stay paired. End runs in Finally, so it runs even when the query
        ' throws.
        wdm.BeginIsVarInMaskeCheck()
        Try
            ' Matches "<id>" inside each per-pool entry. MaskenId 7 matches "<7>" but not
            ' "<17>" because of the brackets.
            Dim m_Masken = From item As KeyValuePair(Of String, String) In wdm._VarNameUsedPerPoolDictionary _
                           Where item.Value.Contains(String.Format("<{0}>", MaskenId)) Select item.Key
            ' ToArray runs the query before EndIsVarInMaskeCheck. A deferred query would run
            ' only after the check had ended.
            Return m_Masken.ToArray
        Finally
            wdm.EndIsVarInMaskeCheck()
        End Try
    End Function

    ''' <summary>
    ''' Same delegation as for the template lookup above.
    ''' </summary>
    Private Function IWDMMaske_GetAllVariableNames(ByVal wdm As WDMClass) As IEnumerable(Of String) Implements IWDMMaske.GetAllVariableNames
        Return GetAllVariableNames(wdm)
    End Function

End Class
