Namespace Core.Extensions
    ''' <summary>
    ''' Extension functions on the enum value. The
    ''' number ranges in the summaries come from the collections on BerechnungsartHelper, and this
    ''' module only asks those collections.
    ''' </summary>
    Public Module BerechnungsartExtensions

        ''' <summary>
        ''' Prüft, ob es sich bei der Berechnungsart um eine Bragogebühr handelt (3000-4000)
        ''' </summary>
        <Runtime.CompilerServices.Extension()>
        Public Function IsBragoGebuehr(ByVal berechnungsart As ZvTypes.BerechnungsartEnum) As Boolean
            Return BerechnungsartHelper.BragoGebuehren.Contains(berechnungsart)
        End Function

        ''' <summary>
        ''' Prüft, ob es sich bei der Berechnungsart um eine Mahnschreiben-Gebühr handelt (1000, 1003-1005)
        ''' </summary>
        <Runtime.CompilerServices.Extension()>
        Public Function IsMahnschreibenGebuehr(ByVal berechnungsart As ZvTypes.BerechnungsartEnum) As Boolean
            Return BerechnungsartHelper.MahnschreibenGebuehren.Contains(berechnungsart)
        End Function

        ''' <summary>
        ''' Prüft, ob es sich bei der Berechnungsart um eine Mahnbescheid-Gebühr handelt (1010, 1013-1015)
        ''' </summary>
        <Runtime.CompilerServices.Extension()>
        Public Function IsMahnbescheidGebuehr(ByVal berechnungsart As ZvTypes.BerechnungsartEnum) As Boolean
            Return BerechnungsartHelper.MahnbescheidGebuehren.Contains(berechnungsart)
        End Function

        ''' <summary>
        ''' Prüft, ob es sich bei der Berechnungsart um eine Vollstreckungsbescheid-Gebühr handelt (1020, 1023-1025)
        ''' </summary>
        <Runtime.CompilerServices.Extension()>
        Public Function IsVollstreckungsbescheidGebuehr(ByVal berechnungsart As ZvTypes.BerechnungsartEnum) As Boolean
            Return BerechnungsartHelper.VollstreckungsbescheidGebuehren.Contains(berechnungsart)
        End Function

    End Module
End Namespace
