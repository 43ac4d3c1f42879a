' Extension methods that turn case participants into address records by loading each one by its
' lAdressnummer through AdressenUtils.LoadAdresse; AsAdressen is lazy, so loading happens only
' when, and each time, the sequence is enumerated.
Imports galvolin.stm

Namespace Akten

    Public Module BeteiligtenExtensions

        <System.Runtime.CompilerServices.Extension()> _
        Public Function AsAdressen(beteiligte As IEnumerable(Of clsAktenbeteiligter)) As IEnumerable(Of Adresse)
            Return beteiligte.Select(Function(m) m.AsAdresse)
        End Function

        <System.Runtime.CompilerServices.Extension()> _
        Public Function AsAdresse(beteiligter As clsAktenbeteiligter) As Adresse
            Return selvolio.zv.Adressen.AdressenUtils.LoadAdresse(beteiligter.lAdressnummer)
        End Function
    End Module

End Namespace
