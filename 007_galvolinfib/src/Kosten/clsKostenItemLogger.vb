' Appends one semicolon-separated line per cost item change to a weekly log file. The constructor
' takes the old and new value arrays and builds the file path. writeLogEntry then compares the two
' arrays to decide whether the item is new, changed or deleted. It writes the day, time, user,
' executable, the checksums of both arrays and the relevant values.
Option Strict On
Option Explicit On

Namespace Kosten

Public Class clsKostenItemLogger
    Private m_sOldValues() As String
    Private m_sNewValues() As String
    Private m_ItemState As eKostenState = eKostenState.None
    Private m_sFilename As String = String.Empty

    Public Property oldValues As String()
        Set(value As String())
            Me.m_sOldValues = value
        End Set
        Get
            Return Me.m_sOldValues
        End Get
    End Property

    Public Property newValues As String()
        Set(value As String())
            Me.m_sNewValues = value
        End Set
        Get
            Return Me.m_sNewValues
        End Get
    End Property

    Public Property ItemState As eKostenState
        Set(value As eKostenState)
            Me.m_ItemState = value
        End Set
        Get
            Return Me.m_ItemState
        End Get
    End Property

    Public Property Filename As String
        Set(value As String)
            Me.m_sFilename = value
        End Set
        Get
            Return Me.m_sFilename
        End Get
    End Property

    Public Sub New(oldValues() As String, newValues() As String)
        Me.m_sOldValues = oldValues
        Me.m_sNewValues = newValues
        ' The name is "KE", the two-digit year, "KW", then getKW's week value, e.g. a 2024 date
        ' gives "KE24KW" plus that week value and ".txt".
        m_sFilename = IO.Path.Combine(RAMain.RAPlatz.LogfilePath, "KE" & Now.Date.ToString("yy") & "KW" & getKW(Now.Date) & ".txt")
    End Sub

    Public Function writeLogEntry() As Boolean
        Dim message As String = String.Empty
        ' Opened in append mode with ReadWrite sharing before the decision, so both branches below
        ' must close it.
        Dim fs As New IO.FileStream(m_sFilename, IO.FileMode.Append, IO.FileAccess.Write, IO.FileShare.ReadWrite)

        ' Ten slots for indices 0 to 9; the changed-entry loop reads these indices from both
        ' arrays, so each needs at least ten elements.
        Dim changedValues(9) As String
        Dim sOldChecksum As String = String.Empty
        Dim sNewChecksum As String = String.Empty
        Dim ok As Boolean = False

        ' A new entry needs the old array to count as empty and the new one not.
        If Me.isEmptyArray(Me.m_sOldValues) = True And Me.isEmptyArray(Me.m_sNewValues) = False Then
            'Neueintrag
            sOldChecksum = modCommon.GetChecksum(Me.m_sNewValues)
            sNewChecksum = modCommon.GetChecksum(Me.m_sNewValues)
            changedValues = Me.m_sNewValues
            ok = True
        ElseIf Me.isEmptyArray(Me.m_sOldValues) = False And Me.isEmptyArray(Me.m_sNewValues) = False Then
            'geänderter Eintrag
            sOldChecksum = modCommon.GetChecksum(Me.m_sOldValues)
            sNewChecksum = modCommon.GetChecksum(Me.m_sNewValues)

            ' Only differing positions are filled, the rest stay Nothing; if no position differs,
            ' ok stays False and nothing is written.
            For i As Integer = 0 To 9
                If Me.m_sOldValues(i) <> Me.m_sNewValues(i) Then
                    changedValues(i) = Me.m_sNewValues(i)
                    ok = True
                End If
            Next
        Else
            'Löschen
            sOldChecksum = modCommon.GetChecksum(Me.m_sOldValues)
            ' Reached whenever the new array counts as empty, whatever the old one holds.
            sNewChecksum = String.Empty
            ok = True
        End If

        If ok = True Then
            Using sw As New IO.StreamWriter(fs, System.Text.Encoding.Default)
                Dim k As String = String.Empty

                ' Only the day of the month is written; the year and week come from the file name.
                k = Now.Date.Day & ";" & Now.ToString("HH:mm") & ";" & modCommon.addDoubleQuotes(modCommon.getUsername) & ";" & modCommon.addDoubleQuotes(modCommon.getExeName) & ";" & modCommon.addDoubleQuotes(sOldChecksum) & ";" & modCommon.addDoubleQuotes(sNewChecksum) & ";"

                For Each item As String In changedValues
                    k &= modCommon.addDoubleQuotes(item) & ";"
                Next

                ' Drops the trailing semicolon left by the loop.
                sw.WriteLine(k.Substring(0, k.Length - 1))
            End Using

            fs.Close()

            Return True
        Else
            fs.Close()

            Return False
        End If
    End Function

    Private Function isEmptyArray(array() As String) As Boolean
        Dim i As Integer = 0

        For Each s As String In array
            If String.IsNullOrEmpty(s) Then
                i += 1
            End If
        Next

        ' Counts null or empty entries and is True only when exactly Length - 1 are empty, e.g. 9
        ' of 10 gives True while 10 of 10 gives False.
        Return (i = array.Length - 1)
    End Function
End Class

End Namespace
