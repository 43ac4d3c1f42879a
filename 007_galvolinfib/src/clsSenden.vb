' Sends documents as electronic letters and converts RTF or HTML files to PDF. SendeEBrief chooses
' one of two property classes based on a configuration value and fills in attachments, subject and
' text, each setter adding its own key prefix. clsEBriefHelper.WritePropertyFile then writes every
' interface property as key=value lines to a temporary file, and SendEBriefWithIni starts an
' external program with that file. Two shared flags choose which program runs: Postausgang, and
' bSignatur, which SendeEBrief only ever sets to True.
Imports System.IO
Public Class clsSenden
    Private RAMain As Global.galvolin.common.ramain.RARuntime = Global.galvolin.common.ramain.RARuntime.Instance

    Public Enum eSendFunctions As Integer
        EBrief = 0
        EMail = 1
    End Enum

    ''' <summary>
    ''' Gibt über eSendFunctions zurück ob die jeweilige Versandfunktion zur Verfügung steht
    ''' </summary>
    Public ReadOnly Property IsSendFunctionActive(ByVal eValue As eSendFunctions) As Boolean
        Get
            ' EBrief counts as active when the eEBrief bit is set in RARMXStatus, and EMail when
            ' that bit is clear. Any other value gives False.
            If eValue = eSendFunctions.EBrief Then
                Return (RAMain.RARMXStatus And Global.galvolin.common.ramain.clsRMXState.raEnumRMXStatus.eEBrief) = Global.galvolin.common.ramain.clsRMXState.raEnumRMXStatus.eEBrief
            ElseIf eValue = eSendFunctions.EMail Then
                Return (RAMain.RARMXStatus And Global.galvolin.common.ramain.clsRMXState.raEnumRMXStatus.eEBrief) = 0
            End If
            Return False
        End Get
    End Property
    Public Const EBRIEF_CAP As String = "ra e brief"

    Public gbAbruchWährendSenden As Boolean = False
    ''' <summary>
    ''' Forwards to a shared flag, so every instance sees the same value, and that value decides
    ''' which program SendEBriefWithIni starts.
    ''' </summary>
    Public Property Postausgang As Boolean
        Get
            Return clsEBriefHelper.bSofortPostausgang
        End Get
        Set(ByVal value As Boolean)
            clsEBriefHelper.bSofortPostausgang = value
        End Set
    End Property

    Public Function SendeEBrief(ByVal sAktennummer As String _
                              , ByVal sAdressnummer As String _
                              , ByVal sMail As String _
                              , ByVal sFile As String _
                              , ByVal sBetreff As String _
                              , ByVal sText As String _
                              , Optional ByVal bRtf As Boolean = False _
                              , Optional ByVal bWarten As Boolean = False _
                              , Optional ByVal bkeinBetreffwechsel As Boolean = False _
                              , Optional ByVal sfile1 As String = "" _
                              , Optional ByVal bSignatur As Boolean = False) As Boolean

        ' Errors inside the Try are shown in a message box instead of being thrown, and the
        ' function returns True either way.
        Application.UseWaitCursor = True
        Dim oEbrief As IEBriefProperties
        Dim c As String = String.Empty

        ' Text after "|" becomes the signature subfolder name, e.g. "123/10|abc" gives case
        ' "123/10" and subfolder "abc".
        If sAktennummer.Contains("|") Then
            c = sAktennummer.Substring(sAktennummer.IndexOf("|") + 1)
            sAktennummer = sAktennummer.Substring(0, sAktennummer.IndexOf("|"))
        End If

        Try

            'Aufräummen
            For Each File As String In My.Computer.FileSystem.GetFiles(RAMain.RATempPath,
                                                                           FileIO.SearchOption.SearchTopLevelOnly,
                                                                           "fibu_raebriefproxy*.txt")
                IO.File.Delete(File)
            Next

            'eBriefversand mit ra e Brief
            Dim s As String = Date.Now.ToString("yyyyMMddHHmmss")

            ' When setting 649 contains "R", the EBriefProperties keys are used without extended
            ' lines, so sMail and bSignatur have no effect. Otherwise recipient, folder,
            ' reference, pool and user lines are added.
            If RAMain.RADat(649).Contains("R") Then
                oEbrief = New EBriefProperties
            Else
                oEbrief = New EBrief2Properties
                Dim l As New List(Of String)
                l.Add(String.Concat("to=<", sMail, ">"))
                If bSignatur Then
                    l.Add("FolderKey=Signature")
                    l.Add(String.Concat("SubfolderName=", c))
                    ' This shared flag makes SendEBriefWithIni start the other program, also for
                    ' later sends.
                    clsEBriefHelper.bSignatur = True
                Else
                    l.Add("FolderKey=Outbox")
                End If

                l.Add(String.Concat("{FromReference}=", sAktennummer))
                ' The pool name is the pool path with the data path and its backslash removed,
                ' e.g. data "D:\dat" and pool "D:\dat\p1" give "p1".
                l.Add(String.Concat("{RMPoolName}=", RAMain.RAPlatz.sPoolPath.Replace(String.Concat(RAMain.RAPlatz.sDatPath, "\"), String.Empty)))
                l.Add(String.Concat("{RMUserNumber}=", CStr(RAMain.RABenutzer.lNummer)))
                If sText.StartsWith("<html") Then l.Add("BodyHTML=" & sText.Replace(vbCrLf, "##BR##").Replace(vbLf, ""))

                oEbrief.ExtendedProperties = l
            End If
            Dim aAttachments As New List(Of String)

            If sFile.Length > 0 Then
                aAttachments.Add(sFile)
            End If

            If sfile1.Length > 0 Then
                aAttachments.Add(sfile1)
            End If

            ' The Attachments setter prefixes the entries of this list in place.
            oEbrief.Attachments = aAttachments

            oEbrief.Subject = sBetreff

            If Not sText.StartsWith("<html") Then
                oEbrief.EBriefText = sText
            End If

            Dim iniFile = Path.Combine(RAMain.RATempPath, String.Concat("fibu_raebriefproxy", s, ".txt"))

            ' The file must be complete before the program starts. Process.Start does not wait,
            ' and the file is removed only by the cleanup at the next send.
            clsEBriefHelper.WritePropertyFile(iniFile, oEbrief)

            clsEBriefHelper.SendEBriefWithIni(iniFile)

        Catch ex As Exception
            MessageBox.Show(String.Concat("Fehler beim Versenden des ra e briefs!", Environment.NewLine, Environment.NewLine, ex.Message), "Funktion eBrief senden", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Application.UseWaitCursor = False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Only .rtf or .htm sources with a .pdf target are accepted, e.g. "a.html" is rejected because
    ''' it does not end in ".htm". The result is True when ConvertRTFToPDF returns a non-empty
    ''' string.
    ''' </summary>
    Public Function ConvertFile(sFromFile As String, sToFile As String, bDeleteFromFile As Boolean) As Boolean

        Dim oConvert As New Global.galvolin.common.out.FileConversion

        Dim s As String = String.Empty


        If (sFromFile.EndsWith(".rtf", StringComparison.OrdinalIgnoreCase) Or sFromFile.EndsWith(".htm", StringComparison.OrdinalIgnoreCase)) And sToFile.EndsWith(".pdf", StringComparison.OrdinalIgnoreCase) Then

            ' ToFile muss wirklich weg
            If IO.File.Exists(sToFile) Then IO.File.Delete(sToFile)

            s = oConvert.ConvertRTFToPDF(sFromFile, sToFile)

            ' The source is deleted whenever requested, whether or not the conversion returned a
            ' result.
            If bDeleteFromFile = True Then
                IO.File.Delete(sFromFile)
            End If
        Else
            ' The message shows only the file names after the last backslash.
            Throw New Exception(String.Concat({"Dateikonvertierung Typ nicht unterstützt",
                                               Environment.NewLine,
                                               sFromFile.Substring(sFromFile.LastIndexOf("\") + 1),
                                               " -> ",
                                               sToFile.Substring(sToFile.LastIndexOf("\") + 1)}))
        End If

        Return s.Length > 0
    End Function

End Class

Friend Class clsEBriefHelper


    ''' <summary>
    ''' Deleting the file first means append mode starts with an empty file. Encoding.Default is the
    ''' system's default encoding. Each interface property found by reflection is written in the
    ''' order GetProperties returns: lists and arrays give one line per entry, other values one line
    ''' if non-empty, and Nothing is skipped.
    ''' </summary>
    Public Shared Sub WritePropertyFile(iniFile As String, eBriefProperties As IEBriefProperties)
        If IO.File.Exists(iniFile) Then
            IO.File.Delete(iniFile)
        End If
        Using streamWriter As New IO.StreamWriter(iniFile, True, System.Text.Encoding.Default)
            For Each p In GetType(IEBriefProperties).GetProperties()
                Dim propertyValue = GetPropertyValue(p.Name, eBriefProperties)
                If propertyValue IsNot Nothing Then
                    If TypeOf propertyValue Is Array Then
                        For Each v In DirectCast(propertyValue, Array)
                            streamWriter.WriteLine(v.ToString())
                        Next
                    ElseIf TypeOf propertyValue Is List(Of String) Then
                        For Each v In DirectCast(propertyValue, List(Of String))
                            streamWriter.WriteLine(v.ToString)
                        Next
                    Else
                        ' A value containing a line break, such as EBrief2Properties.EBriefText,
                        ' produces more than one line in the file.
                        If Not String.IsNullOrEmpty(propertyValue.ToString()) Then
                            streamWriter.WriteLine(propertyValue.ToString())
                        End If
                    End If
                End If
            Next
        End Using
    End Sub

    Public Shared Property bSofortPostausgang As Boolean
    Public Shared Property bSignatur As Boolean

    Public Shared Sub SendEBriefWithIni(iniFile As String)
        ' The program is looked up in the configured .NET program directory.
        Dim path = Global.galvolin.common.ramain.RARuntime.Instance.RAAddBackSlash(Global.galvolin.common.ramain.RARuntime.Instance.RAPlatz.sNETProgramDir) & "talrevik.business.apostfach.exe"

        ' If either shared flag is set, the other program is chosen by replacing part of the file
        ' name, and it gets the quoted file path alone. Otherwise the path is prefixed with
        ' "/ebrief:".
        If bSofortPostausgang Or bSignatur Then
            path = path.Replace("talrevik.business.apostfach", "talrevik.central.mail.emessagecreator")
            Process.Start(path, Chr(34) & iniFile & Chr(34))
        Else
            Process.Start(path, "/ebrief:" & Chr(34) & iniFile & Chr(34))
        End If

    End Sub

    ''' <summary>
    ''' Reads the named property by reflection over the interface type. A name the interface does
    ''' not declare makes InvokeMember throw.
    ''' </summary>
    Private Shared Function GetPropertyValue(pName As String, eBriefProperties As IEBriefProperties) As Object
        Return GetType(IEBriefProperties).InvokeMember(pName, System.Reflection.BindingFlags.GetProperty, Nothing, eBriefProperties, Nothing)
    End Function
End Class

''' <summary>
''' Each setter stores its value already prefixed with the key expected by the receiving program,
''' e.g. subject "Hallo" is stored as "{_Subject}=Hallo". The getters return the prefixed text.
''' </summary>
Friend Class EBrief2Properties
    Implements IEBriefProperties

    Dim _AddAttachment As New List(Of String)
    Dim _sSubject As String = String.Empty
    Dim _sEBriefText As String = String.Empty
    Dim _BodyHtml As String = String.Empty

    Public Property Attachments As List(Of String) Implements IEBriefProperties.Attachments
        Get
            Return _AddAttachment
        End Get
        Set(value As List(Of String))
            ' Prefixes the caller's list in place, so assigning the same list again would prefix
            ' each entry twice.
            For i As Integer = 0 To value.Count - 1
                value(i) = "Attachment=" & value(i)
            Next
            _AddAttachment = value
        End Set
    End Property

    Public Property Subject As String Implements IEBriefProperties.Subject
        Get
            Return _sSubject
        End Get
        Set(value As String)
            _sSubject = "{_Subject}=" & value
        End Set
    End Property

    Public Property EBriefText As String Implements IEBriefProperties.EBriefText
        Get
            Return _sEBriefText
        End Get
        Set(value As String)
            ' Produces two lines, e.g. "a" CRLF "b" becomes "BodyText=a##BR##b", a line break,
            ' then "UI-$USERTEXT=a##BR##b".
            _sEBriefText = "BodyText=" & value.Replace(Environment.NewLine, "##BR##") & Environment.NewLine &
                            "UI-$USERTEXT=" & value.Replace(Environment.NewLine, "##BR##")
        End Set
    End Property

    Public Property BodyHtml As String
        Get
            Return _BodyHtml
        End Get
        Set(value As String)
            _BodyHtml = "BodyHTML=" & value.Replace(Environment.NewLine, "##BR##")
        End Set
    End Property

    ''' <summary>
    ''' Stays Nothing until assigned, and WritePropertyFile skips it in that case.
    ''' </summary>
    Public Property ExtendedProperties As List(Of String) Implements IEBriefProperties.ExtendedProperties
End Class

''' <summary>
''' Uses the keys AddAttachment=, sBetreff= and sEBriefText=, with the text on a single line.
''' SendeEBrief never assigns ExtendedProperties for this class, so no extended lines are written.
''' </summary>
Friend Class EBriefProperties
    Implements IEBriefProperties

    Dim _AddAttachment As New List(Of String)
    Dim _sSubject As String = String.Empty
    Dim _sEBriefText As String = String.Empty

    Public Property Attachments As List(Of String) Implements IEBriefProperties.Attachments
        Get
            Return _AddAttachment
        End Get
        Set(value As List(Of String))
            For i As Integer = 0 To value.Count - 1
                value(i) = "AddAttachment=" & value(i)
            Next
            _AddAttachment = value
        End Set
    End Property

    Public Property Subject As String Implements IEBriefProperties.Subject
        Get
            Return _sSubject
        End Get
        Set(value As String)
            _sSubject = "sBetreff=" & value
        End Set
    End Property

    Public Property EBriefText As String Implements IEBriefProperties.EBriefText
        Get
            Return _sEBriefText
        End Get
        Set(value As String)
            _sEBriefText = "sEBriefText=" & value.Replace(Environment.NewLine, "##BR##")
        End Set
    End Property

    Public Property ExtendedProperties As List(Of String) Implements IEBriefProperties.ExtendedProperties
End Class
