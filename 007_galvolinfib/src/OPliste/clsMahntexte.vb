' Loads texts from the file at CCommon.MSFile, one per line, into Mahnstufen entries whose MS
' number is the zero-based line index. Get_Mahnstufentexte clears the list first and returns False
' on any exception, so a failed read leaves the list empty.
Imports System.Linq
Imports System.Collections.Generic
Imports System.Text
Imports galvolin.common.ramain

Namespace OPliste
    Public Class Mahnstufen

        Public Sub New()

            MS = 0
            MSText = ""

        End Sub

        Private _MS As Integer

        Public Property MS() As Integer
            Get
                Return _MS
            End Get
            Set(ByVal value As Integer)
                _MS = value
            End Set
        End Property

        Private _MSText As String

        Public Property MSText() As String
            Get
                Return _MSText
            End Get
            Set(ByVal value As String)
                _MSText = value
            End Set
        End Property

    End Class

    Public Class Mahnstufentexte
        Public listMahnstufen As List(Of Mahnstufen)
        Public Sub New()
            listMahnstufen = New List(Of Mahnstufen)
        End Sub

        Public Function Get_Mahnstufentexte() As Boolean
            listMahnstufen.Clear()

            Try
                ' The file is read with the system default encoding and passed through RAToAnsi.
                ' It is split on CR+LF only, so LF-only files come out as one line.
                Dim sTx() As String = Split(galvolin.common.ramain.RARuntime.Instance.RAToAnsi(FileIO.FileSystem.ReadAllText(CCommon.MSFile, System.Text.Encoding.Default)), vbCrLf)
                Dim MS As Mahnstufen
                For i As Integer = 0 To sTx.Count - 1
                    ' Blank lines are skipped but still consume an index. For example, the lines
                    ' "A", "" and "C" give entries with MS 0 and MS 2.
                    If sTx(i).Length > 0 Then
                        MS = New Mahnstufen()
                        MS.MS = i

                        MS.MSText = sTx(i)
                        listMahnstufen.Add(MS)
                    End If
                Next
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

    End Class

End Namespace
