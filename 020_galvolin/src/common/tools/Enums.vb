Namespace common.tools
Public Class Enums
    ''' <summary>Record numbers of the office data (RADat); 0 (reads as "") where the number is not known from the code.</summary>
    Public Enum DatRec As Integer
        Adressoptionen = 0
        GeneralKennzeichen2 = 0
        MitgliedNummer = 23
        Kanzleiparameter1 = 145
        Kanzleiparameter2 = 146
        SollsteuerkontoAusländisch = 189
        Einstellung2 = 193
        Einstellung3 = 194
        Einstellung6 = 197
    End Enum
End Class
End Namespace
