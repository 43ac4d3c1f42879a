Imports System.Runtime.Serialization

''' <summary>
''' Parameter zur Festlegung von  Zieldateiname und Eigenschaften für die Konvertierung und PDF-Erzeugung
''' </summary>
<DataContract()>
Public Class PDFFileConversionParameters
    Implements IExtensibleDataObject

    ''' <summary>
    ''' The dictionary exists after New. WCF deserialization does not run this constructor, so
    ''' after deserialization it holds only what the data provided.
    ''' </summary>
    Public Sub New()
        Me.ExtendedParameterDictionary = New SerializableDictionary(Of String, String)
    End Sub

    ''' <summary>
    ''' Standardmäßig Dokumente im Querformat
    ''' </summary>
    ''' <remarks>Nur für Exchange</remarks>
    <DataMember()>
    Public Property DefaultPageLandscape As Boolean


    ''' <summary>
    ''' Zieldateipfad
    ''' </summary>
    <DataMember()>
    Public Property DestinationFilePath As String

    ''' <summary>
    ''' Quelldateipfad
    ''' </summary>
    <DataMember()>
    Public Property SourceFilePath As String

    ''' <summary>
    ''' PDF Spezifikation (setzt nur der PDF Wrapper)
    ''' </summary>
    <DataMember()>
    Public Property PDFSpec As Integer

    ''' <summary>
    ''' Autor
    ''' </summary>
    <DataMember()>
    Public Property Author As String

    ''' <summary>
    ''' Ursprüngliche Anwendung
    ''' </summary>
    <DataMember()>
    Public Property Creator As String

    ''' <summary>
    ''' Schlüsselworte
    ''' </summary>
    <DataMember()>
    Public Property KeyWords As String

    ''' <summary>
    ''' Betreff
    ''' </summary>
    <DataMember()>
    Public Property Subject As String

    ''' <summary>
    ''' Titelzeile
    ''' </summary>
    <DataMember()>
    Public Property Title As String

    ''' <summary>
    ''' Das Datum in . aufgelöst erstellt ERSETZT den PLatzhalter MCSysDate oder wsp. internes Datum aus MS Word !?
    ''' </summary>
    <DataMember()>
    Public Property DateReplacementForWordDocuments As String


#Region "ExtendedParameterImplementation"

    ''' <summary>
    ''' Erweiterter Konvertierungsparameter
    ''' </summary>
    <DataMember()>
    Public Property ExtendedParameterDictionary As SerializableDictionary(Of String, String)

#End Region

    ''' <summary>
    ''' Keeps members unknown to this contract version, so they survive a deserialize and
    ''' serialize round trip.
    ''' </summary>
    Public Property ExtensionData As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
End Class
