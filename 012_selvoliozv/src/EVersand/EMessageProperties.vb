' Collects what is needed for one outgoing electronic message (sender, recipients, subject, body,
' attachments, target folder and free key/value settings) and renders it as line-based key=value
' text. Subject, GKZ, the beA addresses, the shipment priority and the content type are not kept
' in fields but in the user-property dictionary, so the final loop of ToString writes them as
' {key}=value lines. IsValid checks sender, recipients, attachments, subject and optionally the
' body in that order, and stops at the first problem. GetEVersandConfigFileContent produces a
' second, shorter format built around the case number and the first recipient.
Namespace EVersand
Public Class EMessageProperties
	Public Enum ContentTypeEnum
		Undefined = 0
		beA = 1
		bebPo = 2
		Egvp = 3
		EMail = 4
	End Enum
	Public Enum FolderKeyEnum
		Undefined = 0
		beA = 1
		Deleted = 2
		Inbox = 3
		Outbox = 4
		Sent = 5
		Signature = 6
	End Enum

	Public Property Attachments As IList(Of AttachmentProperties)
		Get
			Return _Attachments
		End Get
		Set(value As IList(Of AttachmentProperties))
			' The list instance is kept and refilled, so references obtained from the getter stay
			' current; value must not be Nothing because it is enumerated.
			_Attachments.Clear()
			For Each a In value
				_Attachments.Add(a)
			Next
		End Set
	End Property
	Public Property GKZ As String
		Get
			Return GetUserProperty(KEY_GKZ)
		End Get
		Set(value As String)
			SetUserProperty(KEY_GKZ, value)
		End Set
	End Property
	Public Property BeaFrom As String
		Get
			Return Me.GetUserProperty(KEY_BEA_FROM)
		End Get
		Set(value As String)
			SetUserProperty(KEY_BEA_FROM, value)
		End Set
	End Property
	Public Property BeaTo As String
		Get
			Return Me.GetUserProperty(KEY_BEA_TO)
		End Get
		Set(value As String)
			SetUserProperty(KEY_BEA_TO, value)
		End Set
	End Property
	Public Property BodyHtml As String
		Get
			Return _BodyHtml
		End Get
		Set(value As String)
			_BodyHtml = value
		End Set
	End Property
	Public Property BodyHtmlFile As String
		Get
			Return _BodyHtmlFile
		End Get
		Set(value As String)
			_BodyHtmlFile = value
		End Set
	End Property
	Public Property BodyText As String
		Get
			Return _BodyText
		End Get
		Set(value As String)
			_BodyText = value
		End Set
	End Property
	Public Property BodyTextfile As String
		Get
			Return _BodyTextfile
		End Get
		Set(value As String)
			_BodyTextfile = value
		End Set
	End Property

	Public Property ContentType As ContentTypeEnum
		Get
			Return _ContentType
		End Get
		Set(value As ContentTypeEnum)
			' The old entry is removed first, so setting Undefined leaves no ContentType entry and
			' nothing is written for it; any other value is stored under the key as its
			' message/... string.
			If Me._UserProperties.ContainsKey(KEY_CONTENT_TYPE) Then
				Me._UserProperties.Remove(KEY_CONTENT_TYPE)
			End If
			Me._ContentType = value
			If value = ContentTypeEnum.Undefined Then
				Return
			End If
			SetUserProperty(KEY_CONTENT_TYPE, ContentTypeToString(value))
		End Set
	End Property
	Private Function ContentTypeToString(ct As ContentTypeEnum) As String
		Select Case ct
			Case Is = ContentTypeEnum.beA : Return "message/bea"
			Case Is = ContentTypeEnum.bebPo : Return "message/bebpo"
			Case Is = ContentTypeEnum.Egvp : Return "message/egvp"
			' E-mail maps to message/plain; any value outside the four cases, including Undefined,
			' gives an empty string.
			Case Is = ContentTypeEnum.EMail : Return "message/plain"
		End Select

		Return String.Empty
	End Function
	Public Property DeleteAttachments As Boolean
		Get
			Return _DeleteAttachments
		End Get
		Set(value As Boolean)
			_DeleteAttachments = value
		End Set
	End Property
	Public Property DeleteConfigFile As Boolean
		Get
			Return _DeleteConfigFile
		End Get
		Set(value As Boolean)
			_DeleteConfigFile = value
		End Set
	End Property
	Public Property FolderKey As FolderKeyEnum
		Get
			Return _FolderKey
		End Get
		Set(value As FolderKeyEnum)
			_FolderKey = value
		End Set
	End Property
	Public Property From As EMessageAddress
		Get
			Return _From
		End Get
		Set(value As EMessageAddress)
			_From = value
		End Set
	End Property
	Public Property MessageFile As String
		Get
			Return _MessageFile
		End Get
		Set(value As String)
			_MessageFile = value
		End Set
	End Property
	Public Property Overwrite As Boolean
		Get
			Return _Overwrite
		End Get
		Set(value As Boolean)
			_Overwrite = value
		End Set
	End Property
	Public Property ZvAktennummer As Akten.ZvAktennummer
		Get
			Return _ZvAktennummer
		End Get
		Set(value As Akten.ZvAktennummer)
			_ZvAktennummer = value
		End Set
	End Property
	''' <summary>
	''' (Optionale) Datei, in die e-Versand alle Daten und Fehlertexte kanalisieren soll.
	''' </summary>
	Public Property ResultFile As String
		Get
			Return _ResultFile
		End Get
		Set(value As String)
			_ResultFile = value
		End Set
	End Property
	Public Property ShowErrors As Boolean
		Get
			Return _ShowErrors
		End Get
		Set(value As Boolean)
			_ShowErrors = value
		End Set
	End Property
	Public Property SubFolderName As String
		Get
			Return _SubFolderName
		End Get
		Set(value As String)
			_SubFolderName = value
		End Set
	End Property
	Public Property Subject As String
		Get
			Return Me.GetUserProperty(KEY_SUBJECT)
		End Get
		Set(value As String)
			Me.SetUserProperty(KEY_SUBJECT, value)
		End Set
	End Property

	Public Property ShipmentPriority As String
		Get
			Return Me.GetUserProperty(KEY_ShipmentPriority)
		End Get
		Set(value As String)
			Me.SetUserProperty(KEY_ShipmentPriority, value)
		End Set
	End Property

	Public Property [To] As IList(Of EMessageAddress)
		Get
			Return _To
		End Get
		Set(value As IList(Of EMessageAddress))
			' Each recipient is rebuilt rather than stored. Benutzernummer becomes 0, the type is
			' forced to Recipient and Sachbearbeiterkürzel is emptied, so later changes to the
			' passed objects do not reach this message.
			_To.Clear()
			For Each ra As EMessageAddress In value
				AddRecipient(0, ra.Adressnummer, ra.DisplayName, ra.FullName, ra.AddressString, ra.Kommunikationsweg, EMessageAddress.EMessageAddressTypeEnum.Recipient)
			Next
		End Set
	End Property
	Public Property UiUsertext As String
		Get
			Return _UiUsertext
		End Get
		Set(value As String)
			_UiUsertext = value
		End Set
	End Property
	Public Property UiBkFile As String
		Get
			Return _UiBkFile
		End Get
		Set(value As String)
			_UiBkFile = value
		End Set
	End Property
	Public Sub AddRecipient(benutzernummer As Integer, adressnummer As Integer, displayname As String, fullname As String, adressstring As String, kw As EMessageAddress.KommunikationswegEnum, typ As EMessageAddress.EMessageAddressTypeEnum)
		Dim temp As New EMessageAddress(benutzernummer, adressnummer, displayname, fullname, adressstring, kw, typ)
		AddRecipient(temp)
	End Sub
	''' <summary>
	''' Adds the object itself without a duplicate check, so the same address can appear several
	''' times.
	''' </summary>
	Public Sub AddRecipient(t As EMessageAddress)
		_To.Add(t)
	End Sub
	Public Property UserProperties As Dictionary(Of String, String)
		Get
			Return _UserProperties
		End Get
		Set(value As Dictionary(Of String, String))
			' Replacing the dictionary also discards Subject, GKZ, the beA addresses, the shipment
			' priority and the content type entry, because they live in it.
			_UserProperties.Clear()
			For Each kvp In value
				_UserProperties.Add(kvp.Key, kvp.Value)
			Next
		End Set
	End Property


	Sub New()
		' Both collections must exist before Clear runs, because Clear empties them rather than
		' creating them; _To is created by Clear itself.
		Me._Attachments = New List(Of AttachmentProperties)
		Me._UserProperties = New Dictionary(Of String, String)
		Me.Clear()
	End Sub

#Region "User property functions"
	''' <summary>
	''' Blank keys are ignored. A key such as _Subject or GKZ reaches the same entry as the matching
	''' property and overwrites it.
	''' </summary>
	Public Sub AddUserProperty(key As String, value As String)
		If String.IsNullOrWhiteSpace(key) Then
			Return
		End If

		SetUserProperty(key, value)
	End Sub
	Private Function GetUserProperty(key As String) As String
		' Missing keys read as an empty string, so unset dictionary-backed properties never return
		' Nothing.
		Return If(_UserProperties.ContainsKey(key), _UserProperties.Item(key), String.Empty)
	End Function
	Private Sub SetUserProperty(key As String, value As String)
		If _UserProperties.ContainsKey(key) Then
			_UserProperties.Item(key) = value
		Else
			_UserProperties.Add(key, value)
		End If
	End Sub
	''' <summary>
	''' Formats one entry as {key}=value with CRLF pairs turned into ##BR##, e.g. key GKZ with value
	''' "A" CRLF "B" gives {GKZ}=A##BR##B; a blank key or an empty value gives an empty string.
	''' </summary>
	Private Function UserPropertyToString(kvp As KeyValuePair(Of String, String)) As String
		If String.IsNullOrWhiteSpace(kvp.Key) Then
			Return String.Empty
		End If
		If String.IsNullOrEmpty(kvp.Value) Then
			Return String.Empty
		End If

		Dim rc As New System.Text.StringBuilder("{")
		rc.Append(kvp.Key)
		rc.Append("}=")
		rc.Append(Me.ReplaceCrLf(kvp.Value))
		Return rc.ToString
	End Function
#End Region

	Private Function FolderkeyToString(key As FolderKeyEnum) As String
		Select Case key
			' beA maps to the folder name beAOutbox, not beA; Undefined and unknown values give an
			' empty string.
			Case Is = FolderKeyEnum.beA : Return "beAOutbox"
			Case Is = FolderKeyEnum.Deleted : Return "Deleted"
			Case Is = FolderKeyEnum.Inbox : Return "Inbox"
			Case Is = FolderKeyEnum.Outbox : Return "Outbox"
			Case Is = FolderKeyEnum.Sent : Return "Sent"
			Case Is = FolderKeyEnum.Signature : Return "Signature"
		End Select

		Return String.Empty
	End Function
	Private Function ReplaceCrLf(value As String) As String
		' Only the two-character CRLF sequence is replaced; a lone line feed or carriage return
		' passes through unchanged.
		Return value.Replace(vbCrLf, "##BR##")
	End Function
	Private Function ReplaceCrLfHtml(value As String) As String
		Return value.Replace(vbCrLf, "<br>")
	End Function

	Public Sub Clear()
		_Attachments.Clear()
		_BodyHtml = String.Empty
		_BodyHtmlFile = String.Empty
		_BodyText = String.Empty
		_BodyTextfile = String.Empty
		_ContentType = ContentTypeEnum.Undefined
		Me.DeleteAttachments = False
		Me.DeleteConfigFile = False
		Me.FolderKey = EMessageProperties.FolderKeyEnum.Undefined
		Me.From = New EMessageAddress
		_MessageFile = String.Empty
		_Overwrite = False
		Me.ResultFile = String.Empty
		' ShowErrors is the only flag reset to True, so by default ToString writes nothing for it.
		_ShowErrors = True
		_SubFolderName = ""
		' A fresh recipient list replaces the old one, so a list fetched from To earlier is no
		' longer part of this message.
		_To = New List(Of EMessageAddress)
		_UserProperties.Clear()
		_UiBkFile = String.Empty
		_UiUsertext = String.Empty
		Me.ZvAktennummer = Nothing
	End Sub
	Public Function IsValid(checkBodyText As Boolean, ByRef errorText As String) As Boolean
		Dim rc As Boolean = True

		' The checks run in a fixed order and only the first failure's text is returned: sender,
		' then recipients and attachments, then subject, then the body when checkBodyText is True.
		rc = Me.From.IsValid(errorText)
		If Not rc Then Return rc

		rc = RecipientIsValid(errorText)
		If Not rc Then Return rc

		If String.IsNullOrWhiteSpace(Me.Subject) Then
			errorText = "Betreff der Nachricht fehlt"
			Return False
		End If

		If checkBodyText AndAlso Not BodyIsValid() Then
			errorText = "Text der Nachricht fehlt"
			Return False
		End If

		Return rc
	End Function
	Private Function RecipientIsValid(ByRef errorText As String) As Boolean
		If _To.Count = 0 Then
			errorText = "Empfänger fehlt"
			Return False
		End If

		For Each kn In _To
			If Not kn.IsValid(errorText) Then Return False
		Next

		Dim index As Integer = 0
		For Each afn In _Attachments
			index += 1
			If Not afn.IsValid Then
				' The attachment number counts from 1, so a missing second file reports
				' "Attachment 2 (Datei '...') ist ungültig".
				errorText = String.Format("Attachment {0} (Datei '{1}') ist ungültig", index, afn.Filename)
				Return False
			End If
		Next

		Return True
	End Function
	Private Function BodyIsValid() As Boolean
		' Any one of the four body sources is enough.
		If Not String.IsNullOrEmpty(_BodyHtmlFile) Then Return True
		If Not String.IsNullOrEmpty(_BodyHtml) Then Return True
		If Not String.IsNullOrEmpty(_BodyTextfile) Then Return True
		If Not String.IsNullOrEmpty(_BodyText) Then Return True

		Return False
	End Function

	Private Function GetContentTypeByKommunikationsweg(kw As EMessageAddress.KommunikationswegEnum) As ContentTypeEnum
		Select Case kw
			Case Is = EMessageAddress.KommunikationswegEnum.beA : Return ContentTypeEnum.beA
			Case Is = EMessageAddress.KommunikationswegEnum.beBPo : Return ContentTypeEnum.bebPo
			Case Is = EMessageAddress.KommunikationswegEnum.Egvp : Return ContentTypeEnum.Egvp
			Case Is = EMessageAddress.KommunikationswegEnum.EMail : Return ContentTypeEnum.EMail
			' Communication ways without a content type, such as EVersand, give Undefined, which
			' lets ToString try the next recipient.
			Case Else : Return ContentTypeEnum.Undefined
		End Select
	End Function

	Public Function GetEVersandConfigFileContent(dialogTitle As String) As String
		' no validation!
		Dim data As New System.Text.StringBuilder
		' ZvAktennummer must be set before this call because its AsAktennummer is read directly;
		' after Clear it is Nothing.
		data.AppendLine($"AktenNr={Me.ZvAktennummer.AsAktennummer}")
		' Only the first recipient's address number is written; with no recipients the
		' null-conditional yields Nothing and the line reads AdressNr= with no value.
		data.AppendLine($"AdressNr={Me._To.FirstOrDefault?.Adressnummer}")
		If Not String.IsNullOrWhiteSpace(dialogTitle) Then
			data.AppendLine($"Title={dialogTitle}")
		End If

		data.AppendLine($"Subject={Me.Subject}")
		' Only BodyText is used here; the HTML and file body sources are not. It is written twice:
		' once wrapped in html/body with CRLF as <br>, and once with CRLF as ##BR##.
		If Not String.IsNullOrWhiteSpace(Me.BodyText) Then
			data.AppendLine($"BodyHTMLText=<html><body>{Me.ReplaceCrLfHtml(Me.BodyText)}</body></html>")
			data.AppendLine($"BodyText={Me.ReplaceCrLf(Me.BodyText)}")
		End If
		If _Attachments.Count > 0 Then
			Dim att As New List(Of String)
			Dim index As Integer = 0
			For Each a In _Attachments
				index += 1
				att.Add(a.Filename)
			Next
			If index > 0 Then
				' Filenames are joined as they are with |, without the option letters or the
				' existence check that AttachmentProperties.ToString applies.
				Dim attstring As String = String.Join("|", att.ToArray)
				data.AppendLine($"MainFiles={Me.ReplaceCrLf(attstring)}")
				' KeepFiles is the inverse of DeleteAttachments: True when the attachments are to
				' be kept.
				Dim deleteAtt = $"KeepFiles={If(DeleteAttachments = True, "False", "True")}"
				data.AppendLine(deleteAtt)
			End If
		End If
		' The subject is repeated as the {EAkteNote} entry, so an empty subject still gives this
		' line, with no value.
		data.AppendLine("{EAkteNote}=" & Me.Subject)

		Return data.ToString
	End Function
	Public Overrides Function ToString() As String

		Dim data As New System.Text.StringBuilder
		data.AppendLine("From=" & Me.From.ToString)

		For Each kn In _To
			data.AppendLine("To=" & kn.ToString)
			' An undefined content type is taken from the recipients. The first recipient whose
			' way maps to a content type sets it, and later recipients no longer change it. The
			' setter stores it in the user properties, so the closing loop writes it and it stays
			' set after this call.
			If Me.ContentType = ContentTypeEnum.Undefined Then
				Me.ContentType = GetContentTypeByKommunikationsweg(kn.Kommunikationsweg)
			End If
		Next

		' Only one body source is written, in the order HTML file, HTML text, text file, plain
		' text; the plain-text case adds both an HTML-wrapped form and a ##BR## form.
		If Not String.IsNullOrEmpty(_BodyHtmlFile) Then
			data.AppendLine("BodyHTMLFile=" & _BodyHtmlFile)
		ElseIf Not String.IsNullOrEmpty(_BodyHtml) Then
			data.AppendLine("BodyHTML=" & Me.ReplaceCrLfHtml(_BodyHtml))
		ElseIf Not String.IsNullOrEmpty(_BodyTextfile) Then
			data.AppendLine("BodyTextFile=" & _BodyTextfile)
		ElseIf Not String.IsNullOrEmpty(_BodyText) Then
			data.AppendLine("BodyHTML=<html>" & Me.ReplaceCrLfHtml(_BodyText) & "</html>")
			data.AppendLine("BodyText=" & Me.ReplaceCrLf(_BodyText))
		End If

		If _Attachments.Count > 0 Then
			Dim index As Integer = 0
			Dim af As String
			For Each a In _Attachments
				' AttachmentProperties.ToString returns empty for a missing file and also resets
				' that attachment, so such entries are skipped and not counted.
				af = a.ToString
				If String.IsNullOrWhiteSpace(af) Then Continue For
				index += 1
				data.AppendLine("Attachment=" & af)
			Next
			' DeleteAttachments=1 is written only when at least one attachment line was written.
			If index > 0 AndAlso Me.DeleteAttachments = True Then
				data.AppendLine("DeleteAttachments=1")
			End If
		End If

		' A folder key takes precedence over MessageFile: when it is set, MessageFile and
		' Overwrite are not written, and SubFolderName only appears together with a folder key.
		If Me.FolderKey <> FolderKeyEnum.Undefined Then
			data.AppendLine("FolderKey=" & Me.FolderkeyToString(_FolderKey))
			If Not String.IsNullOrEmpty(_SubFolderName) Then
				data.AppendLine("SubFolderName=" & _SubFolderName)
			End If
		ElseIf Not String.IsNullOrEmpty(_MessageFile) Then
			data.AppendLine("MessageFile=" & _MessageFile)
			If _Overwrite Then
				data.AppendLine("Overwrite=1")
			End If
		End If

		If Not _ShowErrors Then
			data.AppendLine("ShowErrors=0")
		End If

		If Not String.IsNullOrEmpty(Me.ResultFile) Then
			data.AppendLine("ResultFile=" & Me.ResultFile)
		End If

		If Me.DeleteConfigFile Then
			data.AppendLine("DeleteConfigFile=1")
		End If

		If Not String.IsNullOrWhiteSpace(_UiUsertext) Then
			data.AppendLine("UI-$USERTEXT=" & _UiUsertext)
		End If
		If Not String.IsNullOrWhiteSpace(_UiBkFile) Then
			data.AppendLine("UI-BKFile=" & _UiBkFile)
		End If

		For Each kvp In _UserProperties
			' Entries with a blank value are skipped, so cleared dictionary-backed properties such
			' as an empty Subject produce no line.
			If String.IsNullOrWhiteSpace(kvp.Value) Then Continue For
			data.AppendLine(Me.UserPropertyToString(kvp))
		Next

		Return data.ToString
	End Function
	Private Const KEY_BEA_FROM As String = "BeaFrom"
	Private Const KEY_BEA_TO As String = "BeaTo"
	Private Const KEY_CONTENT_TYPE As String = "ContentType"
	Private Const KEY_GKZ As String = "GKZ"
	''' <summary>
	''' Subject is stored under this underscore-prefixed key, so ToString writes it as
	''' {_Subject}=....
	''' </summary>
	Private Const KEY_SUBJECT As String = "_Subject"
	Private Const KEY_ShipmentPriority As String = "beAShipmentPriority"

	Private _Attachments As IList(Of AttachmentProperties)
	Private _BodyHtml As String
	Private _BodyHtmlFile As String
	Private _BodyText As String
	Private _BodyTextfile As String
	Private _ContentType As ContentTypeEnum
	Private _DeleteAttachments As Boolean
	Private _DeleteConfigFile As Boolean
	Private _FolderKey As FolderKeyEnum
	Private _From As EMessageAddress
	Private _MessageFile As String
	Private _Overwrite As Boolean
	Private _ResultFile As String
	Private _ZvAktennummer As Akten.ZvAktennummer
	Private _ShowErrors As Boolean
	Private _SubFolderName As String
	Private _To As IList(Of EMessageAddress)
	Private _UiUsertext As String
	Private _UiBkFile As String
	Private _UserProperties As Dictionary(Of String, String)
End Class
End Namespace
