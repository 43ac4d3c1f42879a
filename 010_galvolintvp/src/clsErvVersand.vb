' Exports an EGVP message as a folder holding the message XML, an XSL stylesheet, an attachments
' subfolder and a govello.txt key=value file that names recipient, subject, message, stylesheet
' and signature level. EgvpWriterFactory builds clsErvVersand, whose export root defaults to
' EGVP_Ausgang\Nachrichten under the runtime's pool path. The legacy EgvpExport works from a
' semicolon-separated file list and reports problems in message boxes. The two newer overloads
' share CreateDirectory, CopyFile, WriteFile, CopyAttachments and CreateGovelloFile, which log
' failures and return a German text through errorText. Each export stops at the first failure, and
' anything already written stays in place.
Imports System.IO
Imports System.Xml
Imports log4net
Imports galvolin.tvp.MessageCreator
Imports galvolin.common.ramain

<Obsolete("Verwende talrevik.rae.communication.elrev.dll")>
Public Class EgvpWriterFactory

    ''' <summary>
    ''' Writer whose export root comes from RAPlatz.sPoolPath, as set in the parameterless
    ''' constructor.
    ''' </summary>
    Public Shared Function CreateWriter() As IErvVersand
        Return New clsErvVersand()
    End Function

    ''' <summary>
    ''' Writer whose export root is the given folder, under which the two newer EgvpExport overloads
    ''' build their subfolders.
    ''' </summary>
    Public Shared Function CreateWriter(ByVal destinationRootDir As String) As IErvVersand
        Return New clsErvVersand(destinationRootDir)
    End Function

End Class


