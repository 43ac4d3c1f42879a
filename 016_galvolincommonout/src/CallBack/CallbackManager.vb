' Runs queued callback objects on a Windows Forms timer, each after its own delay. Add puts an
' object in the list and enables the timer. Every tick disables the timer, runs each object whose
' delay since construction has passed, drops those whose Run returned True, and re-enables the
' timer while any remain. An integer counter shared by Add and the tick handler keeps them from
' using the list at the same moment. Dispose stops and releases the timer, after which Add does
' nothing.
Namespace CallBack
    ''' <summary>
    ''' Klasse, die synchron laufende CallbackObjekte verwalten kann
    ''' </summary>
    ''' <remarks></remarks>
    <Obsolete()>
    Public Class CallbackManager
        Implements IDisposable

#Region "Klassen"
        ''' <summary>
        ''' Abstrakte Klasse zum Ableiten von "CallbackKlassen"
        ''' </summary>
        ''' <remarks></remarks>
        Public MustInherit Class CallBack

#Region "Membervariables"
            ''' <summary>
            ''' Construction time in DateTime ticks (100 ns units), so the delay counts from
            ''' creation, not from the call to Add.
            ''' </summary>
            Public ReadOnly Created As Long
            Private m_Interval As Long
#End Region

#Region "Abstrakte Schnittstelle"
            ''' <summary>
            ''' True means finished; False keeps the object, and since its delay has already passed
            ''' it runs again on every later tick.
            ''' </summary>
            Public MustOverride Function Run() As Boolean
            ''' <summary>
            ''' When True, Add replaces an existing entry of exactly the same runtime type instead
            ''' of keeping both.
            ''' </summary>
            Public MustOverride ReadOnly Property SingleCallbackObject() As Boolean
#End Region

#Region "Properties"

            ''' <summary>
            ''' Delay in milliseconds, because the tick handler divides elapsed ticks by 10000
            ''' before comparing; 500 means half a second.
            ''' </summary>
            Public Property Interval() As Long
                Get
                    Return m_Interval
                End Get
                Set(ByVal value As Long)
                    m_Interval = value
                End Set
            End Property

#End Region

#Region "Konstruktor"
            Protected Sub New()
                Created = Now.Ticks
            End Sub
#End Region

        End Class
#End Region

#Region "Membervariablen"
        Private _timer As Windows.Forms.Timer
        Private m_CallBackList As New List(Of CallBack)
        ''' <summary>
        ''' Greater than zero while Add or the tick handler is walking or changing the list.
        ''' </summary>
        Private m_LockCounter As Integer
#End Region

#Region "Methoden"
        Public Sub New(ByVal parentcontainer As System.ComponentModel.IContainer)
            MyBase.New()
            _timer = New Windows.Forms.Timer(parentcontainer)
            AddHandler _timer.Tick, AddressOf timer_Tick
        End Sub

        Public Sub New()
            MyBase.New()
            _timer = New Windows.Forms.Timer()
            AddHandler _timer.Tick, AddressOf timer_Tick
        End Sub

        ''' <summary>
        ''' Fügt der Callback-Liste ein Objekt hinzu und startet den Timer... 
        ''' </summary>
        ''' <param name="callbackobject">Neues Callback-Objekt</param>
        ''' <remarks></remarks>
        Public Sub Add(ByVal callbackobject As CallBack)
            If Not _timer Is Nothing Then
                While m_LockCounter > 0
                    ' The timer's Interval is never set here, so with the Windows Forms default of
                    ' 100 ms this polls every 50 ms.
                    System.Threading.Thread.Sleep(_timer.Interval \ 2)
                End While
                m_LockCounter += 1
                If callbackobject.SingleCallbackObject Then
                    For Each cbo As CallBack In m_CallBackList
                        ' Exact type comparison, so subclasses are not replaced; only the first
                        ' match is removed, and leaving the loop right after removal keeps the
                        ' enumerator off the changed list.
                        If cbo.GetType().Equals(callbackobject.GetType()) Then
                            m_CallBackList.Remove(cbo)
                            Exit For
                        End If
                    Next cbo
                End If
                m_CallBackList.Add(callbackobject)
                m_LockCounter -= 1

                If Not _timer Is Nothing Then
                    _timer.Enabled = True
                End If
            End If
        End Sub

        Private Sub timer_Tick(sender As Object, e As EventArgs)
            Dim t As Windows.Forms.Timer = DirectCast(sender, Windows.Forms.Timer)

            ' Stopping the timer first keeps a slow Run from letting ticks pile up.
            t.Enabled = False

            Dim _remove As New List(Of CallBack)

            ' If Add holds the list, this tick is skipped and the timer restarts below.
            If m_LockCounter = 0 Then
                m_LockCounter += 1
                Try
                    For Each c As CallBack In m_CallBackList
                        ' Example: created 6,000,000 ticks ago gives 600 ms, which passes an
                        ' Interval of 500.
                        If (Now.Ticks - c.Created) / 10000.0 >= c.Interval Then
                            If c.Run Then
                                _remove.Add(c)
                            End If
                        End If
                    Next c

                    ' Removal waits until after the loop because changing the list inside For Each
                    ' breaks its enumerator.
                    For Each r As CallBack In _remove
                        m_CallBackList.Remove(r)
                    Next
                Finally
                    '
                    ' Do not change order!
                    '
                    ' We first have to remove all delayed CallBack instances from our
                    ' list and if possible shutdown and re-enable the timer causing
                    ' a new call, if any CallBack instance returned True when calling
                    ' Run
                    '
                    m_LockCounter -= 1
                End Try
            End If

            ' An empty list leaves the timer off until the next Add.
            If m_CallBackList.Count > 0 Then
                t.Enabled = True
            End If
        End Sub

#Region "Dispose-Functionality"

#Region "IDisposable Support"
        Private disposedValue As Boolean = False ' Ermittelt, ob Aufrufe redundant sind.

        ' IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                    If Not _timer Is Nothing Then
                        _timer.Enabled = False
                        RemoveHandler _timer.Tick, AddressOf timer_Tick
                        _timer.Dispose()
                        _timer = Nothing
                    End If
                End If
            End If
            Me.disposedValue = True
        End Sub

#Region " IDisposable Support "
        ' Diese Funktion wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region
#End Region

#End Region

#End Region

    End Class
End Namespace
