''' <summary>
''' Not derived from EventArgs. Attachments has no initial value, so it can be Nothing.
''' </summary>
Public Class ExtractedFilesEventArgs

  ''' <summary>
  ''' Der Name der eigentlichen Datei.
  ''' </summary>
  ''' <remarks></remarks>
  Public Property MainFile As String

  ''' <summary>
  ''' Namen der Dateien, die nicht der Direktbezug zur eigentlichen Datei haben.
  ''' </summary>
  ''' <remarks></remarks>
  Public Property Attachments As ICollection(Of String)

End Class
