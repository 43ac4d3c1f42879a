Imports System.Runtime.InteropServices

''' <summary>
''' Kanal, über welchen ein Dokument verschickt (gesendet oder geschrieben)
''' wurde.
''' </summary>
<ComVisible(True)>
Public Enum DocumentChannel
    ''' <summary>
    ''' Zero means no channel was recorded; OR-ing it into a combined value changes nothing.
    ''' </summary>
    None = 0
    ''' <summary>
    ''' Email
    ''' </summary>
    EMail = 1
    ''' <summary>
    ''' E-Brief
    ''' </summary>
    ELetter = 2
    ''' <summary>
    ''' E-Brief decrypted
    ''' </summary>
    ELetterDecrypted = 32
    ''' <summary>
    ''' Webspace
    ''' </summary>
    WebFile = 4
    ''' <summary>
    ''' Printed
    ''' </summary>
    Printer = 8
    ''' <summary>
    ''' Copied to (not using other channels)
    ''' </summary>
    Other = 16
    ''' <summary>
    ''' Each value must be its own unused power of two. Values are listed out of numeric order,
    ''' so the next free bit is 2048.
    ''' </summary>
    GoApp = 64
    ' German names 012 (selvolio.zv) uses for the same channels.
    EBrief = ELetter
    EBriefDechiffriert = ELetterDecrypted
    WebAkte = WebFile
    Drucker = Printer
    GoMandantApp = GoApp
    GO = GoApp
    ''' <summary>
    ''' No channel determined yet (the start value before a send returns one).
    ''' </summary>
    Unresolved = None
    ' Channels 012's SendManager hands to SendFile besides those above (free bits).
    EPost = 128
    Bea = 256
    EWebport = 512
    RichText = 1024
End Enum
