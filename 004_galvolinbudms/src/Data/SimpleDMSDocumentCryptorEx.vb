' Encrypts and decrypts document files in place. It overwrites their first 200 bytes with a header
' and moves those original bytes, shifted by a small per-file key, to the end of the file. Encrypt
' builds the header from a 14-byte signature, the key at offset 15 and an optional text block from
' offset 19 carrying Akte, short pool and record id, each character lowered by 40. IsEncrypted and
' Decrypt recognise the same signature. Decrypt parses the header into a DMSCryptFileInfo through
' getCryptInfo, moves the shifted bytes back to the front and shortens the file by 200 bytes.
' Files under 200 bytes are never changed.
Option Explicit On

Imports System.Text
Imports galvolin.common.ramain
Imports galvolin.common.out.Logging
Imports galvolin.bu.dms.Data.DataSources


Namespace Data
Friend Class SimpleDMSDocumentCryptorEx
    Implements IDMSDocumentCryption


#Region "Private constants"

    ''' <summary>
    ''' Chunk size for the file streams and upper bound of Decrypt's copy buffer (512 × 1024 bytes).
    ''' </summary>
    Private Const BUFFER_LENGTH As Integer = 524288

    ''' <summary>
    ''' Added back to each header text byte by getCryptInfo, reversing the 40 that Encrypt
    ''' subtracts.
    ''' </summary>
    Private Const m_cyDecryptValue As Byte = 40

#End Region 'Private constants

#Region "Private statics"

    Private Shared Tracer As New Tracer("SimpleCryptEx", galvolin.common.contracts.XPtraceAssemblyDebug.DMS)

#End Region 'Private statics


    ''' <summary>
    ''' Returns Nothing when the file does not exist, is shorter than 200 bytes or lacks the
    ''' signature. Otherwise it returns the parsed header and restores the plain file. Any exception
    ''' is logged with the file name and rethrown.
    ''' </summary>
    Public Function Decrypt(ds As DMSDocumentDataSourceBase, sFileName As String) As DMSCryptFileInfo Implements IDMSDocumentCryption.Decrypt

        Tracer.funcIn(sFileName)
        Dim RetVal As DMSCryptFileInfo = Nothing

        Dim fi As New System.IO.FileInfo(sFileName)
        If fi.Exists Then
            '
            ' Dateigrösse muss mind. 200 Bytes groß sein
            '
            If fi.Length < 200 Then
                Return RetVal
            End If

            Dim sNewFileName As String = sFileName
            Const m_cBufSize As Integer = BUFFER_LENGTH
            Try

                Dim yOrg() As Byte = Nothing

                Using f1 As System.IO.FileStream = Streams.CreateFileStream(sNewFileName, m_cBufSize, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.ReadWrite, System.IO.FileOptions.RandomAccess)
                    ' The buffer is the smaller of BUFFER_LENGTH and the file length; the 200-byte
                    ' minimum checked above guarantees room for the header block and the tail
                    ' block.
                    ReDim yOrg(Math.Min(m_cBufSize, CInt(f1.Length())) - 1)
                    f1.Read(yOrg, 0, 200)
                    If (isEncryptedHeader(yOrg)) Then

                        ' A second stream on the same file writes from offset 0 while f1 reads at
                        ' or ahead of that position, so the file is rewritten in place. The
                        ' ReadWrite sharing on f1 permits this second handle.
                        Using f2 As System.IO.FileStream = Streams.CreateFileStream(sNewFileName, m_cBufSize, System.IO.FileMode.Open, System.IO.FileAccess.Write, System.IO.FileShare.ReadWrite, System.IO.FileOptions.WriteThrough)

                            ' Offset 15 holds the shift key that Encrypt wrote after the signature
                            ' and a 1 byte.
                            Dim yZahl As Byte = yOrg(15)

                            ' The header must be parsed before yOrg is overwritten by the tail
                            ' read below.
                            RetVal = getCryptInfo(yOrg)

                            '200 Bytes vom Ende lesen
                            f1.Seek(-200, System.IO.SeekOrigin.End)

                            '200 lesen
                            f1.Read(yOrg, 0, 200)

                            Dim i As Integer
                            For i = 0 To 199
                                ' Undoes Encrypt's shift modulo 256 through the signed helpers.
                                ' With key 18, a stored 12 gives 12 - 18 = -6, which ToByte maps
                                ' to 250.
                                yOrg(i) = ToByte(ToSByte(yOrg(i)) - yZahl)
                            Next i

                            '200 auf Beginn schreiben
                            f2.Write(yOrg, 0, 200)

                            ' Copies every byte from offset 200 to the end, trailing block
                            ' included, back to the same offsets. The SetLength below then drops
                            ' the last 200 bytes, which held the shifted original start.
                            f1.Seek(200, System.IO.SeekOrigin.Begin)

                            Dim lLen As Long = 0
                            Dim lTotal As Long = f1.Length() - 200
                            Dim ToRead As Integer = 0

                            Do
                                If (lTotal > m_cBufSize) Then
                                    ToRead = m_cBufSize
                                Else
                                    ToRead = CInt(lTotal)
                                End If

                                lLen = f1.Read(yOrg, 0, ToRead)
                                ' A short read aborts with an IOException instead of writing a
                                ' partial chunk; the outer handler logs and rethrows it.
                                If (ToRead = lLen) Then
                                    f2.Write(yOrg, 0, ToRead)
                                    lTotal -= ToRead
                                Else
                                    Throw New System.IO.IOException("Anzahl der geschriebenen Bytes entspricht nicht der gelesenen.")
                                End If
                            Loop Until lTotal = 0

                            ' After truncation the length equals the file's size before
                            ' encryption.
                            f2.SetLength(f2.Length() - 200)
                            f2.Close()
                        End Using

                        ' --- initiale LastWriteTime hat wieder den Wert wie bei Aufruf der Methode
                        SetLastWriteTimeUtc(sNewFileName, fi.LastWriteTimeUtc)

                        Tools.clsDebug().Trace("Simple...Cryptor.Decrypt", "OK")

                    End If
                    yOrg = Nothing
                    f1.Close()

                End Using

            Catch ex1 As Exception
                Tracer.LogError(ex1, sFileName)
                Throw
            End Try
        End If

        Return RetVal
    End Function


    ''' <summary>
    ''' Compares the first 14 bytes with the signature text plus its six control characters, so yOrg
    ''' must hold at least 14 bytes.
    ''' </summary>
    Private Shared Function isEncryptedHeader(ByVal yOrg() As Byte) As Boolean
        Dim sEnc As String = String.Format("SELVOLIO{0}{1}{2}{3}{4}{5}", Chr(0), Chr(2), Chr(1), Chr(0), Chr(5), Chr(8))
        Dim yInfo() As Byte = System.Text.Encoding.UTF8.GetBytes(sEnc)

        Dim fEncrypted As Boolean = True

        For i As Integer = 0 To 13
            If yOrg(i) <> yInfo(i) Then
                fEncrypted = False
                Exit For
            End If
        Next


        Return fEncrypted
    End Function


