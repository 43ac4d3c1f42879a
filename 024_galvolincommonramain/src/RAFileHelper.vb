' Works out the format of a file from its opening bytes, its extension and, for office documents,
' its inner structure, and also maps types to extensions and copies files. GetFileType reads up to
' 50240 bytes once and passes both a text form and a byte form down the chain. GetFileTypeIntern
' first asks MsOfficeHelper whether a file with an office extension is password protected. Only
' when it is not does the signature chain in _GetFileTypeInternOrig run. A ZIP result is then
' refined by OfficeFileTypeAlternative, which looks for package part names near the end of the
' file. Every member is Shared and no state is kept between calls.
Imports System.IO
Imports System.Text
Imports galvolin.common.contracts

Public NotInheritable Class RAFileHelper

#Region " GetFileType "

    ''' <summary>
    ''' allow special files, like "docx"
    ''' </summary>
    ''' <param name="fType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function IsSecuredOfficeFileType(fType As FileType) As Boolean
        ' Only the six *_SECURED types count; these are exactly what GetFileTypeIntern returns
        ' when an office extension meets a file that MsOfficeHelper reports as protected.
        Select Case fType
            Case FileType.OFFICE_WD_DOC_SECURED, FileType.OFFICE_WD_DOCX_SECURED, FileType.OFFICE_PP_PMPT_SECURED, FileType.OFFICE_PP_PMPTX_SECURED, FileType.OFFICE_XL_XLS_SECURED, FileType.OFFICE_XL_XLSX_SECURED
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' get file type for given file in parameter sFileName
    ''' </summary>
    ''' <param name="sFileName"></param>
    ''' <param name="sData">optionally already read content, read by GetFileType</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetFileType(sFileName As String, Optional sData As String = "") As FileType
        ' One-byte placeholder; ReadBytesIntern puts in a 50241-byte array only when the file
        ' exists, so a missing file leaves this single byte and an empty sData.
        Dim byteData As Byte() = New Byte(0) {}
        Dim utf As New UTF8Encoding()
        If String.IsNullOrEmpty(sData) Then
            ' Only the bytes actually read are decoded, so a short file gives a string without
            ' trailing NUL characters.
            Dim bytesRead As Integer = ReadBytesIntern(sFileName:=sFileName, arrBytes:=byteData, iMaxLen:=50240)
            sData = utf.GetString(byteData, 0, bytesRead)
        Else
            ' When the caller already has the text, the byte form is rebuilt from it by UTF-8
            ' encoding rather than read from disk.
            byteData = utf.GetBytes(sData)
        End If
        utf = Nothing
        Return GetFileTypeIntern(sFileName:=sFileName, sData:=sData, byteData:=byteData)
    End Function

    Private Shared Function GetFileTypeIntern(sFileName As String, sData As String, byteData As Byte()) As FileType

        Dim officeFileType As FileType = FileType.UNKNOWN
        ' The extension includes its leading dot and is lower-cased, e.g. 'Report.XLSB' gives
        ' '.xlsb', which maps to the secured XLSX type.
        Dim fe As String = GetFileExtensionLCase(sFileName)
        Dim fTypeFileExtension As FileType
        Select Case fe
            Case ".docx"
                fTypeFileExtension = FileType.OFFICE_WD_DOCX_SECURED
            Case ".xls"
                fTypeFileExtension = FileType.OFFICE_XL_XLS_SECURED
            Case ".xlsx"
                fTypeFileExtension = FileType.OFFICE_XL_XLSX_SECURED
            Case ".xlsb"
                fTypeFileExtension = FileType.OFFICE_XL_XLSX_SECURED
            Case ".doc"
                fTypeFileExtension = FileType.OFFICE_WD_DOC_SECURED
            Case ".ppt"
                fTypeFileExtension = FileType.OFFICE_PP_PMPT_SECURED
            Case ".pptx"
                fTypeFileExtension = FileType.OFFICE_PP_PMPTX_SECURED
            Case Else
                fTypeFileExtension = FileType.UNKNOWN
        End Select

        ' The extension only nominates a candidate; the secured type is returned only when
        ' protection is confirmed, so an unprotected 'a.docx' still goes through byte sniffing
        ' below.
        If Not fTypeFileExtension = FileType.UNKNOWN Then
            ' I we have found something that might be an office file type, check for secured doc only
            ' because for unsecured doc we check by byte value instead of interpret extension
            If IsSecuredOfficeDocument(sFileName) Then
                officeFileType = fTypeFileExtension
            Else
                fTypeFileExtension = FileType.UNKNOWN
            End If
        End If

        If officeFileType = FileType.UNKNOWN Then
            ' no office found --> check for others(images etc)
            officeFileType = _GetFileTypeInternOrig(sFileName, sData, byteData)
            ' Newer office documents are ZIP packages, so a ZIP hit is examined again and stays
            ' ZIP when no office part name is found.
            If officeFileType = FileType.ZIP Then ' maybe office doc
                officeFileType = OfficeFileTypeAlternative(sFileName, sData, byteData, officeFileType)
            End If
        End If
        Return officeFileType
    End Function


    ''' <summary>
    ''' Checks the file for office structure and returns the office file type,
    ''' otherwise the given default type.
    ''' </summary>
    ''' <param name="sFileName">File name</param>
    ''' <param name="sData">Opening bytes converted to string mixed with null bytes</param>
    ''' <param name="byteData">Opening bytes of the file</param>
    ''' <param name="fTypeDefault">Type returned if no office structure is found</param>
    ''' <remarks></remarks>
    Friend Shared Function OfficeFileTypeAlternative(sFileName As String, sData As String, byteData As Byte(), fTypeDefault As FileType) As FileType
        ' Starts from the caller's default so that a file without office part names keeps it; only
        ' the file name is used to read content here.
        Dim curFileType As FileType = fTypeDefault

        Dim xmlContentDef As String
        xmlContentDef = String.Empty
        ' Reads from the end (bFromLast True): a ZIP keeps its list of entry names in the central
        ' directory at the tail, so names such as [Content_Types].xml show up there; files of 8192
        ' bytes or fewer are read from the start, which still covers all of them.
        ReadStringIntern(sFileName, xmlContentDef, 8192, True)
        ' Part names count only with the package marker present; Word is tested first, then
        ' workbook, then presentation, and the first match wins. 'xl/workbook.' stops at the dot,
        ' so both workbook.xml and workbook.bin match.
        If xmlContentDef.IndexOf("[Content_Types].xml", StringComparison.Ordinal) >= 0 Then
            If xmlContentDef.IndexOf("word/document.xml", StringComparison.Ordinal) >= 0 Then
                curFileType = FileType.OFFICE_WD_DOCX
            ElseIf xmlContentDef.IndexOf("xl/workbook.", StringComparison.Ordinal) >= 0 Then
                curFileType = FileType.OFFICE_XL_XLSX
            ElseIf xmlContentDef.IndexOf("ppt/presentation.xml", StringComparison.Ordinal) >= 0 Then
                curFileType = FileType.OFFICE_PP_PMPTX
            End If
        End If

        Return curFileType
    End Function

    ''' <summary>
    ''' Any failure while opening or reading, such as a missing or locked file or a stream shorter
    ''' than expected, is traced and treated as not protected, so detection goes on to sniffing
    ''' instead of throwing.
    ''' </summary>
    Friend Shared Function IsSecuredOfficeDocument(fileName As String) As Boolean
        Try
            Return MsOfficeHelper.IsPasswordProtected(fileName)
        Catch ex As Exception
            RARuntime.Instance.Trace(XPtraceSysDebug.XP_IOF_LOCAL_DEBUG_1, "IsSecuredOfficeDoc", New String() {fileName, ex.ToString()})
            Return False
        End Try
    End Function

    Friend Shared Function IsSecuredOfficeDocument(bytes() As Byte) As Boolean
        Try
            ' Same check for content already in memory; a MemoryStream is seekable, which the Seek
            ' calls in IsPasswordProtected need.
            Using ms = New MemoryStream(bytes)
                Return MsOfficeHelper.IsPasswordProtected(ms)
            End Using
        Catch ex As Exception
            RARuntime.Instance.Trace(XPtraceSysDebug.XP_IOF_LOCAL_DEBUG_1, "isSecuredOfficeDoc", New String() {ex.ToString()})
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Tests signatures in a fixed order and returns the first match; when nothing matches, the
    ''' extension decides. Order matters: the PDF search runs before the image signatures, so a
    ''' binary file with '%PDF-' in its first thousand characters is reported as PDF.
    ''' </summary>
    Friend Shared Function _GetFileTypeInternOrig(sFileName As String, sData As String, byteData As Byte()) As FileType
        RARuntime.Instance.Trace(XPtraceSysDebug.XP_IOF_LOCAL_DEBUG_3, "GetFileType", New String() {sFileName, sData.Length.ToString()})
        Dim curFileType As FileType = FileType.UNKNOWN

        Dim sCont As String = ""
        Dim bCont As Byte()

        ' With no text given, the file is read again here: 50240 bytes into a 50241-byte buffer,
        ' and the whole buffer is decoded, so a short file's text ends in NUL characters. A
        ' missing file gives UNKNOWN.
        If sData = "" Then
            If RARuntime.Instance.RAFileExist(sFileName) Then
                bCont = New Byte(50240) {}
                Using f = New FileStream(sFileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite, 50240)
                    f.Read(bCont, 0, 50240)
                    sCont = New UTF8Encoding().GetString(bCont)
                End Using
            Else
                Return FileType.UNKNOWN
            End If
        Else
            sCont = sData
            bCont = byteData
        End If

        ' The RA_DOCUMENT marker is the text SELVOLIO followed by six characters given by their
        ' codes.
        If sCont.StartsWith("SELVOLIO" & Convert.ToChar(0) & Convert.ToChar(2) & Convert.ToChar(1) & Convert.ToChar(0) & Convert.ToChar(5) & Convert.ToChar(8)) Then
            curFileType = FileType.RA_DOCUMENT
        ElseIf sCont.Contains("mimetypeapplication/vnd.oasis.opendocument.text") Then
            curFileType = FileType.OFFICE_FO_ODT
        ElseIf sCont.StartsWith("%PDF-") Then
            curFileType = FileType.PDF
        ElseIf sCont.StartsWith(Convert.ToChar(13) & Convert.ToChar(10) & "%PDF-") Then
            curFileType = FileType.PDF
        ElseIf RARuntime.Instance.RABetween(sCont.IndexOf("%PDF-"), 0, 999) Then
            curFileType = FileType.PDF
        ElseIf (HexCompare(bCont, "49492A00") = 0) Or (HexCompare(bCont, "4D4D002A") = 0) Then
            curFileType = FileType.TIFF
        ElseIf HexCompare(bCont, "FFD8FFE0") = 0 Then
            curFileType = FileType.JPEG
        ElseIf (HexCompare(bCont, "FFD8FFE1") = 0) And (HexCompare(bCont, "4578696600", 6) = 0) Then
            curFileType = FileType.JPEG
        ElseIf HexCompare(bCont, "FFD8FFE2") = 0 Then
            curFileType = FileType.JPEG
        ElseIf sCont.StartsWith("{\rtf") Then
            curFileType = GetRtfTypeIntern(sFileName, sCont)
        ElseIf sCont.StartsWith("GIF87a") Or sCont.StartsWith("GIF89a") Then
            curFileType = FileType.GIF
        ElseIf (HexCompare(bCont, "494433") <> 0) And sCont.StartsWith("ID3") Then
            curFileType = FileType.OTHER_AUDIO
        ElseIf sCont.StartsWith("RIFF") AndAlso sCont.Substring(8, 7) = "WAVEfmt" Then
            curFileType = FileType.WAVE
        ElseIf HexCompare(bCont, "415649204C495354") = 0 Then
            curFileType = FileType.SLIDE_ST_AVI
        ElseIf HexCompare(bCont, "89504E470D0A1A0A") = 0 Then
            curFileType = FileType.PNG
        ElseIf (HexCompare(bCont, "504B0304") = 0) Or (HexCompare(bCont, "57696E5A6970", 29152) = 0) Or (HexCompare(bCont, "504B4C495445", 30) = 0) Or (HexCompare(bCont, "504B537058", 526) = 0) Then
            curFileType = FileType.ZIP
        ElseIf HexCompare(bCont, "526172211A0700") = 0 Then
            curFileType = FileType.RAR
        ElseIf HexCompare(bCont, "D7CDC69A") = 0 Then
            curFileType = FileType.WMF
        ElseIf HexCompare(bCont, "0A00000006000000A9070000") = 0 Then
            curFileType = FileType.WMF2
        ElseIf sCont.StartsWith("BM") And HexCompare(bCont, "0C000000", 14) = 0 Then
            curFileType = FileType.BMP
        ElseIf sCont.StartsWith("BM") And HexCompare(bCont, "28000000", 14) = 0 Then
            curFileType = FileType.BMP
        ElseIf sCont.StartsWith("BM") And HexCompare(bCont, "6C000000", 14) = 0 Then
            curFileType = FileType.BMP
        ElseIf HexCompare(bCont, "D0CF11E0A1B11AE1") = 0 Then
            ' InStr is 1-based and gives 0 when absent; Mod 8 = 1 means the text starts at a
            ' 0-based offset divisible by 8. Example: position 1025 gives 1025 Mod 8 = 1, so
            ' EMAIL; absent gives 0, so the extension decides.
            If InStr(sCont, "IPM.Note") Mod 8 = 1 Then
                curFileType = FileType.EMAIL
            Else
                curFileType = GetOfficeFileType(sFileName)
            End If
        ElseIf CheckMime(sCont) Then
            curFileType = FileType.MESSAGE822
        ElseIf (sCont.Contains("<!DOCTYPE HTM")) Or (sCont.Contains("<html>") And sCont.Contains("</html>")) Then
            'html-Dokument liegt vor 2 Möglichkeiten:
            'Word-HTML oder HTML
            If CheckHtmlByMicrosoft(sCont) Then
                'WordHTML
                curFileType = FileType.WORD_HTML
            Else
                ' HTML
                curFileType = FileType.HTML
            End If
        ElseIf HexCompare(bCont, "20320000D935000020454D4600000100", 32) = 0 Then
            ' EMF is recognised by a 16-byte signature starting at byte 32, not at the file start.
            curFileType = FileType.EMF
        ElseIf HexCompare(bCont, "1F8B08000000000004") = 0 Then
            curFileType = FileType.EMZ
        ElseIf sCont.Contains("<?mso-application progid=""Word.Document""?>") Then
            curFileType = FileType.Officel_2003_DOC
        Else
            ' Fallback when no content signature matched: the extension alone decides, e.g. '.txt'
            ' and '.xml' both give XML, and '.docx' gives the unsecured DOCX type.
            Dim fe As String = GetFileExtensionLCase(sFileName)
            Select Case fe
                Case ".doc"
                    curFileType = FileType.OFFICE_WD_DOC
                Case ".xml"
                    curFileType = FileType.XML
                Case ".docx"
                    curFileType = FileType.OFFICE_WD_DOCX
                Case ".txt"
                    curFileType = FileType.XML
                Case ".xls"
                    curFileType = FileType.OFFICE_XL_XLS
                Case ".xlsx"
                    curFileType = FileType.OFFICE_XL_XLSX
                Case ".xlsb"
                    curFileType = FileType.OFFICE_XL_XLSX
                Case ".htm", ".html"
                    ' Same Word-HTML test as in the content branch, here applied to files
                    ' recognised only by their .htm or .html extension.
                    If CheckHtmlByMicrosoft(sCont) Then
                        ' WordHTML
                        curFileType = FileType.WORD_HTML
                    Else
                        ' HTML
                        curFileType = FileType.HTML
                    End If
                    ' Side effect: when the second character is NUL, the file on disk is read
                    ' whole, deleted and rewritten without any NUL characters, so GetFileType can
                    ' change the file it inspects. Length > 2 keeps the Mid call in range.
                    If sCont.Length > 2 Then
                        ' 010616: check if content of file is hex 0 --> strip that
                        ' otherwise display used IE of Day5 will not open the document convertet by Office2007
                        If Asc(Mid(sCont, 2, 1)) = 0 Then
                            sCont = IO.File.ReadAllText(sFileName)
                            IO.File.Delete(sFileName)
                            ' Removing NULs turns text stored with a zero byte after each
                            ' character into text with one byte per character.
                            sCont = sCont.Replace(Convert.ToChar(0), String.Empty)
                            IO.File.WriteAllText(sFileName, sCont)
                        End If
                    End If
                Case ".sff"
                    curFileType = FileType.SLIDE_ST_SFF
                Case ".cff"
                    curFileType = FileType.SLIDE_ST_CFF
                Case ".png"
                    curFileType = FileType.PNG
                Case ".jpg", ".jpeg"
                    curFileType = FileType.JPEG
                Case ".zip"
                    curFileType = FileType.ZIP
                Case ".rar"
                    curFileType = FileType.RAR
                Case ".odt"
                    curFileType = FileType.OFFICE_FO_ODT
                Case ".emf"
                    curFileType = FileType.EMF
                Case ".emz"
                    curFileType = FileType.EMZ
                Case Else
                    curFileType = FileType.UNKNOWN
            End Select
        End If

        ' The closing trace reports the length of the text the caller passed, not of the text read
        ' here, so it shows 0 when this method read the file itself.
        RARuntime.Instance.Trace(XPtraceSysDebug.XP_IOF_FILE_IO_INSERTED, "GetFileType", New String() {sFileName, sData.Length.ToString()})
        Return curFileType
    End Function

    Private Shared Function HexCompare(ByRef yBuffer As Byte(), ByVal sHex As String, Optional ByVal lStartByte As Integer = 0) As Integer
        Dim buffer_Hex_String_si As New System.Text.StringBuilder
        ' Bounds check: the buffer must reach past the signature length and hold every byte from
        ' lStartByte on; otherwise the built string stays empty and CompareTo gives non-zero
        ' against any signature.
        If UBound(yBuffer) >= Len(sHex) \ 2 AndAlso UBound(yBuffer) >= lStartByte + Len(sHex) \ 2 - 1 Then
            'zu prüfenden String erstellen
            For i As Integer = lStartByte To lStartByte + (sHex.Length \ 2) - 1
                ' Prefixing '0' and keeping the last two characters pads to two upper-case digits:
                ' 0x0A gives '0A', 0xFF gives '0FF' and then 'FF'; signatures must therefore be
                ' written in upper case.
                Dim bchar As String = "0" & yBuffer(i).ToString("X")
                buffer_Hex_String_si.Append(bchar.Substring((bchar.Length - 2), 2))
            Next
        End If
        ' Zero means every byte matched; all callers test the result with = 0 or <> 0.
        Return buffer_Hex_String_si.ToString.CompareTo(sHex)
    End Function

    Private Shared Function GetOfficeFileType(fileName As String) As FileType
        If String.IsNullOrEmpty(fileName) Then Return FileType.UNKNOWN
        ' Takes the text after the last dot, without the dot: 'Report.DOCX' gives InStrRev 7, Mid
        ' from 8, 'docx'. A name without a dot gives InStrRev 0, so the whole name is compared.
        Dim fe As String = Mid(fileName, InStrRev(fileName, ".") + 1).ToLower
        Select Case fe
            Case "docx"
                Return FileType.OFFICE_WD_DOCX
            Case "xls"
                Return FileType.OFFICE_XL_XLS
            Case "xlsx", "xlsb"
                Return FileType.OFFICE_XL_XLSX
            Case "doc"
                Return FileType.OFFICE_WD_DOC
            Case "msg"
                Return FileType.EMAIL
            Case "ppt"
                Return FileType.OFFICE_PP_PMPT
            Case "pptx"
                Return FileType.OFFICE_PP_PMPTX
            Case Else
                ' For other extensions the file's ZIP tail is examined for office part names, with
                ' UNKNOWN as the default.
                Return OfficeFileTypeAlternative(fileName, Nothing, Nothing, FileType.UNKNOWN)
        End Select
    End Function
