' Exposes two read-only sequences of interest types, Sonderzinsarten and ZyklischeZinsen, each
' holding Basiszins and Korrent; both arrays are built once, when the module is first used.
Namespace Core
Public Module ZinsartHelper


    Private _Sonderzinsarten As IEnumerable(Of Zinsart) = New Zinsart() {Zinsart.Basiszins, Zinsart.Korrent}
    Public ReadOnly Property Sonderzinsarten As IEnumerable(Of Zinsart)
        Get
            Return _Sonderzinsarten
        End Get
    End Property

    Private _ZyklischeZinsen As IEnumerable(Of Zinsart) = New Zinsart() {Zinsart.Basiszins, Zinsart.Korrent}
    Public ReadOnly Property ZyklischeZinsen As IEnumerable(Of Zinsart)
        Get
            Return _ZyklischeZinsen
        End Get
    End Property

End Module
End Namespace
