''' <summary>
''' Indexes of RARuntime.RADat that the word processing reads: 199 holds the key the customer
''' number is made from (RAErzeuge_KdNr reads it as sDAT199), 644 the feature monikers (AufParameterAktiv
''' looks for "W" there too). The index of the licensed modules is not in the code that is here: 0,
''' which RADat reads as "", so the Essentials edition is taken from RAMAIN.INI alone.
''' </summary>
Public Class RADatIndex
    Public Const BenaKeyNr As Integer = 199
    Public Const LizenzModule As Integer = 0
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
''' Switches of AufParameterAktiv for printing and the e-file. Their parameter numbers are not in
''' the code that is here: they take 7, which AufParameterAktiv always answers with False, so
''' print files may be saved, the e-file pool is used and vOffice takes the dialog way.
''' </summary>
Public Enum DRUCKPARAM As Integer
    KeinDruckdateispeichern = 7
    OfficeOnCallInternal = 7
End Enum

Public Enum EAKTEPARAM As Integer
    EAkteDatenpoolNichtnutzen = 7
End Enum

''' <summary>
''' Indexes of RARuntime.RADat for the word processing's folders: RAReghorch holds the alias folder of the
''' texts (a relative sub-folder of the pool, or an absolute path). Its index is not in the code that is here: 0,
''' which RADat reads as "", so the texts are looked for in the pool and data folders themselves.
''' </summary>
Public Class RAWin
    Public Const RAReghorch As Integer = 0
End Class

''' <summary>
''' Switches of AufParameterAktiv for the print dialog. The parameter number is not in the code that is
''' here: 7, which AufParameterAktiv answers with False, so a gender-ending box keeps the focus it has.
''' </summary>
Public Enum eParameterTVPrint As Integer
    GenderKeydownSetFocus = 7
End Enum

''' <summary>
''' The short codes of the opponent and the client among the kinds of parties (RABeteiligtenArt RAGegner and RAMandant).
''' </summary>
Public Module RAKid
    Public Const RAKidGegnerKurz As galvolin.stm.RABeteiligtenArt = galvolin.stm.RABeteiligtenArt.RAGegner
    Public Const RAKidMandantKurz As galvolin.stm.RABeteiligtenArt = galvolin.stm.RABeteiligtenArt.RAMandant
End Module
