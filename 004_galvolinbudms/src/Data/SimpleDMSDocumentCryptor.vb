' Hides the first 200 bytes of a file in place and restores them. Encrypt overwrites the first 100
' bytes with a header made of a 14-byte marker, a key from 1 to 20, and a shifted info string of
' Akte, short pool and record ID. It then appends the original first 200 bytes, each raised by the
' key, so the file grows by 200 bytes. Decrypt recognizes the marker, parses the info, lowers the
' trailing 200 bytes by the key, puts them back at the start and truncates the file. IsEncrypted
' checks only the marker, and files under 200 bytes are never changed.
Imports galvolin.common.ramain

Namespace Data
Friend Class SimpleDMSDocumentCryptor
    Implements IDMSDocumentCryption

#Region " SimpleDMSDocumentCryptor - Declarations "

    ''' <summary>
    ''' Added back to each stored info character in Decrypt, undoing the subtraction of 40 in
    ''' Encrypt.
    ''' </summary>
    Private Const m_cyDecryptValue As Byte = 40

#End Region

#Region " SimpleDMSDocumentCryptor - Methods "

    Public Function Decrypt(ds As DataSources.DMSDocumentDataSourceBase, sFileName As String) As DMSCryptFileInfo Implements IDMSDocumentCryption.Decrypt
        Extensions.Trace(Tools.clsDebug(), "Simple...Cryptor.Decrypt", sFileName)

        Dim info As DMSCryptFileInfo = Nothing

        If RARuntime.Instance.RAFileExist(sFileName) = 0 Then
            Return Nothing
        End If

        Dim file As String = sFileName
        ' Files under 200 bytes are never encrypted, so they are reported as having no info.
        If RARuntime.Instance.RAFileSize(file) < 200 Then
            Return Nothing
        End If

        Try
            Dim ra3file As New IO.FileInfo(file)

            Dim abyBuffer As Byte() = Nothing
            Using stm5 As IO.FileStream = Streams.CreateFileStream(file, 1024, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite, IO.FileOptions.SequentialScan)
                abyBuffer = New Byte(CType(stm5.Length, Integer) - 1) {}
                stm5.Read(abyBuffer, 0, CType(stm5.Length, Integer))
                stm5.Close()
            End Using

            ' The marker is 14 single-byte characters, matching the start of the header Encrypt
            ' writes.
            Dim s As String = String.Format("SELVOLIO{0}{1}{2}{3}{4}{5}", Chr(0), Chr(2), Chr(1), Chr(0), Chr(5), Chr(8))
            Dim as2 As Byte() = System.Text.Encoding.UTF8.GetBytes(s)

            Dim blnIsEncrypted As Boolean = True
            Dim j As Integer
            For j = 0 To 13
                If abyBuffer(j) <> as2(j) Then
                    blnIsEncrypted = False
                    Exit For
                End If
            Next
            If blnIsEncrypted Then

                ' Byte 15 holds the key that Encrypt stored right after the marker and the Chr(1)
                ' at byte 14.
                Dim by As Byte = abyBuffer(15)

                ' The info text starts at byte 19, after the key and three filler characters. The
                ' scan stops at the first 0 or space byte, steps back over the Chr(1) terminator,
                ' and decodes from byte 19 up to the last info byte. If no such byte appears
                ' before 100, info stays Nothing, but the file is still restored below.
                For i As Integer = 19 To 99

                    Dim by2 As Byte = abyBuffer(i)

                    If ((by2 = 0) OrElse (by2 = 32)) Then

                        Dim sb As New System.Text.StringBuilder
                        i = i - 1

                        If abyBuffer(i) = 1 Then
                            i = i - 1
                        End If

                        For x As Integer = 19 To i
                            ' For example, a stored 15 becomes 55, the digit 7, and a stored 4
                            ' becomes 44, the comma.
                            sb.Append(Convert.ToChar(CType(abyBuffer(x) + m_cyDecryptValue, Byte)))
                        Next

                        ' The fields are Akte, the short pool and the record ID. Missing trailing
                        ' fields keep their defaults, and an empty info string yields an empty
                        ' Akte.
                        Dim aakteInfo() As String = sb.ToString.Trim.Split(","c)

                        info = New DMSCryptFileInfo
                        info.Akte.Akte(False) = aakteInfo(0)

                        If aakteInfo.Length >= 2 Then
                            info.Akte.PoolPath = GetPoolPathFromShort(aakteInfo(1))
                        End If

                        If aakteInfo.Length >= 3 Then
                            info.DMSDocumentRecordID = aakteInfo(2).RAToInteger(0)
                        End If

                        Exit For
                    End If

                Next

                ' lng1 is where the appended block starts; a 1,000-byte file gives 800.
                Dim lng1 As Integer = (abyBuffer.Length - 200)
                For i As Integer = 0 To 199
                    ' Reverses the shift modulo 256: with key 10, a stored 4 becomes 4 - 10 = -6,
                    ' and ToByte maps that to 250.
                    abyBuffer(lng1 + i) = ToByte(CInt(ToSByte(abyBuffer(lng1 + i))) - by)
                Next
                ' The restored bytes replace the header and also bytes 100 to 199, which Encrypt
                ' left untouched, so those come back identical.
                Array.ConstrainedCopy(abyBuffer, lng1, abyBuffer, 0, 200)

                ' FileMode.Create truncates, so writing all but the last 200 bytes drops the
                ' appended block.
                Using stm5 As IO.FileStream = Streams.CreateFileStream(file, 1024, IO.FileMode.Create, IO.FileAccess.Write, IO.FileShare.None, IO.FileOptions.WriteThrough)
                    stm5.Write(abyBuffer, 0, abyBuffer.Length - 200)
                    stm5.Close()
                End Using

                SetLastWriteTimeUtc(file, ra3file.LastWriteTimeUtc)
                Extensions.Trace(Tools.clsDebug(), "Simple...Cryptor.Decrypt", "OK")
            End If
            abyBuffer = Nothing
        Catch ex As Exception
            Tools.ErrorMessage(ex, sFileName)
            ' Decrypt failures are reported and rethrown, whereas Encrypt reports failures and
            ' returns False.
            Throw
        End Try

        Return info
    End Function

    Private Sub SetLastWriteTimeUtc(file As String, lastWriteTimeUtc As Date)
        Dim retries As Integer = 0
        ' On UnauthorizedAccessException it waits 100 ms and gives up, so a failed timestamp
        ' update never fails the caller.
        Try
            IO.File.SetLastWriteTimeUtc(file, lastWriteTimeUtc)
        Catch ex As UnauthorizedAccessException
            Threading.Thread.Sleep(100)
        End Try
    End Sub

    Public Function Encrypt(ds As galvolin.bu.dms.Data.DataSources.DMSDocumentDataSourceBase, sFileName As String, Info As DMSCryptFileInfo) As Boolean Implements IDMSDocumentCryption.Encrypt
        Extensions.Trace(Tools.clsDebug(), "Simple...Cryptor.Encrypt", sFileName)

        If RARuntime.Instance.RAFileExist(sFileName) = 0 Then
            Return False
        End If

        Dim file As String = sFileName
        If RARuntime.Instance.RAFileSize(file) < 200 Then
            ' Small files are left plain yet reported as success.
            Return True
        End If

        Dim ra3file As System.IO.FileInfo = Nothing

        Dim stmBuffer As IO.FileStream = Nothing
        Try
            Dim sInfo As String = String.Empty
            If Info IsNot Nothing Then

                ' The info string must have at most 29 characters, because the 30-character pool
                ' below also holds the Chr(1) terminator. A longer string throws while indexing
                ' the pool, which ends in the catch and returns False.
                sInfo = Info.Akte.Akte(False) & "," & GetShortPool(ds.DatPath, Info.Akte.PoolPath) & "," & Info.DMSDocumentRecordID

            End If

            ' Milliseconds from Ticks, taken modulo 20 plus 1, give a key from 1 to 20; the final
            ' Mod 255 leaves that range unchanged.
            Dim sbyVKZ As SByte = (CType(((((System.DateTime.Now.Ticks \ 10000) Mod 20) + 1)), Integer) Mod 255)

            Dim sAktePool As New System.Text.StringBuilder
            sAktePool.Append(" "c, 30)

            Dim nIdx As Integer
            For Each ch As Char In sInfo
                ' Characters below code 40, such as a space, are stored as spaces; all others are
                ' lowered by 40.
                Dim iCharOffset = AscW(ch) - 40
                If iCharOffset < 0 Then
                    sAktePool(nIdx) = " "c
                Else
                    sAktePool(nIdx) = Extensions.ToChar(ToByte(iCharOffset))
                End If
                nIdx += 1
            Next
            sAktePool(nIdx) = Chr(1)
            nIdx += 1

            For i As Integer = nIdx To 29
                sAktePool(i) = " "c
            Next

            ' Header layout: 8 marker letters, 6 control characters, Chr(1) at 14, the key at 15,
            ' three filler characters at 16 to 18, the 30 pool characters from 19, and then 20
            ' spaces.
            Dim s As String = String.Format("SELVOLIO{0}{1}{2}{3}{4}{5}{6}{7}{8:""000""}{9}                    ", Chr(0), Chr(2), Chr(1), Chr(0), Chr(5), Chr(8), Chr(1), Convert.ToChar(sbyVKZ), 0, sAktePool.ToString)
            Dim as2 As Byte() = System.Text.Encoding.UTF8.GetBytes(s)

            Dim as3 As Byte()
            ' as3 has 501 zeroed bytes. It holds the header at 0 to 99 and the file's first 200
            ' bytes at 200 to 399.
            ReDim as3(500)
            Array.Clear(as3, 0, as3.Length)

            Array.ConstrainedCopy(as2, 0, as3, 0, as2.Length)

            stmBuffer = Streams.CreateFileStream(file, 1024, IO.FileMode.Open, IO.FileAccess.ReadWrite, IO.FileShare.None, IO.FileOptions.RandomAccess)

            ra3file = New IO.FileInfo(file)

            stmBuffer.Read(as3, 200, 200)

            Dim blnIsEncrypted As Boolean = True
            For i As Integer = 0 To 13
                ' A file that already starts with the marker is left alone and True is returned,
                ' so encrypting twice does not stack.
                If as3(200 + i) <> as3(i) Then
                    blnIsEncrypted = False
                    Exit For
                End If
            Next

            If blnIsEncrypted = False Then
                stmBuffer.Seek(0, IO.SeekOrigin.Begin)
                ' Only the first 100 bytes are overwritten, with the header plus zero padding.
                stmBuffer.Write(as3, 0, 100)
                stmBuffer.Seek(0, IO.SeekOrigin.End)
                For i As Integer = 0 To 199
                    Try
                        ' Adds the key modulo 256: with key 10, byte 250 is read as -6 and stored
                        ' as 4.
                        as3(200 + i) = ToByte(CInt(ToSByte(as3(200 + i))) + sbyVKZ)
                    Catch ex As Exception
                    End Try
                Next
                stmBuffer.Write(as3, 200, 200)

                stmBuffer.Close()
                stmBuffer.Dispose()
                stmBuffer = Nothing
            End If

            as3 = Nothing
            as2 = Nothing

            If blnIsEncrypted = False Then
                SetLastWriteTimeUtc(file, ra3file.LastWriteTimeUtc)
                Extensions.Trace(Tools.clsDebug(), "Simple...Cryptor.Encrypt", "OK")
            End If

            Return True
        Catch ex As Exception
            Tools.ErrorMessage(ex, True)
        Finally
            Try
                If stmBuffer IsNot Nothing Then
                    stmBuffer.Close()
                    stmBuffer.Dispose()
                    stmBuffer = Nothing
                End If
            Catch ex As Exception

            End Try
        End Try
        Return False
    End Function

    Public Function IsEncrypted(ds As galvolin.bu.dms.Data.DataSources.DMSDocumentDataSourceBase, sFileName As String) As Boolean Implements IDMSDocumentCryption.IsEncrypted
        Extensions.Trace(Tools.clsDebug(), "Simple...Cryptor.IsEncrypted", sFileName)

        Dim file As String = sFileName

        If RARuntime.Instance.RAFileSize(file) < 200 Then
            Return False
        End If

        Dim s As String = String.Format("SELVOLIO{0}{1}{2}{3}{4}{5}", Chr(0), Chr(2), Chr(1), Chr(0), Chr(5), Chr(8))
        Dim vbs2 As Byte() = System.Text.Encoding.UTF8.GetBytes(s)

        Dim ra3file As New IO.FileInfo(file)

        Dim abyBuffer As Byte() = Nothing
        Dim v As Integer = vbs2.Length
        Using stm5 As IO.FileStream = Streams.CreateFileStream(file, 1024, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite, IO.FileOptions.SequentialScan)
            abyBuffer = New Byte(v - 1) {}
            stm5.Read(abyBuffer, 0, v)
            stm5.Close()
        End Using

        Return abyBuffer.SequenceEqual(vbs2)
    End Function

    Private Function ToSByte(ByVal value As Byte) As SByte
        ' Reinterprets 128 to 255 as -128 to -1.
        If value > &H7F Then
            Return CType(value - &H100, SByte)
        Else
            Return CType(value, SByte)
        End If
    End Function

    Private Function ToByte(ByVal value As Integer) As Byte
        ' Maps -256 to -1 onto 0 to 255, the inverse of ToSByte; values from 0 to 255 pass
        ' through.
        If value < 0 Then
            Return CType(&H100 + value, Byte)
        Else
            Return CType(value, Byte)
        End If
    End Function

#End Region

End Class
End Namespace
