' Extension functions that read interest values from a ZinsergebnisAlternative and collapse its
' partial results into a single value when they all agree. Each public accessor passes a property
' getter to one shared private helper, and the display rule builds on two of those accessors.
Imports System.Runtime.CompilerServices

Namespace Interest.Extensions
Public Module ZinsergebnisExtensions
    <Extension()>
    Function ZinssatzEffective(zinsergebnis As selvolio.math.Financial.ZinsergebnisAlternative) As Decimal?
        Return GetEffectiveProperty(zinsergebnis, Function(z) z.Zinssatz)
    End Function

    <Extension()>
    Function ZinssatzRawEffective(zinsergebnis As selvolio.math.Financial.ZinsergebnisAlternative) As Decimal?
        Return GetEffectiveProperty(zinsergebnis, Function(z) z.ZinssatzRaw)
    End Function

    <Extension()>
    Function TageszinsEffective(zinsergebnis As selvolio.math.Financial.ZinsergebnisAlternative) As Decimal?
        Return GetEffectiveProperty(zinsergebnis, Function(z) z.Tageszins)
    End Function

    <Extension()>
    Function ZinssatzToShowZvFancyRule(ergebnis As selvolio.math.Financial.ZinsergebnisAlternative) As Decimal?
        ' the zinssatz shown to the zv user is the effective Zinssatz unless this value is 0.
        ' In this case the intermediate (raw) zinssatz is shown to the user.

        Dim zinssatzRaw = ergebnis.ZinssatzRawEffective
        Dim zinssatz = ergebnis.ZinssatzEffective
        ' A Nothing rate, meaning the parts disagree, is returned as Nothing and does not fall
        ' back to the raw rate.
        If zinssatz IsNot Nothing AndAlso zinssatz = 0D Then
            zinssatz = zinssatzRaw
        End If

        Return zinssatz
    End Function

    ''' <summary>
    ''' When partial results exist, the value comes from the parts and the result's own property is
    ''' ignored: parts with 5, 5, 5 give 5, while parts with 5 and 6 give Nothing. When there are no
    ''' parts, the result's own value is returned.
    ''' </summary>
    Private Function GetEffectiveProperty(Of T As Structure)(zinsergebnis As selvolio.math.Financial.ZinsergebnisAlternative, getter As Func(Of selvolio.math.Financial.ZinsergebnisAlternative, T)) As T?
        If zinsergebnis.Teilergebnisse.Any Then
            Dim propertyValues = zinsergebnis.Teilergebnisse.Select(getter).Distinct
            If propertyValues.Count = 1 Then
                Return propertyValues.First
            Else
                Return Nothing
            End If
        Else
            Return getter(zinsergebnis)
        End If
    End Function
End Module
End Namespace
