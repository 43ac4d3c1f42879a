''' <summary>
''' Indexes of RARuntime.RADat that the word processing reads: 199 holds the key the customer
''' number is made from (RAErzeuge_KdNr), 134 the licensed modules, 644 the feature monikers.
''' </summary>
Public Class RADatIndex
    Public Const BenaKeyNr As Integer = 199
    Public Const LizenzModule As Integer = 134
    Public Const MonikerRabWorkflow As Integer = 644
End Class

''' <summary>
''' Letters looked for in a RADat value: W (workflow with e-file 2), K (RA Essentials licence).
''' </summary>
Public Class RADatRLC
    Public Const W As String = "W"
    Public Const K As String = "K"
End Class

''' <summary>
''' Result of RARuntime.RAFileExist, the Boolean of FileExist as Integer.
''' </summary>
Public Enum FileExistResult As Integer
    [False] = 0
    [True] = -1
End Enum