#End Region

    ''' <summary>
    ''' Maps a detected type to an extension with its leading dot; UNKNOWN gives '.dat' and XML
    ''' gives '.txt'. Types without a case, such as the *_SECURED types, OFFICE_FO_ODT and
    ''' MESSAGE822, keep the empty sExt and return just '.'.
    ''' </summary>
    Public Shared ReadOnly Property GetFileExtension(ft As FileType) As String
        Get
            Dim sExt As String = ""
            Select Case ft
                Case FileType.UNKNOWN
                    sExt = "dat"
                Case FileType.PDF
                    sExt = "pdf"
                Case FileType.TIFF
                    sExt = "tiff"
                Case FileType.JPEG
                    sExt = "jpeg"
                Case FileType.RTF_TEXT
                    sExt = "rtf"
                Case FileType.RTF_SIGNATURE
                    sExt = "rtf"
                Case FileType.WMF
                    sExt = "wmf"
                Case FileType.WMF2
                    sExt = "wmf"
                Case FileType.GIF
                    sExt = "gif"
                Case FileType.BMP
                    sExt = "bmp"
                Case FileType.HTML, FileType.WORD_HTML
                    sExt = "html"
                Case FileType.OFFICE_WD_DOC
                    sExt = "doc"
                Case FileType.EMAIL
                    sExt = "msg"
                Case FileType.PNG
                    sExt = "png"
                Case FileType.OTHER_AUDIO
                    sExt = "mp3"
                Case FileType.WAVE
                    sExt = "wav"
                Case FileType.SLIDE_ST_AVI
                    sExt = "avi"
                Case FileType.RAR
                    sExt = "rar"
                Case FileType.ZIP
                    sExt = "zip"
                Case FileType.OFFICE_WD_DOCX
                    sExt = "docx"
                Case FileType.XML
                    sExt = "txt"
                Case FileType.OFFICE_XL_XLS
                    sExt = "xls"
                Case FileType.RA_DOCUMENT
                    sExt = "tmp"
                Case FileType.SLIDE_ST_SFF
                    sExt = "sff"
                Case FileType.SLIDE_ST_CFF
                    sExt = "cff"
                Case FileType.RADC
                    sExt = "radc"
                Case FileType.OFFICE_PP_PMPT
                    sExt = "ppt"
                Case FileType.OFFICE_PP_PMPTX
                    sExt = "pptx"
                Case FileType.OFFICE_XL_XLSX
                    sExt = "xlsx"
                Case FileType.EMF
                    sExt = "emf"
                Case FileType.EMZ
                    sExt = "emz"
                Case FileType.Officel_2003_DOC
                    sExt = "doc"
            End Select
            Return "." & sExt
        End Get
    End Property

    ''' <summary>
    ''' Turns each byte into the character with that code, e.g. 65 into 'A', skipping bytes equal to
    ''' iIgnoreValue; the default -1 equals no byte value, so by default nothing is skipped.
    ''' </summary>
    Private Shared Function SingleBytesToString(ByRef yBuffer As Byte(), Optional iIgnoreValue As Integer = -1) As String
        Dim i As Integer
        Dim sb As New StringBuilder()
        For i = LBound(yBuffer) To UBound(yBuffer)
            If iIgnoreValue <> yBuffer(i) Then
                sb.Append(Convert.ToChar(yBuffer(i)))
            End If
        Next
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Returns the extension with its dot in lower case, e.g. '.pdf', or an empty string when there
    ''' is none; a null name or one the framework rejects also ends in the Catch and yields empty.
    ''' </summary>
    Public Shared Function GetFileExtensionLCase(ByVal fileName As String) As String
        Dim sFileExt As String
        Try
            sFileExt = Path.GetExtension(fileName).ToLower()
        Catch
            sFileExt = String.Empty
        End Try
        Return sFileExt
    End Function



    Public Shared Function GetFileExtensionUCase(ByVal fileName As String) As String
        ' 'A.Pdf' gives '.PDF'; a failure gives empty, as in the lower-case form.
        Dim sFileExt As String = GetFileExtensionLCase(fileName).ToUpper()
        Return sFileExt
    End Function


    '''<summary>
    '''Erzeugt Kopie der angegebene Datei unter Einstellungen der mitgegebenen Parameter
    '''Pfad sFileSource kann auch Dateinamen enthalten</summary>
    '''<param name="sourceFile">Quelldatei</param>
    '''<param name="targetFile">Zieldatei</param>
    '''<returns></returns>
    '''<remarks></remarks>
    Public Shared Function CopyFile(sourceFile As String, targetFile As String) As String
        ' Same path, compared ignoring case, returns at once; otherwise the fallback below would
        ' delete the target, which is the source, before copying from it.
        If sourceFile.Equals(targetFile, StringComparison.OrdinalIgnoreCase) Then Return targetFile

        Dim bDeveloperSolution As Boolean = False
        ' File.Copy is tried first; bDeveloperSolution records its success so that the stream copy
        ' below runs only when it failed.
        Try
            File.Copy(sourceFile, targetFile, True)
            bDeveloperSolution = True
        Catch e As UnauthorizedAccessException
            ' Access, argument, path-length and missing-source errors go to the caller. The
            ' IOException subclasses are caught before IOException itself, which they derive from,
            ' so each reaches its own handler.
            Throw e
        Catch e As ArgumentException
            Throw e
        Catch e As PathTooLongException
            Throw e
        Catch e As DirectoryNotFoundException
            ' Missing target folder: it is created here, and the stream copy below then does the
            ' work.
            Try
                Directory.CreateDirectory(New FileInfo(targetFile).Directory.FullName)
            Catch ex As Exception
                Throw ex
            End Try
        Catch e As FileNotFoundException
            Throw e
        Catch e As IOException
            Try
                ' Other I/O errors, e.g. a locked target: when the source exists, the target's
                ' attributes are reset and it is deleted before the stream copy.
                If RARuntime.Instance.RAFileExist(sourceFile) Then
                    File.SetAttributes(targetFile, FileAttributes.Archive Or FileAttributes.Normal)
                    File.Delete(targetFile)
                End If
            Catch ex As Exception
                Throw ex
            End Try
        Catch ex As Exception

        End Try

        ' Exceptions swallowed by the last Catch also lead here, so the stream copy is attempted
        ' for them as well.
        If Not bDeveloperSolution Then
            ' Attributes are reset first so that a read-only target can be deleted; deleting also
            ' makes OpenWrite start an empty file instead of writing over the start of old
            ' content.
            If RARuntime.Instance.RAFileExist(targetFile) Then
                File.SetAttributes(targetFile, FileAttributes.Archive Or FileAttributes.Normal)
                File.Delete(targetFile)
            End If
            Using inStream As Stream = File.OpenRead(sourceFile)
                Try
                    Using outStream As Stream = File.OpenWrite(targetFile)
                        ' Copies in chunks of 262144 bytes; Read returns 0 only at the end of the
                        ' source.
                        Dim outBuffer As Byte() = New Byte(262144) {}
                        Dim MyBytesRead As Integer = 0
                        'copy original file to new file
                        Do
                            ' Read from the wrapping stream.
                            MyBytesRead = inStream.Read(outBuffer, 0, 262144)
                            If MyBytesRead = 0 Then
                                Exit Do
                            End If
                            outStream.Write(outBuffer, 0, MyBytesRead)
                        Loop
                    End Using
                    ' Timestamps are copied after the output stream is closed, so closing it
                    ' cannot move the last write time again.
                    File.SetCreationTime(targetFile, File.GetCreationTime(sourceFile))
                    File.SetLastAccessTime(targetFile, File.GetLastAccessTime(sourceFile))
                    File.SetLastWriteTime(targetFile, File.GetLastWriteTime(sourceFile))
                Catch ex As Exception
                    Throw ex
                End Try
            End Using
        End If
        Return targetFile
    End Function

