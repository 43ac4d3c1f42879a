Namespace Foko
    ''' <summary>
    ''' Bildet die Forderung gegen einen einzelnen Schuldner
    ''' </summary>
    Public Class ForderungGegenSchuldner

        ''' <summary>
        ''' (Teil-) Hauptforderung gegen einen einzelnen Schuldner
        ''' </summary>
        Public Property Hauptforderung As Decimal

        ''' <summary>
        ''' Hauptforderungszinsen eines einzelnen Schuldners
        ''' </summary>
        Public Property Hauptforderungszinsen As Decimal

        ''' <summary>
        ''' Gesamtschuldnerische Kosten- und Nebenforderung eines einzelnen Schuldners
        ''' </summary>
        Public Property GesamtschuldnerischeKosten As SummeKostenForderungen

        ''' <summary>
        ''' Einzelne Kosten- und Nebenforderung eines einzelnen Schuldners
        ''' </summary>
        Public Property EinzelschuldnerischeKosten As SummeKostenForderungen

        ''' <summary>
        ''' A new instance starts in the same state as after Clear.
        ''' </summary>
        Public Sub New()
            clear()
        End Sub

        ''' <summary>
        ''' Zeroes principal and interest and clears both cost sums in place rather than replacing
        ''' them, so holders of those objects see the reset.
        ''' </summary>
        Public Sub Clear()
            Hauptforderung = 0
            Hauptforderungszinsen = 0
            GesamtschuldnerischeKosten.Clear()
            EinzelschuldnerischeKosten.Clear()
        End Sub

    End Class
End Namespace
