' Caches the metadata of DMS documents as XML files in a per-user export folder under local
' application data, and later pushes them into the DMS. SerializeType writes DMSDocumentFields to
' an XML file whose name GetFileXMLforDMS derives from the document path, and GetCachedData reads
' it back. TryToSave copies the print file into de-sync\imp\schriftverkehr below the data path,
' saves a DMSDocument, then deletes the XML and print files. TryToSaveAll hands every XML file in
' the export folder to TryToSave on a background thread. GetExportPath uses an export.log marker
' file to decide which folder counts as set up. Errors are shown in message boxes instead of
' thrown.
Imports galvolin.common.ramain
Imports galvolin.bu.dms
Imports galvolin.bu.dms.Data
Imports System.IO
Imports System.Text
Imports System.Threading
Imports System.Xml
Imports System.Xml.Serialization

Public Class clsMobil

    ''' <summary>
    ''' Marker file name with a leading backslash, so it is appended directly to folder paths that
    ''' have no trailing separator. Its presence tells GetExportPath that a folder tree was already
    ''' created.
    ''' </summary>
    Private Const sLogFile As String = "\export.log"

    ''' <summary>
    ''' Thread entry point for TryToSaveAll; it takes Object to match a parameterized thread start.
    ''' Input that is not a FileInfo array is ignored, and each file is passed with bDDnichtKopieren
    ''' False, so the print file is copied.
    ''' </summary>
    Private Shared Sub TryToSaveFiles(oFiles As Object)
        Dim oFileInfo() As IO.FileInfo = TryCast(oFiles, IO.FileInfo())
        If oFileInfo IsNot Nothing Then
            For Each x As FileInfo In oFileInfo
                TryToSave(x.FullName, False)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing when the export folder does not exist, holds no XML files, or an exception
    ''' occurs; otherwise it returns the started thread so the caller can wait on it.
    ''' GetExportPath(False) here never creates folders.
    ''' </summary>
    Public Shared Function TryToSaveAll() As System.Threading.Thread
        Dim oThread As Thread = Nothing
        Dim sPath As String
        Dim oFiles() As IO.FileInfo
        Try
            sPath = GetExportPath(False)
            If RARuntime.Instance.RADirExist(sPath) Then
                Dim oDirInfo As New System.IO.DirectoryInfo(sPath)
                oFiles = oDirInfo.GetFiles("*.xml", SearchOption.TopDirectoryOnly)
                If oFiles.Count > 0 Then
                    oThread = New Thread(AddressOf TryToSaveFiles)
                    oThread.Name = "SaveToDMS"
                    oThread.IsBackground = True
                    ' The apartment state can only be set before Start; the Boolean result of
                    ' TrySetApartmentState is not checked.
                    oThread.TrySetApartmentState(System.Threading.ApartmentState.STA)
                    oThread.Start(oFiles)
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message, , "TryToSaveAll")
        End Try
        Return oThread
    End Function


    ''' <summary>
    ''' sXMLfile is set only when the derived XML file exists, so callers can delete it afterwards.
    ''' The result is Nothing when the file is missing or cannot be read; a message appears only in
    ''' the second case.
    ''' </summary>
    Public Shared Function GetCachedData(sPfad As String, ByRef sXMLfile As String) As DMSDocumentFields
        Dim data As DMSDocumentFields = Nothing
        Dim sFile As String
        Dim sFehler As String = Nothing
        Try
            sFile = GetFileXMLforDMS(sPfad, False)
            If (RARuntime.Instance.RAFileExist(sFile)) Then
                sXMLfile = sFile
                data = DeserializeType(Of DMSDocumentFields)(sFile, sFehler)
                If data Is Nothing Then
                    If String.IsNullOrEmpty(sFehler) Then
                        MsgBox("clsMobil:GetCachedData:" & vbCr & "Unbekannter Fehler beim Deserialisieren.")
                    Else
                        MsgBox("clsMobil:GetCachedData:" & vbCr & "Fehler beim Deserialisieren:" & vbCr & sFehler)
                    End If
                End If
            End If
        Catch ex As Exception
            MsgBox("Fehler in clsMobil:GetCachedData:" & vbCr & ex.Message)
        End Try
        Return (data)
    End Function

    ''' <summary>
    ''' Derives the cached XML from the document path and saves the document to the DMS. If the data
    ''' loads, the print file is copied unless bDDnichtKopieren is set, the DMSDocument is saved,
    ''' and the cache and print files are deleted. Nothing happens when no cached data exists.
    ''' </summary>
    Public Shared Sub TryToSave(oPfad As Object, bDDnichtKopieren As Boolean)
        'sPfad ist der Pfad zur Datei. Die XML-Datei wird hieraus ermittelt.
        Dim sPathBox As String
        Dim data As DMSDocumentFields
        Dim sLoesch As String = Nothing
        Dim sPfadMobilBox As String
        Dim iTmp As Integer
        Dim bResult As Boolean = True
        Dim sPfad As String = CStr(oPfad)
        data = GetCachedData(sPfad, sLoesch)
        Dim sLoeschKopie As String
        If data IsNot Nothing Then
            Try
                sPathBox = System.IO.Path.GetDirectoryName(sPfad)
                ' Strips the data path prefix from the document folder. For example, with sDatPath
                ' "D:\Daten", "D:\Daten\" has length 9 and iTmp is 8, so folder "D:\Daten\Akte\12"
                ' becomes "Akte\12". A folder shorter than the prefix makes Substring throw, which
                ' the Catch reports.
                iTmp = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sDatPath).Length - 1
                If iTmp > -1 Then
                    sPathBox = sPathBox.Substring(iTmp + 1)
                    ' The relative folder is recreated as subfolders below
                    ' de-sync\imp\schriftverkehr.
                    sPfadMobilBox = GetPathForMobilBoxExport(sPathBox)
                    If String.IsNullOrEmpty(sPfadMobilBox) Then
                        MsgBox("clsMobil:TryToSave:" & vbCr & "Verzeichnis konnte nicht angelegt werden!")
                    Else
                        sPathBox = sPfadMobilBox & "\" & System.IO.Path.GetFileName(sPfad)
                    End If
                End If
                If Not bDDnichtKopieren Then
                    ' Helper.BetterFileCopy returning 0 is treated as success; any other value
                    ' stops the DMS save.
                    bResult = Helper.BetterFileCopy(sPfad, sPathBox) = 0
                    If Not bResult Then
                        MsgBox("clsMobil:TryToSave:" & vbCr & "Datei konnte nicht kopiert werden!")
                    End If
                End If
                If bResult Then
                    Using oDoc As New DMSDocument(data)
                        ' The print file name is read before Save so it can still be deleted after
                        ' the document has been stored.
                        sLoeschKopie = oDoc.DateinameDruck
                        oDoc.Save()
                        ' The confirmation is suppressed when setting 283 contains "#190AK".
                        If InStr(RARuntime.Instance.RADat(283), "#190AK") = 0 Then Helper.ZeigeRAMsgBox("Datei wurde in Sync Postausgang gespeichert.", False, "Schnittstelle +")
                        ' Deleting the cached XML keeps a later TryToSaveAll run from processing
                        ' the same document again.
                        clsPDF.LoescheDatei(sLoesch, "")
                        If Not String.IsNullOrEmpty(sLoeschKopie) Then clsPDF.LoescheDatei(sLoeschKopie, "")
                    End Using
                End If
            Catch ex As Exception
                MsgBox("Fehler beim Aufruf clsMobil:TryToSave:" & vbCr & ex.Message)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Pads the path with spaces so the sentence reads correctly; an empty path leaves a single
    ''' space between the words.
    ''' </summary>
    Public Shared Sub MeldeErfolgMitSerialisierung(sPfad As String)
        If String.IsNullOrEmpty(sPfad) Then
            sPfad = " "
        Else
            sPfad = " " + sPfad.Trim() + " "
        End If
        Helper.ZeigeRAMsgBox("Die Druckdatei" & sPfad & "wird nach dem Schließen in den Sync Postausgang gespeichert.", False, "Schnittstelle +")
    End Sub

    ''' <summary>
    ''' sFile is the document path and is turned into the XML path with bCreate True, so missing
    ''' export folders are created. An older XML is deleted first. The function returns True only
    ''' when serialization finished, and exception text goes to sFehler.
    ''' </summary>
    Public Shared Function SerializeType(Of T)(ByVal data As T, sFile As String, ByRef sFehler As String) As Boolean

        Dim bResult As Boolean = False
        Dim oStream As FileStream = Nothing
        Try
            sFile = GetFileXMLforDMS(sFile, True)
            If RARuntime.Instance.RAFileExist(sFile) Then
                clsPDF.LoescheDatei(sFile, "")
            End If

            ' Neu: FileOptions Argument FileOptions.WriteThrough gesetzt => erzwingt das direkte Schreiben, ohne zu caching/delayed write
            ' dadurch sofort zugreifbar. 
            oStream = common.Streams.CreateFileStream(sFile, 4096, FileAccess.Write, FileShare.None, FileOptions.WriteThrough, sFile, "Speichern ohne zu speichern")

            ' Uses the runtime type of data, while DeserializeType reads with GetType(T). A round
            ' trip through GetCachedData therefore expects exactly DMSDocumentFields.
            Dim serialize As XmlSerializer = New XmlSerializer(data.GetType())
            Dim xmlWriter As XmlTextWriter = New XmlTextWriter(oStream, Encoding.UTF8)
            serialize.Serialize(xmlWriter, data)
            xmlWriter.Close() 'Damit noch vor Dispose alles gespeichert ist.
            bResult = True
        Catch ex As Exception
            sFehler = ex.Message
        End Try
        If oStream IsNot Nothing Then
            oStream.Dispose()
            oStream.Close()
        End If
        Return bResult

    End Function


    ''' <summary>
    ''' Opens the file read-only and allows other readers and deletion while it is open. Reading
    ''' itself is left to the stream overload, and any open failure ends up in sFehler.
    ''' </summary>
    Private Shared Function DeserializeType(Of T)(ByVal path As String, ByRef sFehler As String) As T
        DeserializeType = Nothing
        Try
            Using stream As FileStream = common.Streams.CreateReadOnlyFileStream(path, 4096, FileShare.Read Or FileShare.Delete, FileOptions.SequentialScan, path, "Lesen aus XML-Datei")
                DeserializeType = DeserializeType(Of T)(CType(stream, Stream), sFehler)
            End Using
        Catch ex As Exception
            sFehler = ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Loads the whole stream into memory, deserializes from there and restores the original
    ''' position. An empty or unreadable stream returns Nothing without setting sFehler, so
    ''' GetCachedData then shows its "Unbekannter Fehler" message.
    ''' </summary>
    Private Shared Function DeserializeType(Of T)(ByVal stream As Stream, ByRef sFehler As String) As T
        DeserializeType = Nothing
        Try
            If stream IsNot Nothing And stream.CanRead And stream.Length > 0 Then
                Dim position As Long = stream.Position
                Dim data As Byte() = CType(Array.CreateInstance(GetType(Byte), stream.Length), Byte())
                stream.Read(data, 0, CInt(stream.Length))
                Using memStream As MemoryStream = New MemoryStream(data)
                    Dim serialize As XmlSerializer = New XmlSerializer(GetType(T))
                    Using xmlReader As XmlTextReader = New XmlTextReader(memStream)
                        ' Clearing the resolver stops the reader from fetching external DTDs or
                        ' entities while parsing.
                        xmlReader.XmlResolver = Nothing
                        DeserializeType = serialize.Deserialize(xmlReader)
                        xmlReader.Close()
                    End Using
                End Using
                stream.Seek(position, SeekOrigin.Begin)
            End If
        Catch ex As Exception
            sFehler = ex.Message
        End Try
    End Function


    ''' <summary>
    ''' Builds and creates &lt;data path&gt;\de-sync\imp\schriftverkehr\&lt;subfolder&gt;, one level
    ''' at a time, and stops at the first level that fails. For "Akte\12", "Akte" and then "Akte\12"
    ''' are created below schriftverkehr. On failure the function returns Nothing and shows the
    ''' error if one was recorded.
    ''' </summary>
    Private Shared Function GetPathForMobilBoxExport(sSubfolder As String) As String

        Dim sPfad As String = Nothing
        Dim bResult As Boolean
        Dim sFehler As String = Nothing

        sPfad = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sDatPath) & "de-sync"
        bResult = CreateFolderIfNecessary(sPfad, sFehler)
        If bResult Then
            sPfad = sPfad & "\imp"
            bResult = CreateFolderIfNecessary(sPfad, sFehler)
        End If
        If bResult Then
            sPfad = sPfad & "\schriftverkehr"
            bResult = CreateFolderIfNecessary(sPfad, sFehler)
        End If
        If bResult And Not String.IsNullOrEmpty(sSubfolder) Then

            'for safety use single foldername to create it as subfolder of sPath
            'combination with (the root) path was added for subsequent checks
            Dim aTmp() As String = Split(sSubfolder, "\")
            For i As Integer = 0 To UBound(aTmp)
                If bResult Then
                    sPfad = sPfad & "\" & aTmp(i)
                    bResult = CreateFolderIfNecessary(sPfad, sFehler)
                End If
            Next
        End If

        If bResult Then
            Return (sPfad)
        ElseIf Not String.IsNullOrEmpty(sFehler) Then
            MsgBox(sFehler, , "GetPathForMobilBoxExport")
        End If

    End Function

    ''' <summary>
    ''' Returns "&lt;export path&gt;\&lt;user number&gt;_RAWORD.INI" and creates the export folders
    ''' if needed. If the export path cannot be set up, the result is an empty string.
    ''' </summary>
    Public Shared Function GetMobileIni(sOrgIni As String) As String
        Dim sDir As String
        sDir = GetExportPath(True)
        If Not String.IsNullOrEmpty(sDir) Then
            sDir = sDir & IO.Path.DirectorySeparatorChar & RARuntime.Instance.RABenutzer.lNummer.ToString & "_RAWORD.INI"
        End If
        Return sDir

    End Function

    Private Shared Function GetRootPath() As String
        ' Gives %LOCALAPPDATA%\SELVOLIO without a trailing backslash, so callers append parts that
        ' start with "\".
        Return RARuntime.Instance.RAAddBackSlash(System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData)) & "SELVOLIO"
    End Function

    ''' <summary>
    ''' Returns the export folder, or an empty string on failure. With a mobile folder name and
    ''' bCreate True, the target is SELVOLIO\&lt;name&gt;\Schriftverkehr\&lt;pool&gt;. Each level is
    ''' created if the marker is missing, and the marker is then written. Without bCreate, folders
    ''' are never created.
    ''' </summary>
    Public Shared Function GetExportPath(bCreate As Boolean) As String
        GetExportPath = String.Empty
        Dim sPth As String
        Dim sRoot As String
        Dim sLog As String
        Dim sPoolSub As String
        Dim sDateiname As String
        Dim bResult As Boolean
        Dim sFehler As String = Nothing
        Dim sLocal As String = "\Schriftverkehr"
        Try
            sRoot = GetRootPath()
            sPth = sRoot
            sDateiname = Helper.GetMobilePathFolderName()
            If Not String.IsNullOrEmpty(sDateiname) Then
                ' Either an empty string or the pool folder with a leading backslash, so it can be
                ' appended as is.
                sPoolSub = GetPoolFolderName()
                sDateiname = "\" & sDateiname
                If bCreate Then
                    ' Target layout: %LOCALAPPDATA%\SELVOLIO\<mobile folder>\Schriftverkehr\<pool>.
                    sLog = sPth & sDateiname & sLocal & sPoolSub & sLogFile
                    ' If the marker exists, the whole tree is assumed to exist and no folder
                    ' checks run.
                    If Not RARuntime.Instance.RAFileExist(sLog) Then
                        bResult = CreateFolderIfNecessary(sPth, sFehler)
                        If bResult Then
                            sPth = sPth & sDateiname
                            bResult = CreateFolderIfNecessary(sPth, sFehler)
                        End If
                        If bResult Then
                            sPth = sPth & sLocal
                            bResult = CreateFolderIfNecessary(sPth, sFehler)
                        End If
                        If bResult And sPoolSub.Length > 0 Then
                            sPth = sPth & sPoolSub
                            bResult = CreateFolderIfNecessary(sPth, sFehler)
                        End If
                        If bResult Then
                            CreateLogFile(sPth)
                            ' Only without a pool subfolder are the contents of a marked root
                            ' Schriftverkehr folder copied into the new user folder.
                            If sPoolSub.Length = 0 Then
                                'log-file at root ?
                                sLog = sRoot & sLocal & sLogFile
                                If RARuntime.Instance.RAFileExist(sLog) Then
                                    CopyFolder(sRoot & sLocal, sPth)
                                End If
                            End If
                        Else
                            ' An empty result tells callers such as GetFileXMLforDMS and
                            ' GetMobileIni that no export path is available.
                            sPth = String.Empty
                        End If
                    Else
                        sPth = sPth & sDateiname & sLocal & sPoolSub
                    End If
                Else
                    sLog = sPth & sDateiname & sLocal & sPoolSub & sLogFile
                    ' Without the marker in the user folder, reading falls back to
                    ' SELVOLIO\Schriftverkehr.
                    If Not RARuntime.Instance.RAFileExist(sLog) Then
                        sPth = sPth & sLocal
                    Else
                        sPth = sPth & sDateiname & sLocal & sPoolSub
                    End If
                End If
            Else
                ' Without a mobile folder name, every XML file shares SELVOLIO\Schriftverkehr.
                If bCreate Then
                    sLog = sPth & sLocal & sLogFile
                    If Not RARuntime.Instance.RAFileExist(sLog) Then
                        bResult = CreateFolderIfNecessary(sPth, sFehler)
                        If bResult Then
                            sPth = sPth & sLocal
                            bResult = CreateFolderIfNecessary(sPth, sFehler)
                        End If
                        If bResult Then
                            CreateLogFile(sPth)
                        Else
                            sPth = String.Empty
                        End If
                    Else
                        sPth = sPth & sLocal
                    End If
                Else
                    sPth = sPth & sLocal
                End If
            End If
            GetExportPath = sPth
        Catch ex As Exception
            sFehler = ex.Message
        End Try

        ' After an exception the return value stays String.Empty, and the message is shown here.
        If Not String.IsNullOrEmpty(sFehler) Then MsgBox(sFehler, , "GetExportPath")

    End Function

    ''' <summary>
    ''' Builds the XML name from the last folder and the file name, with dots replaced. For example,
    ''' "C:\Daten\Akte\brief.doc" becomes "&lt;export&gt;\Akte_brief_doc.xml". A path with fewer
    ''' than two backslashes or an empty export path returns Nothing.
    ''' </summary>
    Private Shared Function GetFileXMLforDMS(sFilename As String, bCreate As Boolean) As String
        Dim iTmp As Integer
        Dim sDir As String
        Dim sTmp As String
        Dim sFehler As String = Nothing
        GetFileXMLforDMS = Nothing
        Try
            sDir = GetExportPath(bCreate)
            If Not String.IsNullOrEmpty(sDir) Then
                iTmp = sFilename.LastIndexOf("\")
                If iTmp > -1 Then
                    sTmp = sFilename.Substring(iTmp + 1)
                    sFilename = sFilename.Substring(0, iTmp)
                    iTmp = sFilename.LastIndexOf("\")
                    If iTmp > -1 Then
                        sTmp = sFilename.Substring(iTmp + 1) & "_" & sTmp.Replace(".", "_")
                        GetFileXMLforDMS = sDir & "\" & sTmp & ".xml"
                    End If
                End If
            End If
        Catch ex As Exception
            sFehler = ex.Message
        End Try
        If Not String.IsNullOrEmpty(sFehler) Then MsgBox(sFehler, , "GetFileXMLforDMS")
    End Function

    ''' <summary>
    ''' Creates or truncates an empty marker file; an error while opening it is ignored.
    ''' </summary>
    Private Shared Sub CreateLogFile(sPath As String)
        Dim oFile As FileStream = Nothing
        Dim sLog As String
        sLog = sPath & sLogFile
        Try
            oFile = IO.File.Open(sLog, IO.FileMode.Create)
        Catch
        End Try
        If oFile IsNot Nothing Then
            oFile.Dispose()
            oFile.Close()
        End If

    End Sub

    ''' <summary>
    ''' A nonzero RADirExist result counts as existing, and an RACreatePath result of 0 counts as
    ''' created. The Integer is converted to Boolean on return, so 0 means failure. Exception text
    ''' goes to sFehler and the result is then False.
    ''' </summary>
    Private Shared Function CreateFolderIfNecessary(sPath As String, ByRef sFehler As String) As Boolean
        Dim iFolder As Integer
        Try
            iFolder = RARuntime.Instance.RADirExist(sPath)
            If iFolder = 0 Then
                If RARuntime.Instance.RACreatePath(sPath) = 0 Then iFolder = 1
            End If
        Catch ex As Exception
            sFehler = ex.Message
        End Try
        Return iFolder
    End Function

    ''' <summary>
    ''' Copies the files of sSource and of its direct subfolders into sDest, one level deep only. It
    ''' keeps going after individual failures, returns False if any copy or folder creation failed,
    ''' and then shows a single message.
    ''' </summary>
    Private Shared Function CopyFolder(sSource As String, sDest As String) As Boolean

        CopyFolder = True
        Try

            Dim i As Integer
            Dim j As Integer
            Dim sFiles() As String
            Dim sFolder() As String
            Dim iErr As Integer
            Dim sZwischen As String

            sFiles = Directory.GetFiles(sSource)
            For i = 0 To UBound(sFiles)
                sZwischen = System.IO.Path.Combine(sDest, Path.GetFileName(sFiles(i)))
                iErr = Helper.BetterFileCopy(sFiles(i), sZwischen)
                ' Any nonzero copy result converts to True here and marks the whole copy as
                ' failed.
                If iErr Then
                    CopyFolder = False
                End If
            Next
            sFolder = Directory.GetDirectories(sSource)
            For i = 0 To UBound(sFolder)
                sFiles = Directory.GetFiles(sFolder(i))
                ' j first holds the position of the last backslash, so only the subfolder's own
                ' name is joined to sDest; it is then reused as the file loop index.
                j = InStrRev(sFolder(i), "\")
                If j > 0 Then sFolder(i) = Mid(sFolder(i), j + 1)
                sZwischen = IO.Path.Combine(sDest, sFolder(i))
                If RARuntime.Instance.RACreatePath(sZwischen) = 0 Then
                    For j = 0 To UBound(sFiles)
                        iErr = Helper.BetterFileCopy(sFiles(j), IO.Path.Combine(sZwischen, Path.GetFileName(sFiles(j))))
                        If iErr Then
                            CopyFolder = False
                        End If
                    Next
                Else
                    CopyFolder = False
                End If
            Next

        Catch ex As Exception
            CopyFolder = False
        End Try
        If Not CopyFolder Then MsgBox("Mindestens eine Datei oder ein Ordner wurde nicht korrekt angelegt/kopiert.", , "clsMobil - CopyFolder")

    End Function


    ''' <summary>
    ''' Returns the pool path relative to the data path, with a leading backslash. For example, with
    ''' sDatPath "D:\Daten" and sPoolPath "D:\Daten\Pool1", i is 9 and the result is "\Pool1". A
    ''' pool path that is not longer gives an empty string, and errors are ignored.
    ''' </summary>
    Private Shared Function GetPoolFolderName() As String
        Dim i As Integer
        GetPoolFolderName = String.Empty
        Try
            i = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sDatPath).Length
            If RARuntime.Instance.RAPlatz.sPoolPath.Length > i Then
                GetPoolFolderName = RARuntime.Instance.RAPlatz.sPoolPath.Substring(i)
                If GetPoolFolderName.Length > 0 Then GetPoolFolderName = "\" & GetPoolFolderName
            End If
        Catch
        End Try
    End Function

End Class
