' Collects Foko entries by scanning z-files in the data directories on disk, optionally narrowed
' by a FokoFilter. GetFokos finds candidate files with a wildcard and then a regular expression,
' FilterFile drops files that cannot belong to the filter's range, ScanFokos reads booking lines
' and appends entry numbers to a shared list, and FilterFokos parses, range-checks and sorts the
' result. Bookings whose running number starts with zero go to the base class's failed list
' instead. The set of file names allowed by a filter is built once per instance under a lock and
' reused by later calls.
Option Explicit On
Option Infer Off
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Namespace Foko.IO.File
    Friend Class FokoEnumeratorFile
        Inherits FokoEnumerator

#Region "Member"
        Private Const Aktenprefix As String = "0000000"
        ''' <summary>
        ''' A booking line starts with a running number, a slash, a one- or two-digit year, an
        ''' optional dash and digits, then "z" and one more character: "*" marks an entry, a digit
        ''' gives how many following lines to skip. E.g. "123/21-2z*" gives lfd "123" and lines "*".
        ''' </summary>
        Private Const BookingPattern As String = "^(?<lfd>\d+)/(\d{1,2})(-?)(\d*)z(?<lines>.)"
        ''' <summary>
        ''' Wildcard for Directory.GetFiles, where each "?" may match zero or one character, so
        ''' names like "1z" and "21z" come back and the clean pattern narrows them further.
        ''' </summary>
        Private Const SearchPatternFoko As String = "??z"
        Private Const SearchPatternUnterkonto As String = "??z-??"
        ''' <summary>
        ''' Matched against the full path; keeps names ending in one or two digits plus "z", e.g.
        ''' "21z", while the Unterkonto variant also needs "-" and one or two digits, e.g. "21z-03".
        ''' </summary>
        Private Const CleanPatternFoko As String = "(\d{1,2})z$"
        Private Const CleanPatternUnterkonto As String = "(\d{1,2})z-(\d{1,2})$"

        Private Const DefaultCodepage As Integer = 1252
        Private Const OemCodepage As Integer = 858

        Private ReadOnly _defaultEncoding As Encoding
        ''' <summary>
        ''' Lazily filled cache of z-file names for the Akten range of the first filter seen by
        ''' FilterFile; key and value are the same name.
        ''' </summary>
        Private _filterFiles As IDictionary(Of String, String) = Nothing
        ''' <summary>
        ''' Guards the one-time build of _filterFiles and every read of it.
        ''' </summary>
        Private _lock As New Object
#End Region

#Region "Construction"
        Public Sub New(ByVal filter As FokoFilter, ByVal zFileLocator As IZFileLocator)
            MyBase.New(filter)

            Me._zFileLocator = zFileLocator

            ' Every z-file is read with code page 1252.
            Me._defaultEncoding = Encoding.GetEncoding(DefaultCodepage)
        End Sub
#End Region
        Private ReadOnly _zFileLocator As IZFileLocator
