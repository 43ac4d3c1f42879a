' Drives Excel through late-bound COM calls to print or export one workbook at a time. Setting
' SourceFile opens the workbook and records its sheet count. That must happen before
' PrintSubDocument or TryExport, since both work on the stored workbook. Callers either print
' sheet by sheet, with indices 0 to CountSubDocuments minus one, or export the whole workbook to
' PDF without a printer. CloseApp discards the workbook without saving and quits Excel only when
' CanClose allows it.
Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime.InteropServices
Imports System.Threading
Imports Microsoft.VisualBasic
Imports galvolin.common.contracts.Exceptions
Imports galvolin.common.contracts

Friend Class MSExcelWrapper
    Inherits AppWrapper

    ''' <summary>
    ''' Workbook opened by the SourceFile setter. It stays Nothing until a file opens, so CloseApp
    ''' checks it before closing.
    ''' </summary>
    Private m_MSXlsBook As Object

    ''' <summary>
    ''' Worksheet count of the open workbook, served as CountSubDocuments and reset to 0 when
    ''' opening fails.
    ''' </summary>
    Private m_CountSheets As Integer

    Public Overrides Sub CloseApp()
        If Not m_MSXlsBook Is Nothing Then
            ' Closes without saving, so printing or exporting never writes back to the source
            ' file.
            m_MSXlsBook.Close(SaveChanges:=False)
        End If
        If Not AppInstance Is Nothing And Me.CanClose Then
            AppInstance.Quit()
            mMain.clsDebug.Monitor("MSExcelWrapper.CloseApp", "Closed")
        Else
            mMain.clsDebug.Monitor("MSExcelWrapper.CloseApp", "NOT Closed")
        End If
    End Sub

    Public Overrides Property SourceFile() As String
        Get
            Return MyBase.SourceFile
        End Get
        Set(ByVal Value As String)

            If mMain.clsDebug.RADebugFlag(XPtraceSysDebug.TEXT_MESSAGES) Then mMain.clsDebug.Monitor("MSExcelWrapper.PrintDocument", Value)
            Try

                MyBase.SourceFile = Value

                AppInstance.Workbooks.Add()

                m_MSXlsBook = AppInstance.Workbooks.Open(FileName:=Value)

                m_CountSheets = m_MSXlsBook.worksheets.Count

            Catch ex As System.Exception
                If mMain.clsDebug.RADebugFlag(XPtraceSysDebug.PRINT_ERRORS) Then mMain.clsDebug.Monitor("MSExcelWrapper.PrintDocument", "Kann Datei nicht öffen")
                ' Any failure in the base setter, the added workbook or the open leaves zero
                ' sheets and surfaces as PRINTFILENOTFOUND wrapping the original error.
                m_CountSheets = 0

                Throw New RAPrinterException(RAPrinterExceptionsType.PRINTFILENOTFOUND, ex)

            Finally
                If mMain.clsDebug.RADebugFlag(XPtraceSysDebug.TRACE_ENTRY_EXIT) Then mMain.clsDebug.Monitor("MSExcelWrapper.PrintDocument")

            End Try

        End Set
    End Property


    Public Overrides ReadOnly Property CountSubDocuments() As Integer
        Get
            Return m_CountSheets
        End Get
    End Property

    Public Overrides Function PrintSubDocument(Index As Integer) As Boolean
        If mMain.clsDebug.RADebugFlag(XPtraceSysDebug.TEXT_MESSAGES) Then mMain.clsDebug.Monitor("MSExcelWrapper.PrintSubDocument", CStr(Index))

        Dim Bmpexcel As Object

        Try
            ' Excel's Worksheets collection is 1-based while callers pass 0-based indices. Index 0
            ' fetches sheet 1, and Index 2 of a three-sheet book fetches sheet 3.
            Bmpexcel = m_MSXlsBook.WorkSheets(Index + 1)

            Dim m_PrintExcel As Boolean = True

            ' If reading UsedRange throws, the error is swallowed and the sheet still counts as
            ' printable; only a UsedRange of Nothing skips it.
            Try
                If IsNothing(Bmpexcel.UsedRange) Then
                    m_PrintExcel = False
                End If
            Catch ex As Exception

            End Try

            Try

                If m_PrintExcel Then
                    ' Hidden sheets are skipped silently rather than raising an error.
                    If Bmpexcel.Visible Then
                        Bmpexcel.PrintOut(ActivePrinter:=PrinterName)

                    End If
                End If
            Catch ex As System.Exception
                If mMain.clsDebug.RADebugFlag(XPtraceSysDebug.PRINT_ERRORS) Then mMain.clsDebug.Monitor("MSExcelWrapper.PrintSubDocument", ex.Message)
                ' Unlike the UsedRange check, print errors are rethrown, as PRINTDOCFAILED.
                Throw New RAPrinterException(RAPrinterExceptionsType.PRINTDOCFAILED, ex)

            End Try

        Finally
            Bmpexcel = Nothing
            If mMain.clsDebug.RADebugFlag(XPtraceSysDebug.TRACE_ENTRY_EXIT) Then mMain.clsDebug.Monitor("MSExcelWrapper.PrintSubDocument")

        End Try

    End Function

    Public Overrides Function NeedsPrinterForType(ByVal type As PreviewType) As Boolean
        Select Case type
            Case PreviewType.PDF
                ' PDF goes through ExportAsFixedFormat in TryExport, which needs no printer; other
                ' types defer to the base rule.
                Return False
            Case Else
                Return MyBase.NeedsPrinterForType(type)
        End Select
    End Function

    Public Overrides ReadOnly Property ApplicationIdentifierString As String
        Get
            Return "Excel.Application"
        End Get
    End Property

    Protected Friend Overrides ReadOnly Property CanUseGetObject As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides Function TryExport(ByVal sDestinationFile As String, ByVal PreviewType As PreviewType) As Boolean
        Dim attempt As Integer
        TryExport = False

        If mMain.clsDebug.RADebugFlag(XPtraceSysDebug.TEXT_MESSAGES) Then mMain.clsDebug.Monitor("MSExcelWrapper.TryExport", System.Enum.GetName(PreviewType.GetType(), PreviewType))

        Try

            ' Only PDF is handled; any other type falls through and the function returns False.
            Select Case PreviewType
                Case PreviewType.PDF

                    ' Makes up to three export attempts, and the first success exits the loop.
                    ' Each failed attempt is logged and followed by Helper.MyDoEvents before the
                    ' next try. If all three fail, the result stays False and no exception
                    ' escapes.
                    For attempt = 0 To 2

                        Try
                            m_MSXlsBook.ExportAsFixedFormat(Type:=0, Filename:=sDestinationFile)
                            TryExport = True
                            Exit For

                        Catch ex As System.Exception
                            If mMain.clsDebug.RADebugFlag(XPtraceSysDebug.PRINT_ERRORS) Then mMain.clsDebug.Monitor("MSExcelWrapper.TryExport", ex.Message)

                        End Try
                        Helper.MyDoEvents("MSExcelWrapper.TryExport", 100, True)
                    Next

            End Select

        Catch ex As System.Exception
            If mMain.clsDebug.RADebugFlag(XPtraceSysDebug.PRINT_ERRORS) Then mMain.clsDebug.Monitor("MSExcelWrapper.TryExport", ex.Message)

        Finally
            If mMain.clsDebug.RADebugFlag(XPtraceSysDebug.TRACE_ENTRY_EXIT) Then mMain.clsDebug.Monitor("MSExcelWrapper.TryExport")

        End Try

    End Function

End Class
