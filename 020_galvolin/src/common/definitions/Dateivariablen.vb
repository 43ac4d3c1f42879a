Namespace common.definitions
''' <summary>Record numbers of the office data (RADat) for the file settings.</summary>
Public Enum Dateivariablen As Integer
    ''' <summary>Record number not known from the code; 0 reads as "" (no "debug" switch).</summary>
    RaInit = 0
End Enum
End Namespace
