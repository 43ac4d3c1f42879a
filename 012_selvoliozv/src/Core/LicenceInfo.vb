' Holds a customer number, a customer year and a workstation string, and formats number and year
' as a short label.
Namespace Core

    Public Class LicenceInfo

        Public Property Kundennummer() As Integer = 0
        Public Property Kundenjahrgang() As Integer = 0
        Public Property Arbeitsplätze() As String = String.Empty

        Public Sub New()

        End Sub

        Public Sub New(ByVal plätze As String, ByVal nummer As Integer, ByVal jahrgang As Integer)

            Me.Arbeitsplätze = plätze
            Me.Kundennummer = nummer
            Me.Kundenjahrgang = jahrgang

        End Sub

        Public Overrides Function ToString() As String

            ' Only the last two year digits are shown, zero-padded: number 1234 with year 123
            ' gives "1234/23".
            Return String.Format("{0}/{1:00}", Me.Kundennummer, Me.Kundenjahrgang Mod 100)

        End Function

    End Class

End Namespace
