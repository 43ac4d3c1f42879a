Namespace common.ramain
''' <summary>
''' Welchee Verschlüsselung soll für die Zip-Datei verwendet werden?
''' </summary>
Public Enum ZipEncryptionMethod
    ''' <summary>
    ''' Späterer Entschlüsselungsprogramme können diese ZIP-Datei ohne Probleme bearbeiten.
    ''' </summary>
    Compatible = &H1

    ''' <summary>
    ''' Späterer Entschlüsselungsprogramme können diese ZIP-Datei ebenfalls bearbeiten.
    ''' </summary>
    WinZipAes = &H2
End Enum
End Namespace
