''' <summary>
''' Values rise with importance, so members can be compared with &lt; and &gt;.
''' </summary>
Public Enum Importance
    Low = 0
    Normal = 1
    High = 2
End Enum

Public Enum StreamType

    ''' <summary>
    ''' Portable Document Format
    ''' MIME:application/pdf
    ''' </summary>
    PDF = &H200

    ''' <summary>
    ''' Hypertextmarkup Language
    ''' MIME:text/html
    ''' </summary>
    HTML = &H4

    ''' <summary>
    ''' Microsoft Word Document
    ''' MIME:application/msword
    ''' Dateiendung: *.doc
    ''' </summary>
    DOC = &H40

    ''' <summary>
    ''' Microsoft Word OpenXML Document
    ''' MIME:application/vnd.openxmlformats-officedocument.wordprocessingml.document
    ''' Dateiendung: *.docx
    ''' </summary>
    DOCX = &H400

    ''' <summary>
    ''' Ausgabetyp: Reiner Text im Ansi-Format
    ''' Gesetzt bei IDocument.PopupViewer: Der Inhalt des 
    ''' Frame-Streams an den StreamViewer übergeben werden.        
    ''' MIME: text/plain
    ''' </summary>
    PlainAnsiText = 1
    Text = PlainAnsiText
    txt = PlainAnsiText

    ''' <summary>
    ''' Rich Text Format 
    ''' MIME:application/rtf
    ''' </summary>
    RTF = 8

    ''' <summary>
    ''' &amp;HFFFFFFFF is the Integer -1, so every bit is set and a bitwise test matches all
    ''' other members, each of which is a single bit.
    ''' </summary>
    MetaFiles = &HFFFFFFFF




End Enum
