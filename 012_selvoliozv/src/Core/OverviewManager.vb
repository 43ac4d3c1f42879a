' Keeps recently used "file|function" keys, each with the day it was last used, in a per-user INI
' file, and caps that section at MAX_RECENTLY_USED entries. AddRecentlyUsed writes today's date
' and trims the section before saving. GetRecentlyUsedFiles reads the section back into a sorted
' list. CreateOverview turns that list into properties grouped by day headings, splitting each key
' with SplitFileAndFunction.
Imports galvolin.common.ramain


Namespace Core

<Obsolete("Wird nicht benutzt!", True)>
Public Class OverviewManager

    Const STR_RecentlyUsed As String = "RecentlyUsed"
    Const MAX_RECENTLY_USED As Integer = 20

    Private _RecentlyUsedFile As String

    Private _RaMain As RARuntime

    Public Sub New()

        _RaMain = RARuntime.Instance
        ' The path contains the user number, so each user keeps a separate list.
        _RecentlyUsedFile = System.IO.Path.Combine(_RaMain.RAPlatz.sPoolPath, String.Format("benutzer\{0}\razv.ini", _RaMain.RABenutzer.lNummer))

    End Sub

    ''' <summary>
    ''' Um eine Übersicht zu erzeugen, werden Zeitpunkte als Schlüssel benötigt.
    ''' </summary>
    Public Function CreateOverview(lastFiles As SortedList(Of String, Date)) As PropertyGrid.CustomClass

        Dim esul As New PropertyGrid.CustomClass
        If lastFiles.Count = 0 Then Return esul

        Dim thisWeekMonday As Date = DateUtils.GetStartOfWeek(Date.Today)
        Dim lastWeekMonday As Date = thisWeekMonday.AddDays(-7)
        Dim diffInDays As Integer = thisWeekMonday.Subtract(Date.Today).Days

        Dim dates As Dictionary(Of Date, String)
        dates = New Dictionary(Of Date, String)
        dates.Add(Date.Today, New String(Chr(9), 9) & "Heute")
        dates.Add(Date.Today.AddDays(-1), New String(Chr(9), 8) & "Gestern")
        For I As Integer = (-2) To diffInDays Step -1
            Dim d As Date = Date.Today.AddDays(I)
            dates.Add(d, New String(Chr(9), 9 + I) & d.ToString("dddd"))
        Next

        Dim file As String = ""
        Dim func As String = ""
        Dim rub As String

        For Each source As KeyValuePair(Of String, Date) In lastFiles
            SplitFileAndFunction(source.Key, file, func)

            ' The lookup matches only dates without a time part, as AddRecentlyUsed writes them. A
            ' date not found here goes to Letzte Woche if it is on or after the day seven days
            ' before the week start, and to Älter otherwise.
            If dates.ContainsKey(source.Value) Then
                rub = dates(source.Value)
            Else
                If source.Value >= lastWeekMonday Then
                    rub = ChrW(9) & "Letzte Woche"
                Else
                    rub = "Älter"
                End If
            End If
            esul.Add(New PropertyGrid.CustomProperty(rub, file, func, "", True, True))

        Next

        Return esul

    End Function

    Friend Shared Sub SplitFileAndFunction(fileAndFunction As String, ByRef file As String, ByRef func As String)

        file = ""
        func = ""

        If String.IsNullOrEmpty(fileAndFunction) Then Return

        ' Only the first two parts count: "A|B|C" gives file A and func B, and without a separator
        ' func stays empty.
        Dim sa() As String = fileAndFunction.Split(New Char() {"|"c})
        If sa.Length = 0 Then Return

        file = sa(0)
        If sa.Length > 1 Then
            func = sa(1)
        End If

    End Sub

    Public Function GetRecentlyUsedFiles(Optional comparer As IComparer(Of String) = Nothing) As SortedList(Of String, Date)

        Dim esul As SortedList(Of String, Date)
        If comparer Is Nothing Then
            esul = New SortedList(Of String, Date)(New AktenComparer)
        Else
            esul = New SortedList(Of String, Date)(comparer)
        End If

        Dim ini As New IniReader(_RecentlyUsedFile, False, False)
        Dim section As Dictionary(Of String, String) = ini.GetEntries(STR_RecentlyUsed)

        Dim Zeit As Date
        For Each entry As KeyValuePair(Of String, String) In section
            Try
                ' Values that do not parse as dates are deleted from the section. The Try also
                ' swallows any failure from Add, such as a key the comparer reports as already
                ' present.
                If Date.TryParse(entry.Value, Zeit) Then
                    esul.Add(entry.Key, Zeit)
                Else
                    ini.DeleteEntry(STR_RecentlyUsed, entry.Key)
                End If
            Catch ex As Exception
            End Try
        Next

        Return esul

    End Function

    Private Class AktenComparer : Implements IComparer(Of String)

        Public Function Compare(x As String, y As String) As Integer Implements IComparer(Of String).Compare

            Throw New NotImplementedException

        End Function
    End Class

    Public Sub AddRecentlyUsed(akte As String, funktion As String)

        Dim ini As New IniReader(_RecentlyUsedFile, False, False)
        ini.SetEntry(STR_RecentlyUsed, String.Format("{0}|{1}", akte, funktion), Date.Today.ToString("dd.MM.yyyy"))

        ' Trimming before Save means the file is written once, with at most MAX_RECENTLY_USED
        ' entries.
        RemoveRedundantRecentlyUsedFiles(ini)

        ini.Save()

    End Sub

    Private Sub RemoveRedundantRecentlyUsedFiles(ini As IniReader)

        Dim section As Dictionary(Of String, String) = ini.GetEntries(STR_RecentlyUsed)
        If section.Count <= MAX_RECENTLY_USED Then Return

        Dim sectionOnDate As New SortedList(Of String, String)

        Dim FORMAT As String = "yyyyMMdd"
        Dim d As Date
        For Each entry As KeyValuePair(Of String, String) In section
            If Date.TryParse(entry.Value, d) Then
                ' The yyyyMMdd prefix makes the sorted order chronological, and the entry key
                ' breaks ties within a day. Values that do not parse get the prefix of
                ' Date.MaxValue, so they sort last and are always kept.
                sectionOnDate.Add(d.ToString(FORMAT) & entry.Key, entry.Key)
            Else
                sectionOnDate.Add(Date.MaxValue.ToString(FORMAT) & entry.Key, entry.Key)
            End If
        Next

        ini.DeleteSection(STR_RecentlyUsed)

        ' Keeps the last MAX_RECENTLY_USED keys in date order and rewrites each with its original
        ' value string. With 25 entries MAXIMUM is 5, so indexes 5 to 24 are kept and the five
        ' oldest are dropped.
        Dim MAXIMUM As Integer = sectionOnDate.Count - MAX_RECENTLY_USED
        For I As Integer = MAXIMUM To sectionOnDate.Count - 1
            ' Die letzten MAX_RECENTLY_USED Einträge speichern
            ini.SetEntry(STR_RecentlyUsed, sectionOnDate.Values.Item(I), section(sectionOnDate.Values.Item(I)))
        Next

    End Sub

End Class
End Namespace
