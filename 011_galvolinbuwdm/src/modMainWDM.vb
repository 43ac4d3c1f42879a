''' <summary>
''' Shared helpers: a daily log-file reset, a fixed switch for the participant structure, and text
''' formatting of a bank name with its town and of a bank code.
''' </summary>
Module modMainWDM

    Public gbAdmin As Boolean
    Public gbSELVOLIO As Boolean

    Friend Function PrepareLogFile(ByVal sPath As String) As Boolean

        PrepareLogFile = True

        Try
            If galvolin.common.ramain.RARuntime.Instance.RAFileExist(sPath) Then
                Dim fileDate As Date = System.IO.File.GetLastWriteTime(sPath)
                ' Dropping the time of day compares by calendar date, so a file last written
                ' yesterday at 23:59 is deleted on the first call today, while one written this
                ' morning is kept.
                fileDate = New Date(fileDate.Year, fileDate.Month, fileDate.Day)
                If Date.Today > fileDate Then
                    System.IO.File.Delete(sPath)
                End If
            End If
        Catch
            ' Any failure in the check or delete reports False; otherwise the caller gets True,
            ' whether or not a file existed.
            Return False
        End Try

    End Function

    Public ReadOnly Property bUseNeueBeteiligtenStruktur() As Boolean
        Get
            Return True
        End Get
    End Property

    Friend Function ErgaenzeBankOrt(vsBank As String, vsOrt As String) As String
        ' Hinzufügen von vsOrt an vsBank. Vereint Bank/Ort, falls möglich,
        '   Achtung Bank/Ort konnten "zusammenwachsen"
        Dim sZwei As String
        Dim iPos As Integer
        Try
            iPos = InStrRev(vsBank, " ")
            If iPos Then
                sZwei = Mid$(vsBank, iPos + 1)
                ' E.g. bank "Sparkasse Mün" and town "München": the last word "Mün" begins the
                ' town, so the result is "Sparkasse München" instead of a repeated fragment.
                If Left$(vsOrt, Len(sZwei)) = sZwei Then
                    ErgaenzeBankOrt = (Left$(vsBank, iPos) & vsOrt).Trim()
                End If
            End If

            If ErgaenzeBankOrt Is Nothing Then
                ErgaenzeBankOrt = (vsBank & " " & vsOrt).Trim()
            End If
        Catch ex As Exception
            ErgaenzeBankOrt = String.Empty
        End Try
    End Function

    Friend Function FormatiereBLZ(vsBLZ As String) As String
        ' FormatiereBLZ mit Leerzeichen 123 456 78
        Dim vsNeu As String
        vsNeu = vsBLZ
        If Not String.IsNullOrEmpty(vsNeu) AndAlso
                Not vsNeu.Contains(" ") AndAlso
                Len(vsNeu) = 8 Then
            vsNeu = Left$(vsNeu, 3) & " " & Mid$(vsNeu, 4, 3) & " " & Right$(vsNeu, 2)
        End If
        Return vsNeu
    End Function

End Module
