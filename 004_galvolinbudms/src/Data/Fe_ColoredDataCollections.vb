Namespace Data
''' <summary>
''' Datenclass FerienAppointmentMaskenColorCodes Kürzel + Bezeichnung
''' </summary>
Public Class FColoredDataCollection
    Inherits ColoredDataCollection(Of String, FColoredDataItem)
#Region "Konstruktor"
    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    Public Sub New(ByVal sMaskenPathname As String)
        MyBase.New(TDONOTLOADNOW.DoNotLoadNow)
        _sMaskenFile = sMaskenPathname
        reloadFile()
    End Sub
    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    Public Sub New()
        MyBase.New(TDONOTLOADNOW.DoNotLoadNow)
        _sMaskenFile = String.Empty
    End Sub
#End Region
#Region "Variables"

    Protected _sMaskenFile As String = String.Empty
#End Region
#Region "Methods"
    ''' <summary>
    ''' verwendet wenn die Maskendatei belastbar geladen werden soll; deaktiviert
    ''' FileWatcher und lädt Mappings neu
    ''' </summary>
    ''' <param name="sFilename"> Enth. die Masken zum Parsen und Konvertieren in Mapping-Objekte</param>
    ''' <remarks> initiiert/Aktiv. FileWatcher</remarks>
    Public Overridable Sub loadFromFile(ByVal sFilename As String)
        stopFileWatcher()
        _sMaskenFile = sFilename
        reloadFile()
    End Sub
    ''' <summary>
    ''' verwendet wenn die Maskendaten vorliegen; deaktiviert FileWatcher und lädt
    ''' Mappings neu
    ''' </summary>
    ''' <param name="sRawMaskenData"> Enth. die Masken zum Parsen und Konvertieren in Mapping-Objekte</param>
    Public Overridable Sub loadFromRawData(ByVal sRawMaskenData As String)
        stopFileWatcher()
        loadFrom(sRawMaskenData)
    End Sub
#End Region
#Region "Properties"
    Friend Overrides ReadOnly Property Filename() As String
        Get
            Return _sMaskenFile
        End Get
    End Property

#End Region
End Class
''' <summary>
''' Metadata-Klasse für Ferien in Termin Masken (C-C Masken). Attribute aProperty
''' 1-Farbe als FColorCode Element z.B &amp;HCD79A6 Trennzeichen-Komma.,2-de FarbCodeBeschreibung.
''' </summary>
Public Class FColoredDataItem
    Inherits ColoredDataItem(Of String)
#Region "constructor/destructor"
    Public Sub New()
    End Sub
    ''' <summary>
    ''' mit SyncKeyDefValue
    ''' </summary>
    ''' <param name="sKeyDefValue">die value wird zur DefaultValue des Rendering
    ''' verwendet. Reihe,AppGebiet,Kürzel bei FerienApp
    ''' - Masken</param>
    Public Sub New(ByVal sKeyDefValue As String)
        _sKeyDefaultValue = sKeyDefValue
    End Sub
#End Region
#Region "Properties"
    Protected _sKeyDefaultValue As String = String.Empty
    Friend Overrides ReadOnly Property KeyDefaultValue() As String
        Get
            Return _sKeyDefaultValue
        End Get
    End Property
#End Region
#Region "Methods"
    Protected Overrides Function ConvertString(ByVal value As String) As String
        Return value
    End Function
#End Region
End Class
End Namespace
