''' <summary>Enthält Eigenschaften, die direkt im Adobe Acrobat 
''' über "Dokumenteneigenschaften" angezeigt oder geändert werden können.</summary>
Public Interface IDocumentInfo
  ''' <summary>
  ''' These five values correspond to the Author, Creator, Keywords, Subject and Title entries of
  ''' the PDF document information dictionary.
  ''' </summary>
  Property Author() As String
  Property Creator() As String
  Property KeyWords() As String
  Property Subject() As String
  Property Title() As String

End Interface