#Region "Member und Properties"
#End Region
        ''' <summary>
        ''' Ermittelt die Liste aller existierender Fokoeinträge
        ''' </summary>
        Protected Overrides Function GetFokos(filter As FokoFilter) As String()
            ' Receives entries from all scanned files in scan order; replaced by the filtered and
            ' sorted list when a filter is given.
            Dim list As IList(Of String) = New List(Of String)

            Dim files As String() = GetFokoFiles(SearchPatternFoko, CleanPatternFoko)

            For Each file As String In files
                Me.ScanFokosFiltered(file, filter, list)
            Next

            ' Unterkontenfiles bearbeiten
            If (filter Is Nothing OrElse filter.MitUnterkonten) Then
                ' Unterkonto files such as "21z-03" are scanned only when there is no filter or
                ' the filter allows Unterkonten.
                Dim filesukto As String() = GetFokoFiles(SearchPatternUnterkonto, CleanPatternUnterkonto)
                For Each file As String In filesukto
                    Me.ScanFokosFiltered(file, filter, list)
                Next
            End If

            If filter IsNot Nothing Then
                ' Without a filter the result keeps file and line order; with one, entries are
                ' parsed, range-checked and re-emitted in AsFileControlFormat.
                list = FilterFokos(list, filter)
            End If

            Return list.ToArray
        End Function

        ''' <summary>
        ''' Scans one file unless a filter is given and FilterFile rejects it; entries go to fokos,
        ''' failures to the base class's _aktenFailed list.
        ''' </summary>
        Private Sub ScanFokosFiltered(ByVal file As String, ByVal filter As FokoFilter, ByVal fokos As IList(Of String))
            Dim match As Boolean = True

            If filter IsNot Nothing Then
                match = Me.FilterFile(filter, file)
            End If

            If match Then
                ScanFokos(file, Me._defaultEncoding, fokos, Me._aktenFailed)
            End If
        End Sub


#Region "Helper für den Fokos-Scan"
        ''' <summary>
        ''' Ermittelt aus den Bookingzeilen eines Fokos die Akten-Nummer.
        ''' </summary>
        Private Shared Function ScanFokos(ByVal file As String, ByVal encoding As Encoding, ByVal fokos As IList(Of String), ByVal failed As IList(Of String)) As Integer
            Dim suffix As String = String.Empty

            ' The suffix is everything from the last "-" in the whole path, e.g. "-03" for a file
            ' "21z-03", and is appended to each entry from that file so Unterkonto entries stay
            ' distinct.
            Dim pos As Integer = file.LastIndexOf("-")
            If pos > -1 Then
                suffix = file.Remove(0, pos)
            End If

            Dim counter As Integer = 0
            ' Count of following lines still to ignore, set from a booking line's last character,
            ' so the lines after a booking are never matched as bookings.
            Dim skipbookings As Integer = 0
            Dim lines As String() = System.IO.File.ReadAllLines(file, encoding)
            For Each line As String In lines
                If skipbookings > 0 Then
                    skipbookings -= 1
                    Continue For
                End If
                Dim bookingMatch As Match = Regex.Match(line, BookingPattern)
                If bookingMatch.Success Then
                    ' The match guarantees a "z", so the text before the first one is recorded in
                    ' failed and nothing is added to fokos.
                    If bookingMatch.Groups("lfd").Value.StartsWith("0") Then
                        'Sd. Akte nicht gefunden
                        line = line.Remove(line.IndexOf("z"))
                        SyncLock failed
                            failed.Add(line)
                        End SyncLock
                    ElseIf bookingMatch.Groups("lines").Value = "*" Then
                        ' Dashes become "+" before the cut at "z", so "123/21-2z*" in a file with
                        ' suffix "-03" yields "123/21+2-03".
                        line = line.Replace("-", "+")
                        line = line.Remove(line.IndexOf("z")) + suffix
                        ' Both lists are only written under a lock on the list itself, so several
                        ' scans may share them.
                        SyncLock fokos
                            fokos.Add(line)
                        End SyncLock
                        counter += 1
                        ' After an entry the next ten lines are skipped unconditionally.
                        skipbookings = 10
                    Else
                        ' A digit such as "5" skips the next five lines; any other character sets
                        ' skipping back to zero.
                        If Not Integer.TryParse(bookingMatch.Groups("lines").Value, skipbookings) Then
                            skipbookings = 0
                        End If
                    End If
                End If
            Next
            ' Number of entries this file added to fokos.
            Return counter
        End Function

        ''' <summary>
        ''' Ermittelt die Liste aller existierender Fokoeinträge
        ''' </summary>
        Private Function GetFokoFiles(ByVal searchpattern As String, ByVal cleanPattern As String) As String()
            Dim result As String() = Nothing
            ' Only the storage kinds ZVT and ZVTneu yield directories; any other Speicherort gives
            ' no paths and so an empty result.
            Dim searchpaths As New List(Of String)

            ' Lese die z-Verzeichnisse
            If Me._zFileLocator.Speicherort = selvolio.zv.Core.ZvTypes.ZvDatenSpeicherOrtEnum.ZVT Then
                searchpaths.Add(Me._zFileLocator.ZvDataPath)
            ElseIf Me._zFileLocator.Speicherort = selvolio.zv.Core.ZvTypes.ZvDatenSpeicherOrtEnum.ZVTneu Then
                ' ZVTneu spreads data over subdirectories "00" to "99"; only those that exist are
                ' searched, each at top level only.
                For i As Integer = 0 To 99
                    Dim d As String = System.IO.Path.Combine(Me._zFileLocator.ZvDataPath, i.ToString("00"))
                    If System.IO.Directory.Exists(d) Then
                        searchpaths.Add(d)
                    End If

                Next
            End If

            ' Lese nun die Fokos
            result = searchpaths.SelectMany(Function(dir As String) System.IO.Directory.GetFiles(dir, searchpattern, SearchOption.TopDirectoryOnly)).ToArray

            ' Lese nur relevante Fokos
            result = Me.CleanSelectedFiles(result, cleanPattern)

            Return result
        End Function

        ''' <summary>
        ''' Decides whether a file may hold entries of the filter's range. Names containing "-" are
        ''' Unterkonto files: rejected unless allowed, otherwise compared by the part before the
        ''' "-".
        ''' </summary>
        Private Function FilterFile(ByVal filter As FokoFilter, ByVal filename As String) As Boolean
            Dim myFileName As String = System.IO.Path.GetFileName(filename)

            If myFileName.LastIndexOf("-") > -1 Then
                If filter.MitUnterkonten = False Then
                    Return False
                End If
                myFileName = myFileName.Split("-"c)(0)
            End If
            ' A name not ending in "z" is rejected; when the filter's bounds lie in different
            ' years every remaining file is accepted without consulting the cache.
            If myFileName.EndsWith("z") = False Then Return False
            ' Oder über vorherige Fokos Filter ...
            If filter.AkteVon.Jahrgang <> filter.AkteBis.Jahrgang Then Return True
            ' Same-year ranges only: the base name must equal one of the z-file names derived from
            ' the Akten between AkteVon and AkteBis.
            Dim files As ICollection(Of String) = Me.GetFokoFiles(filter)

            Return files.Contains(myFileName)
        End Function
        ''' <summary>
        ''' Liest alle Fokos heraus
        ''' </summary>
        ''' <param name="filter"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function GetFokoFiles(ByVal filter As FokoFilter) As ICollection(Of String)

            ' The cache is built once and never rebuilt, so later calls with a different filter
            ' still see the first filter's range.
            SyncLock Me._lock
                If Me._filterFiles Is Nothing Then
                    Me._filterFiles = New Dictionary(Of String, String)

                    ' Walks every Akte number from AkteVon to AkteBis, asks the locator for its
                    ' z-file path and keeps only the file name, deduplicated by the dictionary.
                    Dim enumerator As New Galvolin.stm.Akten.AktenEnumerator(filter.AkteVon.AsAktennummer, filter.AkteBis.AsAktennummer, False)
                    While enumerator.MoveNext
                        Dim file As String = Me._zFileLocator.GetZFilePath(selvolio.zv.Akten.ZvAktennummer.GetFromFileControlFormat(enumerator.Current))

                        file = System.IO.Path.GetFileName(file)

                        If Not Me._filterFiles.ContainsKey(file) Then
                            Me._filterFiles.Add(file, file)
                        End If

                    End While
                End If

                Return Me._filterFiles.Values
            End SyncLock
        End Function

        ''' <summary>
        ''' Liest anhand der Akteneingrenzung alle relevanten Akten heraus
        ''' </summary>
        ''' <param name="fokos"></param>
        ''' <param name="filter"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function FilterFokos(ByVal fokos As IList(Of String), ByVal filter As FokoFilter) As IList(Of String)
            ' Auf Aktennummerebene vergleichen
            Dim akten As New List(Of selvolio.zv.Akten.ZvAktennummer)
            ' Achtung: 
            ' Akten.Jahrgang, IsNull
            Dim akteVon As selvolio.zv.Akten.ZvAktennummer = filter.AkteVon
            ' Exclusive upper bound built from AkteBis's running number plus one in the same year,
            ' e.g. AkteBis 50/21 gives 51/21; entries are compared against it with ZvAktennummer's
            ' operators.
            Dim akteBis As New selvolio.zv.Akten.ZvAktennummer(filter.AkteBis.LaufendeNummer + 1,
                                                                filter.AkteBis.Jahrgang, 0, CType(Nothing, String))

            For Each foko As String In fokos
                Dim akte As selvolio.zv.Akten.ZvAktennummer = Nothing


                ' Strings that do not parse as an Aktennummer are dropped without notice.
                If selvolio.zv.Akten.ZvAktennummer.TryGetFromAktennummer(foko, akte) Then
                    ' Unterkonto nur wenn erlaubt
                    If (filter.MitUnterkonten = True) OrElse (akte.IsUnterkonto = False) Then
                        ' Aktennummer in der Spanne von -bis?
                        If akteVon <= akte AndAlso akte < akteBis Then
                            ' Kept only when Unterkonten are allowed or the Akte is not one, and
                            ' AkteVon <= akte < the bound.
                            akten.Add(akte)
                        End If
                    End If
                End If
            Next

            Dim ordered As List(Of String)
            ' Sorting uses ZvAktennummer's own ordering; each is then written in
            ' AsFileControlFormat, so output strings can differ from the scanned ones.
            If filter.SortierungAsc Then
                ordered = akten.OrderBy(Function(x As selvolio.zv.Akten.ZvAktennummer) x).Select(Function(x As selvolio.zv.Akten.ZvAktennummer) x.AsFileControlFormat).ToList
            Else
                ordered = akten.OrderByDescending(Function(x As selvolio.zv.Akten.ZvAktennummer) x).Select(Function(x As selvolio.zv.Akten.ZvAktennummer) x.AsFileControlFormat).ToList
            End If

            Return ordered
        End Function


        ''' <summary>
        ''' The regex may match anywhere in the full path, but the patterns end in "$", so the tail
        ''' of the file name decides.
        ''' </summary>
        Private Function CleanSelectedFiles(ByVal files As String(), ByVal pattern As String) As String()
            Dim result As New List(Of String)

            For Each file As String In files
                If Regex.IsMatch(file, pattern, RegexOptions.None) Then
                    result.Add(file)
                End If
            Next

            Return result.ToArray
        End Function
#End Region
    End Class

End Namespace
