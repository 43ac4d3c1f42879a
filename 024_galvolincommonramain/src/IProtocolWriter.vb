''' <summary>
''' Generic contract that writes one entry of the type argument per call.
''' </summary>
Public Interface IProtocolWriter(Of T)
	Sub Write(entry As T)
End Interface
