' Event argument classes that carry a DMSDocumentFields record to handlers. Query results add a
' QueryMatch flag set that says which criteria matched. Change notifications derive from
' CancelEventArgs, so a handler can set Cancel for the raiser to read.
Namespace Data
    Public Class DMSDocumentEventArgs
        Inherits EventArgs

        Private _Document As DMSDocumentFields

        Public ReadOnly Property Document() As DMSDocumentFields
            Get
                Return _Document
            End Get
        End Property

        Public Sub New(ByVal Doc As DMSDocumentFields)
            _Document = Doc
        End Sub

    End Class

    Public Class DMSDocumentQueryEventArgs
        Inherits DMSDocumentEventArgs

        ''' <summary>
        ''' Values are powers of two so they can be combined with Or. For example,
        ''' Fulltext_FileContents Or Schlagwort = 1 + 64 = 65 means both content and keyword
        ''' matched.
        ''' </summary>
        Public Enum QueryMatch As Integer
            None = 0
            Fulltext_FileContents = 1
            Fulltext_Sachbearbeiter = 2
            Fulltext_AbsenderEmpfaenger = 4
            Fulltext_Diktatzeichen = 8
            Fulltext_Filename = 16
            Rubrik = 32
            Schlagwort = 64
            Bemerkung = 128
            Date_From = 256
            Date_To = 512
        End Enum

        Public Match As QueryMatch

        Public Sub New(ByVal Doc As DMSDocumentFields, ByVal Match As QueryMatch)
            MyBase.New(Doc)
            Me.Match = Match
        End Sub

    End Class

    ''' <summary>
    ''' Inherits CancelEventArgs rather than DMSDocumentEventArgs to get Cancel, so it keeps its own
    ''' copy of the Document property.
    ''' </summary>
    Public Class DMSDocumentChangedEventArgs
        Inherits System.ComponentModel.CancelEventArgs
        Private _Document As DMSDocumentFields

        Public ReadOnly Property Document() As DMSDocumentFields
            Get
                Return _Document
            End Get
        End Property

        Public Sub New(ByVal Doc As DMSDocumentFields)
            _Document = Doc
        End Sub
    End Class
End Namespace
