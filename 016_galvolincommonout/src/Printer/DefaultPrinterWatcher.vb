' Keeps a usable default printer by watching the "Device" value under the per-user Windows NT
' "Windows" registry key. Start first makes sure a valid default printer is set and then begins
' monitoring. Each change either restores the last known printer when the value has become empty,
' or checks the new value and falls back through the available printers. All state is static and
' guarded by one lock, which SyncObject also exposes to callers. After Stop, DefaultPrinterName
' reads the default printer from Printer instead of the registry value.
Imports galvolin.common.out.General.RegistryUtils

Namespace Printer

    ''' <summary>
    ''' Überwacht den DefaultPrinter
    ''' </summary>
    Public Class DefaultPrinterWatcher

        ''' <summary>
        ''' Serializes the change handler with Start and Stop; outside code can take the same lock
        ''' through SyncObject.
        ''' </summary>
        Private Shared _DefaultPrinterChangeWatcherLock As New Object
        Private Shared WithEvents _DefaultPrinterChangeWatcher As RegistryKeyMonitor
        ''' <summary>
        ''' Last default printer that passed the validity check; it is restored when the registry
        ''' value turns empty and cleared when no printer could be set.
        ''' </summary>
        Private Shared _LastDefaultPrinter As String

        Private Shared Sub _DefaultPrinterChange_RegChanged(sender As Object, e As EventArgs) Handles _DefaultPrinterChangeWatcher.RegChanged

            Try
                ' The change handler runs under the same lock as Start and Stop, so it cannot
                ' interleave with creating or disposing the monitor.
                SyncLock _DefaultPrinterChangeWatcherLock

                    Dim currentDefaultPrinter As String = CStr(_DefaultPrinterChangeWatcher.Value)

                    If String.IsNullOrEmpty(currentDefaultPrinter) Then
                        mMain.clsDebug.Trace("_DefaultPrinterChange_RegChanged", "!!! ACHTUNG !!! Standarddrucker ist leer ==> wird wieder auf den letzten Wert gesetzt")

                        ' Before any valid printer has been remembered there is nothing to
                        ' restore, so an empty value is left as it is.
                        If Not String.IsNullOrEmpty(_LastDefaultPrinter) Then
                            Printer.SetDefaultPrinter(_LastDefaultPrinter)
                        End If

                    Else
                        mMain.clsDebug.Trace("_DefaultPrinterChange_RegChanged", String.Format("Standarddrucker wurde geändert: {0}", currentDefaultPrinter))
                        ' A non-empty value is not accepted as is; TrySetDefaultPrinter checks it
                        ' and may replace it.
                        TrySetDefaultPrinter()

                    End If

                End SyncLock

            Catch ex As Exception
                ' Errors are reported here and not passed back to the monitor.
                ex.ErrorMessage(True)
            End Try

        End Sub

        ''' <summary>
        ''' Errors raised by the monitor are only reported; monitoring is not stopped here.
        ''' </summary>
        Private Shared Sub _DefaultPrinterChange_Error(sender As Object, e As System.IO.ErrorEventArgs) Handles _DefaultPrinterChangeWatcher.Error
            e.GetException.ErrorMessage(True)
        End Sub

        ''' <summary>
        ''' Leaves a valid default printer unchanged and only remembers it. Otherwise it tries
        ''' printers in preference order and stops at the first one whose SetDefaultPrinter call
        ''' does not throw.
        ''' </summary>
        Private Shared Sub TrySetDefaultPrinter()

            If Printer.IsDefaultPrinterValid Then
                _LastDefaultPrinter = Printer.GetDefaultPrinter(False)
                Return
            End If

            Dim Printers As List(Of String) = Printer.GetAvailablePrinters()
            ' Names containing "XPS" come first and names containing "SELVOLIO" or "DictaNet" come
            ' last. OrderBy is stable and Contains is case-sensitive. Example: {"DictaNet 1",
            ' "Laser", "XPS"} becomes {"XPS", "Laser", "DictaNet 1"}.
            Dim orderedPrinters = Printers.OrderBy(Function(p)
                                                       If p.Contains("XPS") Then
                                                           Return 1
                                                       ElseIf p.Contains("SELVOLIO") Or p.Contains("DictaNet") Then
                                                           Return 3
                                                       Else
                                                           Return 2
                                                       End If
                                                   End Function)


            For Each curPrinter In orderedPrinters
                Try
                    Printer.SetDefaultPrinter(curPrinter)
                    ' That printer stays set even if it still fails the validity check; in that
                    ' case _LastDefaultPrinter keeps its earlier value.
                    If Printer.IsDefaultPrinterValid Then
                        _LastDefaultPrinter = Printer.GetDefaultPrinter(False)
                    End If
                    Return
                Catch ex As Exception
                    ex.ErrorMessage(True)
                End Try
            Next

            ' Reached when the printer list is empty or every attempt threw, so nothing valid is
            ' left to restore later.
            _LastDefaultPrinter = Nothing

        End Sub

        Public Shared Sub Start()

            ' Each call creates a new monitor for the Device value and assigns it to the shared
            ' field.
            SyncLock _DefaultPrinterChangeWatcherLock
                ' Überwachung Standarddrucker Wechsel
                _DefaultPrinterChangeWatcher = New RegistryKeyMonitor("HKEY_CURRENT_USER\Software\Microsoft\Windows NT\CurrentVersion\Windows", "Device")
                Try
                    'Sicherstellen das ein Defautldrucker eingestellt ist falls es von Anwendung zu Anwendung einen Unterschied gibt
                    TrySetDefaultPrinter()
                    _DefaultPrinterChangeWatcher.Start()
                Catch ex As Exception
                    ' On failure the monitor is stopped, disposed and cleared, so IsStarted then
                    ' reports False.
                    ex.ErrorMessage(True)
                    Try
                        _DefaultPrinterChangeWatcher.Stop()
                        _DefaultPrinterChangeWatcher.Dispose()
                        _DefaultPrinterChangeWatcher = Nothing
                    Catch ex2 As Exception
                        ex2.ErrorMessage(True)
                    End Try

                End Try
            End SyncLock

        End Sub

        Public Shared Sub [Stop]()
            ' Does nothing when not started. If Stop or Dispose throws, the field keeps the
            ' monitor and IsStarted stays True.
            SyncLock _DefaultPrinterChangeWatcherLock
                ' Überwachung Standarddrucker Wechsel
                If _DefaultPrinterChangeWatcher IsNot Nothing Then
                    Try
                        _DefaultPrinterChangeWatcher.Stop()
                        _DefaultPrinterChangeWatcher.Dispose()
                        _DefaultPrinterChangeWatcher = Nothing
                    Catch ex As Exception
                        ex.ErrorMessage(True)
                    End Try
                End If
            End SyncLock
        End Sub

        Public Shared ReadOnly Property SyncObject As Object
            Get
                Return _DefaultPrinterChangeWatcherLock
            End Get
        End Property

        Public Shared ReadOnly Property IsStarted As Boolean
            Get
                Return _DefaultPrinterChangeWatcher IsNot Nothing
            End Get
        End Property

        Public Shared ReadOnly Property DefaultPrinterName() As String
            Get
                ' While monitoring, the raw value is cut before its first comma, so
                ' "Laser,abc,def" gives "Laser". A value with no comma is returned unchanged, and
                ' so is an empty value or Nothing.
                If _DefaultPrinterChangeWatcher IsNot Nothing Then
                    Dim currentDefaultPrinter As String = CStr(_DefaultPrinterChangeWatcher.Value)

                    If Not String.IsNullOrEmpty(currentDefaultPrinter) Then
                        Dim pos = currentDefaultPrinter.IndexOf(","c)
                        If pos >= 0 Then
                            currentDefaultPrinter = currentDefaultPrinter.Substring(0, pos)
                        End If
                    End If

                    Return currentDefaultPrinter
                Else
                    ' When not started, the name comes from Printer.GetDefaultPrinter instead of
                    ' the registry value.
                    Return Printer.GetDefaultPrinter(False)
                End If
            End Get

        End Property

    End Class

End Namespace
