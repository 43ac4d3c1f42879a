' Maps a ZvAktennummer to its file path and exposes the data path and storage location.
Imports selvolio.zv.Akten
Imports selvolio.zv.Core.ZvTypes

Namespace Foko.IO.File

Public Interface IZFileLocator

    Function GetZFilePath(zvAktennummer As ZvAktennummer) As String

    ReadOnly Property ZvDataPath As String

    ReadOnly Property Speicherort As ZvDatenSpeicherOrtEnum

End Interface
End Namespace
