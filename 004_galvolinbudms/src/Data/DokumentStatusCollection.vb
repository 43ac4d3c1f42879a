Namespace Data
''' <summary>
''' Diese Collection verwaltet die möglichen Dokumentenzustände aus der Maske EAktStatus.msk
''' jede Zustandsänderung wird durch das Laden der Collection reloaded
''' </summary>
Public Class DokumentStatusCollection
    Implements IEnumerable(Of KeyValuePair(Of Integer, DokumentStatus))
    Implements IDisposable
    Private _SyncRoot As New Object
    Private _Dic As New Dictionary(Of Integer, DokumentStatus)
    ''' <remarks>Die eigene Überschrift der Maske</remarks>
    Private _maskHeader As String
    <System.ComponentModel.Description("Wird ausgelöst wenn die Collection erneut eingelesen wurde.")>
    Public Event Changed As EventHandler
    <System.ComponentModel.Description("Wird ausgelöst wenn bevor die Daten vom aktuellen prozess gespeichert werden")>
    Public Event BeforeSave As EventHandler
    <System.ComponentModel.Description("Wird ausgelöst wenn nachdem die Daten vom aktuellen prozess gespeichert wurden")>
    Public Event AfterSave As EventHandler
    Private Sub New()
        Me.Load()
    End Sub

    ''' <summary>
    ''' Gibt die Anzahl von Dokumentenstatus in der Collection zurück
    ''' </summary>
    Public ReadOnly Property Count As Integer
        Get
            Return _Dic.Count
        End Get
    End Property

    ''' <summary>
    ''' Implementierung für die Aufzählung
    ''' </summary>
    Public Function GetEnumerator() As IEnumerator(Of System.Collections.Generic.KeyValuePair(Of Integer, DokumentStatus)) _
        Implements System.Collections.Generic.IEnumerable(Of System.Collections.Generic.KeyValuePair(Of Integer, DokumentStatus)).GetEnumerator
        Return _Dic.GetEnumerator
    End Function
    ''' <summary>
    ''' Dokumentenstatus zu einer ID suchen
    ''' </summary>
    Public Function TryGetValue(ByVal ID As Integer, ByRef value As DokumentStatus) As Boolean
        Return _Dic.TryGetValue(ID, value)
    End Function
    ''' <summary>
    ''' Die ID prüfen ob sie vorhanden ist
    ''' </summary>
    Public Function ContainsID(ID As Integer) As Boolean
        Return _Dic.ContainsKey(ID)
    End Function

    ''' <summary>
    ''' Speichern der Maske
    ''' </summary>
    Public Sub Save()
        If Me.DataChanged Then
            Me.DataChanged = False ' damit der Filewatcher nicht zuspät das changed Flag rücksetzt, können dinge doppelt angestossen werden z.B. Schriebe in den Steuerbereich
            RaiseEvent BeforeSave(Me, New EventArgs())
            Dim aArrTemp = (From item In Me _
                            Let textline = item.Value.GetTextLine _
                            Select textline).ToArray

            WritePlainAnsiText(MaskFilename, String.Join(Environment.NewLine, aArrTemp))
            Load()
            RaiseEvent AfterSave(Me, New EventArgs())
        End If
    End Sub
    ''' <summary>
    ''' Daten nochmals laden
    ''' </summary>
    Public Sub reloadData()
        Load()
    End Sub

    Friend Property DataChanged As Boolean

    Private Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return Me.GetEnumerator()
    End Function
    ''' <summary>
    ''' Lädt das Dokumentenstatus
    ''' </summary>
    ''' <remarks>aka: ReadAppData</remarks>
    Private Sub Load()
        Dim aArrTemp As String() = ReadPlainAnsiText(MaskFilename).Split(New String() {ControlChars.CrLf}, StringSplitOptions.RemoveEmptyEntries)
        SyncLock _SyncRoot
            Dim docState As New DokumentStatus
            _Dic.Clear()
            _Dic.Add(docState.ID, docState)
            For Each Line In aArrTemp
                If Len(Line) > 0 Then
                    docState = New DokumentStatus(Line)
                    If Not _Dic.ContainsKey(docState.ID) Then
                        _Dic.Add(docState.ID, docState)
                    End If
                End If
            Next
            DataChanged = False
        End SyncLock
        RaiseEvent Changed(Me, New EventArgs())
    End Sub
#Region "Properties"
    Friend Shared ReadOnly Property MaskFilename As String
        Get
            Dim sMaskenFile As String = galvolin.common.ramain.StringExtensions.CombinePath(galvolin.common.ramain.RARuntime.Instance.RAPlatz.sPoolPath, "mas\EAkteDocStatus.msk")
            If System.IO.File.Exists(sMaskenFile) Then
                Return sMaskenFile
            Else
                Return galvolin.common.ramain.StringExtensions.CombinePath(galvolin.common.ramain.RARuntime.Instance.RAPlatz.sDatPath, "mas\EAkteDocStatus.msk")
            End If
        End Get
    End Property
#End Region
#Region "Hilfsfunktionen"
    ''' <summary>
    ''' trailing newline characters abhacken
    ''' </summary>
    ''' <param name="Text">Text bei dem die achterste 2 Zeichen geprüft werden ob diese vbcrlf sind und entfernt werden sollen</param>
    Private Function RTrimNewLine(ByVal Text As String) As String
        Dim lAsc As Long
        For lAsc = 0 To 1
            Select Case Asc(Right(Text, 1))
                Case 10, 13
                    Text = Left(Text, Len(Text) - 1)
            End Select
        Next
        Return Text
    End Function
    ''' <summary>
    ''' leading newline characters abhacken
    ''' </summary>
    ''' <param name="Text">Text bei dem die 2 vordersten Zeichen geprüft werden ob diese vbcrlf sind und entfernt werden sollen</param>
    Private Function LTrimNewLine(ByVal Text As String) As String
        Dim lAsc As Long
        For lAsc = 0 To 1
            Select Case Asc(Left(Text, 1))
                Case 10, 13
                    Text = Mid(Text, 2)
            End Select
        Next
        Return Text
    End Function

#End Region
#Region "Dispose"
    Private disposedValue As Boolean

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#Region "Shared Instance"
    Private Shared _Instance As New DokumentStatusCollection

    ''' <summary>
    ''' Singleton der Collection
    ''' </summary>
    Public Shared ReadOnly Property Instance As DokumentStatusCollection
        Get
            Return _Instance
        End Get
    End Property

#End Region
#Region "File Watcher"
    Private Shared _FileChangeWatcher As New FileChangeWatcher(MaskFilename)

    Shared Sub New()
        ' Event für die Klasse verbinden zum File Watcher
        AddHandler _FileChangeWatcher.FileChanged, AddressOf FileChangedHandler
    End Sub

    Private Shared Sub FileChangedHandler(sender As Object, e As EventArgs)
        ' neu laden
        _Instance.Load()
    End Sub
#End Region
End Class
End Namespace