#Region "Private methods"

    ''' <summary>
    ''' Scans offsets 19 to 99 for the first 0 or space byte. It then steps back past the 1
    ''' terminator, adds 40 to each text byte and splits on commas into Akte, short pool and record
    ''' id. For bytes 9,10,4,11,4,15,1,32 from offset 19, the space at 26 moves the end back to 24
    ''' and the text becomes "12,3,7". Returns Nothing when no such byte is found.
    ''' </summary>
    Private Shared Function getCryptInfo(yOrg As Byte()) As DMSCryptFileInfo
        Dim RetVal As DMSCryptFileInfo = Nothing

        For iBytePos As Integer = 19 To 99
            Select Case (yOrg(iBytePos))
                Case 0, 32
                    Dim sbData As New StringBuilder
                    iBytePos -= 1
                    If (yOrg(iBytePos) = 1) Then
                        ' Sonderfall: teilweise steht schon auf Index 98 eine 1
                        iBytePos -= 1
                    End If

                    For iToTextPos As Integer = 19 To iBytePos
                        sbData.Append(Convert.ToChar(CByte(yOrg(iToTextPos) + m_cyDecryptValue)))
                    Next iToTextPos

                    Dim arData() As String = sbData.ToString().Trim().Split(","c)

                    RetVal = New DMSCryptFileInfo

                    RetVal.Akte.Akte(False) = arData(0)
                    ' Pool and record id are optional. With a single part only Akte is set, and an
                    ' empty text still yields an info object whose Akte is empty.
                    If arData.Length >= 2 Then
                        RetVal.Akte.PoolPath = Main.GetPoolPathFromShort(arData(1))
                    End If

                    If (arData.Length >= 3) Then
                        RetVal.DMSDocumentRecordID = arData(2).RAToInteger()
                    End If

                    Exit For

            End Select
        Next iBytePos
        Return RetVal
    End Function


    ''' <summary>
    ''' An UnauthorizedAccessException is swallowed after a 100 ms pause, leaving the timestamp as
    ''' it is; other exceptions reach the caller.
    ''' </summary>
    Private Sub SetLastWriteTimeUtc(file As String, lastWriteTimeUtc As Date)
        Dim iCount As Integer = 0
        Try
            System.IO.File.SetLastWriteTimeUtc(file, lastWriteTimeUtc)
        Catch ex As UnauthorizedAccessException
            System.Threading.Thread.Sleep(100)
        End Try
    End Sub

