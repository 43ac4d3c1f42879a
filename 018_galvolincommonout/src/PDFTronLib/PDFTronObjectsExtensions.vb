' Walks every element of a PDFTron document read-only, page by page, descending into form
' XObjects, and hands each non-form element to a caller-supplied inspector. The inspector's ByRef
' cancel flag is passed through every level of recursion, so setting it stops the whole walk, not
' just the current page or form.
Namespace PDFTronLib
''' <summary>
''' Hilfsroutinen zum lesenden Durchlaufen der Elemente eines PDFTron-Dokuments.
''' </summary>
Friend Module PDFTronObjectsExtensions

    ''' <summary>
    ''' Returns whatever the last processed page produced. A later page with no elements resets the
    ''' result to the default of TResult, for example Nothing for a reference type.
    ''' </summary>
    Public Function ReadOnlyLoopThrough(Of TResult)(ByVal _pdfDoc As pdftron.PDF.PDFDoc, ByVal elementInspector As ElementInspectorDelegate(Of TResult), ByVal objParam As Object) As TResult
        Dim result As TResult = Nothing
        Dim stopLooping As Boolean = False
        Using reader As New pdftron.PDF.ElementReader()
            Using iter As pdftron.PDF.PageIterator = _pdfDoc.GetPageIterator()
                While iter.HasNext()
                    Dim page As pdftron.PDF.Page = iter.Current()
                    reader.Begin(page)
                    Try
                        result = ReadOnlyLoopThrough(Of TResult)(reader, elementInspector, stopLooping, objParam)
                    Finally
                        ' End sits in Finally, so the reader leaves the page even when the
                        ' inspector throws.
                        reader.End()
                    End Try
                    If stopLooping Then
                        Exit While
                    End If
                    iter.Next()
                End While
            End Using
        End Using
        Return result
    End Function

    Private Function ReadOnlyLoopThrough(Of TResult)(ByVal reader As pdftron.PDF.ElementReader, ByVal elementInspector As ElementInspectorDelegate(Of TResult), ByRef stopLooping As Boolean, ByVal objParam As Object) As TResult
        Dim element As pdftron.PDF.Element = reader.Next()
        Dim result As TResult = Nothing
        While element IsNot Nothing
            Dim elementType As pdftron.PDF.Element.Type = element.GetType()
            ' Form XObjects are entered with FormBegin and walked recursively; their last result
            ' replaces the current one.
            If elementType = pdftron.PDF.Element.Type.e_form Then
                reader.FormBegin()
                Try
                    result = ReadOnlyLoopThrough(Of TResult)(reader, elementInspector, stopLooping, objParam)
                Finally
                    reader.End()
                End Try
            Else
                result = elementInspector.Invoke(element, objParam, stopLooping)
            End If
            If stopLooping Then
                Exit While
            End If
            element = reader.Next()
        End While
        Return result
    End Function

    Public Delegate Function ElementInspectorDelegate(Of TResult)(ByVal element As pdftron.PDF.Element, ByVal objParam As Object, ByRef cancel As Boolean) As TResult

End Module
End Namespace
