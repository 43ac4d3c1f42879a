Namespace common
    ''' <summary>
    ''' Switches of the suite that the programs ask through their parameter check (010's Helper.AufParameterAktiv).
    ''' MenueInTVP7 puts the word-processing menu into the touch layout. Its parameter number is not in the code that
    ''' is here: 7, which AufParameterAktiv answers with False.
    ''' </summary>
    Public Enum Params As Integer
        MenueInTVP7 = 7
    End Enum
End Namespace
