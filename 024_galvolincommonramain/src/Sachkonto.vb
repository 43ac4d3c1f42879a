Imports System.IO

''' <summary>
''' The ledger account file of a year, &lt;pool&gt;\fibu\sachko&lt;year&gt;.dat: created when missing, as a
''' copy of the previous year's file when the pool carries balances forward (standard\sachfort.txt).
''' </summary>
Friend NotInheritable Class Sachkonto

    ''' <summary>Returns the file's name below the pool path; a file held by another user throws UnauthorizedAccessException.</summary>
    Friend Shared Function RABildeSachKoNameExtracted(sJahrgang As String, runtime As RARuntime) As String
        Dim name As String = "\fibu\sachko" & sJahrgang & ".dat"
        Dim folder As String = Path.Combine(runtime.RAPlatz.sPoolPath, "fibu")
        Dim file As String = Path.Combine(folder, "sachko" & sJahrgang & ".dat")
        If Not IO.File.Exists(file) Then
            Directory.CreateDirectory(folder)
            Dim previous As String = Path.Combine(folder, "sachko" & (CInt(sJahrgang) - 1).ToString() & ".dat")
            If New Fortschreibungen().IsSaldenFortschreibung AndAlso IO.File.Exists(previous) Then
                IO.File.Copy(previous, file)
            Else
                Using IO.File.Create(file)
                End Using
            End If
        End If
        Return name
    End Function
End Class
