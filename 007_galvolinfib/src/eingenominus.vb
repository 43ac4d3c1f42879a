''' <summary>
''' One expense account of the EÜR part 3 (erstelle_teil3): finds the account's entry in the totals
''' grouped by account.
''' </summary>
Public Class eingenominus
    Public tkonto As String

    Public Function vergleichkonto(ByVal eintrag As Object) As Boolean
        Return CStr(eintrag.konto) = tkonto
    End Function

    Public Function vergleichkontobez(ByVal konto As KontenZeile) As Boolean
        Return konto.sKontonummer = tkonto
    End Function
End Class
