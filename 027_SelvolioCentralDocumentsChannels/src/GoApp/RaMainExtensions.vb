Imports galvolin.common.ramain

Namespace GoApp
Public Module RaMainExtensions

    Public Function GetKundennummer(ByVal this As RARuntime) As String
        'Nur Kundennummer muss nicht entschlüsselt werden da der Rest nicht benötigt wird.
        Dim kdnr = 0, kdUnterNr = 0
        this.RAErzeuge_KdNr(this.RADat(199), "", "", kdnr, kdUnterNr)

        ' Sub-numbers above 99 keep only their last two digits, e.g. 105 gives 5.
        Return String.Format("{0}/{1}", kdnr, If(kdUnterNr > 99, kdUnterNr Mod 100, kdUnterNr))
    End Function

End Module
End Namespace
