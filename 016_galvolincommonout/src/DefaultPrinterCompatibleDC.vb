' Obtains a device context compatible with the default printer. It runs a print job through a
' PreviewPrintController and, inside the PrintPage callback, creates a DC from the page graphics'
' handle. The job is cancelled from that callback, so nothing is output. The created handle is
' kept in m_hDC, exposed through Hdc and deleted by Dispose.
Imports System.Drawing.Printing
Imports galvolin.common.contracts
Imports System.Threading
Imports System.Runtime.InteropServices
Public Class DefaultPrinterCompatibleDC
    Implements IDisposable


    Private m_hDC As IntPtr
    Public ReadOnly Property Hdc As IntPtr
        Get
            Return m_hDC
        End Get
    End Property

    ''' <summary>
    ''' The lock is shared across instances so that concurrent constructors never run their print
    ''' jobs at the same time.
    ''' </summary>
    Public Shared _lock As New Object
    Public Sub New()
        SyncLock _lock
            Dim pd As New PrintDocument()
            pd.PrinterSettings = New PrinterSettings
            pd.PrintController = New PreviewPrintController
            AddHandler pd.PrintPage, AddressOf PrintPage
            Try
                ' If printing fails, the error goes to Helper.ErrorMessage and Hdc stays
                ' IntPtr.Zero.
                pd.Print()
            Catch ex As System.Exception
                Helper.ErrorMessage(ex, True)
            End Try
            RemoveHandler pd.PrintPage, AddressOf PrintPage
        End SyncLock
    End Sub

    Private Sub PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        e.Cancel = True
        Dim hDC As IntPtr = IntPtr.Zero
        Dim MAX_TRIES As Integer = 10
        Try
            hDC = e.Graphics.GetHdc

            ' Up to ten attempts are made, 200 ms apart, while InvalidPrinterException occurs, and
            ' the tenth failure is rethrown wrapped in RAOutputException.
            For i As Integer = 1 To MAX_TRIES
                Try
                    m_hDC = CreateCompatibleDC(hDC)
                    Exit For
                Catch ex As InvalidPrinterException
                    If i = MAX_TRIES Then
                        Throw New contracts.Exceptions.RAOutputException("Fehler beim Ermitteln des HDC des Standarddruckers", ex)
                    Else
                        Thread.Sleep(200)
                    End If
                End Try
            Next
        Finally
            ' The printer's HDC is released even on failure, and only the compatible DC outlives
            ' this callback.
            If Not hDC.Equals(IntPtr.Zero) Then
                e.Graphics.ReleaseHdc(hDC)
            End If
        End Try
    End Sub

    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If Me.m_hDC <> IntPtr.Zero Then
                DeleteDC(m_hDC)
                Me.m_hDC = IntPtr.Zero
            End If
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region


End Class