#End Region 'Private methods


    ''' <summary>
    ''' Returns False when RAFileExist reports 0 or an exception occurs, which is shown through
    ''' Tools.ErrorMessage. Returns True otherwise, including for files under 200 bytes, which stay
    ''' untouched, and for files that already start with the signature.
    ''' </summary>
    Public Function Encrypt(ds As DMSDocumentDataSourceBase, sFileName As String, Info As DMSCryptFileInfo) As Boolean Implements IDMSDocumentCryption.Encrypt

        Tools.clsDebug().Trace("Simple...Cryptor.Encrypt", sFileName)
        If (RARuntime.Instance.RAFileExist(sFileName) <> 0) Then

            Dim s As String = sFileName
            Dim sNewFileName As String = sFileName
            Dim lFileSize As Integer = RARuntime.Instance.RAFileSize(s)

            If (lFileSize < 200) Then
                Return True
            End If

            Const m_cBufSize As Integer = BUFFER_LENGTH

            Dim f1 As System.IO.FileStream = Nothing
            Try ' file 

                ' Without Info the text block is empty, and only the 1 terminator follows the key.
                Dim sExtraInfo As String = String.Empty
                If (Info IsNot Nothing) Then
                    sExtraInfo = Info.Akte.Akte(False) & "," & Main.GetShortPool(ds.DatPath, Info.Akte.PoolPath) & "," & Info.DMSDocumentRecordID
                End If

                Const cyCryptBase As Byte = 30
                ' The key is the current millisecond count modulo 20 plus 1, so it runs from 1 to
                ' 20; a count ending in 37 ms gives 37 mod 20 + 1 = 18.
                Dim cyCryptStart As SByte = CSByte((((DateTime.Now.Ticks \ TimeSpan.TicksPerMillisecond) Mod 20) + 1) Mod 255)

                Dim sbExtraInfo As New StringBuilder
                ' Thirty slots hold the text characters, then the 1 terminator, then space
                ' padding. Text of 30 or more characters indexes past the builder, throws, and
                ' makes Encrypt return False.
                sbExtraInfo.Append(" "c, cyCryptBase)

                Dim i As Integer = 0
                For Each c As Char In sExtraInfo
                    ' Each character is lowered by 40. Characters below code 40 become spaces,
                    ' which getCryptInfo would take as the end of the text.
                    If (AscW(c) - 40) < 0 Then
                        sbExtraInfo(i) = " "c
                    Else
                        sbExtraInfo(i) = CByte(AscW(c) - 40).ToChar()

                    End If
                    i += 1
                Next
                sbExtraInfo(i) = 1.ToChar()
                i += 1

                For i = i To cyCryptBase - 1
                    sbExtraInfo(i) = " "c
                Next

                ' For single-byte characters the layout is: signature at bytes 0-13, a 1 at 14,
                ' the key at 15, "000" at 16-18, the 30-character text block from 19, then
                ' padding.
                Dim sEnc As String = String.Format("SELVOLIO{0}{1}{2}{3}{4}{5}{6}{7}{8:""000""}{9}                    ", Chr(0), Chr(2), Chr(1), Chr(0), Chr(5), Chr(8), Chr(1), Convert.ToChar(cyCryptStart), 0, sbExtraInfo.ToString())
                Dim yInfo() As Byte = System.Text.Encoding.UTF8.GetBytes(sEnc)

                ' Bytes 0-199 hold the zero-padded header and bytes 200-399 receive the file's
                ' first 200 bytes, so both blocks share one array.
                Dim yOrg(500) As Byte

                Array.Clear(yOrg, 0, yOrg.Length)
                System.Array.ConstrainedCopy(yInfo, 0, yOrg, 0, yInfo.Length())

                f1 = Streams.CreateFileStream(sNewFileName, m_cBufSize, System.IO.FileMode.Open, System.IO.FileAccess.ReadWrite, System.IO.FileShare.None, System.IO.FileOptions.RandomAccess)
                Dim fi As New System.IO.FileInfo(sNewFileName)

                f1.Read(yOrg, 200, 200)
                Dim blNotEncrypted As Boolean = True

                ' Compares the file's first 14 bytes with the new header. The file is rewritten
                ' only when some byte differs, so a file that already starts with the signature
                ' stays as it is.
                For i = 0 To 13
                    If yOrg(200 + i) <> yOrg(i) Then
                        blNotEncrypted = False
                        Exit For
                    End If
                Next i

                If (Not blNotEncrypted) Then

                    f1.Seek(0, System.IO.SeekOrigin.Begin)
                    ' Overwrites the original start with the header, then appends the shifted
                    ' original bytes at the end; Decrypt reverses exactly these two steps.
                    f1.Write(yOrg, 0, 200) ' Hier muss insElement rein
                    f1.Seek(0, System.IO.SeekOrigin.End)

                    For i = 0 To 199
                        Try
                            ' Adds the key modulo 256: byte 250 becomes -6 as an SByte, and adding
                            ' 18 gives 12.
                            yOrg(200 + i) = ToByte(CInt(ToSByte(yOrg(200 + i))) + cyCryptStart)
                        Catch ex As Exception

                        End Try
                    Next i
                    f1.Write(yOrg, 200, 200)
                    f1.Close()
                    f1.Dispose()
                    f1 = Nothing
                End If
                yOrg = Nothing
                yInfo = Nothing

                If (Not blNotEncrypted) Then
                    SetLastWriteTimeUtc(sNewFileName, fi.LastWriteTimeUtc)
                    Tools.clsDebug().Trace("Simple...Cryptor.Encrypt", "OK")
                End If
                Return True

            Catch ex As Exception
                Tools.ErrorMessage(ex, True)
                Return False
            Finally
                Try
                    If f1 IsNot Nothing Then
                        f1.Close()
                        f1.Dispose()
                        f1 = Nothing
                    End If
                Catch ex As Exception

                End Try
            End Try
        End If
        Return False

    End Function


    ''' <summary>
    ''' Bestimmt, ob die Datei verschlüsselt ist...
    ''' </summary>
    ''' <param name="sFileName">Der File</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IsEncrypted(ds As DMSDocumentDataSourceBase, sFileName As String) As Boolean Implements IDMSDocumentCryption.IsEncrypted
        Tools.clsDebug().Trace("Simple...Cryptor.IsEncrypted", sFileName)

        Dim s As String = sFileName
        Dim lFileLen As Integer = RARuntime.Instance.RAFileSize(s)

        '
        ' Min. Dateigröße ist 200
        ' 
        If (lFileLen < 200) Then
            Return False
        End If

        ' Uses the same signature as isEncryptedHeader. Files shorter than 200 bytes are reported
        ' as not encrypted before any read.
        Dim sEnc As String = String.Format("SELVOLIO{0}{1}{2}{3}{4}{5}", Chr(0), Chr(2), Chr(1), Chr(0), Chr(5), Chr(8))
        Dim yInfo() As Byte = System.Text.Encoding.UTF8.GetBytes(sEnc)
        Dim f As System.IO.FileInfo = New System.IO.FileInfo(s)

        Dim sOrg() As Byte = Nothing
        Dim fEncrypted As Boolean = False
        Dim lLen As Integer = yInfo.Length
        Using f1 As System.IO.FileStream = Streams.CreateFileStream(s, BUFFER_LENGTH, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.ReadWrite, System.IO.FileOptions.SequentialScan)
            ReDim sOrg(lLen - 1)
            f1.Read(sOrg, 0, lLen)
            f1.Close()
            ' Every signature byte must match; a file of 200 or more bytes always supplies all 14.
            fEncrypted = Enumerable.SequenceEqual(sOrg, yInfo)
        End Using

        Return fEncrypted

    End Function


#Region "Helpers"

    ''' <summary>
    ''' Reinterprets a byte as two's-complement signed: values of 128 and above map to value - 256,
    ''' so 250 gives -6.
    ''' </summary>
    Private Function ToSByte(ByVal value As Byte) As SByte
        If (value > Byte.MaxValue / 2) Then
            Return CSByte(CInt(value) - Byte.MaxValue - 1)
        Else
            Return CSByte(value)
        End If

    End Function


    ''' <summary>
    ''' Wraps negatives by adding 256, so -6 gives 250. Values above 255 are not wrapped, and CByte
    ''' throws an OverflowException for them.
    ''' </summary>
    Private Function ToByte(ByVal value As Integer) As Byte
        If (value < 0) Then
            Return CByte(Byte.MaxValue + 1 + value)
        Else
            Return CByte(value)
        End If


    End Function

#End Region 'Helpers

End Class
End Namespace
