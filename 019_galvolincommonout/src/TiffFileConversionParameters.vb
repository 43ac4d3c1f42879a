Imports System.Runtime.Serialization

''' <summary>
''' Diese Klasse muss serialisierbar sein, da das übergeben an den out-prozess per IPC-Request
''' über XML passiert
''' </summary>
<DataContract>
Public Class TiffFileConversionParameters
	Implements IExtensibleDataObject


	''' <summary>
	''' Gibt an, dass die Seiten-Orientation eines Dokuments in Querformat dargestellt werden soll,
	''' wenn es in das TIFF-Format konvertiert werden soll und dort mehrere Seiten vorhanden sind.
	''' In dem Fall wird in jeder Seite die Ausrichtung geprüft, und der Default-Seitenwert auf die
	''' orientation umgesetzt, welche mehrfach vorkommt
	''' </summary>
	''' <value></value>
	<DataMember>
	Public Property DefaultPageLandscape As Boolean

	''' <summary>
	''' Only properties marked DataMember belong to the contract; an unmarked property is not
	''' transferred.
	''' </summary>
	<DataMember>
	Public Property DestinationFilePath As String
	<DataMember>
	Public Property SourceFilePath As String

	<DataMember>
	Public Property Resolution As Single

	<DataMember>
	Public Property CompressionType As Integer

	''' <summary>
	''' Bei der Konvertierung eines Textdokuments / Maildokuments / HTMLDokuments etc. sollen keine
	''' externen Converter verwendet werden.
	''' </summary>
	''' <value></value>
	''' <remarks></remarks>
	<DataMember>
	Public Property DoNotUseExternalConvertersIfPossible As Boolean

	''' <summary>
	''' Ein Datum, welches eingesetzt werden soll, an der Stelle, wo ein Seitenumbruch ist, der durch
	''' ein reines Kontolkästchen vom Parser erkannt wird.
	''' </summary>
	<DataMember>
	Public Property DateReplacementForWordDocuments As String

	''' <summary>
	''' erweiterte Parametersammlung
	''' </summary>
	''' <value></value>
	<DataMember>
	Public Property ExtendedParameterDictionary As New SerializableDictionary(Of String, String)

	''' <summary>
	''' Keeps members this class doesn't know when newer data is read and written back.
	''' DataContractSerializer runs no initializers, so ExtendedParameterDictionary is Nothing
	''' after deserializing data that lacks it.
	''' </summary>
	Public Property ExtensionData As ExtensionDataObject Implements IExtensibleDataObject.ExtensionData


End Class
