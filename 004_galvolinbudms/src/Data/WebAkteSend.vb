' Sends an XML request to the WebAkte service through a client that is created on demand, and
' returns the service's raw response text. SendAnWeb takes a snapshot of the pending file uploads
' and passes control to StartSend, which logs the exchange, synchronises with the service and
' checks the response for an error element. When a failure text matches a known transport or login
' message, bRetrySendToWeb asks the user whether to retry. On retry it discards the client,
' rebuilds it from the access data and keeps the request text. The client, the access data and the
' last parsed error in WebErr are shared across these methods.
Imports galvolin.bu.dms.Data.DataSources
Imports galvolin.bu.dms.Data.Interfaces
Imports galvolin.bu.dms.Data.Interfaces.Entitites
Imports galvolin.bu.dms.Data.Interfaces.Types
Imports galvolin.common.contracts
Imports galvolin.common.Mime
Imports galvolin.common.ramain
Imports galvolin.common.tools
Imports System.Xml
Imports VB = Microsoft.VisualBasic

Namespace Data
	Friend Class WebAkteSend
		''' <summary>
		''' Only the outgoing request gets this prefix; SendAnWeb parses the request text without
		''' it.
		''' </summary>
		Private Const XMLISO As String = "<?xml version=""1.0"" encoding=""iso-8859-1""?>"
		Private m_WebAkteLib As RAWebakteClient.WebAkteClient = Nothing
		Private m_WebAkteZugang As WebAkteZugang = Nothing
		Private m_WebAkte As Boolean = False
		Private m_HatWebAkte As Boolean = False

		''' <summary>
		''' The client is created at most once, and only when the access data's WebAkte flag is set.
		''' Credentials and server settings are copied into it, with KanzleiID converted through
		''' RAToInteger using 0 as its fallback argument. Returns True whenever a client exists,
		''' including one made earlier.
		''' </summary>
		Private Function InitWebAkteLib() As Boolean
			If (m_WebAkteLib Is Nothing) AndAlso WebAkteZugangsdaten.WebAkte Then
				m_WebAkteLib = New RAWebakteClient.WebAkteClient()
				m_WebAkteLib.KanzleiID = m_WebAkteZugang.KanzleiID.RAToInteger(0)
				m_WebAkteLib.Login = m_WebAkteZugang.Login
				m_WebAkteLib.PWD = m_WebAkteZugang.PWD
				m_WebAkteLib.Server = m_WebAkteZugang.Server
				m_WebAkteLib.SSL = m_WebAkteZugang.SSL
				m_WebAkteLib.Url = m_WebAkteZugang.URL
			End If

			Return Not (m_WebAkteLib Is Nothing)
		End Function

		Public Sub New()
			m_WebAkteZugang = New WebAkteZugang()
		End Sub

		''' <summary>
		''' The access data is copied only when a non-empty login is given, and that sets both flags
		''' True. Otherwise the access data field stays unset and HatWebAkte comes from the
		''' argument.
		''' </summary>
		Public Sub New(ByVal zugang As WebAkteZugang, ByVal HatWebAkte As Boolean)
			If Not zugang Is Nothing AndAlso zugang.Login.Length > 0 Then
				m_WebAkteZugang = New WebAkteZugang()
				m_WebAkteZugang.Copy(zugang)
				m_WebAkte = True
				m_HatWebAkte = True
			Else
				m_WebAkte = False
				m_HatWebAkte = HatWebAkte
			End If
		End Sub

		Friend ReadOnly Property WebAkteZugangsdaten() As WebAkteZugang
			Get
				Return m_WebAkteZugang
			End Get
		End Property

		Friend ReadOnly Property LibWebAkte() As RAWebakteClient.WebAkteClient
			Get
				Return m_WebAkteLib
			End Get
		End Property

		''' <summary>
		''' Returns True when the response has an error element. The first such element fills WebErr
		''' with its inner text, its type attribute (default "0") and its source attribute. Text,
		''' number and description are cleared before parsing.
		''' </summary>
		Private Function XMLRequestError(ByVal sXML As String) As Boolean
			Dim xDoc As New XmlDocument()
			Dim xNodes As System.Xml.XmlNodeList = Nothing
			Dim ErrorX As Boolean = False

			WebErr.Text = Nothing
			WebErr.errNummer = "0"
			WebErr.errDescript = Nothing
			xDoc.LoadXml(sXML.ToXML())
			xNodes = xDoc.GetElementsByTagName("error")
			If Not xNodes Is Nothing AndAlso xNodes.Count > 0 Then
				With xNodes.Item(0)
					WebErr.Text = .InnerText
					ErrorX = True
					WebErr.HasError = True
					WebErr.errNummer = getXMLNodeAttribute(xNodes.Item(0), "type", "0")
					WebErr.errDescript = getXMLNodeAttribute(xNodes.Item(0), "source", Nothing)
				End With
			End If
			xNodes = Nothing

			Return ErrorX
		End Function

		''' <summary>
		''' Stellt nach Konvertierung in XML die komplette Anforderungen an die WebAkte. Das Ergebnis, als Codier UTF als XML wird zurückgegeben.
		''' </summary>
		Public Function SendAnWeb(ByVal sSendText As String) As String
			Dim sReturn As String
			Tools.clsDebug().Trace(XPtraceSysDebug.TraceEnter, "WebAkteZugang.SendAnWeb")
			If (Me.InitWebAkteLib()) Then
				' Metadata snapshot of the queued uploads, taken before sending so StartSend can
				' rebuild the upload list from it on a retry.
				Dim Files As Generic.List(Of t_FileUp) = New Generic.List(Of t_FileUp)
				Dim sMsg As String = String.Empty
				Dim bRetry As Boolean
				Try
					m_WebAkteLib.Request = XMLISO & sSendText
					Dim xDoc As New XmlDocument
					Dim xNode As XmlNode = Nothing

					xDoc.LoadXml(sSendText)
					xNode = xDoc.SelectSingleNode("//xml")

					' The first child of the xml root decides the error prefix. The listed get
					' requests count as fetching data and anything else counts as transferring;
					' sMsg stays empty when there is no child.
					If (Not xNode Is Nothing) AndAlso (xNode.ChildNodes.Count > 0) Then
						Select Case xNode.ChildNodes.Item(0).Name
							Case "getUserList", "getUser", "getRight",
									"getAkteList", "getAkteOverview", "getNewDocuments",
									"getDocument", "getRoomInfo", "getSchadenInfo", "getVersicherungsListe", "getVorschlagsliste"
								sMsg = "Problem beim Abholen von Daten aus der WebAkte"
							Case Else
								sMsg = "Problem beim Übertragen von Daten an die WebAkte"
						End Select
					End If
					xNode = Nothing

					For i As Integer = 0 To m_WebAkteLib.FileUploads.Count - 1
						Dim fi As RAWebakteClient.File = m_WebAkteLib.FileUploads.Item(i)
						Dim fiUP As New t_FileUp()

						fiUP.Aktennummer = fi.Aktennummer
						fiUP.dateiname = fi.Dateiname
						fiUP.Datum = fi.Datum
						fiUP.Dokumentdatum = fi.Dokumentdatum
						fiUP.Dokumenttitel = fi.Dokumenttitel
						fiUP.Erstelldatum = fi.Erstelldatum
						fiUP.Rubrum = fi.Rubrum

						Files.Add(fiUP)
					Next

					' A caught send failure is wrapped into an error XML string for the log.
					' bRetrySendToWeb decides whether it is offered for retry; otherwise the
					' failure text and the request are shown in a message box.
					Do
						bRetry = False
						Try
							Do
								Me.StartSend(bRetry, sMsg, Files)
							Loop While (bRetry)
						Catch ex As Exception
							Dim sErr As String = sMsg & ":" & Environment.NewLine & ex.Message
							sReturn = "<xml><error source='" & ex.Source & "'>" & sErr & "</error></xml>"
							Me.WriteWebAktenLog("", sReturn)

							If (Me.bRetrySendToWeb(sErr)) Then
								bRetry = True
							Else
								MessageBox.Show(sErr & Environment.NewLine & sSendText, "SELVOLIO E-Akte", MessageBoxButtons.OK, MessageBoxIcon.Error)
								If (Tools.clsDebug().RADebugFlag(XPtraceSysDebug.Monitor)) Then
									Tools.clsDebug().Monitor("WebAkteZugang.SendAnWeb", ex.Message)
								End If

								Exit Do
							End If
						End Try
						Files.Clear()
						Exit Do
					Loop

				Catch ex As Exception
					Tools.ErrorMessageWithMessagebox(ex)
				Finally
					Tools.clsDebug().Trace(XPtraceSysDebug.TraceLeave, "WebAkteZugang.SendAnWeb")
				End Try
			End If

			' The result is read from the client after the send, so the error XML built in the
			' handler is not what gets returned. Without a client the result is empty.
			If (m_WebAkteLib Is Nothing) Then
				sReturn = String.Empty
			Else
				sReturn = m_WebAkteLib.Response
			End If
			Return sReturn
		End Function

		''' <summary>
		''' Only four message fragments qualify, and then only if the user answers Retry. On retry
		''' the client and the stored settings access data are dropped, InitWebAkteLib rebuilds the
		''' client, and the saved request is put back. For example, "Error receiving result from
		''' server" plus Retry yields True and a fresh client carrying the same request.
		''' </summary>
		Private Function bRetrySendToWeb(ByVal sErrDesc As String) As Boolean
			Dim bReturn As Boolean = False

			If (sErrDesc.Contains("Error sending HttpRequest")) Then
				bReturn = True
			ElseIf (sErrDesc.Contains("Error receiving result from server")) Then
				bReturn = True
			ElseIf (sErrDesc.Contains("Received bad data from server")) Then
				bReturn = True
			ElseIf (sErrDesc.Contains("Benutzername oder Passwort falsch")) Then
				bReturn = True
			Else
				bReturn = False
			End If

			If (bReturn) Then
				If (vbRetry = RARuntime.Instance.RAMsgBoxEx(sErrDesc, MsgBoxStyle.RetryCancel Or MsgBoxStyle.Critical Or MsgBoxStyle.DefaultButton1, "SELVOLIO E-Akte", "", 0)) Then
					bReturn = True
				Else
					bReturn = False
				End If
			End If

			If (bReturn) Then
				Dim sRequest As String = m_WebAkteLib.Request

				m_WebAkteLib = Nothing

				Main.Settings.m_WebAkteZugangdaten = Nothing
				m_WebAkte = False

				If (Me.InitWebAkteLib()) AndAlso (Not m_WebAkteLib Is Nothing) Then
					m_WebAkteLib.Request = sRequest
				End If
			End If

			Return bReturn
		End Function

		''' <summary>
		''' When bRetry is True, the client's upload list is replaced by new File objects built from
		''' the snapshot, each reloading its content from its file name. The request and response
		''' are then logged around Sync. An error element in the response leads to the retry prompt,
		''' whose answer is returned.
		''' </summary>
		Private Function StartSend(ByVal bRetry As Boolean, ByVal sMsg As String, ByVal Files As Generic.List(Of t_FileUp)) As Boolean
			If (bRetry) Then
				m_WebAkteLib.FileUploads.Clear()
				If (Files.Count > 0) Then
					For Each fiUP As t_FileUp In Files
						Dim fi As RAWebakteClient.File = New RAWebakteClient.File()

						fi.Aktennummer = fiUP.Aktennummer
						fi.Dateiname = fiUP.dateiname
						fi.Datum = fiUP.Datum
						fi.Dokumentdatum = fiUP.Dokumentdatum
						fi.Dokumenttitel = fiUP.Dokumenttitel
						fi.Erstelldatum = fiUP.Erstelldatum
						fi.Rubrum = fiUP.Rubrum
						fi.Load(fi.Dateiname)
						m_WebAkteLib.FileUploads.Add(fi)
					Next
				End If
			End If

			' jetzt senden
			bRetry = False

			Me.WriteWebAktenLog(m_WebAkteLib.Request, "")
			Tools.EA_DeBug("sendAnWeb", "Starte Sendung: " & CStr(Now))
			m_WebAkteLib.Sync()
			Tools.EA_DeBug("sendAnWeb", "Ende Sendung: " & CStr(Now))
			Me.WriteWebAktenLog("", m_WebAkteLib.Response)

			If (Me.XMLRequestError(m_WebAkteLib.Response)) Then
				bRetry = Me.bRetrySendToWeb(sMsg & ":" & ControlChars.NewLine & Me.WebErr.Text)
			End If

			Return bRetry
		End Function

		Private Sub WriteWebAktenLog(ByVal sRequest As String, ByVal sResponse As String)
		End Sub

		''' <summary>
		''' Last error parsed by XMLRequestError; StartSend reads its Text to build the retry
		''' prompt.
		''' </summary>
		Public WebErr As WebAkteError

		Public Structure WebAkteError
			Public errNummer As String
			Public errDescript As String
			Public Text As String
			Public HasError As Boolean
		End Structure

		''' <summary>
		''' Holds only metadata and the file name, not file content; StartSend reloads the content
		''' from the file name.
		''' </summary>
		Private Structure t_FileUp
			Public Aktennummer As String
			Public dateiname As String
			Public Datum As String
			Public Dokumentdatum As String
			Public Dokumenttitel As String
			Public Erstelldatum As String
			Public Rubrum As String
		End Structure
	End Class
End Namespace
