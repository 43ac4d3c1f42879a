Imports galvolin.common.contracts

''' <summary>
''' Friend, so this merge contract is visible only inside this assembly; DocumentInfo supplies the
''' document properties of the merged output.
''' </summary>
Friend Interface IPDFDocumentsMerge
  Property Documents As IEnumerable(Of IMergeDocument)
  Property EmbedFonts As Boolean
  Property IncludeItemsBookmarks As Boolean
  Property OptimizeFonts As Boolean
  Property OptimizeRemoveNamedDests As Boolean
  Property OptimizeStreamCompression As Boolean
  Property PDFSpecification As PDFSpecification

  Event ProgressChanged As ProgressChangedEventHandler
  Function Merge(OutputPDFFile As String) As Boolean

  ''' <summary>
  ''' Diese Eigenschaft legt fest, ob das einblenden von Bookmarks unterdrückt werden soll
  ''' </summary>
  ''' <value></value>
  ''' <remarks></remarks>
  Property ViewerOption_BookmarkVisible As Boolean


  ''' <summary>
  ''' Gets or sets document info of merged PDF.
  ''' </summary>
  Property DocumentInfo As IDocumentInfo
End Interface
