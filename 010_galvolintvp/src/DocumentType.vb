''' <summary>
''' Numbers the document kinds from 1, so the default value 0 matches no member.
''' </summary>
Public Enum DocumentType
    EGVP = 1
    EAkte = 2
    EAkte3 = 3
End Enum
