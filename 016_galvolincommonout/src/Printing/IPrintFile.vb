Imports System.Drawing.Printing

Namespace Printing
    ''' <summary>
    ''' Eine Datei druchucken:
    ''' Dazu gibt es 2 Vorgehsweisen zu unterscheiden
    '''
    ''' Die Apllication steuert den Druck (Grafischen Formatierungen)
    ''' Hierbei sumuliert der STartTextverarbeitung die Funktionen einer Applikation.
    ''' Das Ganz sieht dann so aus:
    ''' 
    '''    Dim pageToPrint As Integer = 1
    '''
    '''   document.PrinterSettings.PrinterName = _PrinterSettings.PrinterName
    '''   document.DefaultPageSettings.PaperSize = _PaperSize
    ''' 
    '''   document.OriginAtMargins = True
    '''   Try
    '''       AddHandler document.PrintPage, AddressOf pd_PrintPage
    '''       ' Print the document.
    '''       document.Print()
    '''   Finally
    '''    ' Remove the event handler.
    '''       RemoveHandler document.PrintPage, AddressOf pd_PrintPage
    '''   End Try
    '''
    '''Der zweite Weg:
    ''' Die Leistungen für das Drucken werden an den Language-Treiber weitergegeben.
    ''' Dieser druckt durch Windowsfunktionen mittels eines ReportViewers
    ''' Diese Funktion ist zu aufwendig und wird derzeit nicht weiter verfolgt.
    ''' </summary>
    Public Interface IPrintFile
        Inherits IDisposable
        ''' <summary>
        ''' Callers own each instance and release it through IDisposable, for example with a Using
        ''' block.
        ''' </summary>
        Property PageCountingBase As Integer
        Property FileName As String
        ''' <summary>
        ''' Only 1, 2 or 4 pages per sheet exist in PagesPerPage; an unset value is 0, which names
        ''' no member.
        ''' </summary>
        Property PagesPerPage As PagesPerPage
        Property PaperSize As PaperSize
        Property PaperSource As PaperSource
        ''' <summary>
        ''' These are the System.Drawing.Printing types that a PrintDocument takes in its
        ''' PrinterSettings and DefaultPageSettings.
        ''' </summary>
        Property PrinterSettings As PrinterSettings

        ''' <summary>
        '''ALLE EVENT IN DIESER KLASSE SIND NICHT MEHR IN VERWENDUNG
        ''' </summary>
        <Obsolete> Event BeginPrint As PrintEventHandler
        ''' <summary>
        ''' Like BeginPrint, marked Obsolete, so subscribing raises a deprecation warning.
        ''' </summary>
        <Obsolete> Event EndPrint As PrintEventHandler
        <Obsolete> Event PrintPage As PrintPageEventHandler
        <Obsolete> Event QueryPageSettings As QueryPageSettingsEventHandler


        Sub Print()


    End Interface
End Namespace
