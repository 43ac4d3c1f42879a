' Reads a recipient's document channel, a DocumentChannel flag set, from one shared Functions
' instance and answers questions about it. GetVersandweg and HasChannelSetting set query
' properties on that instance before asking it. SetDefaultVersandweg builds on GetVersandweg by
' adding a configured electronic channel, and the remaining functions test or combine single
' flags.
Imports Selvolio.Central.Documents.Channels

Namespace EVersand
Public Module ChannelUtils
  ''' <summary>
  ''' Every caller of the module shares this instance, and a property set by one call stays on it
  ''' for the next.
  ''' </summary>
  Dim _docChannel As New Functions()

  Public Function SetDefaultVersandweg(ByVal adrId As Integer, ByVal aktennummer As String) As Selvolio.Central.Documents.Channels.DocumentChannel
    Dim V = GetVersandweg(adrId, aktennummer)
    Dim config = Core.Configuration.Instance
    ' Only an empty channel or one that is exactly Drucker gets a default, so Drucker combined
    ' with any other flag comes back unchanged. E-mail wins when both settings are on, e.g.
    ' Drucker becomes Drucker Or EMail.
    If V = DocumentChannel.None OrElse V = DocumentChannel.Drucker Then
      If config.EMailÜbersendungsanschreiben Then
        V = V Or DocumentChannel.EMail
      ElseIf config.EBriefÜbersendungsnaschreiben Then
        V = V Or DocumentChannel.EBriefDechiffriert
      End If
    End If

    Return V
  End Function

  Public Function GetVersandweg(ByVal adrId As Integer, ByVal aktennummer As String) As Selvolio.Central.Documents.Channels.DocumentChannel
    ' Zero or negative ids skip the lookup and yield None.
    If adrId <= 0 Then
      Return Selvolio.Central.Documents.Channels.DocumentChannel.None
    End If

    ' All three properties are set before each lookup, so values left by an earlier call do not
    ' carry into this one.
    _docChannel.SetProperty("checkwebakte", False)
    _docChannel.SetProperty("checkadrwndonly", True)
    _docChannel.SetProperty("akte", aktennummer)
    Return _docChannel.GetChannelSetting(adrId)
  End Function

  ''' <summary>
  ''' Sets only checkadrwndonly, so checkwebakte and akte keep whatever an earlier GetVersandweg
  ''' left on the shared instance.
  ''' </summary>
  Public Function HasChannelSetting(ByVal adrId As Integer) As Boolean
    _docChannel.SetProperty("checkadrwndonly", True)
    Return _docChannel.HasChannelSetting(adrId)
  End Function

  ''' <summary>
  ''' True when any of GoMandantApp, EBrief, EBriefDechiffriert, EMail or WebAkte is set. Drucker or
  ''' Other alone gives False.
  ''' </summary>
  Public Function IsSendingRequired(ByVal V As DocumentChannel) As Boolean
    Dim result As Boolean = False
    If IsSendingPerGoApp(V) Then
      result = True
    ElseIf IsSendingPerELetter(V) Then
      result = True
    ElseIf IsSendingPerELetterDecrypted(V) Then
      result = True
    ElseIf IsSendingPerEMail(V) Then
      result = True
    ElseIf IsSendingPerWebFile(V) Then
      result = True
    End If
    Return result
  End Function
  Public Function IsELetterRequired(ByVal V As DocumentChannel) As Boolean
    Dim result As Boolean = False
    If IsSendingPerELetter(V) Then
      result = True
    ElseIf IsSendingPerELetterDecrypted(V) Then
      result = True
    End If
    Return result
  End Function

  Public Function IsOtherDespatch(vw As DocumentChannel) As Boolean
    Return ((vw And DocumentChannel.Other) = DocumentChannel.Other)
  End Function

  Public Function IsSendingPerGoApp(ByVal V As DocumentChannel) As Boolean
    Return ((V And DocumentChannel.GoMandantApp) = DocumentChannel.GoMandantApp)
  End Function

  Public Function IsSendingPerELetter(ByVal V As DocumentChannel) As Boolean
    Return ((V And DocumentChannel.EBrief) = DocumentChannel.EBrief)
  End Function

  Public Function IsSendingPerELetterDecrypted(ByVal V As DocumentChannel) As Boolean
    Return ((V And DocumentChannel.EBriefDechiffriert) = DocumentChannel.EBriefDechiffriert)
  End Function

  Public Function IsSendingPerEMail(ByVal V As DocumentChannel) As Boolean
    Return ((V And DocumentChannel.EMail) = DocumentChannel.EMail)
  End Function

  Public Function IsSendingPerWebFile(ByVal V As DocumentChannel) As Boolean
    Return ((V And DocumentChannel.WebAkte) = DocumentChannel.WebAkte)
  End Function

  ''' <summary>
  ''' Also requires core parameter 57 to be set, checked with a text comparison.
  ''' </summary>
  Public Function IsAktenRetentRequired(ByVal V As DocumentChannel) As Boolean
    Return IsSendingRequired(V) AndAlso Core.Parameter.IsSet(57, CompareMethod.Text)
  End Function

  ''' <summary>
  ''' The first matching flag in this order wins, so GoMandantApp Or EMail gives "Go App". Both
  ''' E-Brief flags give "E-Brief", and None or Other alone gives an empty string.
  ''' </summary>
  Public Function GetVersandwegAsString(ByVal vw As Selvolio.Central.Documents.Channels.DocumentChannel) As String
    Dim retVal As String = String.Empty

    If ((vw And DocumentChannel.GoMandantApp) = DocumentChannel.GoMandantApp) Then
      retVal = "Go App"
    ElseIf ((vw And DocumentChannel.EBrief) = DocumentChannel.EBrief) Then
      retVal = "E-Brief"
    ElseIf ((vw And DocumentChannel.EBriefDechiffriert) = DocumentChannel.EBriefDechiffriert) Then
      retVal = "E-Brief"
    ElseIf ((vw And DocumentChannel.EMail) = DocumentChannel.EMail) Then
      retVal = "E-Mail"
    ElseIf ((vw And DocumentChannel.Drucker) = DocumentChannel.Drucker) Then
      retVal = "Drucker"
    ElseIf ((vw And DocumentChannel.WebAkte) = DocumentChannel.WebAkte) Then
      retVal = "WebAkte"
    End If
    Return retVal
  End Function

End Module
End Namespace
