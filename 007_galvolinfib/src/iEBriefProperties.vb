''' <summary>
''' Properties of an electronic letter: subject, body text, attachments and extra properties.
''' </summary>
Friend Interface IEBriefProperties

    Property Attachments() As List(Of String)
    Property Subject() As String
    Property EBriefText() As String
    Property ExtendedProperties() As List(Of String)

End Interface
