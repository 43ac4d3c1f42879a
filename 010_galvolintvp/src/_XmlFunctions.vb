''' <summary>
''' Serialisierung und Deserialisierenden der XML-Facts
''' </summary>
Public Interface _XmlFunctions

    <Runtime.InteropServices.DispId(1)> Function xml_serialize(ByVal obj As Object) As String

    ''' <summary>
    ''' obj is ByRef, so the call may replace the caller's XJustiz_Daten reference, not only fill
    ''' the object.
    ''' </summary>
    <Runtime.InteropServices.DispId(2)> Function xml_deserialize(ByRef obj As XJustiz_Daten) As Integer
    ''' <summary>
    ''' Pfad und Dateiname der XML-Datei
    ''' </summary>
    <Runtime.InteropServices.DispId(2)> Property Path() As String
End Interface
