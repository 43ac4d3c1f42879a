' Holds one printer's name and its trays as returned by
' Common.OUT.Printer.Printer.GetAvailableTrays, and declares the plain types PrinterList,
' PrinterWord and PrinterTray for XML-serializable printer lists. All three PrinterInfo
' constructors pass into _New, which checks its inputs and fills the tray list once. RefreshTrays
' loads the list again later, but only when no other thread holds _sync. Dispose empties the list
' and drops it, so Trays returns Nothing afterwards.
Imports galvolin.common.xptrace
Imports galvolin.common.contracts
Imports System.Drawing.Printing
Imports System.Threading

''' <summary>
''' WICHTIG: clsPrinterInfo kann derzeit nicht dazu verwendet werden die ausgewählte Drucker-Quelle zu selektieren.
''' Um dies zu tun bitte mit der Klasse Common.out.Printers arbeiten.
''' </summary>
''' <remarks></remarks>
Public Class PrinterInfo
    Implements IDisposable

    Private _Name As String
    Private _standard As Boolean
    ''' <summary>
    ''' Starts as an empty list in _New and is replaced as a whole by each enumeration, so callers
    ''' holding an old Trays reference keep the old list.
    ''' </summary>
    Private _schächte As List(Of Common.OUT.Printer.Printer.P_Schacht)
    Private _xptrace As XPTrace
    Private _sync As Object


    Public ReadOnly Property Trays As List(Of Common.OUT.Printer.Printer.P_Schacht)
        Get
            Return Me._schächte
        End Get
    End Property

    Public ReadOnly Property PrinterName As String
        Get
            Return Me._Name
        End Get
    End Property
    Public Sub New(ByVal Name As String, _xptrace As XPTrace)
        _New(Name, _xptrace, False)
    End Sub

    Public Sub New(ByVal Name As String, _xptrace As XPTrace, mitAlternativerSteuerung As Boolean)
        _New(Name, _xptrace, mitAlternativerSteuerung)
    End Sub
    Public Sub New(ByVal Name As String, _xptrace As XPTrace, ByVal mitAlternativerSteuerung As Boolean, ByVal usePrinterFile As Boolean)
        _New(Name, _xptrace, mitAlternativerSteuerung, usePrinterFile)
    End Sub

    Private Sub _New(ByVal Name As String, _xptrace As XPTrace, ByVal mitAlternativerSteuerung As Boolean, Optional ByVal usePrinterFile As Boolean = False)
        ' The flag given as mitAlternativerSteuerung is stored here and passed as the second
        ' argument to GetAvailableTrays on each enumeration.
        _standard = mitAlternativerSteuerung
        _sync = New Object()
        SyncLock _sync
            ' Both a name and a trace object are required; when both are missing the name check
            ' below runs first, so "No Printername defined!" is thrown.
            If Not String.IsNullOrEmpty(Name) AndAlso Not _xptrace Is Nothing Then
                Me._Name = Name
                Me._xptrace = _xptrace
                Me._schächte = New List(Of Common.OUT.Printer.Printer.P_Schacht)
                ' With usePrinterFile True nothing is enumerated, so Trays stays an empty list
                ' until RefreshTrays is called.
                If usePrinterFile = True Then
                ElseIf usePrinterFile = False Then
                    EnumerateTrays()
                End If
            ElseIf String.IsNullOrEmpty(Name) Then
                Throw New Exception("No Printername defined!")
            Else
                Throw New Exception("No Trace Object")
            End If
        End SyncLock
    End Sub
    Public Function RefreshTrays() As Boolean
        Dim Success As Boolean = False
        ' TryEnter without a timeout returns at once, so the call gives False and leaves the trays
        ' unchanged while another thread holds the lock.
        If Monitor.TryEnter(_sync) Then
            EnumerateTrays()
            Monitor.Exit(_sync)
            Success = True
        End If
        Return Success
    End Function
    Protected Sub EnumerateTrays()
        Try
            Dim lSchächte = Common.OUT.Printer.Printer.GetAvailableTrays(Me._Name, _standard)
            ' A Nothing result becomes an empty list, so a successful call never leaves Trays as
            ' Nothing.
            If lSchächte Is Nothing Then
                lSchächte = New List(Of Common.OUT.Printer.Printer.P_Schacht)
            End If
            Me._schächte = lSchächte
        Catch ex As Exception
            ' On an exception the previous list is kept, and the message is traced only when the
            ' error debug flag is set.
            If _xptrace.RADebugFlag(XPtraceSysDebug.SysDebugError) Then
                _xptrace.Monitor("EnumerateTrays", "Fehler", ex.Message)
            End If
        End Try
    End Sub

    Private disposedValue As Boolean = False        ' Wird zur Erkennung redundanter Aufrufe benötigt.

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                If Not Me._schächte Is Nothing Then
                    Me._schächte.Clear()
                    Me._schächte = Nothing
                End If
            End If
        End If
        ' Set even when disposing is False, so a later Dispose(True) no longer clears the list.
        Me.disposedValue = True
    End Sub

    ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ändern Sie diesen Code nicht. Fügen Sie Bereinigungscode in Dispose(ByVal disposing As Boolean) weiter oben ein.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

End Class

''' <summary>
''' XmlSerializer writes this as a PrinterList root with one Printer element for each entry in
''' Items.
''' </summary>
<Serializable()>
<System.Xml.Serialization.XmlRoot("PrinterList")>
Public Class PrinterList
    Private _Items As List(Of PrinterWord)
    <System.Xml.Serialization.XmlElement("Printer")>
    Public Property Items As List(Of PrinterWord)
        Get
            Return Me._Items
        End Get
        Set(value As List(Of PrinterWord))
            Me._Items = value
        End Set
    End Property
    Public Sub New()
        ' The list is created here so that deserialization and callers can add items without a
        ' null check.
        Me.Items = New List(Of PrinterWord)
    End Sub
End Class
Public Class PrinterWord
    Private _PrinterName As String
    ''' <summary>
    ''' As a public field it is serialized along with PrinterName; it starts empty for each
    ''' instance.
    ''' </summary>
    Public PrinterTrays As New List(Of PrinterTray)
    ''' <summary>
    ''' The parameterless constructor is what XmlSerializer uses to create instances.
    ''' </summary>
    Public Sub New()
    End Sub
    Public Sub New(ByVal printerName As String)
        Me.PrinterName = printerName
    End Sub
    Public Property PrinterName As String
        Get
            Return _PrinterName
        End Get
        Set(value As String)
            _PrinterName = value
        End Set
    End Property
End Class
Public Class PrinterTray
    Public Property PaperSourceName As String
    Public Property PaperTrayId As Integer
    Public Sub New()

    End Sub
    Public Sub New(paperSourceName As String, paperTrayId As Integer)
        Me.PaperSourceName = paperSourceName
        Me.PaperTrayId = paperTrayId
    End Sub
End Class
