Imports System.IO
Imports System.Text
Imports RemoteClient.ServiceTrace
Imports galvolin.common.contracts

''' <summary>
''' Stellt Unicode-Text-Streams dar, die gelesen und geschrieben werden können.
''' </summary>
Public Class StreamString

    ''' <summary>
    ''' Einen Stream (Strom) initialisieren
    ''' </summary>
    ''' <param name="ioStream">Der Stream bzw. der Strom</param>
    Public Sub New(ioStream As Stream)

        ' The caller owns the stream; this class never closes or disposes it.
        Me.ioStream = ioStream
        ' UTF-16 little-endian, two bytes per character, with no byte order mark added by
        ' GetBytes.
        Me.streamEncoding = New UnicodeEncoding()

    End Sub

    ''' <summary>
    ''' Wird zur Codierung der Zeichenfolge verwendet, die in diesem Stream gelesen oder geschrieben wird.
    ''' </summary>
    Private streamEncoding As UnicodeEncoding


    ''' <summary>
    ''' Stellt den rohen Datenstrom dar, aus dem Daten gelesen und geschrieben werden.
    ''' </summary>
    Private ioStream As Stream

    ''' <summary>
    ''' Liest eine Zeichenfolge aus dem Datenstrom
    ''' </summary>
    ''' <returns>Den Inhalt des Streams</returns>
    Public Function ReadString() As String

        If RemoteClient.ServiceTrace.RADebugFlag(XPtraceSysDebug.RATraceModes) = True Then
            RemoteClient.ServiceTrace.Monitor("ReadString", String.Format("[{0}]", System.Threading.Thread.CurrentThread.ManagedThreadId))
        End If

        Try

            Dim len As Long


            ' The first byte is the high byte of a two-byte length prefix; ReadByte returns -1
            ' at end of stream.
            len = Me.ioStream.ReadByte()

            If len > -1 Then
                ' Big-endian prefix: bytes 1 and 4 give 260 payload bytes, which is 130 UTF-16
                ' characters.
                len = len * 256
                Dim ilen As Integer
                ilen = Me.ioStream.ReadByte()
                If ilen > -1 Then
                    len = len + ilen
                    ' A zero length gives an empty buffer and so an empty string, not Nothing.
                    Dim inBuffer() As Byte = New Byte(len - 1) {}
                    Me.ioStream.Read(inBuffer, 0, CType(len, Integer))
                    Return Me.streamEncoding.GetString(inBuffer)
                End If

            End If

            ' Reached when the stream ends before both prefix bytes arrive.
            Return Nothing

        Finally
            If RemoteClient.ServiceTrace.RADebugFlag(XPtraceSysDebug.RATraceSystemCalls) = True Then
                RemoteClient.ServiceTrace.Monitor("ReadString", String.Format("[{0}]", System.Threading.Thread.CurrentThread.ManagedThreadId))
            End If
        End Try


    End Function


    ''' <summary>
    ''' Schreibt eine Zeichenfolge in den rohen Datenstrom.
    ''' </summary>
    ''' <param name="outString">Die zu schreibende Zeichenfolge</param>
    ''' <returns>Zeichenzahl der geschriebenen Zeichen</returns>
    Public Overloads Function WriteString(outString As String) As Integer

        If RemoteClient.ServiceTrace.RADebugFlag(XPtraceSysDebug.RATraceModes) = True Then
            RemoteClient.ServiceTrace.Monitor("WriteString", String.Format("[{0}]", System.Threading.Thread.CurrentThread.ManagedThreadId))
        End If

        Try
            Dim outBuffer() As Byte = Me.streamEncoding.GetBytes(outString)
            Dim len As Integer = outBuffer.Length


            ' The prefix holds at most 65535, so longer payloads are cut to that many bytes.
            If len > UInt16.MaxValue Then
                len = UInt16.MaxValue
            End If
            ' High byte first, as ReadString expects: 300 bytes are written as 1 and 44.
            Me.ioStream.WriteByte(CByte(len \ 256))
            Me.ioStream.WriteByte(CByte(len And 255))
            Me.ioStream.Write(outBuffer, 0, len)
            Me.ioStream.Flush()
            ' Counts bytes, not characters: the full encoded length plus the two prefix bytes.
            Return outBuffer.Length + 2

        Finally
            If RemoteClient.ServiceTrace.RADebugFlag(XPtraceSysDebug.RATraceSystemCalls) = True Then
                RemoteClient.ServiceTrace.Monitor("WriteString", String.Format("[{0}]", System.Threading.Thread.CurrentThread.ManagedThreadId))
            End If
        End Try


    End Function

End Class