<Obsolete("Verwende talrevik.rae.communication.elrev.dll")>
<System.Runtime.InteropServices.Guid("B0B45436-2793-44e5-97C2-5D18B4707F25")>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)>
<System.Runtime.InteropServices.ProgId("SELVOLIO.NET.WIN.ERVVersand.clsErvVersand")>
Public Class clsErvVersand
    Implements IErvVersand

    Public WithEvents Domain As AppDomain = System.AppDomain.CurrentDomain
    Private _Logger As ILog
    ''' <summary>
    ''' Export root for the newer overloads. The default ends in a backslash, so appending a
    ''' timestamp name yields a subfolder rather than a longer folder name.
    ''' </summary>
    Private _DestinationRootDir As String
    ''' <summary>
    ''' Shared runtime instance whose RAPlatz supplies the pool path for the default root and the
    ''' data path holding the HR stylesheet.
    ''' </summary>
    Private _RaMain As RARuntime = RARuntime.Instance

    Public Sub New()
        ' The logger is initialised before it is fetched, so _Logger is ready for every later
        ' method.
        Utils.InitLogger()
        _Logger = LogManager.GetLogger(Utils.LoggerName)
        ' Path.Combine keeps the trailing backslash of the literal, so a pool path P gives
        ' P\EGVP_Ausgang\Nachrichten\.
        _DestinationRootDir = Path.Combine(_RaMain.RAPlatz.sPoolPath, "EGVP_Ausgang\Nachrichten\")
    End Sub

    ''' <summary>
    ''' For a client and user (versand.ErvVersand, the COM class): the outbox follows RAPlatz, which the runtime
    ''' has set up for the user who is logged in.
    ''' </summary>
    Public Sub New(ByVal lMandantID As Long, ByVal lUserID As Long)
        Me.New()
    End Sub

    Public Sub New(ByVal destinationRootDir As String)
        ' Runs the default constructor first so the logger is set, then replaces the pool-based
        ' root with the given folder.
        Me.New()
        _DestinationRootDir = destinationRootDir
    End Sub

    <Obsolete("Ruf an: 518")>
    Public Function EgvpExport(sDateien As String, sEmpfaengerGericht As String, sUrkundennummer As String, sBetreff As String, lSignaturNiveau As Integer, Optional bProcilonExport As Boolean = False) As Boolean Implements IErvVersand.EgvpExport
        Dim sPath As String = String.Empty
        Dim result As Boolean
        Dim sDatei As String

        Dim sAusgabe As New System.Text.StringBuilder

        Dim frmMeldung As New frmMeldung
        Dim sGovelloXmlName As String = ""

        Dim aDateien() As String = sDateien.Split(";")


        ' The working folder is taken from the file whose path contains the normalized
        ' Urkundennummer plus .xml, or from an xjustice_xml file, so AB/7 is looked up as
        ' ab_7.xml. When several files match, the last one wins. The normal mode works in an egvp
        ' subfolder beside that file. The bProcilonExport mode works in the file's own folder and
        ' also remembers the XML file name for the nachricht entry.
        If Not bProcilonExport Then
            For Each sDatei In aDateien
                If sDatei.ToLower.IndexOf(sUrkundennummer.ToLower.Replace("/", "_") & ".xml") > 0 Or sDatei.ToLower.IndexOf("xjustice_xml") > 0 Then
                    sPath = Path.GetDirectoryName(sDatei) & "\egvp\"
                End If
            Next
        Else
            For Each sDatei In aDateien
                If sDatei.ToLower.IndexOf(sUrkundennummer.ToLower.Replace("/", "_") & ".xml") > 0 Or sDatei.ToLower.IndexOf("xjustice_xml") > 0 Then
                    sPath = Path.GetDirectoryName(sDatei) & "\"
                    sGovelloXmlName = Path.GetFileName(sDatei)
                End If
            Next
        End If



        ' Löschen des EGVP Verzeichnis
        If Not bProcilonExport Then
            ' This is a non-recursive delete, so only an empty egvp folder is removed; otherwise
            ' the exception is swallowed and the folder stays.
            If Directory.Exists(sPath) Then
                Try
                    Directory.Delete(sPath)
                Catch ex As Exception
                End Try
            End If
        End If

        ' Creation errors are swallowed, and a folder that still does not exist surfaces in the
        ' checks and copies that follow.
        If Not Directory.Exists(sPath) Then
            Try
                Directory.CreateDirectory(sPath)
            Catch ex As Exception
            End Try


        End If

        If Not bProcilonExport Then


            ' The normal mode requires a Nachrichten folder under sPath and never creates it; if
            ' it is missing, frmMeldung shows the path and the export returns False.
            If Not Directory.Exists(sPath & "Nachrichten") Then
                frmMeldung.Pfad = sPath
                frmMeldung.ShowDialog()
                result = False
                Return result
            End If
        Else
            ' The bProcilonExport mode instead keeps attachments directly under the working folder
            ' and creates that subfolder when needed.
            If Not Directory.Exists(sPath & "attachments") Then
                Try
                    Directory.CreateDirectory(sPath & "attachments")
                Catch ex As Exception
                End Try
            End If
        End If


        If Not bProcilonExport Then

            ' Hier Sub ERV-Verzeichnisse anlegen (XYZ_Nachrichten)
            If Directory.Exists(sPath & "Nachrichten\" & sUrkundennummer.Replace("/", "_")) Then
                Try
                    Directory.Delete(sPath & "Nachrichten\" & sUrkundennummer.Replace("/", "_"), True)
                Catch ex As Exception
                    MessageBox.Show("Fehler beim Löschen der Verzeichnisses:  " & sPath & "Nachrichten\" & sUrkundennummer.Replace("/", "_") & Environment.NewLine & ex.Message)
                End Try
            End If

            Try
                Directory.CreateDirectory(sPath & "Nachrichten\" & sUrkundennummer.Replace("/", "_"))
                Directory.CreateDirectory(sPath & "Nachrichten\" & sUrkundennummer.Replace("/", "_") & "\attachments")
            Catch ex As Exception
                MessageBox.Show("Fehler beim anlegen des Export Verzeichnis: " & sPath & "Nachrichten\" & sUrkundennummer.Replace("/", "_") & Environment.NewLine & ex.Message, "EGVP Export", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

        End If


        If Not bProcilonExport Then
            ' The HR stylesheet must exist in the Benutzer folder under sDatPath and is copied
            ' with overwrite; without it the export stops with False.
            If File.Exists(_RaMain.RAPlatz.sDatPath & "\Benutzer\SELVOLIO_HR.xslt") Then

                Try
                    File.Copy(_RaMain.RAPlatz.sDatPath & "\Benutzer\SELVOLIO_HR.xslt", sPath & "Nachrichten\" & sUrkundennummer.Replace("/", "_") & "\SELVOLIO_HR.xslt", True)
                Catch ex As Exception
                    MessageBox.Show("Fehler beim kopieren der Datei: SELVOLIO_HR.xslt" & Environment.NewLine & ex.Message, "EGVP Export", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    result = False
                    Return result
                End Try

            Else
                MessageBox.Show("Die Datei: " & _RaMain.RAPlatz.sDatPath & "\Benutzer\SELVOLIO_HR.xslt wurde nicht gefunden. Export nicht möglich.", "EGVP Export", MessageBoxButtons.OK, MessageBoxIcon.Error)
                result = False
                Return result
            End If
        Else
            Try
                Dim filepath As String = sPath & "\Nachricht.xsl"

                ' The bProcilonExport mode writes the embedded NachrichtXslOld stylesheet instead,
                ' replacing any existing file, in the system default ANSI encoding.
                My.Computer.FileSystem.WriteAllText(filepath, My.Resources.Resources.NachrichtXslOld, False, System.Text.Encoding.Default)

            Catch ex As Exception
                MessageBox.Show("Fehler beim kopieren der Datei: Nachricht.xsl" & Environment.NewLine & ex.Message, "EGVP Export", MessageBoxButtons.OK, MessageBoxIcon.Error)
                result = False
                Return result
            End Try
        End If


        ' Hier wird die XML-Datei (Urkundennummer.xml) kopiert
        For Each sDatei In aDateien
            ' This uses the same match as the folder search. In normal mode the Urkundennummer XML
            ' is copied under its normalized name into the message folder. In bProcilonExport mode
            ' it is left where it is, because its folder is the working folder.
            If sDatei.ToLower.IndexOf(sUrkundennummer.ToLower.Replace("/", "_") & ".xml") > 0 Then
                Try
                    If Not bProcilonExport Then
                        File.Copy(sDatei, sPath & "Nachrichten\" & sUrkundennummer.Replace("/", "_") & "\" & sUrkundennummer.Replace("/", "_") & ".xml")
                    End If
                Catch ex As Exception
                    MessageBox.Show("Fehler beim kopieren der Datei: " & sDatei & Environment.NewLine & ex.Message, "EGVP Export", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    result = False
                    Return result
                End Try

            Else 'Hier wird der Anhang kopiert
                ' The xjustice_xml file keeps its name in normal mode and becomes xjustiz.xml in
                ' bProcilonExport mode; File.Copy does not overwrite, so an existing target aborts
                ' with False.
                If sDatei.ToLower.IndexOf("xjustice_xml") > 0 Then
                    Try
                        If Not bProcilonExport Then
                            File.Copy(sDatei, sPath & "Nachrichten\" & sUrkundennummer.Replace("/", "_") & "\" & Path.GetFileName(sDatei))
                        Else
                            File.Copy(sDatei, sPath & "xjustiz.xml")
                        End If

                    Catch ex As Exception
                        MessageBox.Show("Fehler beim kopieren der Datei: " & sDatei & Environment.NewLine & ex.Message, "EGVP Export", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        result = False
                        Return result
                    End Try
                Else
                    ' Every other entry is treated as an attachment and copied into attachments;
                    ' the first failing copy ends the export and leaves earlier copies behind.
                    Try
                        If Not bProcilonExport Then
                            File.Copy(sDatei, sPath & "Nachrichten\" & sUrkundennummer.Replace("/", "_") & "\attachments\" & Path.GetFileName(sDatei))
                        Else

                            File.Copy(sDatei, sPath & "attachments\" & Path.GetFileName(sDatei))
                        End If

                    Catch ex As Exception
                        MessageBox.Show("Fehler beim kopieren der Datei: " & sDatei & Environment.NewLine & ex.Message, "EGVP Export", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        result = False
                        Return result
                    End Try
                End If


            End If
        Next
        ' Assembles govello.txt as key=value lines, where the type depends on the mode, the id is
        ' sEmpfaengerGericht and key is always USER_ID.
        If Not bProcilonExport Then
            sAusgabe.Append("typ=HR-Beteiligter" & Environment.NewLine)
        Else
            sAusgabe.Append("typ=Allgemeine Nachricht" & Environment.NewLine)
        End If
        sAusgabe.Append("id=" & sEmpfaengerGericht & Environment.NewLine)
        sAusgabe.Append("key=USER_ID" & Environment.NewLine)
        sAusgabe.Append("betreff=" & sBetreff & Environment.NewLine)
        ' The nachricht entry names the message file. An Urkundennummer containing xjustice_xml is
        ' used verbatim, and an empty one falls back to the XML name found in bProcilonExport
        ' mode. Otherwise AB/7 becomes ab_7.xml.
        If sUrkundennummer.ToLower.IndexOf("xjustice_xml") >= 0 Then
            sAusgabe.Append("nachricht=" & sUrkundennummer & Environment.NewLine)
        Else
            If sUrkundennummer.Trim = "" Then
                sAusgabe.Append("nachricht=" & sGovelloXmlName & Environment.NewLine)
            Else
                sAusgabe.Append("nachricht=" & sUrkundennummer.Replace("/", "_") & ".xml" & Environment.NewLine)
            End If

        End If
        If Not bProcilonExport Then
            sAusgabe.Append("stylesheet=SELVOLIO_HR.xslt" & Environment.NewLine)
        Else
            sAusgabe.Append("stylesheet=Nachricht.xsl" & Environment.NewLine)
        End If
        ' The values 0, 1 and 2 map to o, f and q; any other value writes no signiveau line at
        ' all.
        Select Case lSignaturNiveau
            Case 0
                sAusgabe.Append("signiveau=o")
            Case 1
                sAusgabe.Append("signiveau=f")
            Case 2
                sAusgabe.Append("signiveau=q")
        End Select

        Try
            Dim objCreateClass As StreamWriter
            ' Normal mode writes into the per-number message folder; bProcilonExport mode writes
            ' into the working folder and adds a separator only when sPath lacks one.
            If Not bProcilonExport Then
                objCreateClass = New StreamWriter(sPath & "Nachrichten\" & sUrkundennummer.Replace("/", "_") & "\govello.txt", False, System.Text.Encoding.Default)
            Else
                If Not sPath.EndsWith("\") Then
                    objCreateClass = New StreamWriter(sPath & "\govello.txt", False, System.Text.Encoding.Default)
                Else
                    objCreateClass = New StreamWriter(sPath & "govello.txt", False, System.Text.Encoding.Default)
                End If
            End If
            ' WriteLine adds one more line break after the last line; the file uses the system
            ' default ANSI encoding and replaces any existing file.
            objCreateClass.WriteLine(sAusgabe.ToString)
            objCreateClass.Close()
        Catch ex As Exception
            MessageBox.Show("Fehler beim erstellen Datei: govello.txt" & Environment.NewLine & ex.Message, "EGVP Export", MessageBoxButtons.OK, MessageBoxIcon.Error)
            result = False
            Return result
        End Try


        Return True

    End Function

    ''' <summary>
    ''' Exports an existing message file, which must be named Nachricht.xml in any letter case; any
    ''' other name returns False with an error text before the disk is touched.
    ''' </summary>
    Public Function EgvpExport(messageFile As String, documents As EGVPDocuments, govelloId As String, subject As String, level As SignaturLevel, ByRef errorText As String) As Boolean Implements IErvVersand.EgvpExport
        _Logger.Debug($"EgvpExport({messageFile})")
        If (Not "Nachricht.xml".Equals(Path.GetFileName(messageFile), StringComparison.InvariantCultureIgnoreCase)) Then
            errorText = "Die Nachrichtendatei muss ""Nachricht.xml"" heißen!"
            _Logger.Error("Name der Nachrichtendatei ist falsch.")
            Return False
        End If

        Dim exportPath As String = _DestinationRootDir
        ' A missing root only triggers the frmMeldung notice. The export then continues, and
        ' Directory.CreateDirectory later creates the root along with the subfolder.
        If (Not Directory.Exists(exportPath)) Then
            _Logger.Warn($"Verzeichnis {exportPath} existiert noch nicht.")
            Using msgBox = New frmMeldung()
                msgBox.Pfad = exportPath
                msgBox.ShowDialog()
            End Using
        End If

        Dim dirName = Path.GetDirectoryName(messageFile)
        ' A message file already inside the root is exported in place: its folder becomes the
        ' export folder, and CopyFile skips the copy because source and target match. Otherwise an
        ' 18-digit name from the current time in yyyyMMddhhmmssffff form is appended to the root.
        If (dirName.StartsWith(exportPath, StringComparison.InvariantCultureIgnoreCase)) Then
            exportPath = dirName
        Else
            exportPath = exportPath & DateTime.Now.ToString("yyyyMMddhhmmssffff")
            _Logger.Debug($"Verwende {exportPath} als Exportverzeichnis.")
        End If
        If (Not CreateDirectory(exportPath, errorText)) Then
            Return False
        End If

        If (Not CopyFile(messageFile, exportPath, errorText)) Then
            Return False
        End If

        ' ISO-8859-1 is used here for the stylesheet and govello.txt, unlike the system default
        ' encoding of the legacy overload.
        Dim enc = System.Text.Encoding.GetEncoding("iso-8859-1")

        Dim filepath = Path.Combine(exportPath, "Nachricht.xsl")
        If (Not WriteFile(filepath, My.Resources.Resources.NachrichtXslOld, enc, errorText)) Then
            Return False
        End If


        Dim attachmentPath As String = Path.Combine(exportPath, "attachments")
        If (Not CopyAttachments(attachmentPath, documents, errorText)) Then
            Return False
        End If

        ' govello.txt is written last, after the message, stylesheet and attachments it refers to
        ' are in place.
        If (Not CreateGovelloFile(exportPath, govelloId, subject, level, errorText)) Then
            Return False
        End If

        _Logger.Debug("EgvpExport..done")
        Return True
    End Function

    ''' <summary>
    ''' Creates the attachments folder, even for an empty collection, and then copies each document
    ''' by FullName. The first failed copy returns False with errorText from CopyFile and leaves
    ''' earlier copies in place.
    ''' </summary>
    Private Function CopyAttachments(attachmentPath As String, documents As EGVPDocuments, ByRef errorText As String) As Boolean
        If (Not CreateDirectory(attachmentPath, errorText)) Then
            Return False
        End If

        For Each doc As clsEGVPDocument In documents
            If (Not CopyFile(doc.FullName, attachmentPath, errorText)) Then
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Builds the same key=value layout as the legacy export, but with fixed
    ''' nachricht=Nachricht.xml and stylesheet=Nachricht.xsl and no line break after signiveau.
    ''' </summary>
    Private Function CreateGovelloFile(exportPath As String, govelloId As String, subject As String, level As SignaturLevel, ByRef errorText As String) As Boolean
        ' errorText is reset here, so a value passed in by the caller does not survive a
        ' successful export.
        errorText = String.Empty

        Dim sb = New System.Text.StringBuilder()
        sb.Append("typ=Allgemeine Nachricht" & Environment.NewLine)
        sb.Append("id=" & govelloId & Environment.NewLine)
        sb.Append("key=USER_ID" & Environment.NewLine)
        sb.Append("betreff=" & subject & Environment.NewLine)
        sb.Append("nachricht=Nachricht.xml" & Environment.NewLine)
        sb.Append("stylesheet=Nachricht.xsl" & Environment.NewLine)
        ' Starts at o, so a SignaturLevel outside the three listed cases is also written as o.
        Dim signLevel As String = "o"
        Select Case level
            Case SignaturLevel.Fortgeschritten
                signLevel = "f"
            Case SignaturLevel.Qualifiziert
                signLevel = "q"
            Case SignaturLevel.KeineSignatur
                signLevel = "o"
        End Select
        sb.Append("signiveau=" + signLevel)
        Dim filepath = Path.Combine(exportPath, "govello.txt")
        Dim enc = System.Text.Encoding.GetEncoding("iso-8859-1")
        Return WriteFile(filepath, sb.ToString(), enc, errorText)
    End Function

    ''' <summary>
    ''' Exports a message generated by an IMessageCreator. The creator picks the folder under the
    ''' root and supplies the message text, stylesheet, encoding, recipient id, subject and
    ''' signature level.
    ''' </summary>
    Public Function EgvpExport(creator As IMessageCreator, documents As EGVPDocuments, ByRef errorText As String) As Boolean Implements IErvVersand.EgvpExport
        _Logger.Debug("EgvpExport..")
        Dim exportPath As String = _DestinationRootDir
        If (Not Directory.Exists(exportPath)) Then
            _Logger.Warn($"Verzeichnis {exportPath} existiert noch nicht.")
            Using msgBox = New frmMeldung()
                msgBox.Pfad = exportPath
                msgBox.ShowDialog()
            End Using
        End If

        exportPath = creator.GetDestinationPath(_DestinationRootDir)
        _Logger.Debug($"Verwende {exportPath} als Exportverzeichnis.")
        If (Not CreateDirectory(exportPath, errorText)) Then
            Return False
        End If

        Dim filepath = Path.Combine(exportPath, "Nachricht.xml")
        ' Message and stylesheet are both written in the creator's encoding and replace any files
        ' of the same name.
        If (Not WriteFile(filepath, creator.CreateMessage(), creator.Encoding, errorText)) Then
            Return False
        End If

        filepath = Path.Combine(exportPath, "Nachricht.xsl")
        If (Not WriteFile(filepath, creator.CreateStylesheet(), creator.Encoding, errorText)) Then
            Return False
        End If

        Dim attachmentPath As String = Path.Combine(exportPath, "attachments")
        If (Not CopyAttachments(attachmentPath, documents, errorText)) Then
            Return False
        End If

        ' The creator's Signaturniveau is translated to SignaturLevel before CreateGovelloFile
        ' turns it into o, f or q.
        If (Not CreateGovelloFile(exportPath, creator.Empfaengerkennung, creator.Betreff, MapSignaturlevel(creator.Signaturniveau), errorText)) Then
            Return False
        End If

        _Logger.Debug("EgvpExport..done")
        Return True
    End Function

    ''' <summary>
    ''' Translates Signaturniveau to SignaturLevel; Ohne and any unlisted value both become
    ''' KeineSignatur, which ends up as o in govello.txt.
    ''' </summary>
    Private Function MapSignaturlevel(level As Signaturniveau) As SignaturLevel
        Dim signaturlevel As SignaturLevel
        Select Case level
            Case Signaturniveau.Qualifiziert
                signaturlevel = SignaturLevel.Qualifiziert
            Case Signaturniveau.Fortgeschritten
                signaturlevel = SignaturLevel.Fortgeschritten
            Case Signaturniveau.Ohne
                signaturlevel = SignaturLevel.KeineSignatur
            Case Else
                signaturlevel = SignaturLevel.KeineSignatur
        End Select
        Return signaturlevel
    End Function

    ''' <summary>
    ''' Writes the content in the given encoding and replaces any existing file. I/O and security
    ''' errors return False with a German errorText; any other exception is logged and rethrown to
    ''' the caller.
    ''' </summary>
    Private Function WriteFile(filePath As String, content As String, encTable As System.Text.Encoding, ByRef errorText As String) As Boolean
        Try
            My.Computer.FileSystem.WriteAllText(filePath, content, False, encTable)
        Catch ioex As IOException
            errorText = "Die Datei wird von einem anderen Prozess verwendet, oder ein E/A-Fehler tritt auf."
            _Logger.Error("Fehler bei WriteFile", ioex)
            Return False
        Catch secEx As System.Security.SecurityException
            errorText = "Der Benutzer verfügt nicht über die erforderlichen Berechtigungen zum Anzeigen des Pfads."
            _Logger.Error("Fehler bei WriteFile", secEx)
            Return False
        Catch ex As Exception
            _Logger.Error("Fehler bei WriteFile", ex)
            Throw ex
        End Try
        Return True
    End Function

    ''' <summary>
    ''' An existing folder returns True without touching errorText. Directory.CreateDirectory also
    ''' creates missing parent folders, which is how the export root itself gets created. Known
    ''' failure types return False with errorText, and anything else is logged and rethrown.
    ''' </summary>
    Private Function CreateDirectory(dir As String, ByRef errorText As String) As Boolean
        If (Not Directory.Exists(dir)) Then
            Try
                Directory.CreateDirectory(dir)
                _Logger.Debug($"Verzeichnis {dir} erstellt.")
            Catch ioex As IOException
                errorText = $"Das übergeordnete Verzeichnis von {dir} ist schreibgeschützt."
                _Logger.Error("Fehler bei EgvpExport", ioex)
                Return False
            Catch unAuthEx As UnauthorizedAccessException
                errorText = $"Der Benutzer ist nicht zum Erstellen des Verzeichnisses {dir} berechtigt."
                _Logger.Error("Fehler bei EgvpExport", unAuthEx)
                Return False
            Catch secEx As System.Security.SecurityException
                errorText = "Dem Benutzer fehlen Berechtigungen in einer teilweise vertrauenswürdigen Situation."
                _Logger.Error("Fehler bei EgvpExport", secEx)
                Return False
            Catch ex As Exception
                _Logger.Error("Fehler bei EgvpExport", ex)
                Throw ex
            End Try
        End If
        Return True
    End Function

    ''' <summary>
    ''' Copies a file into destPath under its own name without overwriting. If the file already lies
    ''' in destPath, compared case-insensitively, nothing is copied and True is returned, so an
    ''' in-place export can reuse the message file.
    ''' </summary>
    Private Function CopyFile(filePath As String, destPath As String, ByRef errortext As String) As Boolean
        Dim srcPath As String = Path.GetDirectoryName(filePath)
        If (destPath.Equals(srcPath, StringComparison.InvariantCultureIgnoreCase)) Then
            Return True
        End If
        Try
            File.Copy(filePath, Path.Combine(destPath, Path.GetFileName(filePath)))
        Catch ioex As IOException
            errortext = "Der Benutzer verfügt nicht über ausreichende Berechtigungen für den Zugriff auf die Datei oder die Datei im Zielordner mit demselben Namen wird gegenwärtig verwendet ."
            _Logger.Error("Fehler bei CopyFile", ioex)
            Return False
        Catch unAuthEx As UnauthorizedAccessException
            errortext = "Der Benutzer verfügt nicht über die erforderliche Berechtigung."
            _Logger.Error("Fehler bei CopyFile", unAuthEx)
            Return False
        Catch secEx As System.Security.SecurityException
            errortext = "Dem Benutzer fehlen die erforderlichen Berechtigungen zum Anzeigen des Pfades"
            _Logger.Error("Fehler bei CopyFile", secEx)
            Return False
        Catch ex As Exception
            _Logger.Error("Fehler bei CopyFile", ex)
            Throw ex
        End Try
        Return True
    End Function

End Class
