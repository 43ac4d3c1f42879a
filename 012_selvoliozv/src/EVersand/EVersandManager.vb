Imports selvolio.zv.Akten
Imports log4net
Imports System.Text
Imports galvolin.stm


Namespace EVersand


  ''' <summary>
  ''' Manager zum Versand von E-Akten/Messages usw.
  ''' </summary>
  Public Class EVersandManager

    ''' <summary>
    ''' The executable names are combined with RAPlatz.sNETProgramDir when a process is started.
    ''' </summary>
    Private Const _MessageCreatorExe As String = "talrevik.central.mail.emessagecreator.exe"
    Private Const _beAExportExe As String = "Selvolio.beA.Export.exe"
    Private Const _EVersandExe As String = "Selvolio.Central.EVersand.Exe"
    Private Const _EMessageConfigFilePrefix As String = "EMessageProperties"
    Private Const _EVersandConfigFilePrefix As String = "EVersandParameter"
    Private Const _FileExtension = "dat"

    Private ReadOnly _raMain As galvolin.common.ramain.RARuntime = galvolin.common.ramain.RARuntime.Instance
    Private ReadOnly _logger As ILog
    ''' <summary>
    ''' On .NET Framework this is the system ANSI code page. All parameter files here are written
    ''' with it.
    ''' </summary>
    Private ReadOnly _configFileEncoding As Encoding = Encoding.Default

    Private _DialogTitle As String

    ''' <summary>
    ''' Enum identifying the type of content parameterfile is to contain
    ''' </summary>
    Private Enum ConfigFileType
      None
      EMessage
      EVersand
    End Enum

    ''' <summary>
    ''' Message properties for message creator
    ''' </summary>
    Public Property MessageProperties() As EMessageProperties

    Sub New()
      MessageProperties = New EMessageProperties()
      _DialogTitle = String.Empty
      _logger = LibFactory.GetLogger()
    End Sub

    Public Property DialogTitle As String
      Get
        Return _DialogTitle
      End Get
      Set
        _DialogTitle = Value
      End Set
    End Property

    ''' <summary>
    ''' Message in den Postschrank laden
    ''' </summary>
    ''' <param name="checkBodyText">boolean if body text should be checked</param>
    ''' <returns>false if fehler</returns>
    Public Function SendEMessage(ByVal checkBodyText As Boolean, ByRef errorText As String) As Boolean
      _logger.Debug($"SendEMessage({checkBodyText},...)")
      ' errorText is ByRef; the text from IsValid is kept and prefixed before it is returned.
      If Not Me.MessageProperties.IsValid(checkBodyText, errorText) Then
        errorText = $"EVersandmanager.SendEMessage: _MessageProperties.IsValid Fehler {errorText}"
        _logger.Error(errorText)
        SendEMessage = False
        Exit Function
      End If

      ' Declared outside the Try so the catch message can name the file. It is still empty if
      ' CreateConfigFile threw.
      Dim filename = String.Empty
      Try
        '*** Puffern der Properties nach EMessageProperties.dat
        filename = CreateConfigFile(ConfigFileType.EMessage)

        '*** ...und letztendlich Versand anstoßen
        '*** Es wird zwischen BeAExport und Messagecreator unterschieden.
        Dim beA = (Not String.IsNullOrWhiteSpace(Me.MessageProperties.BeaFrom))
        ' A non-blank BeaFrom selects the beA export tool; otherwise the message creator gets the
        ' file path as its only argument.
        Dim processstarter = If(beA, IO.Path.Combine(_raMain.RAPlatz.sNETProgramDir, _beAExportExe), IO.Path.Combine(_raMain.RAPlatz.sNETProgramDir, _MessageCreatorExe))
        ' The path is quoted so temp paths containing spaces stay one argument.
        Dim processparameter = If(beA, $" -NoDialog=True -ConfigFile=""{filename}""", $"""{filename}""")
        Dim startInfo = New ProcessStartInfo(processstarter, processparameter)
        startInfo.WindowStyle = ProcessWindowStyle.Hidden
        _logger.Debug($"Start process: {processstarter} {processparameter}")
        ' Process.Start does not wait for the tool, so True only means the process was started,
        ' not that the message was sent.
        Process.Start(startInfo)
        _logger.Debug($"process started")

      Catch ex As Exception
        _logger.Error("Error sending EMessage", ex)
        errorText = $"EVersandmanager.SendEMessage: Datei '{filename}', Fehler {ex.Message}"
        SendEMessage = False
        Exit Function
      End Try

      SendEMessage = True


    End Function

    ''' <summary>
    ''' Via E-Versand versenden.
    ''' </summary>
    ''' <returns>true if OK; false in case of error</returns>
    Public Function SendViaEVersand(ByRef errorText As String) As Boolean
      Return SendViaEVersand(ConfigFileType.EVersand, errorText)
    End Function

    ''' <summary>
    ''' Via E-Versand versenden.
    ''' </summary>
    ''' <param name="configFileStyle">Typ des Config-Files je nach Aufruf</param>
    ''' <param name="errorText">Fehlermeldung</param>
    ''' <returns>true if OK; false in case of error</returns>
    Private Function SendViaEVersand(ByVal configFileStyle As ConfigFileType, ByRef errorText As String) As Boolean
      ' Body text is never checked for E-Versand.
      If Not Me.MessageProperties.IsValid(False, errorText) Then
        errorText = $"EVersandmanager.SendViaEVersand: _MessageProperties.IsValid Fehler {errorText}"
        _logger.Error(errorText)
        SendViaEVersand = False
        Exit Function
      End If

      Try
        '*** Puffern der Properties in die Parameterdatei
        Dim sFilename = CreateConfigFile(configFileStyle)

        Dim processstarter = IO.Path.Combine(_raMain.RAPlatz.sNETProgramDir, _EVersandExe)
        Dim processparameter = $"-ParameterFile=""{sFilename}"""
        Dim startInfo = New ProcessStartInfo(processstarter, processparameter)
        startInfo.WindowStyle = ProcessWindowStyle.Normal
        ' The tool is started directly rather than through the shell.
        startInfo.UseShellExecute = False
        _logger.Debug($"Start process: {processstarter} {processparameter}")
        Process.Start(startInfo)
        _logger.Debug($"process started")

      Catch ex As Exception
        _logger.Error("error sending via eversand", ex)
        ' Unlike SendEMessage, this message does not name the parameter file.
        errorText = $"Fehler beim Versenden ({ex.Message})."
        Return False
      End Try
      Return True
    End Function

    ''' <summary>
    ''' Parameterfile mit aktuellem Content anlegen
    ''' </summary>
    ''' <param name="parameterfileStyle">content style als ConfigFileType</param>
    ''' <returns>uniquen file name als string</returns>
    Private Function CreateConfigFile(ByVal parameterfileStyle As ConfigFileType) As String
      ' The name is built before the content, so an invalid type throws before any file is
      ' written. An existing file of that name is overwritten.
      Dim filename As String = GetParameterfileName(parameterfileStyle)
      Dim content As String = GetParameterfileContent(parameterfileStyle)
      IO.File.WriteAllText(filename, content, _configFileEncoding)
      Return filename
    End Function

    ''' <summary>
    ''' Get the content to be written to the config file as string. 
    ''' The content depends on the call.
    ''' </summary>
    ''' <param name="parameterfileStyle">enum of type configfiletype choosing the style in which the parameters should be formatted</param>
    '''  <returns>String containing the content to be read by the respective executable.</returns>
    Private Function GetParameterfileContent(ByVal parameterfileStyle As ConfigFileType) As String
      Select Case parameterfileStyle
        Case ConfigFileType.EMessage
          Return Me.MessageProperties.ToString()
        Case ConfigFileType.EVersand
          ' Only the E-Versand content receives the dialog title.
          Return MessageProperties.GetEVersandConfigFileContent(_DialogTitle)
        Case Else
          Throw New InvalidOperationException($"Invalid {NameOf(ConfigFileType)}: {parameterfileStyle}")
      End Select
    End Function

    ''' <summary>
    ''' Generiert einen eindeutigen Parameterdateinamen.
    ''' </summary>
    ''' <param name="parameterfileStyle">ConfigFileType</param>
    ''' <returns>Parameterdateiname</returns>
    Private Function GetParameterfileName(ByVal parameterfileStyle As ConfigFileType) As String
      Dim sPrefix = ""
      Select Case parameterfileStyle
        Case ConfigFileType.EMessage
          sPrefix = _EMessageConfigFilePrefix
        Case ConfigFileType.EVersand
          sPrefix = _EVersandConfigFilePrefix
        Case Else
          Throw New InvalidOperationException($"Invalid {NameOf(ConfigFileType)}: {parameterfileStyle}")
      End Select

      ' Example: user number 7 gives the suffix "_007" ("000" pads to at least three digits; 1234
      ' stays "_1234"). The file is placed in RATempPath with extension "dat".
      Return Zv.Core.Utils.GetUniquePath(_raMain.RATempPath, sPrefix, $"_{_raMain.RABenutzer.lNummer:000}", _FileExtension)
    End Function

    Private Function GetConfigFileEVersand() As String
      ' Same naming scheme as the EVersand branch of GetParameterfileName.
      Dim sIndex = $"_{_raMain.RABenutzer.lNummer:000}"
      Return Core.Utils.GetUniquePath(_raMain.RATempPath, _EVersandConfigFilePrefix, sIndex, _FileExtension)
    End Function

    ''' <summary>
    ''' Save Message Properties to the E-Versand parameter file
    ''' </summary>
    ''' <param name="filename">Full path to the parameter file</param>
    ''' <returns>False if error otherwise True</returns>
    Private Function SavePropertiesToEVersandParameterFile(ByVal filename As String, ByRef errorText As String) As Boolean

      Try
        ' The dialog title is always empty here. Write errors become False plus errorText instead
        ' of an exception.
        IO.File.WriteAllText(filename, Me.MessageProperties.GetEVersandConfigFileContent(String.Empty), Text.Encoding.Default)
      Catch ex As Exception
        errorText = $"EVersandmanager.SavePropertiesToFile: Datei '{filename}', Fehler {ex.Message}"
        _logger.Error(errorText, ex)
        Return False
      End Try
      Return True

    End Function

    ''' <summary>
    ''' Save Message Properties to EMessageProperties.dat
    ''' </summary>
    ''' <param name="filename">Full path to EMessageProperties.dat file</param>
    ''' <returns>False if error otherwise True</returns>
    Private Function SavePropertiesToConfigFile(ByVal filename As String, ByRef errorText As String) As Boolean

      Try
        ' Write errors become False plus errorText instead of an exception.
        IO.File.WriteAllText(filename, Me.MessageProperties.ToString(), Text.Encoding.Default)
      Catch ex As Exception
        errorText = $"EVersandmanager.SavePropertiesToFile: Datei '{filename}', Fehler {ex.Message}"
        _logger.Error(errorText, ex)
        Return False
      End Try
      Return True

    End Function

    Private Function GetEMessageAddress(ByVal address As Adresse, ByVal addressType As EMessageAddress.EMessageAddressTypeEnum, Optional ByVal benutzerNr As Integer = 0) As EMessageAddress

      ' A blank MAIL is replaced by the literal "E-Versand", so the address passed on is never
      ' blank.
      Dim mailadress = If(String.IsNullOrWhiteSpace(address.MAIL), "E-Versand", address.MAIL)

      Dim emailname = address.Nach_Vorname
      ' ", " and Zus are appended only when Zus is not blank.
      Dim displayname = emailname & If(String.IsNullOrWhiteSpace(address.Zus), String.Empty, ", " & address.Zus)

      ' CInt throws if address.Nr is not numeric.
      Return New EMessageAddress(benutzerNr, CInt(address.Nr), emailname, displayname, mailadress,
                                 EMessageAddress.KommunikationswegEnum.EVersand, addressType)

    End Function
    ''' <summary>
    ''' Füllen der EMessageProperty mit Werten, die für E-Versand/beA benötigt werden.
    ''' </summary>
    ''' <param name="benutzerNr">Benutzernummer.</param>
    ''' <param name="kanzleiAdr">Adresse der Kanzlei</param>
    ''' <param name="recipient">Adresse des Empfängers</param>
    ''' <param name="az">Das zu übernehmende Aktenzeichen</param>
    ''' <param name="subject">Betreffzeile</param>
    ''' <param name="attachments">Dateien der Anlagen</param>
    ''' <param name="messageBody">Nachrichtentext</param>
    Public Sub SetEVersandMessageProperties(ByVal benutzerNr As Integer, ByVal kanzleiAdr As Adresse, ByVal recipient As Adresse, ByVal az As ZvAktennummer, ByVal subject As String, ByVal attachments As IList(Of String), Optional ByVal messageBody As String = "")
      ' A new object replaces MessageProperties at the end. Nothing from earlier properties is
      ' kept.
      Dim properties = New EMessageProperties() With {
          .ZvAktennummer = az,
          .From = GetEMessageAddress(kanzleiAdr, EMessageAddress.EMessageAddressTypeEnum.Sender, benutzerNr)
        }
      properties.AddUserProperty("FromReference", az.AsAnzeige)

      ' RMPoolName is added only when the pool path differs from the data path (case-insensitive).
      ' Its value is the last folder name of the pool path.
      If Not String.Equals(_raMain.RAPlatz.sDatPath, _raMain.RAPlatz.sPoolPath, StringComparison.InvariantCultureIgnoreCase) Then
        Dim Di As New IO.DirectoryInfo(_raMain.RAPlatz.sPoolPath)
        properties.AddUserProperty("RMPoolName", Di.Name)
      End If

      ' The recipient always gets user number 0.
      Dim recp = GetEMessageAddress(recipient, EMessageAddress.EMessageAddressTypeEnum.Recipient, 0)
      properties.AddRecipient(recp)

      properties.Subject = subject
      properties.AddUserProperty("EAkteNote", subject)
      properties.BodyText = messageBody

      ' Every attachment is marked as main document and unsigned. A Nothing list throws here.
      For Each f In attachments
        Dim attprop = New AttachmentProperties() With {
          .MainDocument = True,
          .SignAttachment = False,
          .Filename = f
          }
        properties.Attachments.Add(attprop)
      Next
      properties.SubFolderName = String.Empty
      properties.FolderKey = EMessageProperties.FolderKeyEnum.Outbox
      ' Attachments are flagged for deletion only when there is at least one.
      properties.DeleteAttachments = properties.Attachments.Count > 0
      properties.DeleteConfigFile = True
      MessageProperties = properties
    End Sub

  End Class

End Namespace
