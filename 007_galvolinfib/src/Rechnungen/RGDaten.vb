Imports galvolin.common.ramain

' The invoice folder of the accounting (business.fib.Rechnungen, as clsBuchenFile names it from galvolin.fib).
Namespace Global.galvolin.business.fib.Rechnungen

    ''' <summary>
    ''' One invoice, or its cancellation, as the booking enters it into the invoice folder.
    ''' </summary>
    Public Class RGDaten
        Public Property RgNummer As String = String.Empty
        Public Property Akte As String = String.Empty
        Public Property Betrag As String = String.Empty
        Public Property Datum As String = String.Empty
        Public Property Empfängername As String = String.Empty
        Public Property Programmteil As String = String.Empty
        Public Property StornoRGNummer As String = String.Empty
        Public Property StornoDatum As String = String.Empty
        Public Property TeilStorno As Boolean
        Public Property StornoBetrag As String = String.Empty
    End Class

    ''' <summary>
    ''' Enters invoices into the invoice folder of the pool: one line per invoice in rg\rgordnerJJ.txt
    ''' (JJ the invoice's year), fields separated by tabs.
    ''' </summary>
    Public Class clsEintragenInRGOrdner

        Public Sub BelegEintragen(ByVal rg As RGDaten)
            Dim dtDatum As Date
            If Not Date.TryParse(rg.Datum, dtDatum) Then dtDatum = Date.Today
            Dim sOrdner As String = IO.Path.Combine(RARuntime.Instance.RAPlatz.sPoolPath, "rg")
            IO.Directory.CreateDirectory(sOrdner)
            Dim sZeile As String = String.Join(vbTab, {rg.RgNummer, rg.Datum, rg.Akte, rg.Betrag, rg.Empfängername, rg.Programmteil,
                                                       rg.StornoRGNummer, rg.StornoDatum, If(rg.TeilStorno, "T", ""), rg.StornoBetrag})
            IO.File.AppendAllText(IO.Path.Combine(sOrdner, "rgordner" & dtDatum.ToString("yy") & ".txt"), sZeile & vbCrLf, System.Text.Encoding.Default)
        End Sub

    End Class
End Namespace
