' Keeps a list of Referat records stored in one fixed-width file in code page 850, each record 30
' characters long. A Referat is a name of up to 24 characters plus a Mehrwertsteuer of up to 6.
' Load cuts the file text into 30-character pieces with SplitToEqualPieces and parses each piece.
' Save writes each record back into its space-padded slot.
Imports System.Text

Friend Class Referat
    Private _Name As String = String.Empty
    Private _Mehrwertsteuer As String = String.Empty

    Sub New()
    End Sub

    Sub New(ByVal line As String)
        ' A 30-character record gives the name from characters 0–23 and the Mehrwertsteuer from 24
        ' onward. A line of 24 characters or fewer becomes the whole name, and the Mehrwertsteuer
        ' stays empty.
        If line.Length > 24 Then
            Me.Name = line.Substring(0, 24)
            Me.Mehrwertsteuer = line.Substring(24)
        Else
            Me.Name = line
        End If
    End Sub

    Sub New(ByVal name As String, ByVal mwst As String)
        Me.Name = name
        Me.Mehrwertsteuer = mwst
    End Sub

    Public Property Name() As String
        Get
            Return If(_Name.Length > 24, _Name.Substring(0, 24), _Name)
        End Get
        Set(ByVal value As String)
            _Name = If(value.Length > 24, value.Substring(0, 24), value)
        End Set
    End Property

    Public Property Mehrwertsteuer() As String
        Get
            Return If(_Mehrwertsteuer.Length > 6, _Mehrwertsteuer.Substring(0, 6), _Mehrwertsteuer)
        End Get
        Set(ByVal value As String)
            _Mehrwertsteuer = If(value.Length > 6, value.Substring(0, 6), value)
        End Set
    End Property

End Class

Friend Class Referate
    Inherits List(Of Referat)

    Private path As String = StringExtensions.CombinePath(mvarsPoolPath, "pr\referate")

    Sub New()
    End Sub

    Sub New(ByVal loadOnStartup As Boolean)
        If (loadOnStartup) Then Load()
    End Sub

    Public Sub Load()

        ' Any read error is swallowed, so the list keeps whatever records were added before the
        ' failure.
        Try
            If IO.File.Exists(path) Then
                IO.File.ReadAllText(path, Encoding.GetEncoding(850)).SplitToEqualPieces(30, True).ForEach(Sub(s) Add(New Referat(s)))
            End If
        Catch ex As Exception
            'gefangener Fehler !!
        End Try

    End Sub

    Public Sub Save()

        ' With no entries, nothing is written, so an existing file is not truncated.
        If (Me.Count = 0) Then Exit Sub

        SyncLock New Object
            Using fs As New IO.FileStream(path, IO.FileMode.Create, IO.FileAccess.Write, IO.FileShare.Read)
                Using sw As New IO.StreamWriter(fs, Encoding.GetEncoding(850))
                    For Each ref As Referat In Me
                        ' Each slot starts as 30 spaces, and the two fields are copied at offsets
                        ' 0 and 24. The property truncation keeps them inside the slot. No
                        ' separators are written, matching Load's fixed-size split.
                        Dim line() As Char = New String(" "c, 30).ToCharArray()
                        ref.Name.CopyTo(0, line, 0, ref.Name.Length)
                        ref.Mehrwertsteuer.CopyTo(0, line, 24, ref.Mehrwertsteuer.Length)
                        sw.Write(line)
                    Next
                End Using
            End Using
        End SyncLock
    End Sub

End Class
