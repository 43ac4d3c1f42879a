Namespace common.ramain
''' <summary>
'''Welche Zip-Library soll verwendet werden?
''' </summary>
Public Enum ZipLibrary
    ''' <summary>
    ''' SevenZip is 0, the value of an unset field.
    ''' </summary>
    SevenZip
    SharpZip
    Xceed
End Enum

End Namespace
