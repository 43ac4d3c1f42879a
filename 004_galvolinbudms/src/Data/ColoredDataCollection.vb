' Keeps a keyed set of items mirrored from a text file, one item per line, and writes it back on
' Save. Loading skips the file's first line and always inserts a default item built from
' KeyDefaultValue. It then parses each remaining non-empty line through the item's
' Initialize(String). A FileChangeWatcher reloads the set whenever the file changes, and Save
' stops that watcher while writing so the data is read back only through its own Load. _SyncRoot
' guards the dictionary during loading, adding, clearing and text export, and Changed is raised
' after every load.
Imports System.Drawing
Imports galvolin.common.ramain

Namespace Data
    Public MustInherit Class ColoredDataCollection(Of TKey, TColoredDataItem As {New, ColoredDataItem(Of TKey)})
        Implements IDisposable
        Implements IDataChanged
        Implements IEnumerable(Of KeyValuePair(Of TKey, TColoredDataItem))
        Protected _SyncRoot As Object = New Object
        Protected _Dic As New Dictionary(Of TKey, TColoredDataItem)

        Private _maskHeader As String
        Friend MustOverride ReadOnly Property Filename() As String



        Private WithEvents _FileChangeWatcher As FileChangeWatcher


        <System.ComponentModel.Description("Wird ausgelöst wenn die Collection erneut eingelesen wurde.")>
        Event Changed As EventHandler
        <System.ComponentModel.Description("Wird ausgelöst wenn bevor die Daten vom aktuellen prozess gespeichert werden")>
        Event BeforeSave As EventHandler
        <System.ComponentModel.Description("Wird ausgelöst wenn nachdem die Daten vom aktuellen prozess gespeichert wurden")>
        Event AfterSave As EventHandler

        ''' <summary>
        ''' Code that changes items must set this to True, because Save writes nothing while it is
        ''' False; every load resets it.
        ''' </summary>
        Friend Property DataChanged As Boolean Implements IDataChanged.DataChanged

        ''' <summary>
        ''' Loads at once, calling the derived Filename from within the base constructor, so that
        ''' override must not rely on state set in the derived constructor.
        ''' </summary>
        Friend Sub New()
            Me.reloadFile()
        End Sub

        ''' <summary>
        ''' Skips loading and watching, which leaves the collection empty until reloadFile is
        ''' called.
        ''' </summary>
        Protected Sub New(ByVal dnln As TDONOTLOADNOW)
            Me._FileChangeWatcher = Nothing
        End Sub

        ReadOnly Property Count() As Integer
            Get
                Return Me._Dic.Count
            End Get
        End Property

        Function TryGetValue(ByVal ID As TKey, ByRef value As TColoredDataItem) As Boolean
            Return Me._Dic.TryGetValue(ID, value)
        End Function

        Function ContainsID(ByVal ID As TKey) As Boolean
            Return Me._Dic.ContainsKey(ID)
        End Function


        ''' <summary>
        ''' The watcher is stopped first so the write below does not trigger a second reload, and
        ''' the Finally block restarts it whatever happens in between.
        ''' </summary>
        Sub Save()
            If Not Me.DataChanged Then Return

            Me.stopFileWatcher()
            Try
                Me.DataChanged = False

                RaiseEvent BeforeSave(Me, New EventArgs)

                ' Each entry contributes its GetTextLine output, in the dictionary's enumeration
                ' order, and the lines are joined with line breaks.
                Dim s As String() = Array.ConvertAll(Of KeyValuePair(Of TKey, TColoredDataItem), String)(Me._Dic.ToArray(), Function(item) item.Value.GetTextLine())
                WritePlainAnsiText(Me.Filename, String.Join(Environment.NewLine, s))
                ' Reading the written file back rebuilds the dictionary from disk and raises
                ' Changed before AfterSave.
                Me.Load()

                RaiseEvent AfterSave(Me, New EventArgs)

            Catch ex As Exception

            Finally
                Me.startFileWatcher()
            End Try
        End Sub

        ''' <summary>
        ''' Produces text in the shape loadFrom reads: sOption fills the header line that loadFrom
        ''' skips, followed by one line per item. Any exception is reported through ErrorMessage,
        ''' and the text appended so far is still returned.
        ''' </summary>
        Overridable Function getMaskenData(Optional ByVal sOption As String = "") As String

            Dim SB As New System.Text.StringBuilder

            Try
                SB.AppendLine(sOption)

                SyncLock Me._SyncRoot
                    For Each Pair As KeyValuePair(Of TKey, TColoredDataItem) In Me._Dic
                        SB.AppendLine(Pair.Value.GetTextLine)
                    Next Pair
                End SyncLock
            Catch ex As Exception
                ErrorMessage(ex, True)
            End Try
            Return SB.ToString
        End Function

        ''' <summary>
        ''' Stops any existing watcher first so that at most one is active; with an empty Filename
        ''' no watcher is created.
        ''' </summary>
        Friend Overridable Sub startFileWatcher()
            Me.stopFileWatcher()
            If Not String.IsNullOrEmpty(Me.Filename) Then
                Me._FileChangeWatcher = New FileChangeWatcher(Me.Filename)
                AddHandler Me._FileChangeWatcher.FileChanged, AddressOf FileChangedHandler
            End If
        End Sub

        Friend Overridable Sub stopFileWatcher()
            If Me._FileChangeWatcher IsNot Nothing Then
                RemoveHandler Me._FileChangeWatcher.FileChanged, AddressOf FileChangedHandler
                Me._FileChangeWatcher.Dispose()
                Me._FileChangeWatcher = Nothing
            End If
        End Sub

        Protected Overridable Sub loadFrom(ByVal sMaskenData As String)
            ' Lines are split on CR LF only. A missing file gives an empty string, which splits
            ' into a single empty line; after the header is skipped nothing is left, and the
            ' collection holds just the default item.
            Dim files() As String = sMaskenData.Split(New String() {vbCrLf}, StringSplitOptions.None)
            SyncLock Me._SyncRoot

                Dim item As TColoredDataItem

                item = New TColoredDataItem
                item.Initialize(item.KeyDefaultValue, String.Empty, Color.Empty)

                Me._Dic.Clear()
                ' The default item goes in first, so a file line whose parsed ID equals
                ' KeyDefaultValue is later dropped as a duplicate.
                Me._Dic.Add(item.ID, item)
                Dim index As Integer = 0
                item.Index = index


                For Each s As String In files.Skip(1) 'Die erste Zeile spar ich mir, weil ich benenne die Spalten selbst
                    If Not String.IsNullOrEmpty(s) Then
                        item = New TColoredDataItem
                        item.Initialize(s)
                        ' The first line with a given ID wins and later duplicates are discarded;
                        ' indexes follow file order and count only the lines that were kept.
                        If Not Me._Dic.ContainsKey(item.ID) Then
                            item.Index = index
                            index += 1
                            Me._Dic.Add(item.ID, item)
                        End If
                    End If
                Next s
                Me.DataChanged = False
            End SyncLock
        End Sub

        Protected Sub reloadFile()
            Me.stopFileWatcher()
            Me.Load()
            Me.startFileWatcher()
        End Sub

        ''' <summary>
        ''' Does not set DataChanged, so callers must set it for Save to write the new item.
        ''' </summary>
        Protected Sub add(ByRef key As TKey, ByRef item As TColoredDataItem)
            SyncLock Me._SyncRoot
                Me._Dic.Add(key, item)
            End SyncLock
        End Sub

        Protected Sub clear()
            SyncLock Me._SyncRoot
                Me._Dic.Clear()
            End SyncLock
        End Sub

        Protected Sub raiseChangedEvent()
            RaiseEvent Changed(Me, New EventArgs)
        End Sub

