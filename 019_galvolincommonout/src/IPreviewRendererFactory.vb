Imports galvolin.common.ramain

''' <summary>
''' One factory serves every FileType that SupportedTypes lists.
''' </summary>
Public Interface IPreviewRendererFactory

''' <summary>
''' all types which are can be handled by the renderers of this factory
''' </summary>
Function SupportedTypes() As FileType()

  Function GetInstance() As IPreviewRenderer

End Interface
