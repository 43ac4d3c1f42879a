Namespace Core.Extensions
    ''' <summary>
    ''' Extension functions on the enum value. Group membership is decided only by the collections on
    ''' BuchungsartHelper, and this module adds no rules of its own.
    ''' </summary>
    Public Module BuchungsartExtensions

        ''' <summary>
        ''' Prüft, ob es sich bei der Buchungsart um eine Zahlung handelt (Gruppe 8)
        ''' </summary>
        <Runtime.CompilerServices.Extension()>
        Public Function IsZahlung(ByVal buchungsart As ZvTypes.BuchungsartEnum) As Boolean
            Return BuchungsartHelper.Zahlungen.Contains(buchungsart)
        End Function

        ''' <summary>
        ''' Prüft, ob es sich bei der Buchungsart um einen Merkposten handelt (Gruppe 9)
        ''' </summary>
        <Runtime.CompilerServices.Extension()>
        Public Function IsMerkposten(ByVal buchungsart As ZvTypes.BuchungsartEnum) As Boolean
            Return BuchungsartHelper.Merkposten.Contains(buchungsart)
        End Function

        ''' <summary>
        ''' Prüft, ob es sich bei der Buchungsart um eine Kosten-Buchungsart handelt (Gruppe 2)
        ''' </summary>
        <Runtime.CompilerServices.Extension()>
        Public Function IsKosten(ByVal buchungsart As ZvTypes.BuchungsartEnum) As Boolean
            Return BuchungsartHelper.Kosten.Contains(buchungsart)
        End Function

        ''' <summary>
        ''' Prüft, ob es sich bei der Buchungsart um eine Gebühr handelt (Gruppe 3)
        ''' </summary>
        <Runtime.CompilerServices.Extension()>
        Public Function IsGebuehr(ByVal buchungsart As ZvTypes.BuchungsartEnum) As Boolean
            Return BuchungsartHelper.Gebuehren.Contains(buchungsart)
        End Function

        ''' <summary>
        ''' Prüft, ob es sich bei der Buchungsart um eine Reduzierung oder Erhöhung handelt (Gruppe 4)
        ''' </summary>
        <Runtime.CompilerServices.Extension()>
        Public Function IsReduzierungErhoehung(ByVal buchungsart As ZvTypes.BuchungsartEnum) As Boolean
            Return BuchungsartHelper.ReduzierungErhoehungen.Contains(buchungsart)
        End Function

        ''' <summary>
        ''' Prüft, ob es sich bei der Buchungsart um eine verzinsliche Forderung handelt (Gruppe 5 und 6)
        ''' </summary>
        <Runtime.CompilerServices.Extension()>
        Public Function IsVerzinslicheForderung(ByVal buchungsart As ZvTypes.BuchungsartEnum) As Boolean
            ' This single collection covers both groups named in the summary.
            Return BuchungsartHelper.VerzinslicheForderungen.Contains(buchungsart)
        End Function
    End Module
End Namespace
