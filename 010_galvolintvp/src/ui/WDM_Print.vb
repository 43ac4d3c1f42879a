' Prints a list of variable records as a landscape table through a print dialog and a
' PrintDocument. PrintVariablenListe stores the list, font and case number in fields, wires four
' print events, shows the dialog and prints, then unwires and disposes the document. BeginPrint
' resets the counters and QueryPageSettings sets the layout for each page. PrintPage draws the
' header, a rule, the rows and a footer, and decides whether another page follows. EndPrint
' reports the page count. The counters p_page, p_entry, p_max and p_printedPages are shared by
' these handlers and are only reset in BeginPrint.
Imports galvolin.tvp.ui
Imports galvolin.bu.wdm
Imports galvolin.bu.wdm.WDMDatenClass
Imports System.Drawing.Printing

Namespace ui
Class WDM_Print
    Private p_page As Integer      'gegenwärtige Seite
    ''' <summary>
    ''' Counts only the pages actually drawn. It differs from p_page when the pages before FromPage
    ''' are skipped.
    ''' </summary>
    Private p_printedPages As Integer
    Private p_entry As Integer     'gegenwärtiger Eintrag
    Private p_max As Integer       'maximale Anzahl Eintraege
    Private p_data As List(Of bu.wdm.WDMDatenClass)           'Liste mit den Daten
    Private p_font As System.Drawing.Font
    Private p_Akte As String
    Private p_Trace As common.xptrace.XPTrace

    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    ''' <param name="oTrace"></param>
    Friend Sub New(ByVal oTrace As common.xptrace.XPTrace)
        p_Trace = oTrace
        If p_Trace.RADebugFlag Then
            p_Trace.Monitor("WDM_Print", "New")
        End If
    End Sub

    Friend Sub PrintVariablenListe(ByVal WDMdata As List(Of WDMDatenClass),
                                   ByVal oFont As Drawing.Font, ByVal sAktenNr As String)

        If p_Trace.RADebugFlag(common.contracts.XPtraceSysDebug.SysPrint) Then
            p_Trace.Monitor("WDM_Print", "PrintVariablenListe")
        End If
        Try
            Dim printdoc1 As New Drawing.Printing.PrintDocument
            Dim PrintDalog As New System.Windows.Forms.PrintDialog

            ' These fields must be set before Print, because BeginPrint reads p_data.Count and
            ' PrintPage reads the font and case number.
            p_data = WDMdata
            p_font = oFont
            p_Akte = sAktenNr

            '****************************************************************************************
            AddHandler printdoc1.BeginPrint, AddressOf BeginPrint
            AddHandler printdoc1.PrintPage, AddressOf PrintPage
            AddHandler printdoc1.EndPrint, AddressOf EndPrint
            AddHandler printdoc1.QueryPageSettings, AddressOf QueryPageSettings

            PrintDalog.Document = printdoc1
            PrintDalog.AllowSomePages = True
            ' Preselects a printer in the document's settings before the dialog opens, so the
            ' dialog starts from it.
            printdoc1.PrinterSettings.PrinterName = common.out.Printer.Printer.GetDefaultPrinter(False)
            ' Printing happens only on OK. On cancel the handlers are still removed and the
            ' document is disposed.
            If PrintDalog.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                printdoc1.DocumentName = galvolin.tvp.Helper.GetCurrentNameForWDM(tvp.Helper.WDM_Art.eWDM_kurz) & " Variablenliste"
                printdoc1.Print()
            End If

            ' Unwiring drops the document's references to this instance's handlers before Dispose.
            RemoveHandler printdoc1.BeginPrint, AddressOf BeginPrint
            RemoveHandler printdoc1.PrintPage, AddressOf PrintPage
            RemoveHandler printdoc1.EndPrint, AddressOf EndPrint
            RemoveHandler printdoc1.QueryPageSettings, AddressOf QueryPageSettings
            printdoc1.Dispose()
            '***************************************************************************************
            If p_Trace.RADebugFlag(common.contracts.XPtraceSysDebug.SysPrintEnde) Then
                p_Trace.Monitor("WDM_Print", "PrintVariablenListe")
            End If

        Catch ex As Exception
            If p_Trace.RADebugFlag(common.contracts.XPtraceSysDebug.SysPrintError) Then
                p_Trace.Monitor("PrintVariablenListe", ex.Message)
            End If
        End Try
    End Sub

    Private Sub QueryPageSettings(sender As Object, e As QueryPageSettingsEventArgs)
        If p_Trace.RADebugFlag Then
            p_Trace.Monitor("WDM_Print", "QueryPageSettings")
        End If
        ' Raised before every page. Margins are in hundredths of an inch, so the left margin of
        ' 100 is one inch.
        e.PageSettings.Landscape = True
        e.PageSettings.Margins.Bottom = 80
        e.PageSettings.Margins.Top = 80
        e.PageSettings.Margins.Left = 100
        e.PageSettings.Margins.Right = 80
    End Sub

    Private Sub BeginPrint(sender As Object, e As PrintEventArgs)
        If p_Trace.RADebugFlag Then
            p_Trace.Monitor("WDM_Print", "BeginPrint")
        End If
        ' Pages are counted from 1, the same numbering that the dialog's FromPage and ToPage use.
        p_page = 1
        p_entry = 0
        p_max = p_data.Count
        p_printedPages = 0
    End Sub
    ''' <summary>
    ''' Druckereignis. Jeder Eintrag wird als eigene Zeile gedruckt.
    ''' Mit der eigenen Seitenzählung kann einfach über die Dokumentation navigiert werden.
    ''' </summary>
    ''' <param name="sender">Das PrintDocument</param>
    ''' <param name="e">Drucktool</param>
    ''' <remarks></remarks>
    Private Sub PrintPage(sender As Object, e As PrintPageEventArgs)
        Try
            If p_Trace.RADebugFlag Then
                p_Trace.Monitor("WDM_Print", "PrintPage")
            End If
            Dim Item As WDMDatenClass
            Dim LeftMargin As Integer = e.PageSettings.Margins.Left               'Einzug links
            Dim TopMargin As Integer = e.PageSettings.Margins.Top                 'Einzug oben
            Dim G1text As Graphics = e.Graphics
            ' Row height is the measured height of "Wg", which covers an ascender and a descender,
            ' plus 2.
            Dim yPos As Integer = CInt(G1text.MeasureString("Wg", p_font).Height) + 2   'Vorschub je Zeile
            Dim ReportString As String
            Dim ReportLength As Integer
            Dim xPos, dx As Single
            Dim Nowdoc As PrintDocument = CType(sender, Drawing.Printing.PrintDocument)

            ' Simulates row advances without drawing until p_page reaches FromPage.
            ' PaperSize.Width is used as the vertical extent because PaperSize stays in portrait
            ' terms while the page is landscape. Example: width 850, bottom 80 and row 18 give a
            ' limit of 770. From 80, the 39th advance reaches 782 and starts a new page, so 39
            ' entries are skipped per page, the same as the drawing loop fits.
            While p_page < Nowdoc.PrinterSettings.FromPage
                TopMargin = TopMargin + yPos
                p_entry += 1
                If TopMargin >= e.PageSettings.PaperSize.Width - e.PageSettings.Margins.Bottom Then
                    p_page += 1
                    TopMargin = e.PageSettings.Margins.Top
                End If
            End While

            If p_page >= Nowdoc.PrinterSettings.FromPage Then
                '************************************************** Kopfdaten *************************************
                TopMargin = e.PageSettings.Margins.Top
                ' Headers sit at half the top margin. The fixed x positions 370, 850 and 1050 must
                ' match the data columns drawn below.
                G1text.DrawString("Variablenname", p_font, Brushes.Black, New Point(LeftMargin, CInt(TopMargin / 2)))
                G1text.DrawString("Beschreibung", p_font, Brushes.Black, New Point(370, CInt(TopMargin / 2)))
                G1text.DrawString("Typ", p_font, Brushes.Black, New Point(850, CInt(TopMargin / 2)))
                G1text.DrawString("Benutzt", p_font, Brushes.Black, New Point(1050, CInt(TopMargin / 2)))

                '*************************************************** Trennlinie  ******************************************
                xPos = LeftMargin
                dx = G1text.MeasureString("―", p_font).Width
                ' Repeats the dash glyph from the left margin until it reaches paper height minus
                ' the right margin, which is the landscape width. It is drawn one row below the
                ' headers.
                Do Until xPos >= e.PageSettings.PaperSize.Height - e.PageSettings.Margins.Right
                    G1text.DrawString("―", p_font, Brushes.Black, New Point(CInt(xPos), CInt(TopMargin / 2) + yPos))
                    xPos += dx
                Loop

                '*************************************************** Datenliste *******************************************      
                While TopMargin < e.PageSettings.PaperSize.Width - e.PageSettings.Margins.Bottom AndAlso p_entry < p_max
                    Item = p_data(p_entry)
                    G1text.DrawString(Item.Name, p_font, Brushes.Black, New Point(LeftMargin, TopMargin))
                    G1text.DrawString(Item.Beschreibung, p_font, Brushes.Black, New Point(370, TopMargin))
                    G1text.DrawString(GetPrintableType(Item), p_font, Brushes.Black, New Point(850, TopMargin))
                    G1text.DrawString(GetUsedFlag(Item), p_font, Brushes.Black, New Point(1050, TopMargin))
                    p_entry += 1
                    TopMargin = TopMargin + yPos
                End While
                ReportString = "Ausdruck Variablenliste vom " & Now.ToShortDateString & "  für Akte " & p_Akte & "   Seite " & p_page.ToString
                ReportLength = CInt(G1text.MeasureString(ReportString, p_font).Width)
                '                                                                               Breite bei Landschaft                 Gefühlsache -    ***
                G1text.DrawString(ReportString, p_font, Brushes.Black, New Point(CInt((e.PageSettings.PaperSize.Height - ReportLength) / 2),
                                                                                 e.PageSettings.PaperSize.Width - CInt(e.PageSettings.Margins.Bottom / 2) - yPos))
                p_printedPages += 1
            End If

            ' For all pages, printing continues while entries remain. For a page range, it
            ' continues until p_page reaches ToPage.
            If Nowdoc.PrinterSettings.PrintRange = PrintRange.AllPages Then
                e.HasMorePages = p_entry < p_max
            Else
                e.HasMorePages = p_page < Nowdoc.PrinterSettings.ToPage
            End If

            ' p_page advances only when another page follows, so the next footer shows the next
            ' number and the skip loop no longer runs.
            If e.HasMorePages Then p_page += 1

            ' Lets the UI process pending messages between pages.
            Application.DoEvents()
        Catch ex As Exception
            tvp.Helper.ZeigeRAMsgBox("Es ist ein Fehler bei der Druckausgabe aufgetreten!", False, galvolin.tvp.Helper.GetCurrentNameForWDM(tvp.Helper.WDM_Art.eWDM_kurz) & " Print Page")
            If p_Trace.RADebugFlag(common.contracts.XPtraceSysDebug.SysPrintError) Then
                p_Trace.Monitor("PrintPage", ex.Message)
            End If
            ' After an error, the job ends with the current page.
            e.HasMorePages = False
        End Try

    End Sub
    ''' <summary>
    ''' Shows the number of pages drawn, not the highest page number.
    ''' </summary>
    Private Sub EndPrint(sender As Object, e As PrintEventArgs)
        '****************************************************************************************
        tvp.Helper.ZeigeRAMsgBox("Der Ausdruck umfasst " & p_printedPages.ToString & " Seite(n) und wurde beendet.", False, galvolin.tvp.Helper.GetCurrentNameForWDM(tvp.Helper.WDM_Art.eWDM_kurz) & " Variablen drucken")
    End Sub

    Private Function GetUsedFlag(ByVal WDMVar As WDMDatenClass) As String
        ' "Ja" when the variable has a non-empty value, otherwise "Nein".
        GetUsedFlag = "Nein"
        If Not String.IsNullOrEmpty(WDMVar.Value) Then
            GetUsedFlag = "Ja"
        End If
    End Function

    Private Function GetPrintableType(ByVal WDMVar As WDMDatenClass) As String
        GetPrintableType = String.Empty
        ' A missing record gives an empty type column instead of an exception.
        If WDMVar IsNot Nothing Then
            ' VarTyp values not listed here leave the type column empty. The amount type
            ' is "Betrag", and both date kinds share "Datum".
            Select Case WDMVar.VarTyp
                Case VARTYPES.VAR_UNDEFINED
                    GetPrintableType = "nicht definiert"
                Case VARTYPES.VAR_TEXT
                    GetPrintableType = "Text"
                Case VARTYPES.VAR_TEXT_MULTILINE
                    GetPrintableType = "mehrz. Text"
                Case VARTYPES.VAR_BETRAG
                    GetPrintableType = "Betrag"
                Case VARTYPES.VAR_DATUM4, VARTYPES.VAR_DATUM
                    GetPrintableType = "Datum"
                Case VARTYPES.VAR_CHECKBOX
                    GetPrintableType = "Ja/Nein-Checkbox"
                Case VARTYPES.VAR_ADRESSE
                    GetPrintableType = "Adressnummer"
                Case VARTYPES.VAR_IFBEDINGUNG
                    GetPrintableType = "Bedingung"
            End Select
        End If
    End Function


End Class
End Namespace
