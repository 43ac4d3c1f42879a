Namespace common.ramain
''' <summary>Record numbers of the office data (RADat) read by name.</summary>
Public Enum Datenpfad As Integer
    ''' <summary>Parameter 23: the office data (e.g. "Ra-Demonstration" in the demo).</summary>
    Kanzleidaten = 23
End Enum

Public Enum RADATEINSTELLUNG As Integer
    ''' <summary>Parameter 283: the version entry with the feature switches ("#nnnnn").</summary>
    lDatenart = 283
End Enum

Public Enum RAPdsFelder As Integer
    ''' <summary>Record number not known from the code; 0 reads as "" (no conversion marker).</summary>
    ADATLetzteConv = 0
End Enum

Public Enum RelativeDatafile As Integer
    ''' <summary>Parameter 283: the version entry (e.g. a test marker such as "MK713t").</summary>
    VersionGUID = 283
End Enum

Public Enum RAFILE_EXIST As Integer
    ''' <summary>RARuntime.RAFileExist gives CInt of a Boolean: 0 when the file is missing, -1 when it exists.</summary>
    RA_FILE_NOT_EXIST = 0
    RA_FILE_EXIST = -1
End Enum

Public Module RAStringKonstanten
    ''' <summary>Separator between the parameters of a program's command line: a space, the runtime's default fragment separator.</summary>
    Public Const RASTRING_TRENNER As Integer = 32
    ''' <summary>Code that follows the address number at the start of an address line ("4711*...").</summary>
    Public Const gsAsciiAttribut As String = "*"
End Module
End Namespace
