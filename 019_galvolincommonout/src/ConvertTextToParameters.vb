' Carries the input file, destination file and stream type as a data contract; unknown serialized
' members are kept in ExtensionData.
Imports System.Runtime.Serialization

<Serializable>
<DataContract>
Public Class ConvertTextToParameters

  Implements IExtensibleDataObject

  Public Property ExtensionData As ExtensionDataObject Implements IExtensibleDataObject.ExtensionData

  <DataMember>
  Public Property sInputFileName As String
  <DataMember>
  Public Property sDestFile As String
  <DataMember>
  Public Property StreamType As Integer

End Class
