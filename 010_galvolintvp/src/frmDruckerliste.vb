' Lets the user maintain a list of printers that is saved as XML in the user's application data
' folder, and builds printer info for the printers that are kept. The constructor loads the saved
' list into the printers field, but it fills the list box from the keys of the passed cache. The
' refresh button replaces both with the installed printers and their trays. Removal edits the
' printers field and the list box together. The OK button writes the printers field back to the
' XML file, adds a PrinterInfo to PrinterCacheNew for each name not yet there, and closes with
' DialogResult OK.
Imports System.IO
Imports System.Linq
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports System.Xml.Serialization
Imports Selvolio.Central
Imports galvolin.common.xptrace.XPTrace
Imports GALVOLIN.PDF

Public Class frmDruckerliste

    ''' <summary>
    ''' Filled only on OK and keyed by printer name. It starts empty and does not receive the
    ''' entries of the cache passed to the constructor.
    ''' </summary>
    Public PrinterCacheNew As New Dictionary(Of String, PrinterInfo)
    ''' <summary>
    ''' The list that is saved on OK. It is loaded from the XML file, rebuilt on refresh and trimmed
    ''' on removal.
    ''' </summary>
    Private printers As New PrinterList()
    Private tracer As New common.xptrace.XPTrace("frmDruckerliste", common.contracts.XPtraceAssemblyDebug.Textverarbeitung)
    ''' <summary>
    ''' Profile file that the Abschrift and PDF print settings are read from.
    ''' </summary>
    Private sIniFile As String

    Public Sub New(printerCache As Dictionary(Of String, PrinterInfo), iniFile As String)

        Try

            InitializeComponent()
            CenterToParent()
            sIniFile = iniFile
            ' Loading and filling the list box share one Try, so a failure while reading the XML
            ' file also skips adding the list box items.
            LoadPrinterSettings()

            For Each printerKeyValuePair In printerCache
                listPrinters.Items.Add(printerKeyValuePair.Key.ToString())
            Next

        Catch ex As Exception

            tracer.Monitor("frmDruckerlisteNew", ex.Message)

        End Try

    End Sub

    Private Sub btnRefreshPrinter_Click(sender As System.Object, e As EventArgs) Handles btnRefreshPrinter.Click
        Try
            RefreshPrinterSettings()
            listPrinters.Items.Clear()

            For Each pw As PrinterWord In printers.Items
                listPrinters.Items.Add(pw.PrinterName)
            Next

        Catch ex As Exception

            tracer.Monitor("RefreshPrinterList", ex.Message)

        End Try
    End Sub

    Private Sub RefreshPrinterSettings()
        Dim newPrinterInfo As PrinterInfo
        Dim newPrinterWord As PrinterWord
        Dim useAbschrift As Boolean

        printers.Items.Clear()

        ' Tray use is off when PDF printing is on. Otherwise a Komplett value of 2 turns it off:
        ' "2" gives False, while "1", a missing key (default "1") or non-numeric text (Val gives
        ' 0) gives True.
        If (DruckersteuerungVoreinstellung()) Then
            useAbschrift = False
        Else
            useAbschrift = CInt(Val(common.ramain.RARuntime.Instance.RAGetProfile("Abschrift", "Komplett", "1", sIniFile))) <> 2
        End If

        ' Each installed printer becomes one PrinterWord whose trays are copied by name and ID
        ' from the PrinterInfo built for it.
        For Each wPrinter As String In Printing.PrinterSettings.InstalledPrinters

            newPrinterInfo = New PrinterInfo(wPrinter, tracer, useAbschrift)
            newPrinterWord = New PrinterWord(wPrinter)

            Dim ps As New System.Drawing.Printing.PrinterSettings()
            ps.PrinterName = wPrinter


            For Each t As common.out.Printer.Printer.P_Schacht In newPrinterInfo.Trays
                newPrinterWord.PrinterTrays.Add(New PrinterTray(t.Schachtname, t.SchachtID))
            Next

            printers.Items.Add(newPrinterWord)
        Next

    End Sub

    Private Sub LoadPrinterSettings()

        Dim filePath As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "SELVOLIO\Word\PrinterSettings.xml")
        Dim ser As New XmlSerializer(GetType(PrinterList))
        printers.Items.Clear()

        ' When the file does not exist, printers stays empty after the Clear above.
        If IO.File.Exists(filePath) Then

            Using streamReader As New IO.FileStream(filePath, IO.FileMode.Open)
                printers = TryCast((ser.Deserialize(streamReader)), PrinterList)

            End Using
        End If
    End Sub


    Private Sub btnRemovePrinter_Click(sender As Object, e As EventArgs) Handles btnRemovePrinter.Click

        Try
            ' Blocks removal when every item is selected, so 3 of 3 is refused while 2 of 3 is
            ' allowed and leaves one printer. An empty list also lands here, since 0 >= 0.
            If listPrinters.SelectedItems.Count >= listPrinters.Items.Count Then
                Selvolio.Central.Ui.Dialogs.MessageDialog.Show("Die Druckerliste darf nicht leer sein!", "Druckerliste aktualisieren")
            Else


                If printers.Items.Count > 0 Then

                    For Each selectedPrinter As String In listPrinters.SelectedItems
                        Dim listItem = From s As PrinterWord In printers.Items
                            Where s.PrinterName = selectedPrinter
                        ' Only the first PrinterWord with the selected name is removed, so a
                        ' duplicated name keeps its other entries in the saved list.
                        If listItem.Any() Then printers.Items.Remove(listItem.First())
                    Next

                End If

                ' The selection is copied with ToList because removing an item from the list box
                ' changes SelectedItems while it is being enumerated.
                For Each selectedPrinter2 In listPrinters.SelectedItems.OfType(Of String)().ToList()
                    listPrinters.Items.Remove(selectedPrinter2)
                Next

            End If

        Catch ex As Exception

            tracer.Monitor("RemovePrinterFromList", ex.Message)

        End Try
    End Sub


    Private Sub XpsAbschluss1_ButtonOKClick(sender As System.Object, e As EventArgs) Handles XpsAbschluss1.ButtonOKClick

        Dim filePath As String
        Dim ser As XmlSerializer
        Dim newPrinterInfo As PrinterInfo
        Dim useAbschrift As Boolean

        Try

            filePath = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "SELVOLIO\Word\PrinterSettings.xml")
            ser = New XmlSerializer(GetType(PrinterList))

            ' Deleting a missing file raises no error, and the writer below is opened with append
            ' set to False.
            IO.File.Delete(filePath)

            Using textWriter As TextWriter = New StreamWriter(filePath, False, System.Text.Encoding.UTF8)

                Dim ns = New XmlSerializerNamespaces()

                ' An empty prefix and namespace keep the serializer from writing the xsi and xsd
                ' declarations on the root element.
                ns.Add(String.Empty, String.Empty)

                ser.Serialize(textWriter, printers, ns)

            End Using

            If DruckersteuerungVoreinstellung() Then
                useAbschrift = False
            Else
                useAbschrift = CInt(Val(common.ramain.RARuntime.Instance.RAGetProfile("Abschrift", "Komplett", "1", sIniFile))) <> 2
            End If

            ' Only names missing from PrinterCacheNew get a new PrinterInfo, so pressing OK again
            ' never replaces an existing entry.
            For Each printerItem As PrinterWord In printers.Items

                If Not PrinterCacheNew.ContainsKey(printerItem.PrinterName) Then

                    newPrinterInfo = New PrinterInfo(printerItem.PrinterName, tracer, useAbschrift)
                    PrinterCacheNew.Add(printerItem.PrinterName, newPrinterInfo)
                    listPrinters.Items.Add(printerItem.PrinterName)

                End If

            Next

            ' An exception earlier in this Try skips these lines, so the form stays open.
            Me.DialogResult = DialogResult.OK
            Me.Close()

        Catch ex As Exception

            tracer.Monitor("frmDruckerlisteClose", ex.Message)

        End Try
    End Sub

    Private Function DruckersteuerungVoreinstellung() As Boolean
        Dim bPDF As Boolean = False

        Try
            ' Any non-zero PDFDruck value gives True, for example "1" or "2". The default "0" and
            ' non-numeric text give False.
            bPDF = Val(common.ramain.RARuntime.Instance.RAGetProfile("Druck", "PDFDruck", "0", sIniFile)) <> 0

            If tracer.RADebugFlag Then
                If bPDF Then
                    tracer.Monitor("DrucksteuerungPre", "SELVOLIO = ExtendedPDF lt GE")
                Else
                    tracer.Monitor("DrucksteuerungPre", "Word = normal lt GE")
                End If
            End If
        Catch ex As Exception
            ' On any error while reading the profile the function returns False, so callers fall
            ' back to the Abschrift setting.
            If tracer.RADebugFlag Then
                tracer.Monitor("DrucksteuerungPre", "Word = normal weil Fehler")
            End If
        End Try

        Return bPDF
    End Function

    Private Sub XpsAbschluss1_ButtonAbbruchClick(sender As System.Object, e As EventArgs) Handles XpsAbschluss1.ButtonAbbruchClick
        ' Closes without writing the XML file or adding anything to PrinterCacheNew.
        Me.Close()
    End Sub
End Class
