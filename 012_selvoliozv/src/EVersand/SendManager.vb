' Sends a cover letter with attachments over one of three routes: a document channel when a
' recipient address number is set, an e-letter, or a plain e-mail. Callers fill the properties and
' the Attachments list on the shared instance, then call VersendeAnschreiben. It checks the
' subject, the letter and the mandate restriction before choosing a route. Every route reads the
' same state, and AnschreibenHtml or AnschreibenRtf may hold either inline content or a file path;
' IsHtmlContent, IsHtmlFile and their RTF counterparts decide which. Nothing resets this state
' after a send, so values carry over until Clear is called.
Imports System.Windows.Forms
Imports selvolio.zv.Adressen

Imports galvolin.common.out

Namespace EVersand
	''' <summary>
	''' Anschreiben und Anlagen versenden
	''' </summary>
	''' <remarks></remarks>
	Public Class SendManager
		''' <summary>
		''' The single shared instance, created by Instance on first access; every caller works on
		''' the same letter state.
		''' </summary>
		Private Shared _instance As SendManager = Nothing

		Private ReadOnly _logger As log4net.ILog
		''' <summary>
		''' Created once and only ever cleared, never replaced, so a reference taken from
		''' Attachments stays valid across Clear calls.
		''' </summary>
		Private ReadOnly _attachments As IList(Of String)

		''' <summary>
		''' One channel helper reused for every send; VersendeAnschreibenViaDocChannel reloads its
		''' recipient settings and overwrites its properties each time.
		''' </summary>
		Private ReadOnly _docChnlFunc As Selvolio.Central.Documents.Channels.Functions

		Private Sub New()
			_logger = LibFactory.GetLogger()
			_attachments = New List(Of String)()
			_docChnlFunc = New Selvolio.Central.Documents.Channels.Functions
			' Clear must run after the fields above are created, because it uses _logger and
			' _attachments.
			Clear()
		End Sub

		Public Shared ReadOnly Property Instance As SendManager
			Get
				If _instance Is Nothing Then
					_instance = New SendManager()
				End If
				Return _instance
			End Get
		End Property

		''' <summary>
		''' Read only by the e-letter route, where it puts "E|" in front of every attachment key.
		''' </summary>
		Private _EBriefVerschlüsselt As Boolean
		''' <summary>
		''' Hinweis, dass ein ePostbrief verschlüsselt versendet wird.
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Property EBriefVerschlüsselt() As Boolean
			Get
				Return _EBriefVerschlüsselt
			End Get
			Set(ByVal value As Boolean)
				_EBriefVerschlüsselt = value
			End Set
		End Property

		''' <summary>
		''' Read only by the e-letter route, which then passes the empty letterhead template created
		''' by CreateEmptyLetterHead.
		''' </summary>
		Private _LeererBriefkopf As Boolean
		''' <summary>
		''' Wird genutzt, um ein Anschreiben als ePostbrief ohne Briefkopf zu versenden
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks>Für versenden als Mail wird diese Konfiguration nicht genutzt.</remarks>
		Public Property LeererBriefkopf() As Boolean
			Get
				Return _LeererBriefkopf
			End Get
			Set(ByVal value As Boolean)
				_LeererBriefkopf = value
			End Set
		End Property

		Private _AnschreibenHtml As String
		''' <summary>
		''' Eine HTML-Datei. Wenn die Datei nicht existiert, ist die Property als HTML-Inhalt interpretierbar.
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Property AnschreibenHtml() As String
			Get
				Return _AnschreibenHtml
			End Get
			Set(ByVal value As String)
				_AnschreibenHtml = value
			End Set
		End Property

		Private _AnschreibenRtf As String
		''' <summary>
		''' Eine RTF-Datei. Wenn die Datei nicht existiert, ist die Property als RTF-Inhalt innterpretierbar.
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Property AnschreibenRtf() As String
			Get
				Return _AnschreibenRtf
			End Get
			Set(ByVal value As String)
				_AnschreibenRtf = value
			End Set
		End Property

		''' <summary>
		''' Passed unchanged as the "recipient" property on the document channel route; the e-letter
		''' and e-mail routes do not read it.
		''' </summary>
		Private _Empfänger As String
		''' <summary>
		''' Empfänger der Nachricht. 
		''' Generell genügt der Empfängerschlüssel. Ist dieser nicht bekannt,
		''' muss er empfängerschlüssel::Vorname Nachname,Firma lauten.
		''' In diesem Fall wird der Beteiligtenkatalog geupdated - die Nachrticht wird
		''' jedoch an den Mandanten zugeordnet. 
		''' </summary>
		Public Property Empfänger() As String
			Get
				Return _Empfänger
			End Get
			Set(ByVal value As String)
				_Empfänger = value
			End Set
		End Property

		''' <summary>
		''' A value above zero selects the document channel route in VersendeAnschreiben and enables
		''' the mandate check.
		''' </summary>
		Private _EmpfängerAdrNr As Integer
		''' <summary>
		''' Empfänger der Nachricht
		''' </summary>
		Public Property EmpfängerAdrNr() As Integer
			Get
				Return _EmpfängerAdrNr
			End Get
			Set(ByVal value As Integer)
				_EmpfängerAdrNr = value
			End Set
		End Property

		Private _Betreff As String
		''' <summary>
		''' Nachrichtenbetreff
		''' </summary>
		Public Property Betreff() As String
			Get
				Return _Betreff
			End Get
			Set(ByVal value As String)
				_Betreff = value
			End Set
		End Property

		''' <summary>
		''' Passed as DKSKey only when ChannelUtils.IsSendingPerWebFile holds for the chosen
		''' channel.
		''' </summary>
		Private _Dokumentenkürzel As String
		''' <summary>
		''' Dokumenten-Bezeichner, wenn die Nachricht über einen eWebport
		''' verschickt wird.
		''' </summary>
		Public Property Dokumentenkürzel As String
			Get
				Return _Dokumentenkürzel
			End Get
			Set(value As String)
				_Dokumentenkürzel = value
			End Set
		End Property


		Private _Aktennummer As String
		''' <summary>
		''' Aktennummer der Zwangsvollstreckungsakte.
		''' </summary>
		Public Property Aktennummer() As String
			Get
				Return _Aktennummer
			End Get
			Set(ByVal value As String)
				_Aktennummer = value
			End Set
		End Property

		''' <summary>
		''' Version 7.1: Die Übergabe der Anlagen erfolgt als Collection
		''' </summary>
		Public ReadOnly Property Attachments As IList(Of String)
			Get
				Return _attachments
			End Get
		End Property

		''' <summary>
		''' Resets every letter property and empties the attachment list, but EmpfängerAdrNr keeps
		''' its previous value.
		''' </summary>
		Public Sub Clear()
			_attachments.Clear()
			AnschreibenRtf = String.Empty
			AnschreibenHtml = String.Empty
			Empfänger = String.Empty
			Betreff = String.Empty
			Aktennummer = String.Empty
			Dokumentenkürzel = String.Empty
			EBriefVerschlüsselt = False
			LeererBriefkopf = False
			_logger.Debug("SendManager: Clear")
		End Sub

		''' <summary>
		''' Holt eine EMail-Adresse für eine Adressnummer
		''' </summary>
		Private Function GetEMail(adrId As Integer) As String
			' Returns an empty string when no address is loaded, which makes the e-mail route skip
			' adding a recipient.
			Dim Adresse As galvolin.stm.Adresse = AdressenUtils.LoadAdresse(adrId)
			If (Adresse Is Nothing) Then
				Return String.Empty
			Else
				Return Adresse.MAIL
			End If
		End Function

		''' <summary>
		''' Erzeugt einen leer Briefkopf.
		''' </summary>
		Private Shared Function CreateEmptyLetterHead() As String
			' The file name in the temp folder is fixed, so the template is written only once and
			' later calls reuse it as long as it exists.
			Dim tempFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "Textbk.empty.email00.html")

			If (Not IO.File.Exists(tempFile)) Then
				Dim html As New List(Of String)()
				html.Add("<html><head></head><body>")
				' This $USERTEXT token has the same name that the inline-HTML branch of the
				' e-letter route sets through UI-$USERTEXT.
				html.Add("$USERTEXT")
				html.Add("</body></html>")
				IO.File.WriteAllLines(tempFile, html.ToArray())
			End If
			Return tempFile
		End Function


		''' <summary>
		''' Content tests look at the start of the string and file tests look at its end, both
		''' ignoring case; for example "&lt;HTML&gt;&lt;body&gt;" counts as HTML content and
		''' "brief.HTM" counts as an HTML file.
		''' </summary>
		Private Shared Function IsHtmlContent(value As String) As Boolean
			Return value.StartsWith("<html", StringComparison.InvariantCultureIgnoreCase)
		End Function

		Private Shared Function IsRtfContent(value As String) As Boolean
			Return value.StartsWith("{\rtf", StringComparison.InvariantCultureIgnoreCase)
		End Function

		Private Shared Function IsHtmlFile(filename As String) As Boolean
			Return filename.EndsWith(".html", StringComparison.InvariantCultureIgnoreCase) OrElse
				   filename.EndsWith(".htm", StringComparison.InvariantCultureIgnoreCase)
		End Function

		Private Shared Function IsRtfFile(value As String) As Boolean
			Return value.EndsWith(".rtf", StringComparison.InvariantCultureIgnoreCase)
		End Function

		Private Function VersendeAnschreibenAlsEBrief() As Boolean
			Dim raEBrief As New galvolin.common.out.RAEBrief
			If IsHtmlContent(AnschreibenHtml) Then
				' Inline HTML is flattened to one line because each proxy argument sits on its own
				' CRLF-separated line; for example "<html>" CRLF "<body>" becomes "<html> <body>".
				Dim sHtml As String = AnschreibenHtml.Replace(vbCrLf, " ").TrimEnd()
				raEBrief.sExtendedProxyArgs += $"{vbCrLf}UI-$USERTEXT={sHtml}"
			ElseIf IsHtmlFile(AnschreibenHtml) Then
				raEBrief.sExtendedProxyArgs += $"{vbCrLf}BodyHTMLFile={AnschreibenHtml}"
			Else
				' Anything that is neither HTML content nor an HTML path is treated as plain text,
				' and its line breaks are encoded as the ##br## marker.
				Dim sHtml As String = AnschreibenHtml.Replace(vbCrLf, "##br##")
				raEBrief.sRaEpostText = sHtml
			End If

			For Each att As String In _attachments
				' Encrypted sending changes only the first argument, for example "E|a.pdf"; the
				' second argument is always the plain path.
				If EBriefVerschlüsselt Then
					raEBrief.AddAttachment($"E|{att}", att)
				Else
					raEBrief.AddAttachment(att, att)
				End If
			Next
			raEBrief.sRaEpostBetreff = Betreff
			raEBrief.lEmpfaengerAdressNr = EmpfängerAdrNr
			raEBrief.sRaEpostAbsenderAktenNr = Aktennummer

			If LeererBriefkopf Then
				Dim tempFile As String = CreateEmptyLetterHead()
				raEBrief.sExtendedProxyArgs += $"{vbCrLf}UI-BKFile={tempFile}"
			End If
			' Waits for the send to finish, but the function returns True whatever happens,
			' because no result of Send is checked.
			raEBrief.bWartenBeiSend = True
			raEBrief.Send()
			Return True
		End Function

		Private Function VersendeAnschreibenAlsEMail() As Boolean
			' Uses the CDO mail component; the RTF letter and the encryption and letterhead
			' settings play no part on this route.
			Dim mailOut As New galvolin.common.out.EMail(EMail.MAIL_KOMPONENTE.CDO)

			Dim msg As String
			' Versende eines HTML-Inhaltes
			If IsHtmlContent(AnschreibenHtml) Then
				' Inline HTML has its line breaks removed, not replaced, an HTML file is read
				' whole, and anything else is sent as it is.
				msg = AnschreibenHtml.Replace(vbCrLf, String.Empty)
				' Versende eine Htmldatei.
			ElseIf IsHtmlFile(AnschreibenHtml) Then
				msg = IO.File.ReadAllText(AnschreibenHtml)
			Else
				' Versende ... was immer es ist
				msg = AnschreibenHtml
			End If

			Dim eMailAdresse As String = GetEMail(EmpfängerAdrNr)
			' Without a stored mail address the message is still sent, just with no To recipient
			' added here.
			If Not String.IsNullOrEmpty(eMailAdresse) Then
				' Wird nicht zwischen TO/CC/BCC unterschieden, wird automatisch der Empfänger (das TO) genutzt.
				mailOut.AddRecipientTo(eMailAdresse)
			End If

			For Each att As String In _attachments
				mailOut.AddAttachment(att)
			Next

			Dim res As galvolin.common.out.EMail.ERR_EMAIL = mailOut.SendMailDirect(Betreff, msg)
			' Only neo_nE_Success counts as success; every other error code yields False.
			Return (res = EMail.ERR_EMAIL.neo_nE_Success)
		End Function


		Private Function VersendeAnschreibenViaDocChannel(docChannel As Selvolio.Central.Documents.Channels.DocumentChannel, ByRef errorText As String) As Boolean
			errorText = String.Empty
			Dim body As String = String.Empty
			' Select Case compares the whole channel value, so a value that combines several
			' channels matches no case and the body stays empty.
			Select Case docChannel
				Case Selvolio.Central.Documents.Channels.DocumentChannel.EMail,
					 Selvolio.Central.Documents.Channels.DocumentChannel.EPost,
					 Selvolio.Central.Documents.Channels.DocumentChannel.Bea,
					 Selvolio.Central.Documents.Channels.DocumentChannel.EWebport
					If IsHtmlContent(AnschreibenHtml) Then
						body = AnschreibenHtml.Replace(vbCrLf, String.Empty)
					ElseIf IsHtmlFile(AnschreibenHtml) Then
						body = IO.File.ReadAllText(AnschreibenHtml)
					Else
						body = AnschreibenHtml
					End If
				Case Selvolio.Central.Documents.Channels.DocumentChannel.RichText
					'Ggf RTF aus Datei
					Using edRtf = New RichTextBox()
						If IsRtfContent(AnschreibenRtf) Then
							edRtf.Rtf = AnschreibenRtf
						ElseIf IsRtfFile(AnschreibenRtf) Then
							edRtf.LoadFile(AnschreibenRtf)
						Else
							' When the string is neither RTF content nor an .rtf path, it becomes
							' the body itself; edRtf.Text, which is empty then, is used only if
							' that string is empty.
							body = AnschreibenRtf
						End If
						If String.IsNullOrEmpty(body) Then
							body = edRtf.Text
						End If
					End Using
			End Select

			Dim attachments As String = String.Empty
			' Attachment paths are joined with "|", so a.pdf and b.pdf become "a.pdf|b.pdf"; with
			' no attachments the string stays empty.
			If _attachments.Count > 0 Then
				Dim arr As String() = _attachments.ToArray()
				attachments = String.Join("|", arr)
			End If

			' The recipient's channel settings are loaded first, and SelectedChannels is then
			' overwritten so that the requested channel replaces the stored one.
			_docChnlFunc.GetChannelSetting(EmpfängerAdrNr)
			_docChnlFunc.SelectedChannels = docChannel

			_docChnlFunc.SetProperty("recipient", Empfänger)
			_docChnlFunc.SetProperty("akte", Aktennummer)
			If ChannelUtils.IsSendingPerWebFile(docChannel) Then
				If String.IsNullOrEmpty(Dokumentenkürzel) Then
					' The default is written to the backing field, so "aM1" stays on the shared
					' instance for later sends until Clear.
					_Dokumentenkürzel = "aM1"
				End If
				_docChnlFunc.SetProperty("DKSKey", Dokumentenkürzel)
			End If
			_docChnlFunc.SetProperty("subject", Betreff)
			_docChnlFunc.SetProperty("body", body)
			_docChnlFunc.SetProperty("WaitUntilSend", True)

			Dim rc As Selvolio.Central.Documents.Channels.DocumentChannel = _docChnlFunc.SendFile(attachments)
			' SendFile returns a channel value, and any nonzero value converts to True and counts
			' as sent.
			If CBool(rc) = False Then
				errorText = "Dokument konnte nicht versendet werden"
			End If
			Return CBool(rc)
		End Function

		''' <summary>
		''' Versende ein Anschreiben mit Anlagen
		''' </summary>
		''' <returns>TRUE, Versand erfolgreich. Ansonsten false.</returns>
		''' <remarks>Alte 6.4er Version nutze andere Implementierung</remarks>
		Public Function VersendeAnschreiben(docChannel As Selvolio.Central.Documents.Channels.DocumentChannel, mandantOnly As Boolean, ByRef errorText As String) As Boolean
			errorText = String.Empty
			' A zero channel fails at once and leaves errorText empty, unlike the failed checks
			' that follow.
			If docChannel = 0 Then
				Return False
			End If

			If String.IsNullOrEmpty(Betreff) Then
				errorText = "Die Betreffzeile wurde nicht gesetzt!"
				_logger.Error("CSendManager: VersendeAnschreiben>Betreff nicht gesetzt.")
				Return False
			End If

			' One letter form is enough; the send fails only when both are empty.
			If String.IsNullOrEmpty(AnschreibenHtml) AndAlso String.IsNullOrEmpty(AnschreibenRtf) Then
				errorText = "Das Anschreiben wurde nicht gesetzt!"
				_logger.Error("CSendManager: VersendeAnschreiben>Anschreiben nicht gesetzt.")
				Return False
			End If

			' Prüfe, ob ein Kontakt angegeben wurde
			If mandantOnly AndAlso EmpfängerAdrNr > 0 Then
				Dim adr As galvolin.stm.Adresse = AdressenUtils.LoadAdresse(EmpfängerAdrNr)
				If adr Is Nothing = False AndAlso adr.Sel = "G" Then
					errorText = $"Die Nachricht soll nur an einen Mandanten übertragen werden.{vbCrLf}" &
								$"Die Adressnummer {EmpfängerAdrNr} ist als ""Gegner"" markiert."
					_logger.Error("CSendManager: VersendeAnschreiben>Empfänger ist kein Mandant.")
					Return False
				End If
			End If

			' A positive address number always takes the document channel route; otherwise an
			' e-letter is sent if the channel requires one, else an e-mail if the EMail flag is
			' set. For example, number 0 with a channel that has only the EMail flag and needs no
			' e-letter goes to VersendeAnschreibenAlsEMail, and any other case returns False with
			' errorText empty.
			If EmpfängerAdrNr > 0 Then ' ist ein neues Sendefeature, nur die Adresse anzugeben.
				Return VersendeAnschreibenViaDocChannel(docChannel, errorText)
			ElseIf ChannelUtils.IsELetterRequired(docChannel) Then
				Return VersendeAnschreibenAlsEBrief()
			ElseIf (docChannel And Selvolio.Central.Documents.Channels.DocumentChannel.EMail) = Selvolio.Central.Documents.Channels.DocumentChannel.EMail Then
				Return VersendeAnschreibenAlsEMail()
			End If
			Return False
		End Function
	End Class
End Namespace
