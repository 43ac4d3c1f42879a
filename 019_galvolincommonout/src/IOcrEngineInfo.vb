''' <summary>
''' Exposes an OCR engine's name, version, status, settings and a settable mayBeUsedOnAP flag.
''' </summary>
Public Interface IOcrEngineInfo

  ReadOnly Property EngineName As String
  ReadOnly Property Version As String
  ReadOnly Property Status As Boolean

  ReadOnly Property Settings As IEnumerable(Of OcrEngineSetting)

Property mayBeUsedOnAP As Boolean

End Interface
