Namespace Financial

''' <summary>
''' Outcome of a Decimal interest calculation (IZinsengineAlternative) over StartDate to EndDate,
''' with the boundary days counted as Randtage says and one part per interval and rate in
''' Teilergebnisse.
''' </summary>
Public Class ZinsergebnisAlternative

    Public Sub New()
    End Sub

    Public Sub New(start As Date, ende As Date, rand As RandtageBeruecksichtigen)
        StartDate = start
        EndDate = ende
        Randtage = rand
    End Sub

    Public Property StartDate As Date
    Public Property EndDate As Date
    Public Property Randtage As RandtageBeruecksichtigen
    Public Property Zinstage As Integer
    ''' <summary>The rate applied, within minimum and maximum.</summary>
    Public Property Zinssatz As Decimal
    ''' <summary>The rate before minimum and maximum.</summary>
    Public Property ZinssatzRaw As Decimal
    Public Property Zinsbetrag As Decimal
    Public Property Tageszins As Decimal
    Public ReadOnly Property Teilergebnisse As IList(Of ZinsergebnisAlternative) = New List(Of ZinsergebnisAlternative)()

    ''' <summary>The first day that earns interest; Nothing when no day does.</summary>
    Public ReadOnly Property InclusiveStartDate As Date?
        Get
            If Zinstage <= 0 Then Return Nothing
            Return If(Randtage.HasFlag(RandtageBeruecksichtigen.Erster), StartDate, StartDate.AddDays(1))
        End Get
    End Property

    ''' <summary>The last day that earns interest; Nothing when no day does.</summary>
    Public ReadOnly Property InclusiveEndDate As Date?
        Get
            If Zinstage <= 0 Then Return Nothing
            Return If(Randtage.HasFlag(RandtageBeruecksichtigen.Letzter), EndDate, EndDate.AddDays(-1))
        End Get
    End Property

    ''' <summary>With mitTeilergebnisse the parts are copied with their own parts.</summary>
    Public Function Clone(mitTeilergebnisse As Boolean) As ZinsergebnisAlternative
        Dim result As New ZinsergebnisAlternative(StartDate, EndDate, Randtage) With {
            .Zinstage = Zinstage, .Zinssatz = Zinssatz, .ZinssatzRaw = ZinssatzRaw,
            .Zinsbetrag = Zinsbetrag, .Tageszins = Tageszins}
        If mitTeilergebnisse Then
            For Each teil In Teilergebnisse
                result.Teilergebnisse.Add(teil.Clone(True))
            Next
        End If
        Return result
    End Function

End Class

End Namespace
