' Keeps a shared in-memory dictionary of number ranges, keyed by integer number, which is loaded
' lazily from a semicolon-separated text file and written back on request. The Nummernkreise
' property fills the dictionary on first access. AddNummernkreis and RemoveNummernkreis change
' that same field directly, so the property must have been read before they are called.
' SaveNummernkreise writes the same line format the loader reads, and ErmittleAnlageNummernkreis
' turns the range of the first entry holding an SB into a filter text.
Imports galvolin.common.ramain

Namespace Nummernkreise
Public Class NummernkreiseController
    Private Shared m_Nummernkreise As Nummernkreise
    Private Shared m_File_ablnum As String = RAPLATZ.sPoolPath.CombinePath("pr").CombinePath("ablnum.txt")
    Public Shared ReadOnly Property Nummernkreise As Nummernkreise
        Get
            If m_Nummernkreise Is Nothing Then
                LoadNummernkreise()
            End If

            Return m_Nummernkreise
        End Get
    End Property

    ''' <summary>
    ''' A new empty dictionary is made even if the file is missing, so callers get an empty
    ''' collection rather than Nothing.
    ''' </summary>
    Private Shared Sub LoadNummernkreise()
        m_Nummernkreise = New Nummernkreise
        Try
            If System.IO.File.Exists(m_File_ablnum) Then
                Dim sdat As String = FileIO.FileSystem.ReadAllText(m_File_ablnum, System.Text.Encoding.Default)       'alle Daten laden
                Dim saZeilen As String() = sdat.Split(vbCr)
                ' The loop stops before the last split element; because the saved text ends with a
                ' trailing vbCr, that element is empty.
                For i As Integer = 0 To saZeilen.GetUpperBound(0) - 1
                    Dim sWerte As String() = saZeilen(i).Split(";")
                    ' Fewer than six fields means the four-field form, for example "3;AB;100;199"
                    ' with upper bound 3.
                    If sWerte.GetUpperBound(0) < 5 Then  '6 -> alte Daten ohne Anlagen-Nummernkreis: kann später auf 3 zurückgesetzt werden
                        ' A repeated number only adds its SB, so ranges from that number's first
                        ' line are kept.
                        If m_Nummernkreise.ContainsKey(CInt(sWerte(0))) Then
                            m_Nummernkreise(CInt(sWerte(0))).AddSB(sWerte(1))
                        Else
                            m_Nummernkreise.Add(CInt(sWerte(0)), New Nummernkreis(CInt(sWerte(0)), New List(Of String) From {sWerte(1)}, CInt(sWerte(2)), CInt(sWerte(3))))
                        End If
                    Else
                        If m_Nummernkreise.ContainsKey(CInt(sWerte(0))) Then
                            m_Nummernkreise(CInt(sWerte(0))).AddSB(sWerte(1))
                        Else
                            m_Nummernkreise.Add(CInt(sWerte(0)), New Nummernkreis(CInt(sWerte(0)), New List(Of String) From {sWerte(1)}, CInt(sWerte(2)), CInt(sWerte(3)), CInt(sWerte(4)), CInt(sWerte(5))))
                        End If
                    End If
                Next
            End If
        Catch exe As Exception
            ' Lines parsed before the error stay in the dictionary.
            MsgBox(exe.StackTrace.ToString(), MsgBoxStyle.Critical, "Es trat eine Ausnahme")
        End Try
    End Sub

    Public Shared Function AddNummernkreis(nr As Integer, sbs As List(Of String), ablageStartNr As Integer, ablageEndNr As Integer) As Boolean
        ' A zero Anlage range makes SaveNummernkreise write this entry in the four-field form.
        Return AddNummernkreis(nr, sbs, ablageStartNr, ablageEndNr, 0, 0)
    End Function

    Public Shared Function AddNummernkreis(nr As Integer, sbs As List(Of String), ablageStartNr As Integer, ablageEndNr As Integer, anlageStartNr As Integer, anlageEndNr As Integer) As Boolean
        ' An existing number is left untouched and False is returned.
        If Not m_Nummernkreise.ContainsKey(nr) Then
            m_Nummernkreise.Add(nr, New Nummernkreis(nr, sbs, ablageStartNr, ablageEndNr, anlageStartNr, anlageEndNr))
            Return True
        Else
            Return False
        End If
    End Function

    Public Shared Function RemoveNummernkreis(nr As Integer) As Boolean
        If m_Nummernkreise.ContainsKey(nr) Then
            m_Nummernkreise.Remove(nr)
            Return True
        Else
            Return False
        End If
    End Function

    Public Shared Function SaveNummernkreise() As Boolean
        If Not m_Nummernkreise Is Nothing Then
            Try
                Dim sDat As String = String.Empty
                For Each nk As Nummernkreis In m_Nummernkreise.Values
                    For Each sb As String In nk.SBs
                        ' Each SB gets its own line repeating the ranges, which the loader merges
                        ' back by number.
                        If nk.AnlageStartNr = 0 AndAlso nk.AnlageEndNr = 0 Then
                            sDat &= nk.Nr & ";" & sb & ";" & nk.AblageStartNr & ";" & nk.AblageEndNr & vbCrLf
                        Else
                            sDat &= nk.Nr & ";" & sb & ";" & nk.AblageStartNr & ";" & nk.AblageEndNr & ";" & nk.AnlageStartNr & ";" & nk.AnlageEndNr & vbCrLf
                        End If
                    Next
                Next
                If sDat.EndsWith(vbCrLf) Then
                    ' Only the final vbLf is cut, leaving a trailing vbCr that the loader's loop
                    ' skips.
                    sDat = sDat.Substring(0, sDat.Length - 1)
                End If
                FileIO.FileSystem.WriteAllText(m_File_ablnum, sDat, False, System.Text.Encoding.Default)
                ' If an exception is swallowed or the dictionary is Nothing, the function falls
                ' through and returns False.
                Return True
            Catch
            End Try
        End If
    End Function

    ''' <summary>
    ''' Only the first entry containing sb counts; with a range 500 to 599 the result is " and
    ''' iLaufendenummer&gt;=500 and iLaufendenummer&lt;=599". With no match it returns an empty
    ''' string and leaves startNr unchanged.
    ''' </summary>
    Public Shared Function ErmittleAnlageNummernkreis(sb As String, ByRef startNr As Integer) As String
        Dim sZusatz As String = String.Empty
        For Each nk As Nummernkreis In Nummernkreise.Values
            If nk.SBs.Contains(sb) Then
                startNr = nk.AnlageStartNr
                sZusatz = " and iLaufendenummer>=" & nk.AnlageStartNr & " and iLaufendenummer<=" & nk.AnlageEndNr
                Exit For
            End If
        Next
        Return sZusatz
    End Function
End Class
End Namespace