#Region "- private  -"
        ''' <summary>
        ''' Reads the file if it exists and otherwise loads from empty text; Changed is raised in
        ''' both cases.
        ''' </summary>
        Private Sub Load()
            Dim sData As String = String.Empty
            If IO.File.Exists(Me.Filename) Then
                sData = Tools.ReadPlainAnsiText(Filename)
            End If
            Me.loadFrom(sData)
            RaiseEvent Changed(Me, New EventArgs)
        End Sub

        ''' <summary>
        ''' Removes at most two line-break characters from the end, one per pass: "abc" &amp; vbCrLf
        ''' becomes "abc", while three trailing LFs leave one behind.
        ''' </summary>
        Private Function RTrimNewLine(ByVal Text As String) As String

            Dim i As Long = 0
            While i < 2

                Dim ASCII As Integer = Asc(Microsoft.VisualBasic.Right(Text, 1))

                If ASCII = 10 Or ASCII = 13 Then
                    Text = Microsoft.VisualBasic.Left(Text, Len(Text) - 1)
                End If
                i += 1
            End While
            RTrimNewLine = Text
        End Function

        ''' <summary>
        ''' Works like RTrimNewLine, but from the start of the text, removing at most two leading CR
        ''' or LF characters.
        ''' </summary>
        Private Function LTrimNewLine(ByVal Text As String) As String
            Dim i As Long = 0
            While i < 2

                Dim ASCII As Integer = Microsoft.VisualBasic.Asc(Microsoft.VisualBasic.Left(Text, 1))

                If ASCII = 10 Or ASCII = 13 Then
                    Text = Microsoft.VisualBasic.Mid(Text, 2)
                End If
                i += 1
            End While
            LTrimNewLine = Text
        End Function

        Private disposedValue As Boolean

        ' IDisposable
        Protected Overridable Sub Dispose(disposing As Boolean)
            ' Only the watcher is released, and only on an explicit Dispose; later calls do
            ' nothing further.
            If Not Me.disposedValue Then
                If disposing Then
                    Me.stopFileWatcher()
                End If
            End If
            Me.disposedValue = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
            Me.Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        Private Sub FileChangedHandler(sender As Object, e As EventArgs) Handles _FileChangeWatcher.FileChanged
            Me.Load()
        End Sub


#End Region

        ''' <summary>
        ''' Serves only as a marker that selects the constructor which skips loading.
        ''' </summary>
        Protected Enum TDONOTLOADNOW
            DoNotLoadNow
        End Enum
        Private Function GetEnumerator1() As IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return Me.GetEnumerator()

        End Function

        ''' <summary>
        ''' Hands out the dictionary's own enumerator directly, without taking _SyncRoot.
        ''' </summary>
        Public Function GetEnumerator() As IEnumerator(Of KeyValuePair(Of TKey, TColoredDataItem)) Implements IEnumerable(Of KeyValuePair(Of TKey, TColoredDataItem)).GetEnumerator
            Return DirectCast(Me._Dic.GetEnumerator(), IEnumerator(Of KeyValuePair(Of TKey, TColoredDataItem)))
        End Function

    End Class
End Namespace
