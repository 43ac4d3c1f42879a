' Renders the parts of a claim account statement: the title as a String, and the header, claim
' designations, text and info lines, interest lines, payment lines, bookings and costs as UiRow
' objects. Several renderers take a FokoRecalcState, so their output can depend on the
' recalculation in progress.
Imports selvolio.zv.Core
Imports selvolio.zv.Foko.IO.File
Imports Selvolio.ZV.UI

Namespace Foko.UI
Friend Interface IUiRowFormatter

    Function RenderTitle(foko As Forderungskonto, recalcDate As Date) As String


    Function RenderHeader() As UiRow

    Function RenderZeilenweiseZahlungsverrechnung(betrag As Double, _
                    schuldner As Integer, _
                    verrechnung As String, _
                    schuldnerAusgeben As Boolean) As UiRow

    Function RenderForderungsbezeichnung(recalcState As FokoRecalcState, _
                    forderungsbezeichnung As String) As UiRow

    Function RenderTextzeile(recalcState As FokoRecalcState, buchung As ClsFokoBuchung) As UiRow

    Function RenderInfozeile(buchungstext As String) As UiRow

    ''' <summary>
    ''' Both dates are nullable; zinsart is optional and becomes Stufenzins when the caller omits
    ''' it.
    ''' </summary>
    Function RenderZinszeile(startDatum As Date?, _
                    endDatum As Date?, _
                    zinstage As Integer, _
                    hfBetrag As Double, _
                    hfZins As Double, _
                    zinsbetrag As Double, _
        Optional zinsart As Zinsart = Zinsart.Stufenzins) As UiRow

    ''' <summary>
    ''' The amount arrives as a preformatted String, unlike the Double amounts passed for interest
    ''' lines.
    ''' </summary>
    Function RenderZahlungsinfo(buchungstext As String, betrag As String) As UiRow

    Function RenderZahlungssumme(buchungstext As String, betrag As String) As UiRow

    Function RenderBuchung(recalcState As FokoRecalcState, _
                    lfdDatum As Boolean, _
                    einzelkostenSchuldner As ColFokoEinzelkostenSchuldner, _
                    buchung As ClsFokoBuchung) As UiRow

    Function RenderKosten(recalcState As FokoRecalcState, buchung As ClsFokoBuchung) As UiRow
End Interface
End Namespace