#Region " Helper stuff for detail of FileType analysis "

    ''' <summary>
    ''' Scores the header lines of a mail message: MIME-Version counts 4, and Date, From, To and
    ''' Subject count 1 each; 4 points mean MESSAGE822. One MIME-Version line is enough, or four of
    ''' the others, repeats included.
    ''' </summary>
    Private Shared Function CheckMime(buffer As String) As Boolean
        Dim aMimeKeys As Object()() = New Object()() {New Object() {"mime-version:", 4}, New Object() {"Date:", 1}, New Object() {"From:", 1}, New Object() {"To:", 1}, New Object() {"Subject:", 1}}
        Dim IMimeCount As Integer = 0

        For Each s In buffer.Split(Convert.ToChar(10))
            s = StringExtensions.RANoNothing(s.Replace(vbCr, String.Empty)).Trim()
            ' A blank line ends the header block, so only lines before it are scored; content
            ' starting with a blank line scores nothing.
            If String.IsNullOrEmpty(s) Then Exit For
            For Each aKey As Object() In aMimeKeys
                ' StartsWith ignores case, so 'MIME-Version:' matches. The total is checked after
                ' each key, so the method returns as soon as it reaches 4.
                If s.ToLower().StartsWith(CType(aKey(0), String), StringComparison.InvariantCultureIgnoreCase) Then IMimeCount += CType(aKey(1), Integer)
                If IMimeCount >= 4 Then
                    Return True
                End If
            Next
        Next
        Return False
    End Function

    ''' <summary>
    ''' Looks for a line that starts with the generator meta tag in the pattern; line feeds are
    ''' removed and lines are split at carriage returns.
    ''' </summary>
    Private Shared Function CheckHtmlByMicrosoft(buffer As String) As Boolean
        Dim LineFeed As Char = Convert.ToChar(10)
        Dim CarriageReturn As Char = Convert.ToChar(13)
        For Each s In StringExtensions.RANoNothing(buffer).Replace(LineFeed, String.Empty).Split(CarriageReturn)
            ' NULs are stripped per line, so text with a zero byte after each character still
            ' matches. Like matches the whole line and only the trailing * is a wildcard, so
            ' spaces before '<meta' prevent a match.
            If (s.Replace(Convert.ToChar(0).ToString, String.Empty) Like "<meta name=Generator content=""Microsoft Word *") Then
                Return True
            End If
        Next
        Return False
    End Function

#End Region

    ''' <summary>
    ''' Returns RTF_SIGNATURE when the text contains the control word '*\ycfont' and RTF_TEXT
    ''' otherwise; empty content is RTF_TEXT.
    ''' </summary>
    Private Shared Function GetRtfTypeIntern(fileName As String, fileContent As String) As FileType
        If Not String.IsNullOrEmpty(fileContent) AndAlso fileContent.Contains("*\ycfont") Then
            Return FileType.RTF_SIGNATURE
        End If
        Return FileType.RTF_TEXT
    End Function


    Private Shared Function ReadBytesIntern(sFileName As String, ByRef arrBytes As Byte(), iMaxLen As Integer, Optional bFromLast As Boolean = False) As Integer
        Dim bytesRead As Integer = 0
        Try
            If RARuntime.Instance.RAFileExist(sFileName) Then
                ' The array is always 50241 bytes whatever iMaxLen is, so iMaxLen must not exceed
                ' that length: a larger value makes Read throw, and the empty Catch turns that
                ' into 0 bytes.
                arrBytes = New Byte(50240) {}
                ' FileShare.ReadWrite lets the file be read while another process has it open for
                ' writing.
                Using stream = New FileStream(sFileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite, iMaxLen)
                    ' The tail is read only when the file is longer than iMaxLen: with iMaxLen
                    ' 8192 and a 20000-byte file, reading starts at offset 11808. Shorter files
                    ' are read from the start.
                    If bFromLast AndAlso stream.Length > iMaxLen AndAlso stream.CanSeek Then
                        stream.Seek(-iMaxLen, SeekOrigin.End)
                        bytesRead = stream.Read(arrBytes, 0, iMaxLen)
                    Else
                        ' A single Read may return fewer bytes than asked; callers use the count
                        ' returned.
                        bytesRead = stream.Read(arrBytes, 0, iMaxLen)
                    End If
                End Using
            End If
        Catch ex As Exception
        End Try
        ' A missing file or any exception gives 0, and a missing file leaves arrBytes as it was
        ' passed.
        Return bytesRead
    End Function

    ''' <summary>
    ''' Decodes the whole 50241-byte array, not just iLen bytes, so unread positions appear as NUL
    ''' characters; sContent stays unchanged when nothing was read.
    ''' </summary>
    Private Shared Function ReadStringIntern(sFileName As String, ByRef sContent As String, iMaxLen As Integer, Optional bFromLast As Boolean = False) As Integer
        Dim arrContent As Byte() = New Byte(0) {}
        Dim iLen As Integer = ReadBytesIntern(sFileName, arrContent, iMaxLen, bFromLast)
        If iLen > 0 Then
            Dim utfEnc As New UTF8Encoding()
            sContent = utfEnc.GetString(arrContent)
            utfEnc = Nothing
        End If
        Return iLen
    End Function

    ''' <summary>
    ''' Detects protection inside the compound-file container: it checks the header first, then
    ''' directory entry names, then flags inside known streams.
    ''' </summary>
    Private NotInheritable Class MsOfficeHelper

        ''' <summary>
        ''' Checks if an office file with OLE document storage format (the old-style format)
        ''' is marked as password protected.
        ''' </summary>
        ''' <param name="fileName">The file name.</param>
        ''' <returns><c>true</c> if the file is password protected; otherwise, <c>false</c>.</returns>
        Public Shared Function IsPasswordProtected(fileName As String) As Boolean
            ' File.OpenRead failures, e.g. for a missing file, go to the caller.
            Using stream As FileStream = File.OpenRead(fileName)
                Return MsOfficeHelper.IsPasswordProtected(stream)
            End Using
        End Function

        ''' <summary>
        ''' Checks if an office file with OLE document storage format (the old-style format)
        ''' is marked as password protected.
        ''' </summary>
        ''' <param name="stream">The stream for the file to check.</param>
        ''' <returns><c>true</c> if the file is password protected; otherwise, <c>false</c>.</returns>
        Public Shared Function IsPasswordProtected(stream As Stream) As Boolean
            Dim encrypted As Boolean
            ' Streams under 4096 bytes are reported as not protected without being read.
            If stream.Length < 4096 Then ' too small for an office file
                encrypted = False

            Else
                ' check if file is in WORD / OLE document storage format
                stream.Seek(0, SeekOrigin.Begin)
                Dim bytes As Byte() = New Byte(31) {}
                MsOfficeHelper.ReadFromStream(stream, bytes)
                If bytes(0) = 80 AndAlso bytes(1) = 75 Then ' file is in newer XML-based format
                    encrypted = False

                ElseIf bytes(0) <> 208 OrElse bytes(1) <> 207 Then ' OLE magic header values not matched
                    encrypted = False
                Else
                    ' Byte 30 of the header is the sector shift; only values from 8 to 16 are
                    ' accepted.
                    Dim shift As Byte = bytes(30)
                    If shift < 8 OrElse shift > 16 Then
                        encrypted = False
                    Else
                        ' documents may differ depending on the of the word version, but
                        ' they always contain the encryption information (EncryptedPackage and
                        ' EncryptionInfo streams) in the last 32 KB of the file.

                        Dim sectionSize As Integer = 2 << CInt(shift - 1)
                        ' sectionSize above is 2 shifted left by shift - 1, i.e. 2^shift: shift 9
                        ' gives 512 and shift 12 gives 4096. At most the first 32768 bytes are
                        ' scanned, then the same amount at the end; for a file of 32768 bytes or
                        ' fewer, both scans cover the whole file.
                        Dim maxScanLength As Long = Math.Min(32768L, stream.Length)
                        stream.Seek(0, SeekOrigin.Begin)
                        Dim buffer As Byte() = New Byte(CInt(maxScanLength - 1)) {}
                        MsOfficeHelper.ReadFromStream(stream, buffer)
                        If MsOfficeHelper.ScanForPassword(stream, buffer, sectionSize) Then
                            encrypted = True
                        Else
                            ' The first scan may have moved the stream, so the tail is reached by
                            ' seeking relative to the end.
                            stream.Seek(-(maxScanLength), SeekOrigin.End)
                            Dim buffer2 As Byte() = New Byte(CInt(maxScanLength - 1)) {}
                            MsOfficeHelper.ReadFromStream(stream, buffer2)
                            encrypted = MsOfficeHelper.ScanForPassword(stream, buffer2, sectionSize)
                        End If
                    End If
                End If
            End If
            Return encrypted
        End Function

        ''' <summary>
        ''' Reads a number of bytes from the stream into a buffer.
        ''' </summary>
        ''' <param name="stream">The stream to read from.</param>
        ''' <param name="buffer">The buffer to fill in.</param>
        Public Shared Sub ReadFromStream(stream As Stream, buffer As Byte())
            ' Keeps calling Read while bytes remain and stops when a call returns nothing; any
            ' shortfall raises EndOfStreamException, which reaches the callers as an exception.
            Dim remaining As Integer = buffer.Length
            Dim bytesRead As Integer
            While remaining > 0
                bytesRead = stream.Read(buffer, 0, remaining)
                remaining -= bytesRead
                If bytesRead <= 0 Then Exit While
            End While
            If remaining > 0 Then Throw New EndOfStreamException()
        End Sub

        ''' <summary>
        ''' Works on directory entry names stored as UTF-16: each letter is followed by a NUL, and
        ''' the 16 trailing NULs require the name to end there. ASCII decoding gives one character
        ''' per byte, so a string index equals the byte offset into buffer.
        ''' </summary>
        Public Shared Function ScanForPassword(stream As Stream, buffer As Byte(), sectionSize As Integer) As Boolean
            Const z As Char = ChrW(0)
            Dim pad As String = New String(z, 16)
            Try

                'Encoding: In file "EncryptedPackage"
                'Storage: In directory "EncryptionInfo"
                'PropSetStream: In directory "SummaryInformation"
                Dim s As String = Encoding.ASCII.GetString(buffer, 0, buffer.Length)
                Dim scanstring As String = $"E{z}n{z}c{z}r{z}y{z}p{z}t{z}e{z}d{z}P{z}a{z}c{z}k{z}a{z}g{z}e{pad}"
                Dim sumstring As String = $"E{z}n{z}c{z}r{z}y{z}p{z}t{z}e{z}d{z}S{z}u{z}m{z}m{z}a{z}r{z}y{pad}"
                ' An EncryptedPackage or EncryptedSummary entry means protected at once.
                If s.Contains(scanstring) OrElse s.Contains(sumstring) Then Return True
                Dim bookname As String = $"W{z}o{z}r{z}d{z}D{z}o{z}c{z}u{z}m{z}e{z}n{z}t{pad}"
                Dim idx As Integer = s.IndexOf(bookname, StringComparison.InvariantCulture)
                If idx >= 0 Then
                    ' Reads the Int32 stored 116 bytes after the start of the entry name and turns
                    ' it into a stream offset, 512 plus sector times sectionSize; e.g. sector 3
                    ' with 512-byte sectors gives 2048.
                    Dim sector As Integer = BitConverter.ToInt32(buffer, idx + 116)
                    'WordDocument Sector Count
                    Dim strmpos As Integer = 512 + sector * sectionSize
                    ' Offsets that overflow to negative or run past the stream end give false
                    ' instead of a failed read.
                    If strmpos < 0 OrElse strmpos + 16 > stream.Length Then Return False
                    Dim sectorBuffer As Byte() = New Byte(15) {}
                    stream.Seek(strmpos, SeekOrigin.Begin)
                    MsOfficeHelper.ReadFromStream(stream, sectorBuffer)
                    ' Protected when bit value 256 is set in the 16-bit word at offset 10 of that
                    ' stream's first 16 bytes. Once a WordDocument entry is found, its result is
                    ' final and the later checks are skipped.
                    Return (BitConverter.ToInt16(sectorBuffer, 10) And 256) = 256
                End If
                Dim workbookname As String = $"W{z}o{z}r{z}k{z}b{z}o{z}o{z}k{pad}"
                idx = s.IndexOf(workbookname, StringComparison.InvariantCulture)
                If idx >= 0 Then
                    Dim sector As Integer = BitConverter.ToInt32(buffer, idx + 116)
                    'WorkBook Sector Count
                    Dim strmpos As Integer = 512 + sector * sectionSize
                    If strmpos < 0 OrElse strmpos + 256 > stream.Length Then Return False
                    Dim sectorBuffer As Byte() = New Byte(255) {}
                    stream.Seek(strmpos, SeekOrigin.Begin)
                    MsOfficeHelper.ReadFromStream(stream, sectorBuffer)

                    'Unit = 0x0809 (Worksheet), in Structure Begin
                    Dim scode As Short = BitConverter.ToInt16(sectorBuffer, 0)
                    Dim slen As Short = BitConverter.ToInt16(sectorBuffer, 2I)
                    ' Records are a 2-byte code, a 2-byte length, then the body; the first record
                    ' must have code 0x0809, or the workbook counts as unprotected.
                    If scode <> &H809 Then Return False
                    ' Skips the first record, its 4 header bytes plus its length; e.g. a length of
                    ' 16 puts the next record at 20.
                    Dim p As Integer = 2I * 2I + slen
                    ' At most 16 further records are examined, stopping early at code 0x0A; a
                    ' record running past the 256 bytes makes BitConverter throw, which is caught
                    ' below as ArgumentException.
                    Dim i As Integer = 16I
                    Do
                        scode = BitConverter.ToInt16(sectorBuffer, p)
                        If scode = &H2F Then Return True 'FilePass
                        slen = BitConverter.ToInt16(sectorBuffer, 2I + p)
                        p += 2I * 2I + slen
                        i -= 1I
                    Loop While scode <> &HA AndAlso i > 0 '(10)EOF
                End If
                ' Reached when there is no WordDocument entry and the workbook walk found no
                ' FilePass record.
                Dim usrname As String = $"C{z}u{z}r{z}r{z}e{z}n{z}t{z} {z}U{z}s{z}e{z}r{pad}"
                idx = s.IndexOf(usrname, StringComparison.InvariantCulture)
                If idx >= 0 Then
                    Dim sector As Integer = BitConverter.ToInt32(buffer, idx + 116)
                    'CurrentUser Sector Count
                    Dim strmpos As Integer = 512 + sector * sectionSize
                    If strmpos < 0 OrElse strmpos + 16 > stream.Length Then Return False
                    Dim sectorBuffer As Byte() = New Byte(15) {}
                    stream.Seek(strmpos, SeekOrigin.Begin)
                    MsOfficeHelper.ReadFromStream(stream, sectorBuffer)
                    ' Protected when the UInt32 at offset 12 equals the fixed value.
                    Return BitConverter.ToUInt32(sectorBuffer, 12I) = 4090610911UI
                End If
            Catch ex As Exception
                ' ArgumentException, including out-of-range reads by BitConverter, means
                ' unprotected; other errors such as EndOfStreamException are rethrown up to
                ' IsSecuredOfficeDocument, which turns them into false.
                If TypeOf ex Is ArgumentException Then
                    Return False
                Else
                    Throw
                End If
            End Try
            ' No encryption entry and none of the known stream names found: not protected.
            Return False

        End Function
    End Class


End Class
