' Builds one shared collection of correspondence short codes (DKS keys), made of the pseudo keys
' from DKSDefinition plus the entries of the maskor?*.msk files in the Mas folder under the data
' path, and keeps it in step with those files. init rebuilds it: reset disposes the loaded mask
' collections and refills the pseudo keys, then each mask file is loaded, watched through its
' Changed event and merged in. Each DKSKeyItem remembers its source file and original ID, so
' externMaskeHasChanged can write remote edits back into the right mask file and save it. The
' shared _bOnCriticalSection flag keeps init, the change handler and the write-back from running
' inside one another. getMaskenData renders the collection as locked grid text, ordered by
' DKSKeyItem's comparison.
Imports System.IO
Imports galvolin.common.ramain
Imports galvolin.common.framework.Interfaces
Imports galvolin.common.framework.UI.Controls
Imports galvolin.common.framework.Data
Imports galvolin.common

Namespace Data
    Public Class DKSKeyCollection
        Inherits ColoredDataCollection(Of String, DKSKeyItem)

        '******************************************************************************************
        ' Singleton
        '******************************************************************************************

        Private Shared _Instance As DKSKeyCollection

        ''' <summary>
        ''' Runs before the first use of the type, so Instance always returns the same, already
        ''' filled collection.
        ''' </summary>
        Shared Sub New()
            _Instance = New DKSKeyCollection
        End Sub

        Friend Sub New()
            ' Passes the DoNotLoadNow option, and init builds the content instead. Because the
            ' collection has no file of its own, Filename returns an empty string.
            MyBase.New(ColoredDataCollection(Of String, DKSKeyItem).TDONOTLOADNOW.DoNotLoadNow)
            init()
        End Sub

        Public Shared ReadOnly Property Instance As DKSKeyCollection
            Get
                Return _Instance
            End Get
        End Property

        '******************************************************************************************
        ' Only for reading Masken and changing by externer Thread (Online-Remote-Client)
        '******************************************************************************************
        Public Function externMaskeHasChanged(ByVal sChangedMaskenData As String) As Boolean
            ' Returns False without touching anything while a rebuild or another write-back holds
            ' the flag, so the caller learns that the change was not applied.
            If _bOnCriticalSection Then
                Return False
            End If

            Try
                _bOnCriticalSection = True

                ' externe Masken-Daten laden
                SyncLock _SyncRoot
                    Using dicColDaten As New FColoredDataCollection()
                        ' The incoming text is parsed into a temporary collection that is disposed
                        ' after the loop. Only its items whose IDs match an existing entry matter.
                        dicColDaten.loadFromRawData(sChangedMaskenData)

                        For Each kvpChgDaten As KeyValuePair(Of String, FColoredDataItem) In dicColDaten
                            ' The raw incoming ID is looked up directly, without makeValidDKSKey,
                            ' so it must already equal the normalised key held here.
                            Dim keyChg As String = kvpChgDaten.Value.ID
                            Dim itmDKS As DKSKeyItem = Nothing

                            ' Gibt es die DKS? Bei gleichem Text und gleicher Farbe alles unveraendert, sonst austauschen
                            If TryGetValue(keyChg, itmDKS) Then
                                ' An unchanged text and colour leaves both the entry and its mask
                                ' file untouched.
                                If itmDKS.hasChanged(kvpChgDaten.Value.Text, kvpChgDaten.Value.Color) Then
                                    ' Daten aktualisieren
                                    itmDKS.Initialize(keyChg, kvpChgDaten.Value.Text, kvpChgDaten.Value.Color)

                                    ' The mask file is keyed by the original ID, which can differ
                                    ' from the normalised key. Pseudo keys have no mask file, so
                                    ' only their in-memory item changes.
                                    Dim keyOriginal As String = itmDKS.TheOriginalID
                                    Dim sMaskenfile As String = itmDKS.TheAssocMaskenFile

                                    ' Zugehörige Masken-Data holen
                                    Dim datMaskenData As FColoredDataCollection = Nothing
                                    Dim itmMask As FColoredDataItem = Nothing

                                    If _dicMasken.ContainsKey(sMaskenfile) Then
                                        datMaskenData = _dicMasken(sMaskenfile)
                                        ' The watcher is stopped before the file is modified, so
                                        ' the coming Save does not come back as a Changed event
                                        ' from this file.
                                        datMaskenData.stopFileWatcher()

                                        If datMaskenData.TryGetValue(keyOriginal, itmMask) Then
                                            itmMask.Initialize(keyOriginal, kvpChgDaten.Value.Text, kvpChgDaten.Value.Color)
                                            ' Marks the file so that the save loop below writes
                                            ' only files that really received an edit.
                                            datMaskenData.DataChanged = True
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    End Using

                    ' geänderte Daten speichern
                    For Each kvpDatMask As KeyValuePair(Of String, FColoredDataCollection) In _dicMasken
                        If kvpDatMask.Value.DataChanged Then
                            kvpDatMask.Value.Save()
                        End If
                    Next

                    init()
                    raiseChangedEvent()

                    _bOnCriticalSection = False
                End SyncLock

                ' Any exception during parsing, updating or saving lands in the Catch and turns
                ' into False, and Finally always clears the flag.
                Return True
            Catch ex As Exception
                Return False
            Finally
                _bOnCriticalSection = False
            End Try
        End Function

        '******************************************************************************************
        ' Masken
        '******************************************************************************************
        Protected _bOnCriticalSection As Boolean = False
        ''' <summary>
        ''' The ? wildcard can also return the plain maskor.msk, which init skips by name.
        ''' </summary>
        Protected Const C_MSK_NAME_PATTERN As String = "maskor?*.msk"
        ''' <summary>
        ''' These are the grid options for the mask editor: three columns, with the third holding
        ''' the colour, and maximum lengths of 2 for the code and 30 for the description.
        ''' </summary>
        Protected Const C_MSK_OPTIONS As String =
                "Name=Korrespondenzkürzel;ColCaptions=Kürzel#Bezeichnung#Farbe;Cols=3;ColorCol=3;MaxLength=2#30;"
        ''' <summary>
        ''' Maps the full path of each loaded mask file to its parsed collection. This lets
        ''' write-backs find the file of an entry and lets reset dispose them all.
        ''' </summary>
        Protected _dicMasken As New Dictionary(Of String, FColoredDataCollection)

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            ' reset releases the mask collections and their handlers before the base class
            ' disposes itself.
            reset()
            MyBase.Dispose(disposing)
        End Sub

        Protected Sub init()
            ' Skips the rebuild when it is re-entered from maskenChanged or reached during a
            ' write-back.
            If _bOnCriticalSection Then Exit Sub

            Try
                _bOnCriticalSection = True

                reset()   ' DKS "leeren", Maskendictionary leeren

                ' Zunächst alle Masken holen
                Dim aFiles() As String = IO.Directory.GetFiles(IO.Path.Combine(RARuntime.Instance.RAPlatz.sDatPath, "Mas"),
                                                               C_MSK_NAME_PATTERN)

                If aFiles.Length > 0 Then
                    SyncLock _SyncRoot
                        For Each sMaskenFile As String In aFiles
                            ' The check ignores case, so MASKOR.MSK is skipped as well.
                            If Not sMaskenFile.ToLower.EndsWith("maskor.msk") Then  ' Diese nicht verarbeiten !
                                Dim datMaske As New FColoredDataCollection(sMaskenFile)
                                _dicMasken.Add(sMaskenFile, datMaske)
                                ' Each loaded file notifies maskenChanged, so an external edit to
                                ' any mask rebuilds the whole collection.
                                AddHandler datMaske.Changed, AddressOf maskenChanged   ' OnChangeHandler registrieren

                                For Each kvpItem As KeyValuePair(Of String, FColoredDataItem) In datMaske
                                    ' Eigentlich gültige Daten einfügen
                                    Dim sKey As String = DKSDefinition.makeValidDKSKey(kvpItem.Value.ID)

                                    ' A key is added only once. Pseudo keys and earlier files win,
                                    ' so if two files yield the same normalised key, the first
                                    ' file's text and colour are kept.
                                    If Not String.IsNullOrEmpty(kvpItem.Value.Text) _
                                        AndAlso Not String.IsNullOrEmpty(sKey) _
                                        AndAlso Not ContainsID(sKey) Then
                                        Dim DKSKey As New DKSKeyItem

                                        DKSKey.Initialize(sKey, kvpItem.Value.Text, kvpItem.Value.Color)
                                        DKSKey.TheAssocMaskenFile = sMaskenFile
                                        ' The unnormalised ID is stored because writing back must
                                        ' address the item under the key it has in the mask file.
                                        DKSKey.TheOriginalID = kvpItem.Value.ID
                                        add(DKSKey.ID, DKSKey)

                                        ' Maskenlängen
                                        DKSDefinition.chooseMaxDKSKeyLen(DKSKey.ID.Length)
                                    End If
                                Next
                            End If
                        Next
                    End SyncLock
                End If
            Catch ex As Exception
                Tools.ErrorMessage(ex, True)
            Finally
                _bOnCriticalSection = False
            End Try
        End Sub

        Protected Sub reset()
            Try
                SyncLock _SyncRoot
                    For Each kvp As KeyValuePair(Of String, FColoredDataCollection) In _dicMasken
                        ' Handlers are removed before disposal, so a disposed collection can no
                        ' longer trigger maskenChanged.
                        RemoveHandler kvp.Value.Changed, AddressOf maskenChanged   ' OnChangeHandler deregistrieren
                    Next

                    For Each kvp As KeyValuePair(Of String, FColoredDataCollection) In _dicMasken
                        kvp.Value.Dispose()
                    Next

                    _dicMasken.Clear()

                    ' Empties the keyed collection itself. The pseudo keys are then added again,
                    ' so even with no mask files the collection is never empty unless
                    ' DKSDefinition returns none.
                    clear()   ' alles raus aus dem Dictionary

                    ' Normale Werte
                    Dim lstKeys As List(Of String) = DKSDefinition.getACopyOfPseudoDKS()

                    For Each key As String In lstKeys
                        Dim keyItem As New DKSKeyItem
                        ' Pseudo keys get only an ID, with no mask file or original ID, so
                        ' TheOriginalID falls back to the ID.
                        keyItem.Initialize(key)

                        add(keyItem.ID, keyItem)
                    Next
                End SyncLock
            Catch ex As Exception
                Tools.ErrorMessage(ex, True)
            End Try
        End Sub

        Private Sub maskenChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' Ignores notifications raised while this collection is rebuilding or saving, which
            ' would otherwise start a nested rebuild.
            If _bOnCriticalSection Then Exit Sub

            init()
            raiseChangedEvent()
        End Sub

        Friend Overrides ReadOnly Property Filename As String
            Get
                Return String.Empty
            End Get
        End Property

        Public Overrides Function getMaskenData(Optional ByVal sOption As String = "") As String
            Dim sOptions As String = C_MSK_OPTIONS

            If String.IsNullOrEmpty(sOptions) Then sOptions = C_MSK_OPTIONS

            If Not sOptions.EndsWith(";") Then sOptions = sOptions & ";"
            ' With 12 entries, the header ends in
            ' "MaxLength=2#30;MaxRows=12;ColAttrib=Locked#Locked;NotMove=1;NotDel=1;NotInsert=1;",
            ' so the grid shows exactly the current rows and forbids moving, deleting or inserting
            ' them.
            sOptions = sOptions &
                       "MaxRows=" & Count.ToString() &
                       ";ColAttrib=Locked#Locked;NotMove=1;NotDel=1;NotInsert=1;"

            Dim sbData As New Text.StringBuilder

            Try
                sbData.AppendLine(sOptions)

                SyncLock _SyncRoot
                    ' Order By uses DKSKeyItem's IComparable: pattern group first, then ID.
                    For Each item As DKSKeyItem In (From kvpItem As KeyValuePair(Of String, DKSKeyItem) In _Dic
                                                    Order By kvpItem.Value
                                                    Select kvpItem.Value)
                        sbData.AppendLine(item.GetTextLine)
                    Next
                End SyncLock
            Catch ex As Exception
                Tools.ErrorMessage(ex, True)
            End Try

            Return sbData.ToString
        End Function

    End Class

    Public Class DKSKeyItem
        Inherits ColoredDataItem(Of String)
        Implements IComparable(Of DKSKeyItem)
        Implements IComparable

        Protected _theAssocMaskenFile As String = String.Empty
        Protected _theOriginalID As String = String.Empty
        ''' <summary>
        ''' The position of the first pattern an ID matches with Like sets its sort group. Here #
        ''' stands for one digit, and the empty pattern matches only an empty ID.
        ''' </summary>
        Private Shared _SpecialOrderSimpleMatchPatterns() As String =
            {"", "M#", "G#", "GR", "I#", "RS"}
        ''' <summary>
        ''' A value of -1 means the group has not been computed yet; GetSpecialOrder fills it on
        ''' first use and then reuses it.
        ''' </summary>
        Private _SpecialOrder As Integer = -1

        Protected Overrides Function ConvertString(ByVal value As String) As String
            Return value
        End Function

        Friend Overrides ReadOnly Property KeyDefaultValue As String
            Get
                Return String.Empty
            End Get
        End Property

        Friend Overridable Property TheAssocMaskenFile As String
            Get
                Return _theAssocMaskenFile
            End Get
            Set(ByVal value As String)
                _theAssocMaskenFile = value
            End Set
        End Property

        Friend Overridable Property TheOriginalID As String
            Get
                ' Entries created from pseudo keys never set an original ID, so they are addressed
                ' by their own ID.
                If String.IsNullOrEmpty(_theOriginalID) Then
                    Return ID
                Else
                    Return _theOriginalID
                End If
            End Get

            Set(ByVal value As String)
                _theOriginalID = value
            End Set
        End Property

        Private Function CompareTo(ByVal other As DKSKeyItem) As Integer Implements IComparable(Of DKSKeyItem).CompareTo
            If other IsNot Nothing Then
                ' Group numbers range from 0 to 6, so the difference cannot overflow. Sign reduces
                ' it to -1, 0 or 1.
                Dim iRc As Integer = Math.Sign(GetSpecialOrder - other.GetSpecialOrder)

                If iRc = 0 Then
                    ' Within the same group, IDs are compared with String.Compare's culture-aware
                    ' default.
                    iRc = String.Compare(ID, other.ID)
                End If

                Return iRc
            Else
                ' An item always sorts after Nothing, which is also what the untyped overload
                ' passes for objects of other types.
                Return 1
            End If
        End Function

        Private Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
            Return CompareTo(TryCast(obj, DKSKeyItem))
        End Function

        Friend Function GetSpecialOrder() As Integer
            ' For example, "G5" fails "" and "M#" and matches "G#", giving 2, and "GR" gives 3. An
            ' ID that matches no pattern ends at 6, after all pattern groups.
            If _SpecialOrder < 0 Then
                _SpecialOrder = 0

                For Each sMatch As String In _SpecialOrderSimpleMatchPatterns
                    If ID Like sMatch Then
                        Exit For
                    End If

                    _SpecialOrder += 1
                Next

            End If

            Return _SpecialOrder
        End Function

    End Class
End Namespace
