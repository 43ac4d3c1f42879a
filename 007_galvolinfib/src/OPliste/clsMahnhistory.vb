' Keeps clsMahnhistoryItem records in a BindingList and persists them as XML, by default to
' pr\OPliste\MahnHistory.xml under the RAPlatz pool path. Save, Read and Delete_File each fall
' back to that default path when given an empty file name. Read returns a new list rather than
' filling the current one, so callers must use its result. Read and Find_Infoeintrag rethrow
' errors only when RADat(270) contains "ERR", and otherwise they return a default value.
Imports System.Linq
Imports galvolin.common.ramain
Imports System.IO

Namespace OPliste
    Public Class clsMahnhistory
        Inherits System.ComponentModel.BindingList(Of clsMahnhistoryItem)

        Private FilenameHistory As String = ""

        Public Sub New()
            ' The path is resolved once here, so later changes to the pool path do not affect an
            ' existing instance.
            FilenameHistory = StringExtensions.CombinePath(galvolin.common.ramain.RARuntime.Instance.RAAddBackSlash(galvolin.common.ramain.RARuntime.Instance.RAPlatz.sPoolPath), "pr\OPliste\MahnHistory.xml")
        End Sub

        Public Sub Delete_File(ByVal Filename As String)
            If Filename.Length = 0 Then
                Filename = FilenameHistory
            End If
            ' Deletion errors are swallowed, so a locked or protected file stays in place without
            ' any notice to the caller.
            Try
                If System.IO.File.Exists(Filename) Then
                    IO.File.Delete(Filename)
                End If
            Catch ex As Exception

            End Try
        End Sub

        Public Function Save(ByVal Filename As String) As Boolean
            If Filename.Length = 0 Then
                Filename = FilenameHistory
            End If

            ' The writer is opened before the Try block and overwrites an existing file, so a bad
            ' path throws before Finally has anything to close.
            Dim sw As New System.IO.StreamWriter(Filename)
            Try
                ' Uses the runtime type, so a derived list is written with its own type rather
                ' than as clsMahnhistory.
                Dim s As New System.Xml.Serialization.XmlSerializer(Me.GetType)
                s.Serialize(sw, Me)
                Return True
            Catch ex As Exception
                ' Failures propagate to the caller instead of producing False, and Finally still
                ' closes the writer.
                Throw ex
            Finally
                sw.Close()
            End Try
        End Function

        ''' <summary>
        ''' Returns an empty clsMahnhistory when the file is missing, and also when deserialization
        ''' fails while the "ERR" switch is off.
        ''' </summary>
        Public Function Read(ByVal Filename As String) As clsMahnhistory
            Dim r As New clsMahnhistory
            If Filename.Length = 0 Then
                Filename = FilenameHistory
            End If
            Try
                If System.IO.File.Exists(Filename) Then
                    Dim sr As New System.IO.StreamReader(Filename)
                    Dim x As New System.Xml.Serialization.XmlSerializer(GetType(clsMahnhistory))
                    Try
                        ' Deserialize returns Object, and the value is converted implicitly to
                        ' clsMahnhistory on assignment.
                        r = x.Deserialize(sr)
                    Catch ex As Exception
                        ' Only the message is carried into the new exception, and the outer
                        ' handler below then decides whether it surfaces.
                        Throw New Exception(ex.Message)
                    Finally
                        sr.Close()
                    End Try
                End If
            Catch ex As Exception
                If RARuntime.Instance.RADat(270).Contains("ERR") = True Then
                    Throw New Exception(ex.Message, ex.InnerException)
                End If
            End Try
            Return r
        End Function

        ''' <summary>
        ''' Returns the first item whose RgNr equals nr. An empty list yields a new blank item, but
        ''' a non-empty list with no match yields Nothing, so callers must handle both cases.
        ''' </summary>
        Public Function Find_Infoeintrag(ByVal nr As String) As clsMahnhistoryItem
            Dim OP As New clsMahnhistoryItem
            Try
                If Me.Items.Count > 0 Then
                    Return (From s As clsMahnhistoryItem In Items
                                     Where s.RgNr = nr).FirstOrDefault

                Else
                    Return OP
                End If

            Catch ex As Exception
                If RARuntime.Instance.RADat(270).Contains("ERR") Then
                    Throw New Exception(ex.Message, ex.InnerException)
                Else
                    Return OP
                End If
            End Try
        End Function

    End Class

    ''' <summary>
    ''' Plain record serialized by clsMahnhistory, one per RgNr and TeilsatzID. Dates are kept as
    ''' strings, so no date format is enforced on them.
    ''' </summary>
    Public Class clsMahnhistoryItem

        Private _RgNr As String = ""
        Private _TeilsatzID As Integer = 0
        Private _MS As String = ""
        Private _Mahndate1 As String = ""
        Private _Mahndate2 As String = ""
        Private _LastMahndate As String = ""

        Public Property RgNr() As String
            Get
                Return _RgNr
            End Get
            Set(ByVal value As String)
                _RgNr = value
            End Set
        End Property

        Public Property TeilsatzID() As Integer
            Get
                Return _TeilsatzID
            End Get
            Set(ByVal value As Integer)
                _TeilsatzID = value
            End Set
        End Property

        Public Property MS() As String
            Get
                Return _MS
            End Get
            Set(ByVal value As String)
                _MS = value
            End Set
        End Property

        Public Property Mahndate1() As String
            Get
                Return _Mahndate1
            End Get
            Set(ByVal value As String)
                _Mahndate1 = value
            End Set
        End Property

        Public Property Mahndate2() As String
            Get
                Return _Mahndate2
            End Get
            Set(ByVal value As String)
                _Mahndate2 = value
            End Set
        End Property

        Public Property LastMahndate() As String
            Get
                Return _LastMahndate
            End Get
            Set(ByVal value As String)
                _LastMahndate = value
            End Set
        End Property

    End Class


End Namespace
