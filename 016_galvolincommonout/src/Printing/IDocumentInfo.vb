' Reports a document's page count and each page's size in points.
Imports System.Drawing

Namespace Printing

    Public Interface IDocumentInfo

        Function CountPages() As Integer

        Function GetPageSizeInPoints(page As Integer) As SizeF

    End Interface

End Namespace
