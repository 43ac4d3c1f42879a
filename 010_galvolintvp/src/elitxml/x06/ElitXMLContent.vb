Namespace elitxml.x06
    ''' <summary>The content of an ELIT document: its attachments (allegati).</summary>
    Partial Public Class ElitXMLContent
        Public ReadOnly Property AllegatoCollection As New List(Of Base_DocumentRE)
    End Class

    ''' <summary>An attachment of an ELIT document.</summary>
    Public Class Base_DocumentRE
    End Class

    ''' <summary>The sub-class data of an ELIT document.</summary>
    Public Class ElitXMLClasseSub
    End Class
End Namespace
