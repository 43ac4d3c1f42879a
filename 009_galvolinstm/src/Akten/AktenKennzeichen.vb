' Holds case-file markers, each a code with a description, and loads them from a tab-separated
' mask file. ClsAktenkennzeichen is a plain pair whose ToString yields the code.
' ColAktenkennzeichen wraps CollectionBase with typed access and a search by code. When it is
' built with init set to True, it reads the file from the pool path, or failing that from the data
' path. After loading, it inserts an empty entry, N and P at the front wherever the file did not
' supply them.
Imports galvolin.common.contracts

Namespace Akten
    ''' <summary>
    ''' Aktenkennzeichen
    ''' </summary>
    Public Class ClsAktenkennzeichen

        Private _Kennzeichen As String
        Private _Bezeichnung As String

        ''' <summary>
        ''' Kennzeichen
        ''' </summary>
        Public Property Kennzeichen As String
            Get
                Return _Kennzeichen
            End Get
            Set(value As String)
                _Kennzeichen = value
            End Set
        End Property

        ''' <summary>
        ''' Bezeichnung
        ''' </summary>
        Public Property Bezeichnung As String
            Get
                Return _Bezeichnung
            End Get
            Set(value As String)
                _Bezeichnung = value
            End Set
        End Property

        Public Sub New()
            Me.New("", "")
        End Sub

        ''' <summary>
        ''' Neuer Aktenkennzeichen Datensatz.
        ''' </summary>
        ''' <param name="kennzeichen">Kennzeichen</param>
        ''' <param name="bezeichnung">Bezeichnung</param>
        Public Sub New(kennzeichen As String, bezeichnung As String)
            _Kennzeichen = kennzeichen
            _Bezeichnung = bezeichnung
        End Sub

        ''' <summary>
        ''' String conversion yields only the code, not the description.
        ''' </summary>
        Public Overrides Function ToString() As String

            Return _Kennzeichen

        End Function

    End Class

    ''' <summary>
    ''' Aktenkennzeichenliste
    ''' </summary>
    Public Class ColAktenkennzeichen
        Inherits CollectionBase
        Implements IEnumerable(Of ClsAktenkennzeichen)

        ''' <summary>
        ''' Neue Liste mit Aktenkennzeichen.
        ''' </summary>
        ''' <param name="init">True wenn der Aktenkennzeichen Liste gleich initialisiert werden soll.</param>
        Public Sub New(init As Boolean)
            ' Without init the list starts empty and is filled only through Add or Insert.
            If (init) Then
                Me.ReadAktenkennzeichen()
            End If
        End Sub

        ''' <summary>
        ''' Indexliste für Elementzugriff 
        ''' </summary>
        Public Default Property Item(ByVal index As Int32) As ClsAktenkennzeichen
            Get
                Return CType(List.Item(index), ClsAktenkennzeichen)
            End Get
            Set(value As ClsAktenkennzeichen)
                List.Item(index) = value
            End Set
        End Property

        ''' <summary>
        ''' Findet ein Aktenkennzeichen mit dem gesuchten Kennzeichen
        ''' </summary>
        ''' <param name="Kennzeichen">Anzusuchendes Kennzeichen</param>
        Public Function Find(ByVal Kennzeichen As String) As ClsAktenkennzeichen

            ' Linear scan that returns the first entry whose code equals the argument. With
            ' duplicate codes, later entries are never returned, and Nothing is returned when
            ' nothing matches.
            For Each m As ClsAktenkennzeichen In List
                If m.Kennzeichen = Kennzeichen Then Return CType(m, ClsAktenkennzeichen)
            Next
            Return Nothing

        End Function

        Public Function Add(ByVal value As ClsAktenkennzeichen) As Int32
            Return (List.Add(value))
        End Function

        Public Function IndexOf(ByVal value As ClsAktenkennzeichen) As Int32
            Return (List.IndexOf(value))
        End Function

        Public Sub Insert(ByVal index As Int32, ByVal value As ClsAktenkennzeichen)
            List.Insert(index, value)
        End Sub

        Public Sub Remove(ByVal value As ClsAktenkennzeichen)
            List.Remove(value)
        End Sub

        ''' <summary>
        ''' Generischer Enumerator.
        ''' </summary>
        Public Shadows Function GetEnumerator() As IEnumerator(Of ClsAktenkennzeichen) Implements IEnumerable(Of ClsAktenkennzeichen).GetEnumerator
            ' Wraps the non-generic CollectionBase enumerator so that For Each over this type
            ' yields typed entries; Shadows hides the base method for callers holding this type.
            Return New GenericEnumerator(Of ClsAktenkennzeichen)(MyBase.GetEnumerator)
        End Function

        Private Sub ReadAktenkennzeichen()
            Dim content As String = ""
            ' The pool file takes precedence; the copy in the data path is used only when the pool
            ' has none.
            Dim aktkzFile As String = IO.Path.Combine(RAPLATZ.sPoolPath, "mas\aktkz.msk")
            If Not IO.File.Exists(aktkzFile) Then
                aktkzFile = IO.Path.Combine(RAPLATZ.sDatPath, "mas\aktkz.msk")
            End If

            If (IO.File.Exists(aktkzFile)) Then
                ' The file is read with code page 850. If neither file exists, content stays empty
                ' and only the default entries are added below.
                content = IO.File.ReadAllText(aktkzFile, System.Text.Encoding.GetEncoding("ibm850"))
            End If

            Try
                Clear()
                If Not String.IsNullOrEmpty(content) Then

                    'Kopfdaten überlesen
                    Dim MaskEntry() As String = content.Split(New String() {vbNewLine}, StringSplitOptions.RemoveEmptyEntries)

                    ' The split above drops empty lines, and the loop starts at index 1 so that
                    ' the header line is skipped.
                    For i = 1 To MaskEntry.Length - 1

                        Dim Zeile As String = MaskEntry(i)


                        If Not String.IsNullOrEmpty(Zeile) Then

                            ' Fields are split on tabs with empty fields kept, so a line such as
                            ' code, tab, description gives both parts. A line without a tab has
                            ' one field and is ignored.
                            Dim sZeilenArray As String() = Zeile.Split(New String() {vbTab}, StringSplitOptions.None)

                            If sZeilenArray.Length >= 2 Then
                                ' A line with both fields empty adds nothing; if only one field is
                                ' empty, that side becomes an empty string.
                                If (Not String.IsNullOrEmpty(sZeilenArray(0))) AndAlso (Not String.IsNullOrEmpty(sZeilenArray(1))) Then
                                    Me.Add(New ClsAktenkennzeichen(sZeilenArray(0), sZeilenArray(1)))
                                ElseIf (Not String.IsNullOrEmpty(sZeilenArray(0))) Then
                                    Me.Add(New ClsAktenkennzeichen(sZeilenArray(0), String.Empty))
                                ElseIf (Not String.IsNullOrEmpty(sZeilenArray(1))) Then
                                    Me.Add(New ClsAktenkennzeichen(String.Empty, sZeilenArray(1)))
                                End If
                            End If
                        End If
                    Next
                End If

            Catch ex As Exception
                Logger.AppendEx(ex.Message, ex)
                ' Errors are logged and rethrown, and the list keeps whatever entries were added
                ' after Clear and before the failure.
                Throw
            End Try
            Dim hasN As Boolean = False
            Dim hasP As Boolean = False
            Dim hasNone As Boolean = False
            ' Checks whether the file already supplied the empty code, N and P.
            For Each ak In Me
                hasNone = hasNone OrElse ak.Kennzeichen.Length = 0
                hasN = hasN OrElse ak.Kennzeichen.Equals("N")
                hasP = hasP OrElse ak.Kennzeichen.Equals("P")
            Next
            ' The defaults go to fixed positions 0, 1 and 2 in this order. Example: a file
            ' containing only X yields Ohne, N, P, X; a file that already has P yields Ohne, N, P
            ' followed by the rest.
            If Not hasNone Then Me.Insert(0, New ClsAktenkennzeichen("", "Ohne"))
            If Not hasN Then Me.Insert(1, New ClsAktenkennzeichen("N", "Notariat"))
            If Not hasP Then Me.Insert(2, New ClsAktenkennzeichen("P", "Prozesskostenhilfe"))

        End Sub

        ''' <summary>
        ''' Gibt einen Customstring mit detail Info zurück.
        ''' </summary>
        ''' <returns>Customstring.</returns>
        Public Overrides Function ToString() As String
            ' Reports only the number of entries, e.g. "5 Kennzeichen".
            Return String.Format("{0} Kennzeichen", Me.Count)
        End Function

    End Class
End Namespace
