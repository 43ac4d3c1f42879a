' Hands documents to outbound channels: a mailer process that reads a key=value text file, mail
' and e-letter components reached through reflection, and a document-management store that is also
' reached through reflection. Callers set the module-level properties first (dialog handle,
' address number, encryption settings, DKS key, BK file, calling program, wait flag), because
' SendToGO, SendAsEMail and Save2WebAkte read them instead of taking them as parameters. Several
' files travel as one string separated by "|", and each send method splits that string itself.
' External assemblies are loaded by file path in LoadAssembly, and their types and members are
' looked up by name at run time, so a renamed member there skips or breaks the matching step here.
' The send methods show the exceptions they catch in an error dialog instead of rethrowing them.
Imports System.IO
Imports System.Text
Imports Selvolio.Data.Lxb
Imports galvolin.common.ramain
Imports galvolin.fib.ui.GoApp
Imports galvolin.stm

Module modCommon

  ''' <summary>
  ''' Passed as the password argument of the user-info service call in CreateGoAppPasswordRA.
  ''' </summary>
  Private Const DEFAULT_PW As String = "<SERVICE_PASSWORD>"

  ''' <summary>
  ''' Cache for the document-manager assembly, filled on first use by DocumentManagerAssembly. If
  ''' loading fails it stays Nothing, so the next access tries the load again.
  ''' </summary>
  Private _DocumentManagerAssembly As Reflection.Assembly = Nothing

  Private _SliderTitle As String = "E-Mandantenpost"

  Public Property SliderTitle As String
    Get
      ' The getter is one-shot: it returns the current title and puts the default back. For
      ' example, after setting "X", the first read gives "X" and the second gives
      ' "E-Mandantenpost". Each message box below reads it once, so a caller's title applies to
      ' one message only.
      Dim title As String = _SliderTitle
      _SliderTitle = "E-Mandantenpost"
      Return title
    End Get
    Set(value As String)
      _SliderTitle = value
    End Set
  End Property

  ''' <summary>
  ''' Passed as the owner window to Logon of the mail and e-letter components.
  ''' </summary>
  Public Property DialogHandle As IntPtr = IntPtr.Zero
  ''' <summary>
  ''' Used only in the e-letter branch, and only when greater than zero, to add the address number
  ''' to the extended proxy arguments.
  ''' </summary>
  Public Property AddressNumber As Integer = 0
  ''' <summary>
  ''' When not empty, the e-letter branch writes this text to a temp file and starts the external
  ''' creator executable instead of using the reflected component.
  ''' </summary>
  Public Property EmessageConfigs As String = String.Empty
  ''' <summary>
  ''' When True, the e-letter component gets a marker file path, and SendAsEMail blocks until that
  ''' file appears.
  ''' </summary>
  Public Property WaitUntilSend As Boolean = False
  ''' <summary>
  ''' "|"-separated in Save2WebAkte: one entry per attachment when the counts match, otherwise the
  ''' whole string goes to every document.
  ''' </summary>
  Public Property DKSKey As String = String.Empty
  Public Property RubrikKey As String = String.Empty
  ''' <summary>
  ''' Compared case-insensitively with "32akto" and "32zv" to add the "S" attachment prefix in the
  ''' e-letter branch.
  ''' </summary>
  Public Property CallingProgram As String = String.Empty
  ''' <summary>
  ''' Added to the extended proxy arguments as a "UI-BKFile=" line when not empty.
  ''' </summary>
  Public Property BKFile As String = String.Empty

  ''' <summary>
  ''' Any value above zero makes the outlook branch encrypt attachments. Only 1 and 2 pick a
  ''' password in EncryptMailAttachment; any other positive value encrypts with an empty password.
  ''' </summary>
  Public Property EncryptionType As Integer = 0 '0 = no, 1 = default, 2 = with password
  ''' <summary>
  ''' Read only when EncryptionType is 2.
  ''' </summary>
  Public Property EncryptionPassword As String = String.Empty


  ''' <summary>
  ''' The checked state is kept in the button's Tag as an image name. Tag must not be Nothing,
  ''' because ToString is called on it.
  ''' </summary>
  Public Function IsChecked(ByVal btn As System.Windows.Controls.Button) As Boolean

    Return btn.Tag.ToString.EndsWith("navigate_check.png")

  End Function

  Public Sub SetChecked(ByVal btn As System.Windows.Controls.Button)

    ' Turns an unchecked image name into the checked one, for example "navigate_uncheck.png"
    ' becomes "navigate_check.png", which IsChecked then accepts. A tag that is already checked
    ' has no "uncheck" and stays the same.
    btn.Tag = btn.Tag.ToString.Replace("uncheck", "check")

  End Sub

  ''' <summary>
  ''' Packs every file of a "|"-separated list into one archive in the RA temp folder. Each file is
  ''' an archivable document dated with its last write time and described by its file name.
  ''' </summary>
  Public Function ConvertToLxb(ByVal filenames As String) As String

    Dim mailArchive As New LxbDocumentArchive()
    ' The reference number is also the file name. At 14:05:09 it is "goMdtApp140509", so two calls
    ' in the same second aim at the same archive file.
    mailArchive.ReferenceNumber = "goMdtApp" & Now.ToString("HHmmss")

    For Each filepath As String In filenames.Split("|"c)
      Dim fileinfo As New FileInfo(filepath)
      mailArchive.Documents.Add(New LxbDocument(LxbDocumentType.Archivable, fileinfo) With {.FileDate = fileinfo.LastWriteTime, .Description = Path.GetFileName(filepath)})
    Next

    Dim lxbfile As String = Path.Combine(RARuntime.Instance.RATempPath, mailArchive.ReferenceNumber & ".lxb")
    mailArchive.Save(lxbfile, False)

    ' The returned path is read from the archive's Source after saving, not taken from lxbfile.
    Return mailArchive.Source.FullName

  End Function

  ''' <summary>
  ''' Returns the same path when encryption reports success. It returns an empty string when the
  ''' path is empty or encryption returns False, so callers can test the length of the result.
  ''' </summary>
  Public Function EncryptLxbFile(ByVal lxbfile As String, ByVal password As String) As String

    ' The key is derived from the password before the path is checked, so it is derived even when
    ' nothing gets encrypted.
    Dim newpw As String = talrevik.business.datenexport.crypt.PasswordHelper.GetNewKey(password)
    If lxbfile.Length > 0 Then
      If Selvolio.RaBox.Control.RaBoxIoC.EncryptLxbArchive(lxbfile, newpw) Then
        Return lxbfile
      End If
    End If
    Return String.Empty

  End Function

  ''' <summary>
  ''' Builds "&lt;customer number with / turned into -&gt;_&lt;rmoNumber&gt;_&lt;BENUTZERNAME&gt;".
  ''' For example, "12/34", "5" and user name "abc" give "12-34_5_abc". It returns an empty string
  ''' when the service call fails, returns nothing, or has no such element.
  ''' </summary>
  Public Function CreateGoAppPasswordRA(ByVal rmoNumber As String, ByVal rmoKdNr As String) As String

    Dim pw As String = String.Empty
    Dim userInfos As String = String.Empty

    ' A failing service call is swallowed, so userInfos stays empty and the method returns an
    ' empty string.
    Try
      'User-Infos abholen 
      userInfos = talrevik.central.net.selvolio.abo_funcs.abo_funcs_ClientFactory.CreateClient().LeseNutzerInfosMitKdNr(rmoNumber, DEFAULT_PW, rmoKdNr)
    Catch
    End Try

    Try
      If Not String.IsNullOrEmpty(userInfos) Then
        ' Takes the first BENUTZERNAME element at any depth. A parse error is swallowed by the
        ' enclosing Catch and leaves pw empty.
        Dim userDetailsXmlElement = System.Xml.Linq.XDocument.Parse(userInfos).Descendants("BENUTZERNAME").FirstOrDefault()
        If userDetailsXmlElement IsNot Nothing Then
          pw = userDetailsXmlElement.Value
        End If
      End If
    Catch
    End Try

    If pw.Length > 0 Then
      Return rmoKdNr.Replace("/"c, "-"c) & "_" & rmoNumber & "_" & pw
    End If
    Return String.Empty

  End Function

  ''' <summary>
  ''' Loads the case file with the loadall read mode and returns its short description. The result
  ''' is empty when the number is empty, the case file is not found, or it has no description.
  ''' </summary>
  Public Function getCaseFileShortDescription(ByVal casefilenumber As String) As String

    Dim description As String = String.Empty
    If casefilenumber.Length > 0 Then
      Dim ob As New galvolin.stm.clsAktenroutinen
      Dim akte As clsAkte = ob.getakte_net(casefilenumber, clsAktenroutinen.raEnumlleseart.loadall, False)
      If (akte IsNot Nothing) AndAlso (Not String.IsNullOrEmpty(akte.sAktenkurzbezeichnung)) Then
        description = akte.sAktenkurzbezeichnung
      End If
    End If
    Return description

  End Function

#Region "GO App"
  ''' <summary>
  ''' Writes a key=value export file to sDatPath\go\exp, copies the attachments to a sibling tmp
  ''' folder, then runs the mailer executable on that file and waits for it. Returns True only when
  ''' the process exits with code 0. idx counts the stages reached, so the error dialog title shows
  ''' where a failure happened.
  ''' </summary>
  Public Function SendToGO(ByVal file As String, ByVal account As GoAccount, ByVal subject As String, ByVal casefilenumber As String, ByVal shortdescription As String) As Boolean

    Dim result As Boolean = False
    Dim idx As Integer = 0

    'subject in GO App voranstellen
    subject = "!" & subject

    Try
      Dim importpath As String = Path.Combine(RARuntime.Instance.RAPlatz.sDatPath, "go\exp")
      ' Cuts the import path after its last backslash and adds "tmp". For example, "D:\dat\go\exp"
      ' gives "D:\dat\go\tmp".
      Dim temppath As String = importpath.Substring(0, importpath.LastIndexOf("\") + 1) & "tmp"
      Dim filename As String = account.EMail & "~" & "!Go " & If(casefilenumber.Length > 0, casefilenumber.Replace("/", "-") & " " & shortdescription, "diverse Akten") & ".txt"
      ' Splitting on the invalid file-name characters and joining with "_" replaces each such
      ' character with an underscore, for example ":" becomes "_".
      filename = String.Join("_", filename.Split(Path.GetInvalidFileNameChars()))

      idx += 1
      'Verzeichnisse anlegen, falls nicht vorhanden
      If Not Directory.Exists(importpath) Then
        Directory.CreateDirectory(importpath)
      End If

      If Not Directory.Exists(temppath) Then
        Directory.CreateDirectory(temppath)
      End If

      idx += 1
      'Export-File erstellen
      Dim export As New Text.StringBuilder
      export.AppendLine(String.Format("To={0}", account.EMail))
      ' KonzernAdmin writes K, GO_ADD writes D and GO_Connect writes M. Any other account type
      ' writes no Typ line.
      Select Case account.Account
        Case GoAccount.AccountType.KonzernAdmin
          export.AppendLine(String.Format("Typ={0}", "K"))
        Case GoAccount.AccountType.GO_ADD
          export.AppendLine(String.Format("Typ={0}", "D"))
        Case GoAccount.AccountType.GO_Connect
          export.AppendLine(String.Format("Typ={0}", "M"))
      End Select

      idx += 1
      export.AppendLine(String.Format("Subject={0}", subject))

      idx += 1
      'Devices
      If account.SelectedDevice = 1 AndAlso account.Device1 IsNot Nothing Then
        export.AppendLine(String.Format("DeviceID1={0}", account.Device1.Id))
        export.AppendLine(String.Format("DeviceName1={0}", account.Device1.Name))
      ElseIf account.SelectedDevice = 2 AndAlso account.Device2 IsNot Nothing Then
        export.AppendLine(String.Format("DeviceID1={0}", account.Device2.Id))
        export.AppendLine(String.Format("DeviceName1={0}", account.Device2.Name))
      Else
        'Devices Default
        If account.Device1 IsNot Nothing Then
          export.AppendLine(String.Format("DeviceID1={0}", account.Device1.Id))
          export.AppendLine(String.Format("DeviceName1={0}", account.Device1.Name))
        End If

        If account.Device2 IsNot Nothing Then
          export.AppendLine(String.Format("DeviceID2={0}", account.Device2.Id))
          export.AppendLine(String.Format("DeviceName2={0}", account.Device2.Name))
        End If
      End If

      idx += 1
      'Attachments
      If file.Contains("|") Then
        Dim filecount As Integer = 1
        For Each fname As String In file.Split("|"c)
          IO.File.Copy(fname, Path.Combine(temppath, Path.GetFileName(fname)), True)
          export.AppendLine(String.Format("File{0}={1}", filecount.ToString, Path.Combine(temppath, Path.GetFileName(fname))))
          filecount += 1
        Next
      ElseIf file.Length > 0 Then
        IO.File.Copy(file, Path.Combine(temppath, Path.GetFileName(file)), True)
        export.AppendLine(String.Format("File{0}={1}", 1.ToString, Path.Combine(temppath, Path.GetFileName(file))))
      End If

      idx += 1
      'Passwort
      Dim kdnr As String = GoApp.RaMainExtensions.GetKundennummer(RARuntime.Instance)
      ' An empty password still writes an "EPW=" line with no value.
      If String.IsNullOrEmpty(account.Password) Then
        export.AppendLine(String.Format("EPW={0}", String.Empty))
      Else
        Using sourceStream As New MemoryStream(Encoding.Default.GetBytes(account.Password))
          Using targetStream As New MemoryStream()
            Dim innerEx As New Exception
            ' The password bytes use Encoding.Default and the cipher bytes are stored as Base64.
            ' If DESyncEncrypt returns False, no EPW line is written at all.
            If GoApp.RMDESyncCryptor.DESyncEncrypt(sourceStream, targetStream, kdnr & kdnr, innerEx) Then
              targetStream.Position = 0
              Dim pw As String = Convert.ToBase64String(targetStream.ToArray)
              export.AppendLine(String.Format("EPW={0}", pw))
            End If
          End Using
        End Using
      End If

      idx += 1
      'Export-File speichern
      Dim exportfile As String = Path.Combine(importpath, filename)
      ' Written with Encoding.Default, the same encoding used for the password bytes.
      IO.File.WriteAllText(exportfile, export.ToString, Encoding.Default)

      'GoMailer starten (Name der Export-Datei als Parameter übergeben)
      Dim sourceproc As Process = Process.Start(New ProcessStartInfo(Path.Combine(RARuntime.Instance.RAPlatz.sNETProgramDir, "selvolio.gomailer.exe"), Chr(34) & exportfile & Chr(34)) With {.WindowStyle = ProcessWindowStyle.Hidden})
      sourceproc.WaitForExit()
      result = If(sourceproc.ExitCode = 0, True, False)

    Catch ex As Exception
      ' The stage counter in the title tells which step threw, for example 6 during attachment
      ' copying.
      Selvolio.Central.Ui.Dialogs.ErrorDialog.Show("Export per Go App (" & idx & ")", ex, "E-Versand")
    End Try

    Return result

  End Function
#End Region

#Region "E-Mail"
  ''' <summary>
  ''' Runs two independent branches, the mail client first and then the e-letter, so one call can do
  ''' both. Results are reported through message boxes, not through a return value.
  ''' </summary>
  Public Sub SendAsEMail(ByVal casefilenumber As String, ByVal recipient As String, ByVal subject As String, ByVal body As String, ByVal attachment As String, ByVal outlook As Boolean, ByVal eletter As Boolean, ByVal eletterDecrypted As Boolean)

    ' LoadAssembly returns Nothing on failure. The first GetType call then throws inside each
    ' branch's Try and is reported there.
    Dim assembly As Reflection.Assembly = LoadAssembly("talrevik.central.generic.output.dll")
    ' Fixed marker path that the e-letter component creates when it has finished sending. It is
    ' used only when WaitUntilSend is set.
    Dim waitingFile As String = Path.Combine(RARuntime.Instance.RATempPath, "finishedfile.dat")

    If outlook Then
      'der Aufruf des RAEMail ist generisch
      If EncryptionType > 0 Then
        ' Replaces the attachment list with encrypted copies. Files that do not exist drop out of
        ' the list.
        attachment = EncryptMailAttachment(recipient, attachment)
      End If

      Try
        Dim classEMail = assembly.GetType("galvolin.common.out.EMail")
        ' The nested enum is looked up by its reflection name, with "+" between the outer and
        ' inner type. If it, its AUTO_DETECT member or the matching constructor is missing, the
        ' branch does nothing and shows no message.
        Dim nestedMAIL_KOMPONENTE = assembly.GetType("galvolin.common.out.EMail+MAIL_KOMPONENTE")
        Dim fields As System.Reflection.FieldInfo() = nestedMAIL_KOMPONENTE.GetFields()
        Dim propAutoDetect As System.Reflection.FieldInfo = fields.Where(Function(x) (x.Name.Equals("AUTO_DETECT"))).FirstOrDefault()

        If propAutoDetect IsNot Nothing Then
          Dim constructorBadge As System.Reflection.ConstructorInfo = classEMail.GetConstructor(New Type() {nestedMAIL_KOMPONENTE})

          If constructorBadge IsNot Nothing Then
            Dim eMailClass As Object
            ' AUTO_DETECT is a static enum field, so the argument to GetValue is ignored and the
            ' enum value itself reaches the constructor.
            eMailClass = constructorBadge.Invoke(New Object() {propAutoDetect.GetValue(nestedMAIL_KOMPONENTE)})

            ' Only existing, non-empty entries are attached. Missing files are skipped without a
            ' message.
            If attachment.Contains("|") Then
              For Each attachmentFile As String In attachment.Split("|"c)
                If attachmentFile.Length > 0 AndAlso File.Exists(attachmentFile) Then
                  classEMail.GetMethod("AddAttachment").Invoke(eMailClass, New Object() {String.Empty + attachmentFile})
                End If
              Next
            ElseIf attachment.Length > 0 AndAlso File.Exists(attachment) Then
              classEMail.GetMethod("AddAttachment").Invoke(eMailClass, New Object() {String.Empty + attachment})
            End If

            ' Recipient, send and logoff happen only when Logon returns True. A False result ends
            ' the branch without any message.
            If CBool(classEMail.GetMethod("Logon").Invoke(eMailClass, New Object() {_DialogHandle, String.Empty, String.Empty})) Then
              classEMail.GetMethod("AddRecipientTo").Invoke(eMailClass, New Object() {recipient})
              classEMail.GetMethod("SendMailPopup").Invoke(eMailClass, New Object() {subject, body})
              classEMail.GetMethod("Logoff").Invoke(eMailClass, Nothing)
              ' The extra line saying a record is printed appears only when RADat(670) does not
              ' contain "K".
              If Not RARuntime.Instance.RADat(670).Contains("K") Then
                RARuntime.Instance.RAMsgBoxEx("Dokument wurde an das Mailsystem überstellt!" & vbCrLf & "Aktenretent wird gedruckt!", SliderTitle, MessageBoxButtons.OK)
              Else
                RARuntime.Instance.RAMsgBoxEx("Dokument wurde an das Mailsystem überstellt!", SliderTitle, MessageBoxButtons.OK)
              End If
            End If
          End If
        End If
      Catch ex As Exception
        ' Searches the full text of the exception because Invoke wraps the component's exception
        ' in a TargetInvocationException. A type check on ex itself would therefore never match.
        If ex.ToString.IndexOf("NoEMailClientAvailableException", StringComparison.OrdinalIgnoreCase) >= 0 Then
          RARuntime.Instance.RAMsgBoxEx("Die E-Mail konnte nicht generiert werden. Bitte prüfen Sie die Einrichtung des Mail-Clients.", "Achtung", MessageBoxIcon.Exclamation, MessageBoxButtons.OK)
        Else
          Selvolio.Central.Ui.Dialogs.ErrorDialog.Show("Export per E-Mail", ex, "E-Versandweg Mandant")
        End If
      End Try
    End If

    If eletter Or eletterDecrypted Then
      Try
        'aus talrevik.central.rmo konfiguriert? => EMessageCreator
        If EmessageConfigs.Length > 0 Then
          ' The "hh" format uses a 12-hour clock.
          Dim confAddressData As String = RARuntime.Instance.RATempPath & "aktenkonto" & DateTime.Now.ToString("hhmmss") & ".tmp"
          File.WriteAllText(confAddressData, EmessageConfigs, System.Text.Encoding.Default)
          ' The creator process is not waited for, and the success message appears straight after
          ' it starts.
          Process.Start(New ProcessStartInfo(Path.Combine(RARuntime.Instance.RAPlatz.sNETProgramDir, "talrevik.central.mail.emessagecreator.exe"), confAddressData) With {.WindowStyle = ProcessWindowStyle.Hidden})
          If Not RARuntime.Instance.RADat(670).Contains("K") Then
            RARuntime.Instance.RAMsgBoxEx("Dokument wurde als E-Brief in den Signaturordner des A-Postfaches gespeichert." & vbCrLf & "Aktenretent wird gedruckt!", SliderTitle, MessageBoxButtons.OK)
          Else
            RARuntime.Instance.RAMsgBoxEx("Dokument wurde als E-Brief in den Signaturordner des A-Postfaches gespeichert.", SliderTitle, MessageBoxButtons.OK)
          End If
        Else
          Dim eBrief = assembly.GetType("galvolin.common.out.RAEBrief")
          Dim eBriefClass As Object = Activator.CreateInstance(eBrief)
          Dim setAddressPropertySet As Boolean = False

          ' Walks every public method of the e-letter type and calls the recognised setters by
          ' name. Each case runs once per method the type exposes, and its result depends on body
          ' as changed by the cases already run.
          For Each eBriefClassMethod As Reflection.MethodInfo In eBrief.GetMethods
            Select Case eBriefClassMethod.Name
              Case "set_sExtendedProxyArgs"
                Dim extendedProxyArgs As String = String.Empty
                If _AddressNumber > 0 Then
                  If recipient.Contains("@") Then
                    extendedProxyArgs = "UI-RCPInfo=EMail=" & recipient & "##|##RMAddressNumber=" & _AddressNumber.ToString
                    setAddressPropertySet = True
                  Else
                    extendedProxyArgs = "UI-RCPInfo=RMAddressNumber=" & _AddressNumber.ToString
                  End If
                End If
                If _BKFile.Length > 0 Then
                  ' Each further proxy argument goes on its own line, joined with vbCrLf.
                  extendedProxyArgs = extendedProxyArgs & If(extendedProxyArgs.Length > 0, vbCrLf, String.Empty) & "UI-BKFile=" & _BKFile
                End If
                If body.StartsWith("<html", StringComparison.OrdinalIgnoreCase) Then
                  ' An HTML body travels inside the proxy arguments, and body is cleared so that
                  ' SendMailPopup sends no text of its own.
                  extendedProxyArgs = extendedProxyArgs & If(extendedProxyArgs.Length > 0, vbCrLf, String.Empty) & "UI-$USERTEXT=" & body
                  body = String.Empty
                ElseIf System.Text.RegularExpressions.Regex.IsMatch(body.ToLower, "^(?:[\w]\:|\\)(\\[a-z_\-\s0-9\.]+)+\.(htm|html)$") Then
                  extendedProxyArgs = extendedProxyArgs & If(extendedProxyArgs.Length > 0, vbCrLf, String.Empty) & "BodyHTMLFile=" & body
                  body = String.Empty
                End If
                eBriefClassMethod.Invoke(eBriefClass, New Object() {extendedProxyArgs})
              Case "set_sRaEpostAbsenderAktenNr"
                eBriefClassMethod.Invoke(eBriefClass, New Object() {casefilenumber})
              Case "set_sRaEpostBetreff"
                eBriefClassMethod.Invoke(eBriefClass, New Object() {subject})
              Case "set_sRaEpostRtf"
                ' An RTF body goes to the RTF setter. The text setter below takes only bodies that
                ' are neither RTF nor HTML.
                If body.StartsWith("{\rtf", StringComparison.OrdinalIgnoreCase) Then
                  eBriefClassMethod.Invoke(eBriefClass, New Object() {body})
                End If
              Case "set_sRaEpostText"
                If Not body.StartsWith("{\rtf", StringComparison.OrdinalIgnoreCase) And Not body.StartsWith("<html", StringComparison.OrdinalIgnoreCase) Then
                  eBriefClassMethod.Invoke(eBriefClass, New Object() {body})
                End If
              Case "AddAttachment"
                ' Only AddAttachment overloads that return Void are used. Others with the same
                ' name are skipped.
                If eBriefClassMethod.ReturnType.Equals(GetType(Void)) Then
                  Dim attachmentType As String = String.Empty
                  ' The prefix builds up as "S" for the named calling programs, then "E" for an
                  ' encrypted e-letter, then a "|". For example, "SE|C:\a.pdf". eletterDecrypted
                  ' alone adds no "E".
                  If _CallingProgram.ToLower.Equals("32akto") Or _CallingProgram.ToLower.Equals("32zv") Then
                    attachmentType = attachmentType & "S"
                  End If
                  If eletter Then attachmentType = attachmentType & "E"
                  If attachmentType.Length > 0 Then attachmentType = attachmentType & "|"

                  If attachment.Contains("|") Then
                    For Each attachmentFile As String In attachment.Split("|"c)
                      If attachmentFile.Length > 0 AndAlso File.Exists(attachmentFile) Then
                        eBriefClassMethod.Invoke(eBriefClass, New Object() {attachmentType & attachmentFile})
                      End If
                    Next
                  ElseIf attachment.Length > 0 Then
                    eBriefClassMethod.Invoke(eBriefClass, New Object() {attachmentType & attachment})
                  End If
                End If
              Case "set_sFinishedFile"
                If _WaitUntilSend Then
                  ' An old marker is deleted after the path is handed over, so the wait below
                  ' cannot finish early on a leftover file.
                  eBriefClassMethod.Invoke(eBriefClass, New Object() {waitingFile})
                  If File.Exists(waitingFile) Then File.Delete(waitingFile)
                End If
            End Select
          Next

          If CBool(eBrief.GetMethod("Logon").Invoke(eBriefClass, New Object() {_DialogHandle, String.Empty, String.Empty})) Then
            If Not setAddressPropertySet Then
              eBrief.GetMethod("AddRecipientTo").Invoke(eBriefClass, New Object() {recipient})
            End If
            eBrief.GetMethod("SendMailPopup").Invoke(eBriefClass, New Object() {subject, body})
            eBrief.GetMethod("Logoff").Invoke(eBriefClass, Nothing)

            If _WaitUntilSend Then
              ' Blocks the calling thread and checks every 500 ms until the marker appears. The
              ' marker is then removed so the next send starts clean.
              While Not File.Exists(waitingFile)
                Threading.Thread.Sleep(500)
              End While
              If File.Exists(waitingFile) Then File.Delete(waitingFile)
            End If

            If Not RARuntime.Instance.RADat(670).Contains("K") Then
              ' "(verschlüsselt) " is added only for eletter, not for eletterDecrypted.
              RARuntime.Instance.RAMsgBoxEx("Dokument wurde an den E-Brief " & If(eletter, "(verschlüsselt) ", "") & "überstellt!" & vbCrLf & "Aktenretent wird gedruckt!", SliderTitle, MessageBoxButtons.OK)
            Else
              RARuntime.Instance.RAMsgBoxEx("Dokument wurde an den E-Brief " & If(eletter, "(verschlüsselt) ", "") & "überstellt!", SliderTitle, MessageBoxButtons.OK)
            End If
          End If
        End If
      Catch ex As Exception
        Selvolio.Central.Ui.Dialogs.ErrorDialog.Show("Export per E-Brief", ex, "E-Versandweg Mandant")
      End Try
    End If

  End Sub

  ''' <summary>
  ''' Writes an encrypted copy next to each existing file, named with RMCRYPTED_EXTENSION appended.
  ''' Returns the copies joined with "|", for example "a.pdf|b.pdf" gives
  ''' "a.pdf&lt;ext&gt;|b.pdf&lt;ext&gt;". The originals are left as they are, and the result is
  ''' empty when no file exists.
  ''' </summary>
  Private Function EncryptMailAttachment(ByVal recipient As String, ByVal attachment As String) As String

    Dim newAttachments As String = String.Empty
    Dim password As String = String.Empty
    Dim cryptor As New SELVOLIO.SA.Central.Crypto.RMCryptor
    Dim extension As String = SELVOLIO.SA.Central.Crypto.RMCryptor.RMCRYPTED_EXTENSION

    ' EncryptionType 1 derives the password from the office address read by getKanzleiEmailAddress
    ' and from the recipient. EncryptionType 2 uses the stored EncryptionPassword.
    If EncryptionType = 1 Then
      password = SELVOLIO.SA.Central.Crypto.RMCryptor.CreateDefaultPassword(getKanzleiEmailAddress(), recipient, 1)
    ElseIf EncryptionType = 2 Then
      password = EncryptionPassword
    End If

    If attachment.Contains("|") Then
      For Each attachmentFile As String In attachment.Split("|"c)
        If attachmentFile.Length > 0 AndAlso File.Exists(attachmentFile) Then
          SELVOLIO.SA.Central.Crypto.RMCryptor.Encrypt(attachmentFile, attachmentFile & extension, password)
          newAttachments &= If(String.IsNullOrEmpty(newAttachments), "", "|") & attachmentFile & extension
        End If
      Next
    ElseIf attachment.Length > 0 AndAlso File.Exists(attachment) Then
      SELVOLIO.SA.Central.Crypto.RMCryptor.Encrypt(attachment, attachment & extension, password)
      newAttachments = attachment & extension
    End If

    Return newAttachments

  End Function

  ''' <summary>
  ''' Reads the first line of Benutzer\MADefault.dat in code page 1252 and returns it only if it
  ''' contains "@". Otherwise it returns an empty string.
  ''' </summary>
  Private Function getKanzleiEmailAddress() As String

    Dim kanzleiEmailAddress As String = ""
    Dim tmp As String = ""
    Dim idx As Integer = 0
    Dim fs As System.IO.FileStream = Nothing
    Dim sr As System.IO.StreamReader = Nothing


    Dim kanzleiEmailAddressFile As String = Path.Combine(RARuntime.Instance.RAPlatz.sDatPath, "Benutzer", "MADefault.dat")
    ' The file is read only when RAFileExist returns a non-zero value.
    If RARuntime.Instance.RAFileExist(kanzleiEmailAddressFile) <> 0 Then
      Try
        fs = New System.IO.FileStream(kanzleiEmailAddressFile, FileMode.Open)
        sr = New System.IO.StreamReader(fs, System.Text.Encoding.GetEncoding(1252))
        ' An empty file makes ReadLine return Nothing. The Replace call then throws, the exception
        ' is swallowed, and the address stays empty.
        tmp = sr.ReadLine
        tmp = tmp.Replace(vbLf, vbCr)
        idx = tmp.IndexOf(vbCr)
        If idx > -1 Then
          tmp = tmp.Substring(0, idx)
        End If

        If tmp.Contains("@") Then
          kanzleiEmailAddress = tmp
        End If
      Catch ex As Exception
        'kein Log, wenn die Datei nicht in der Struktur richtig da steht
      End Try
      ' The reader and the stream are closed after the Try, whether reading succeeded or not.
      If Not sr Is Nothing Then
        sr.Close()
        sr.Dispose()
      End If
      If Not fs Is Nothing Then
        fs.Close()
        fs.Dispose()
      End If
    End If

    Return kanzleiEmailAddress

  End Function

#End Region

#Region "WebAkte"

  ''' <summary>
  ''' Loads the assembly on first access and caches it in _DocumentManagerAssembly.
  ''' </summary>
  Private ReadOnly Property DocumentManagerAssembly As Reflection.Assembly
    Get
      If _DocumentManagerAssembly Is Nothing Then
        _DocumentManagerAssembly = LoadAssembly("talrevik.business.documentmanager.dll")
      End If
      Return _DocumentManagerAssembly
    End Get
  End Property

  ''' <summary>
  ''' Returns True only when the DMS settings report the feature as present and activated, the
  ''' current user is a main user, and WebAkteExists reports the case number. Any other case gives
  ''' False.
  ''' </summary>
  Public Function IsWebAkteActive(ByVal casefilenumber As String) As Boolean

    Dim webAkteActive As Boolean = False
    Dim dmsAssembly As Reflection.Assembly = DocumentManagerAssembly
    ' Tests the cached field after the getter ran. If the load failed, the method returns False
    ' without a dialog.
    If _DocumentManagerAssembly IsNot Nothing Then
      Dim dmsSettings = dmsAssembly.GetType("galvolin.bu.dms.DMSSettings")
      ' The settings instance is created outside the Try, so an exception here reaches the caller.
      ' In Save2WebAkte that caller's own Catch shows it.
      Dim settings As Object = Activator.CreateInstance(dmsSettings)

      Try
        If settings IsNot Nothing Then
          If Convert.ToBoolean(dmsSettings.GetMethod("get_WebAkte_Vorhanden").Invoke(settings, New Object() {})) Then
            If Convert.ToBoolean(dmsSettings.GetMethod("get_WebAkte_Aktiviert").Invoke(settings, New Object() {})) Then
              If RARuntime.Instance.RABenutzer.IsHauptbenutzer Then
                Dim webakte = dmsAssembly.GetType("galvolin.bu.dms.Data.WebAkte")
                Dim webAkteClass As Object = Activator.CreateInstance(webakte)

                If Convert.ToBoolean(webakte.GetMethod("WebAkteExists", New Type() {GetType(String)}).Invoke(webAkteClass, New Object() {casefilenumber})) Then
                  webAkteActive = True
                End If

              End If
            End If
          End If
        End If
      Catch ex As Exception
        Selvolio.Central.Ui.Dialogs.ErrorDialog.Show("IsWebAkteActive", ex, "Fehler")
      End Try
    End If
    Return webAkteActive

  End Function

  ''' <summary>
  ''' With several attachments, each one is saved as a DMS document, wrapped in document fields,
  ''' collected into a list and sent in one call. With one attachment, the document is sent only
  ''' when saving returns an ID above zero. A success message follows only after a send has
  ''' returned.
  ''' </summary>
  Public Sub Save2WebAkte(ByVal casefilenumber As String, ByVal recipient As String, ByVal subject As String, ByVal body As String, ByVal attachment As String)

    Dim saveResult As Boolean = False

    Try
      If IsWebAkteActive(casefilenumber) Then
        ' Without "|" the list has exactly one entry, even when attachment is empty, so that case
        ' takes the single-document path.
        Dim attachmentList As String() = If(attachment.Contains("|"), attachment.Split("|"c), New String() {attachment})
        Dim idx As Integer = 0
        Dim subjectList As String() = subject.Split("|"c)
        Dim dksList As String() = DKSKey.Split("|"c)

        If attachmentList.Length > 1 Then
          '1. Liste der Dokumente zusammen bauen
          Dim documentList As Object
          Dim dmsDocumentList = DocumentManagerAssembly.GetType("galvolin.bu.dms.Data.DMSDocumentList")
          documentList = Activator.CreateInstance(dmsDocumentList)

          For Each attachmentFile As String In attachmentList
            Dim dmsdocument = DocumentManagerAssembly.GetType("galvolin.bu.dms.Data.DMSDocument")
            Dim document As Object = Activator.CreateInstance(dmsdocument)

            For Each dmsDocumentMethod As Reflection.MethodInfo In dmsdocument.GetMethods
              Try
                Select Case dmsDocumentMethod.Name
                  Case "set_Aktennummer"
                    dmsDocumentMethod.Invoke(document, New Object() {casefilenumber})
                  Case "set_Bemerkung"
                    'hier prüfen, ob für jedes Attachment ein Subject da ist
                    If subjectList.Length.Equals(attachmentList.Length) Then
                      dmsDocumentMethod.Invoke(document, New Object() {subjectList(idx)})
                    Else
                      dmsDocumentMethod.Invoke(document, New Object() {subject})
                    End If
                  Case "set_Dateiname"
                    dmsDocumentMethod.Invoke(document, New Object() {attachmentFile})
                  Case "set_AbsenderEmpfaenger"
                    dmsDocumentMethod.Invoke(document, New Object() {recipient})
                  Case "set_Quelle"
                    ' The source value is parsed by name, ignoring case, from the nested
                    ' EnumQuelle type of DMSDocument.
                    dmsDocumentMethod.Invoke(document, New Object() {[Enum].Parse(dmsdocument.GetNestedType("EnumQuelle"), "Ausdruck", True)})
                  Case "set_EingangAusgangModus"
                    'immer Ausgang
                    dmsDocumentMethod.Invoke(document, New Object() {galvolin.bu.dms.EingangAusgangModi.Ausgang})
                  Case "set_DKSVonAn"
                    'hier prüfen, ob für jedes Attachment ein DKS da ist
                    If dksList.Length.Equals(attachmentList.Length) Then
                      dmsDocumentMethod.Invoke(document, New Object() {dksList(idx)})
                    Else
                      dmsDocumentMethod.Invoke(document, New Object() {DKSKey})
                    End If
                End Select
              Catch ex As Exception
                ' An error in one setter is shown, and the loop goes on with the remaining
                ' setters.
                Selvolio.Central.Ui.Dialogs.ErrorDialog.Show("Export per Web-Akte", ex, "E-Versandweg Mandant", "Bitte Methode DMSDocument." & dmsDocumentMethod.Name & " prüfen.")
              End Try
            Next

            ' Only the parameterless Save overload is used. Its return value is ignored on this
            ' path.
            dmsdocument.GetMethod("Save", Type.EmptyTypes).Invoke(document, New Object() {})

            Dim dmsDocumentFields = DocumentManagerAssembly.GetType("galvolin.bu.dms.Data.DMSDocumentFields")
            ' The fields object is built from the saved document before that document is disposed
            ' below.
            Dim documentfields As Object = Activator.CreateInstance(dmsDocumentFields, New Object() {document})

            dmsDocumentList.GetMethod("Add", New Type() {dmsDocumentFields}).Invoke(documentList, New Object() {documentfields})
            dmsdocument.GetMethod("Dispose").Invoke(document, New Object() {})

            ' idx moves with the attachment list, so it picks the matching subject and DKS
            ' entries.
            idx += 1
          Next

          '2. WebAkteDocument zusammen bauen
          Dim webakteDocument = DocumentManagerAssembly.GetType("galvolin.bu.dms.Data.WebAkteDocument")
          Dim webakteDocumentClass As Object = Activator.CreateInstance(webakteDocument)

          For Each wadMethod As Reflection.MethodInfo In webakteDocument.GetMethods
            Try
              Select Case wadMethod.Name
                Case "get_Akte"
                  Dim scInstance = wadMethod.Invoke(webakteDocumentClass, New Object() {})
                  ' The Akte getter returns an object whose set_Akte is called by name with
                  ' (False, casefilenumber).
                  scInstance.GetType().InvokeMember("set_Akte", Reflection.BindingFlags.InvokeMethod, Type.DefaultBinder, scInstance, New Object() {False, casefilenumber})
                Case "set_Subject"
                  'hier prüfen, ob für jedes Attachment ein Subject da ist
                  If subjectList.Length.Equals(attachmentList.Length) Then
                    ' The shared message takes only the first subject when there is one subject
                    ' per attachment.
                    wadMethod.Invoke(webakteDocumentClass, New Object() {subjectList(0)})
                  Else
                    wadMethod.Invoke(webakteDocumentClass, New Object() {subject})
                  End If
                Case "set_EingangAusgangModus"
                  'immer Ausgang
                  wadMethod.Invoke(webakteDocumentClass, New Object() {galvolin.bu.dms.EingangAusgangModi.Ausgang})
                Case "set_Empfaenger"
                  wadMethod.Invoke(webakteDocumentClass, New Object() {recipient})
                Case "set_EmpfaengerArt"
                  wadMethod.Invoke(webakteDocumentClass, New Object() {galvolin.bu.dms.EmpfaengerArt.Mandantenempfaenger})
                Case "set_SourceModule"
                  wadMethod.Invoke(webakteDocumentClass, New Object() {galvolin.bu.dms.SourceModule.Unknown})
                Case "set_ShowSaveDialog"
                  wadMethod.Invoke(webakteDocumentClass, New Object() {False})
                Case "set_MessageText"
                  wadMethod.Invoke(webakteDocumentClass, New Object() {body})
                Case "set_CreateArchivCopy"
                  wadMethod.Invoke(webakteDocumentClass, New Object() {False})
              End Select
            Catch ex As Exception
              Selvolio.Central.Ui.Dialogs.ErrorDialog.Show("Export per Web-Akte", ex, "E-Versandweg Mandant", "Bitte Methode WebAkteDocument." & wadMethod.Name & " prüfen.")
            End Try
          Next

          ' The Send overload that takes the document list is chosen explicitly. saveResult is set
          ' only if Send returns without throwing.
          webakteDocument.GetMethod("Send", New Type() {dmsDocumentList}).Invoke(webakteDocumentClass, New Object() {documentList})
          saveResult = True

          webakteDocument.GetMethod("Dispose").Invoke(webakteDocumentClass, New Object() {})
        Else
          '1. Dokument anbinden
          Dim dmsdocument = DocumentManagerAssembly.GetType("galvolin.bu.dms.Data.DMSDocument")
          Dim document As Object = Activator.CreateInstance(dmsdocument)

          For Each dmsDocumentMethod As Reflection.MethodInfo In dmsdocument.GetMethods
            Try
              Select Case dmsDocumentMethod.Name
                Case "set_Aktennummer"
                  dmsDocumentMethod.Invoke(document, New Object() {casefilenumber})
                Case "set_Bemerkung"
                  dmsDocumentMethod.Invoke(document, New Object() {subject})
                Case "set_Dateiname"
                  dmsDocumentMethod.Invoke(document, New Object() {attachment})
                Case "set_AbsenderEmpfaenger"
                  dmsDocumentMethod.Invoke(document, New Object() {recipient})
                Case "set_Quelle"
                  dmsDocumentMethod.Invoke(document, New Object() {[Enum].Parse(dmsdocument.GetNestedType("EnumQuelle"), "Ausdruck", True)})
                Case "set_EingangAusgangModus"
                  'immer Ausgang
                  dmsDocumentMethod.Invoke(document, New Object() {galvolin.bu.dms.EingangAusgangModi.Ausgang})
                Case "set_DKSVonAn"
                  dmsDocumentMethod.Invoke(document, New Object() {DKSKey})
              End Select
            Catch ex As Exception
              Selvolio.Central.Ui.Dialogs.ErrorDialog.Show("Export per Web-Akte", ex, "E-Versandweg Mandant", "Bitte Methode DMSDocument." & dmsDocumentMethod.Name & " prüfen.")
            End Try
          Next

          ' Save returns the new document ID. Zero or less skips the send and the message, but the
          ' document is still disposed.
          Dim documentID As Integer = Convert.ToInt32(dmsdocument.GetMethod("Save", Type.EmptyTypes).Invoke(document, New Object() {}))
          If documentID > 0 Then
            'zusammenbauen des WebAkteDocument
            Dim webakteDocument = DocumentManagerAssembly.GetType("galvolin.bu.dms.Data.WebAkteDocument")
            Dim webakteDocumentClass As Object = Activator.CreateInstance(webakteDocument)

            For Each wadMethod As Reflection.MethodInfo In webakteDocument.GetMethods

              Try
                Select Case wadMethod.Name
                  Case "get_Akte"
                    Dim scInstance = wadMethod.Invoke(webakteDocumentClass, New Object() {})
                    scInstance.GetType().InvokeMember("set_Akte", Reflection.BindingFlags.InvokeMethod, Type.DefaultBinder, scInstance, New Object() {False, casefilenumber})
                  Case "set_Subject"
                    wadMethod.Invoke(webakteDocumentClass, New Object() {subject})
                  Case "set_EingangAusgangModus"
                    'immer Ausgang
                    wadMethod.Invoke(webakteDocumentClass, New Object() {galvolin.bu.dms.EingangAusgangModi.Ausgang})
                  Case "set_Empfaenger"
                    wadMethod.Invoke(webakteDocumentClass, New Object() {recipient})
                  Case "set_EmpfaengerArt"
                    wadMethod.Invoke(webakteDocumentClass, New Object() {galvolin.bu.dms.EmpfaengerArt.Mandantenempfaenger})
                  Case "set_SourceModule"
                    wadMethod.Invoke(webakteDocumentClass, New Object() {galvolin.bu.dms.SourceModule.Unknown})
                  Case "set_ShowSaveDialog"
                    wadMethod.Invoke(webakteDocumentClass, New Object() {False})
                  Case "set_MessageText"
                    wadMethod.Invoke(webakteDocumentClass, New Object() {body})
                  Case "set_CreateArchivCopy"
                    wadMethod.Invoke(webakteDocumentClass, New Object() {False})
                End Select
              Catch ex As Exception
                Selvolio.Central.Ui.Dialogs.ErrorDialog.Show("Export per Web-Akte", ex, "E-Versandweg Mandant", "Bitte Methode WebAkteDocument." & wadMethod.Name & " prüfen.")
              End Try
            Next

            ' The Send overload that takes a single DMSDocument.
            webakteDocument.GetMethod("Send", New Type() {dmsdocument}).Invoke(webakteDocumentClass, New Object() {document})
            saveResult = True

            webakteDocument.GetMethod("Dispose").Invoke(webakteDocumentClass, New Object() {})
          End If
          dmsdocument.GetMethod("Dispose").Invoke(document, New Object() {})
        End If

        If saveResult Then
          ' The print note follows the same RADat(670) rule as the mail branches.
          If Not RARuntime.Instance.RADat(670).Contains("K") Then
            RARuntime.Instance.RAMsgBoxEx("Speichern in WebAkte erfolgt!" & vbCrLf & "Aktenretent wird gedruckt!", SliderTitle, MessageBoxButtons.OK)
          Else
            RARuntime.Instance.RAMsgBoxEx("Speichern in WebAkte erfolgt!", SliderTitle, MessageBoxButtons.OK)
          End If
        End If
      End If

    Catch ex As Exception
      Selvolio.Central.Ui.Dialogs.ErrorDialog.Show("Export per Web-Akte", ex, "E-Versandweg Mandant")
    End Try

  End Sub

#End Region

  ''' <summary>
  ''' Looks in the program directory first and falls back to the current directory. LoadFile loads
  ''' exactly that path. On failure it shows a dialog and returns Nothing, which callers test or
  ''' trip over inside their own Try blocks.
  ''' </summary>
  Private Function LoadAssembly(ByVal filename As String) As Reflection.Assembly

    Try
      'aus dem richtigen Programmverzeichnis laden
      Dim fullPath As String = System.IO.Path.Combine(RARuntime.Instance.RAPlatz.sNETProgramDir, filename)
      If Not File.Exists(fullPath) Then
        fullPath = System.IO.Path.Combine(Environment.CurrentDirectory, filename)
      End If
      Return Reflection.Assembly.LoadFile(fullPath)
    Catch ex As Exception
      Selvolio.Central.Ui.Dialogs.ErrorDialog.Show("Komponente laden", ex, "E-Versandweg Mandant")
    End Try

    Return Nothing

  End Function

End Module
