' Reads per-user placeholder values from the binary file USERENTR.BIN, per-clerk texts from the
' fixed-record file sach.bk, and further clerk values from SACHBK.INI, all in the Benutzer folder
' under the pool path. The constructor builds the paths. GetBenEntry loads every user record into
' the oEntries cache on first use and searches it, and RefreshBenEntry forces a reload. The
' ReadEntries overload that takes a user number rereads the file for that one user and leaves the
' cache alone. Both GetSBString overloads load sach.bk through LoadFileSB and cut one clerk record
' out of it through LiesSB; the string-returning overload also keeps the last clerk's texts in
' oDataSB. Every method traces through the XPTrace instance, which Dispose releases, so the object
' must not be used after Dispose.
Imports System.Text
Imports galvolin.common.contracts
Imports galvolin.common.ramain
Imports galvolin.common.xptrace
Imports System.IO

Public Class clsUserPlatzhalter : Implements IDisposable
    ''' <summary>
    ''' Full path of SACHBK.INI; GetSBString reads every index other than 0 to 2 that is below 10
    ''' from it.
    ''' </summary>
    Private sPathINI As String
    ''' <summary>
    ''' Holds only the Benutzer folder until the constructor appends the file name USERENTR.BIN.
    ''' </summary>
    Private sPathBIN As String
    Private oXPTrace As XPTrace
    ''' <summary>
    ''' Caller name given to the constructor; it appears only in the New and Dispose traces.
    ''' </summary>
    Private sAufurfer As String = String.Empty

    Private disposedValue As Boolean
    ''' <summary>
    ''' One record of USERENTR.BIN: a 4-byte entry number, a 4-byte user number and 120 single-byte
    ''' characters, which makes 128 bytes per record.
    ''' </summary>
    Private Structure S_Entry
        Dim iEntry As Integer
        Dim iUser As Integer
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValTStr, SizeConst:=120)> Public sEntry As String
    End Structure
    ''' <summary>
    ''' Cache of user records; Nothing means not loaded, and it stays Nothing when the file is
    ''' missing or holds only its first record.
    ''' </summary>
    Private oEntries() As S_Entry

    ''' <summary>
    ''' One clerk record from sach.bk: the trimmed 4-character code and its three 200-character
    ''' texts.
    ''' </summary>
    Public Structure s_Sach
        Dim sb As String
        Dim Inhalt1 As String
        Dim Inhalt2 As String
        Dim Inhalt3 As String

    End Structure

    ''' <summary>
    ''' Last clerk looked up by the string-returning GetSBString overload, together with its texts
    ''' or the not-found marker.
    ''' </summary>
    Private oDataSB As s_Sach

    Public Sub New(Optional ByVal sAufrufInstanz As String = Nothing)
        If sAufrufInstanz IsNot Nothing Then _
             sAufurfer = sAufrufInstanz

        oXPTrace = New XPTrace("clsUserPlatzhalter", XPtraceAssemblyDebug.IensDebug)
        If oXPTrace.RADebugFlag(XPtraceSysDebug.Process) Then _
             oXPTrace.Monitor("New", sAufurfer)

        ' With a pool path of P:\pool this yields P:\pool\Benutzer\, which both file paths below
        ' extend.
        sPathBIN = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath) & "Benutzer\"

        ' This must come before the next line extends sPathBIN, so that the INI path is built from
        ' the folder and not from the .bin file path.
        sPathINI = sPathBIN & "SACHBK.INI"   '#4774 21.02.23 Pfad geändert
        sPathBIN &= "USERENTR.BIN"

        oEntries = Nothing
        ' The string overload of GetSBString rejects empty clerk codes, so an empty sb never
        ' matches and the first valid request always loads.
        oDataSB.sb = String.Empty

    End Sub

    Public Function BenEntryCount() As Integer
        Dim iRes As Integer = 0
        If oXPTrace.RADebugFlag(XPtraceSysDebug.Process) Then _
                oXPTrace.Monitor("BenEntryCount")

        ' Counts only what is cached and loads nothing; the result is 0 until GetBenEntry or
        ' RefreshBenEntry has filled the cache.
        If oEntries IsNot Nothing Then _
            iRes = oEntries.Length

        If oXPTrace.RADebugFlag(XPtraceSysDebug.Process_Detailed) Then _
                 oXPTrace.Monitor("BenEntryCount", "Anzahl: " & iRes.ToString)

        Return iRes
    End Function

    ''' <summary>
    ''' Returns the text of the first cached record whose user and placeholder numbers both match,
    ''' or an empty string when there is none.
    ''' </summary>
    Public Function GetBenEntry(ByVal iBenutzerNr As Integer,
                         ByVal iPlatzhalterNr As Integer) As String

        Dim sRes As String = String.Empty

        If oXPTrace.RADebugFlag(XPtraceSysDebug.Process) Then _
                oXPTrace.Monitor("GetBenEntry")

        Try

            ' If the load leaves oEntries as Nothing, the For Each below throws and the Catch
            ' returns an empty string. Every later call then reads the file again.
            If oEntries Is Nothing Then _
                ReadEntries()

            If oXPTrace.RADebugFlag Then _
                oXPTrace.Monitor("GetBenEntry", "Parameterwert ermitteln")

            ' Linear search in file order, so when a user and number pair occurs twice the earlier
            ' record wins.
            For Each myEntry As S_Entry In oEntries
                If myEntry.iUser = iBenutzerNr AndAlso
                    myEntry.iEntry = iPlatzhalterNr Then

                    sRes = myEntry.sEntry
                    Exit For
                End If
            Next

        Catch ex As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.Error_Report) Then _
                oXPTrace.Monitor("GetBenEntry", ex.Message)
        End Try

        If oXPTrace.RADebugFlag(XPtraceSysDebug.Process_Detailed) Then _
                oXPTrace.Monitor("GetBenEntry", "Wert", sRes)

        Return sRes

    End Function

    Public Sub RefreshBenEntry()
        If oXPTrace.RADebugFlag(XPtraceSysDebug.Process) Then _
                oXPTrace.Monitor("RefreshEntry")
        ' ReadEntries appends to whatever array already exists, so the cache is cleared first;
        ' otherwise every record would appear twice.
        oEntries = Nothing
        ReadEntries()

        If oEntries IsNot Nothing AndAlso
             oXPTrace.RADebugFlag Then _
                oXPTrace.Monitor("RefreshBenEntry", "Anzahl Werte:",
                                  oEntries.Length.ToString)

        If oXPTrace.RADebugFlag(XPtraceSysDebug.Process_Detailed) Then _
                oXPTrace.Monitor("RefreshEntry")
    End Sub

    ''' <summary>
    ''' Fills oEntries from USERENTR.BIN. Each record's text is cut at its first NUL and trimmed,
    ''' and the file's first record is skipped.
    ''' </summary>
    Private Sub ReadEntries()
        Dim fs As FileStream = Nothing
        Dim br As BinaryReader = Nothing
        Dim sEntry As String

        Dim iBenutzer As Integer
        Dim iNr As Integer
        Dim iEnde As Integer
        Dim iZeile As Integer = 0

        If oXPTrace.RADebugFlag(XPtraceSysDebug.Process) Then _
                oXPTrace.Monitor("ReadEntries", sPathBIN)

        Try
            If File.Exists(sPathBIN) Then

                ' FileShare.ReadWrite lets the file be read while another process has it open for
                ' writing.
                fs = New FileStream(sPathBIN, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                ' Code page 28591 maps each byte to exactly one char, so ReadChars(120) consumes
                ' 120 bytes and the reads stay aligned on 128-byte records.
                br = New BinaryReader(fs, Encoding.GetEncoding(28591))

                ' The body runs before the length check, so an existing empty file makes ReadInt32
                ' throw, and the Catch ends the load with nothing stored. A short last record also
                ' throws, but the records read before it stay in the cache.
                Do
                    iNr = br.ReadInt32()
                    iBenutzer = br.ReadInt32()
                    sEntry = New String(br.ReadChars(120))
                    iEnde = sEntry.IndexOf(Chr(0))
                    If iEnde > -1 Then _
                          sEntry = sEntry.Substring(0, iEnde)

                    iZeile += 1
                    ' The first record is never stored; it is only traced, and only when its user
                    ' number is not 0.
                    If iZeile > 1 Then
                        If oEntries IsNot Nothing Then
                            ' Each record grows the array by one element, and ReDim Preserve
                            ' copies the existing elements every time.
                            ReDim Preserve oEntries(UBound(oEntries) + 1)
                        Else
                            ReDim oEntries(0)
                        End If
                        With oEntries(oEntries.Length - 1)
                            .iEntry = iNr
                            .iUser = iBenutzer
                            ' The text is trimmed after the NUL cut, so bytes "AB  " followed by
                            ' NULs are stored as "AB".
                            .sEntry = sEntry.Trim
                            If oXPTrace.RADebugFlag Then _
                                oXPTrace.Monitor("ReadEntries", "Nr:" & iNr.ToString & ",Ben:" & iBenutzer.ToString,
                                                  "Value:" & sEntry.Trim)
                        End With

                    ElseIf oXPTrace.RADebugFlag And iBenutzer <> 0 Then
                        oXPTrace.Monitor("ReadEntries", "Nr:" & iNr.ToString & ",Ben:" & iBenutzer.ToString,
                                 "Value:" & sEntry.Trim, "1. Eintrag UNGÜLTIG")
                    End If
                Loop While br.BaseStream.Position < br.BaseStream.Length
            Else
                If oXPTrace.RADebugFlag Then _
                    oXPTrace.Monitor("ReadEntries", "Pfad nicht gefunden", sPathBIN)
            End If
        Catch ex As Exception
            ' An exception ends reading, but the records appended so far stay in oEntries.
            If oXPTrace.RADebugFlag(XPtraceSysDebug.Error_Report) Then _
                oXPTrace.Monitor("ReadEntries", "Fehler", String.Empty, ex.Message)
        Finally
            ' Closing the BinaryReader also closes its stream, and fs.Close covers the case where
            ' only the FileStream was created.
            If br IsNot Nothing Then
                br.Close()
            End If
            If fs IsNot Nothing Then
                fs.Close()
            End If
        End Try

        If oXPTrace.RADebugFlag(XPtraceSysDebug.Process_Detailed) Then _
                oXPTrace.Monitor("ReadEntries")
    End Sub

    ''' <summary>
    ''' Rereads USERENTR.BIN and returns entry number to text for a single user, without using or
    ''' changing oEntries. When a number occurs twice, the later record overwrites the earlier one,
    ''' so the last record wins here while GetBenEntry takes the first. As in the cached load, the
    ''' first record is skipped.
    ''' </summary>
    Public Function ReadEntries(ByVal iBenutzer As Integer) As Dictionary(Of Integer, String)

        Dim fs As FileStream = Nothing
        Dim br As BinaryReader = Nothing
        Dim sEntry As String

        Dim iBenutzer2 As Integer
        Dim iNr As Integer
        Dim iEnde As Integer
        Dim iZeile As Integer = 0

        Dim oResult As Dictionary(Of Integer, String) = Nothing


        If oXPTrace.RADebugFlag(XPtraceSysDebug.Process) Then _
                oXPTrace.Monitor("ReadEntries2")

        Try
            If File.Exists(sPathBIN) Then

                fs = New FileStream(sPathBIN, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                br = New BinaryReader(fs, Encoding.GetEncoding(28591))

                Do
                    iNr = br.ReadInt32()
                    iBenutzer2 = br.ReadInt32()
                    sEntry = New String(br.ReadChars(120))
                    iEnde = sEntry.IndexOf(Chr(0))
                    If iEnde > -1 Then _
                          sEntry = sEntry.Substring(0, iEnde)

                    iZeile += 1
                    If iZeile > 1 Then
                        If iBenutzer2 = iBenutzer Then

                            ' The dictionary is created only on the first match, so a caller gets
                            ' Nothing rather than an empty dictionary when the user has no
                            ' records.
                            If oResult Is Nothing Then
                                oResult = New Dictionary(Of Integer, String)
                            End If

                            If oResult.ContainsKey(iNr) Then
                                oResult.Item(iNr) = sEntry.Trim
                            Else
                                oResult.Add(iNr, sEntry.Trim)
                            End If
                            If oXPTrace.RADebugFlag Then _
                                oXPTrace.Monitor("Ben:" & iBenutzer2.ToString & " ,Nr:" & iNr.ToString,
                                                  "Value:" & sEntry.Trim)
                        End If
                    ElseIf oXPTrace.RADebugFlag And iBenutzer2 <> 0 Then
                        oXPTrace.Monitor("ReadEntries2", "1. Eintrag UNGÜLTIG",
                                          "Nr:" & iNr.ToString & ",Ben:" & iBenutzer2.ToString,
                                 "Value:" & sEntry.Trim)
                    End If
                Loop While br.BaseStream.Position < br.BaseStream.Length
            Else
                If oXPTrace.RADebugFlag Then _
                    oXPTrace.Monitor("ReadEntries2", "Pfad nicht gefunden", sPathBIN)
            End If
        Catch ex As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.Error_Report) Then _
                oXPTrace.Monitor("ReadEntries2", "Fehler", String.Empty, ex.Message)
        Finally
            If br IsNot Nothing Then
                br.Close()
            End If
            If fs IsNot Nothing Then
                fs.Close()
            End If
        End Try

        If oXPTrace.RADebugFlag(XPtraceSysDebug.Process_Detailed) Then _
                oXPTrace.Monitor("ReadEntries2")

        ' Returns Nothing when the file is missing or has no record for the user. After an
        ' exception it returns whatever the dictionary held when reading stopped.
        Return oResult
    End Function

    ''' <summary>
    ''' Puts the requested clerk text into b_s and returns its length. The result is 0 when the
    ''' clerk code is empty, sach.bk is missing, or the clerk is not found.
    ''' </summary>
    Public Function GetSBString(ByVal sSachb As String,
                                ByVal iIndex As Integer,
                                ByRef b_s As String) As Integer

        Dim iRes As Integer = 0
        Dim sSachDatei As String = Nothing
        Dim oSBStruct As New s_Sach

        Try
            If oXPTrace.RADebugFlag(XPtraceSysDebug.Process) Then _
                oXPTrace.Monitor("GetSBString")

            If Not String.IsNullOrEmpty(sSachb) Then
                ' Unlike the string overload, a code that starts with a space is not rejected: it
                ' becomes empty, and LiesSB then looks for a record whose trimmed code is empty.
                If sSachb.StartsWith(Space(1)) Then sSachb = String.Empty
                iRes = LoadFileSB(sSachDatei)
            End If

            ' b_s is cleared only past this check, so when sSachb is empty or sach.bk cannot be
            ' loaded, the caller's b_s keeps its previous value.
            If iRes > 0 Then
                b_s = String.Empty
                If LiesSB(sSachb, sSachDatei, oSBStruct) > 0 Then

                    Select Case iIndex
                        Case 0 : b_s = oSBStruct.Inhalt1
                        Case 1 : b_s = oSBStruct.Inhalt2
                        Case 2 : b_s = oSBStruct.Inhalt3
                        Case Else
                            ' Indices 3 to 9, and also negative ones, go to SACHBK.INI, passing
                            ' the clerk code, the index as text (index 5 gives "5") and an empty
                            ' default.
                            If iIndex < 10 Then
                                b_s = RARuntime.Instance.RAGetProfile(sSachb, iIndex.ToString,
                                                                 String.Empty, sPathINI)
                            End If
                    End Select

                    ' The length of the text found, so "Meier" gives 5. A found clerk with an
                    ' empty text also returns 0, the same as not found.
                    iRes = Len(b_s)
                Else
                    iRes = 0
                End If
            End If

        Catch ex As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.Error_Report) Then _
                oXPTrace.Monitor("GetSBString", "Fehler", ex.Message, ex.StackTrace)
        End Try

        If oXPTrace.RADebugFlag(XPtraceSysDebug.Process_Detailed) Then _
                oXPTrace.Monitor("GetSBString")

        Return iRes
    End Function

    ''' <summary>
    ''' Returns the requested clerk text and keeps that clerk's three texts in oDataSB, so repeated
    ''' calls for the same clerk skip reading sach.bk again. Lookups in SACHBK.INI for higher
    ''' indices are not cached.
    ''' </summary>
    Public Function GetSBString(ByVal sSachb As String,
                                ByVal iIndex As Integer) As String

        Dim Symbol As String = String.Empty

        Dim sSachDatei As String = Nothing
        Dim oSBStruct As New s_Sach
        ' Marker put into Inhalt1 before the load; if it is still there afterwards, the clerk was
        ' not found.
        Dim sBearbeitet As String = "§$*#"

        Try
            If oXPTrace.RADebugFlag(XPtraceSysDebug.Process) Then _
                oXPTrace.Monitor("GetSBString2")

            ' Empty codes and codes that start with a space are rejected here, and the result is
            ' an empty string.
            If Not String.IsNullOrEmpty(sSachb) AndAlso
               Not sSachb.StartsWith(Space(1)) Then

                ' A failed lookup is cached as well: later calls for the same clerk return empty
                ' without retrying until a different clerk is requested.
                If oDataSB.sb <> sSachb Then

                    With oDataSB
                        .sb = sSachb
                        .Inhalt1 = sBearbeitet
                        .Inhalt2 = String.Empty
                        .Inhalt3 = String.Empty

                        If LoadFileSB(sSachDatei) > 0 AndAlso
                           LiesSB(sSachb, sSachDatei, oSBStruct) > 0 Then

                            .Inhalt1 = oSBStruct.Inhalt1
                            .Inhalt2 = oSBStruct.Inhalt2
                            .Inhalt3 = oSBStruct.Inhalt3
                        End If
                    End With

                End If

                ' The marker left in place means there is no data for this clerk, so Symbol stays
                ' empty.
                If oDataSB.Inhalt1 <> sBearbeitet Then
                    Select Case iIndex
                        Case 0 : Symbol = oDataSB.Inhalt1
                        Case 1 : Symbol = oDataSB.Inhalt2
                        Case 2 : Symbol = oDataSB.Inhalt3
                        Case Else
                            If iIndex < 10 Then _
                                Symbol = RARuntime.Instance.RAGetProfile(sSachb, iIndex.ToString,
                                                             String.Empty, sPathINI)
                    End Select
                Else
                    If oXPTrace.RADebugFlag Then _
                        oXPTrace.Monitor("GetSBString2", "keine Daten zum SB", sSachb)
                End If
            Else
                If oXPTrace.RADebugFlag Then _
                    oXPTrace.Monitor("GetSBString2", "fehlender/falscher SB")
            End If

        Catch ex As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.Error_Report) Then _
                oXPTrace.Monitor("GetSBString2", "Fehler", ex.Message)
        End Try

        ' The trace shows the index counted from 1 and turns every line break into "|" so that
        ' multi-line text stays on one trace line.
        If oXPTrace.RADebugFlag(XPtraceSysDebug.Process_Detailed) Then _
                oXPTrace.Monitor("GetSBString2",
                                 (iIndex + 1).ToString & ":" &
                                  Symbol.Replace(vbNewLine, vbCr).Replace(vbLf, vbCr).
                                         Replace(vbCr, "|"))

        Return Symbol

    End Function

    ''' <summary>
    ''' Reads the whole of sach.bk into sSachDatei as Latin-1, one char per byte, so the char
    ''' offsets in LiesSB equal byte offsets. It returns 1 on success and 0 otherwise, and the file
    ''' is read again on every call.
    ''' </summary>
    Private Function LoadFileSB(ByRef sSachDatei As String) As Integer
        Dim iRes As Integer = 0
        Try
            If oXPTrace.RADebugFlag(XPtraceSysDebug.Process) Then _
                oXPTrace.Monitor("LoadFileSB")

            ' Cleared first, so a missing or unreadable file leaves the caller with an empty
            ' string rather than stale content.
            sSachDatei = String.Empty

            Dim sFile As String = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath) & "Benutzer\sach.bk"

            If oXPTrace.RADebugFlag Then _
                oXPTrace.Monitor("LoadFileSB", "Datei", sFile)

            If File.Exists(sFile) Then

                sSachDatei = Encoding.GetEncoding(28591).GetString(File.ReadAllBytes(sFile))
                iRes = 1
            Else
                If oXPTrace.RADebugFlag Then _
                    oXPTrace.Monitor("LoadFileSB", "file not found")
            End If

        Catch ex As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.Error_Report) Then _
                oXPTrace.Monitor("LoadFileSB", "Fehler", ex.Message, ex.StackTrace)
        End Try

        If oXPTrace.RADebugFlag(XPtraceSysDebug.Process_Detailed) Then _
                oXPTrace.Monitor("LoadFileSB", iRes.ToString)
        Return iRes

    End Function

    ''' <summary>
    ''' Skips an 8-char header and walks 604-char records, each a 4-char code followed by three
    ''' 200-char texts. It fills sSBStrukt from the first record whose code matches and returns 1,
    ''' or returns 0 when no code matches.
    ''' </summary>
    Private Function LiesSB(ByVal sSachb As String,
                            ByVal sSachDatei As String,
                            ByRef sSBStrukt As s_Sach) As Integer
        Dim sCurrent As String
        Dim sTest As String
        Dim iRes As Integer = 0
        Try

            ' The structure is reset so that a caller never sees fields left over from an earlier
            ' lookup when no record matches.
            sSBStrukt = Nothing
            ' Content shorter than 8 chars makes Substring throw, and the Catch returns 0.
            sCurrent = sSachDatei.Substring(8)

            While sCurrent.Length > 0
                ' NULs become spaces before trimming, so the code bytes "AB" followed by two NULs
                ' compare as "AB".
                sTest = sCurrent.Substring(0, 4).Replace(vbNullChar, Space(1)).Trim

                If sTest = sSachb Then
                    sSBStrukt.sb = sTest
                    sSBStrukt.Inhalt1 = sCurrent.Substring(4, 200).Replace(vbNullChar, Space(1)).Trim
                    sSBStrukt.Inhalt2 = sCurrent.Substring(204, 200).Replace(vbNullChar, Space(1)).Trim
                    sSBStrukt.Inhalt3 = sCurrent.Substring(404, 200).Replace(vbNullChar, Space(1)).Trim
                    iRes = 1
                    Exit While
                Else
                    ' Advances by 4 + 3 × 200 = 604 chars. If the rest is not a whole record,
                    ' Substring throws and the result is 0, even for a clerk that does not exist.
                    sCurrent = sCurrent.Substring(4 + (200 * 3))
                End If
            End While

        Catch ex As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.Error_Report) Then _
                oXPTrace.Monitor("LiesSB", "Fehler", ex.Message, ex.StackTrace)
        End Try
        ' If the matching record is too short, the exception comes before iRes = 1, so the result
        ' is 0 even though some fields were already set.
        Return iRes
    End Function

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' The trace is released only on the first call made with disposing True. After that
        ' oXPTrace is Nothing, and methods that call it outside their Try would throw.
        If Not Me.disposedValue Then
            If disposing Then
                If oXPTrace IsNot Nothing Then

                    If oXPTrace.RADebugFlag(XPtraceSysDebug.Process_Detailed) Then _
                        oXPTrace.Monitor("Dispose", sAufurfer)

                    oXPTrace.Dispose()
                    oXPTrace = Nothing
                End If
            End If

        End If
        ' The flag is set whatever disposing was, so a second call does nothing.
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ändern Sie diesen Code nicht. Fügen Sie oben in der Methode "Dispose(disposing As Boolean)" Bereinigungscode ein.
        Dispose(disposing:=True)
        GC.SuppressFinalize(Me)
    End Sub
End Class
