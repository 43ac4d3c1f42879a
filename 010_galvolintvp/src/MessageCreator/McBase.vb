' Holds the fields of one outgoing message and turns them into a string through a layout that each
' derived class supplies. The constructor stores recipient, subject, both reference numbers and
' free text, while the message type, signature level and attachments are set afterwards through
' the properties. The public CreateMessage reads the properties only when it is called and hands
' them to the protected overload, so changes made after construction still reach the output.
' Shared helpers map the enums to the texts the layouts write, and GetDestinationPath derives a
' per-message output path from the runtime user, the sender reference and the clock.
Imports galvolin.common.ramain

Namespace MessageCreator
Public MustInherit Class McBase
    Implements IMessageCreator


    Protected Const SignaturDefault As Signaturniveau = Signaturniveau.Ohne

    Public Property NachrichtenTyp As NachrichtenTyp = NachrichtenTyp.AlgemeineNachricht Implements IMessageCreator.NachrichtenTyp
    Public Property Signaturniveau As Signaturniveau = Signaturniveau.Ohne Implements IMessageCreator.Signaturniveau
    Public Property Empfaengername As String = String.Empty Implements IMessageCreator.Empfaengername
    Public Property Empfaengerkennung As String = String.Empty Implements IMessageCreator.Empfaengerkennung
    Public Property Betreff As String = String.Empty Implements IMessageCreator.Betreff
    Public Property AzEmpfaenger As String = String.Empty Implements IMessageCreator.AzEmpfaenger
    Public Property AzAbsender As String = String.Empty Implements IMessageCreator.AzAbsender
    Public Property Freitext As String = String.Empty Implements IMessageCreator.Freitext
    ''' <summary>
    ''' The list is created once per instance and can't be replaced, so callers add attachments to
    ''' it, and CreateMessage passes this same list on.
    ''' </summary>
    Public ReadOnly Property Anhaenge As IList(Of Anlage) = New List(Of Anlage) Implements IMessageCreator.Anhaenge



    ''' <summary>
    ''' Implementations get the values as arguments, so they can substitute defaults, such as for an
    ''' empty subject, without changing the properties.
    ''' </summary>
    Protected MustOverride Function CreateMessage(
        ByVal empfaengername As String,
        ByVal empfaengerkennung As String,
        ByVal betreff As String,
        ByVal azEmpfaenger As String,
        ByVal azAbsender As String,
        ByVal freitext As String,
        ByVal anhaenge As IList(Of Anlage)
        ) As String


    ''' <summary>
    ''' The backing fields are assigned directly, so a Nothing argument replaces the String.Empty
    ''' default; the message type and signature level keep their defaults.
    ''' </summary>
    Protected Sub New(
       ByVal empfaengername As String,
       ByVal empfaengerkennung As String,
       ByVal betreff As String,
       ByVal azEmpfaenger As String,
       ByVal azAbsender As String,
       ByVal freitext As String
       )
        _Empfaengername = empfaengername
        _Empfaengerkennung = empfaengerkennung
        _Betreff = betreff
        _AzEmpfaenger = azEmpfaenger
        _AzAbsender = azAbsender
        _Freitext = freitext
    End Sub

    Protected Function GetNachrichtentyp(nachrichtentyp As NachrichtenTyp) As String
        ' Any value not listed falls through to the same text as AlgemeineNachricht.
        Select Case nachrichtentyp
            Case NachrichtenTyp.AlgemeineNachricht
                Return "Allgemeine Nachricht"
            Case NachrichtenTyp.HrBeteiligter
                Return "HR-Beteiligter"
            Case NachrichtenTyp.MahnAntrag
                Return "Mahn-Antrag"
            Case NachrichtenTyp.Testnachricht
                Return "Testnachricht"
        End Select

        Return "Allgemeine Nachricht"
    End Function

    Protected Function GetSignaturniveau(signaturniveau As Signaturniveau) As String
        ' Any value not listed falls back to "no", the same as Ohne.
        Select Case signaturniveau
            Case Signaturniveau.Ohne
                Return "no"
            Case Signaturniveau.Fortgeschritten
                Return "fad"
            Case Signaturniveau.Qualifiziert
                Return "fqu"
        End Select

        Return "no"
    End Function

    Protected Function GetArtAsString(art As AnlageArt) As String
        Select Case art
            Case AnlageArt.Anhang
                Return "Anhang"
            Case AnlageArt.Empfangsbekenntnis
                Return "Empfangsbekenntnis"
            Case AnlageArt.SonstigeAnlage
                Return "Sonstige Anlage"
        End Select

        Return "Anhang"
    End Function

    Protected Function GetDateTimeAsUtsTimeString(dt As Date) As String
        ' The round-trip "o" format is applied to the value as given, without conversion, so a
        ' Local date carries its offset, a Utc date ends in Z, and an Unspecified date has
        ' neither.
        Return dt.ToString("o")
    End Function

    Protected Shared Function EncodeAktenzeichen(pool As String, akte As String) As String
        If String.IsNullOrEmpty(pool) Then pool = String.Empty
        ' With pool "AB" and akte "12/3" the result is "AB 12/3"; with an empty pool " 12/3" is
        ' trimmed to "12/3".
        Return String.Format("{0} {1}", pool, akte).TrimStart()
    End Function

    Public Function GetDestinationPath(destinationRootDir As String) As String Implements IMessageCreator.GetDestinationPath
        ' For user number 7 and AzAbsender "AB 12/3" the name is "7-AB 12_3-" plus a timestamp;
        ' "/" is replaced so that it doesn't form a subfolder, and "hh" gives a 12-hour clock with
        ' no AM/PM marker.
        Dim runtime = RARuntime.Instance
        Return destinationRootDir.CombinePath(
            runtime.RABenutzer.lNummer &
            "-" &
            Replace(Me.AzAbsender, "/", "_") &
            "-" &
            DateTime.Now.ToString("yyyyMMddhhmmssffff"))
    End Function


    Public Overridable Function CreateStylesheet() As String Implements IMessageCreator.CreateStylesheet
        ' Empty by default; layouts that have a stylesheet override this.
        Return String.Empty
    End Function

    ''' <summary>
    ''' With no access modifier this member is Public, and it is the entry point that feeds the
    ''' current property values into the layout.
    ''' </summary>
    Function CreateMessage() As String Implements IMessageCreator.CreateMessage
        Return CreateMessage(Me.Empfaengername, Me.Empfaengerkennung, Me.Betreff, Me.AzEmpfaenger, Me.AzAbsender, Me.Freitext, Me.Anhaenge)
    End Function

    Public Overridable ReadOnly Property Encoding() As Text.Encoding Implements IMessageCreator.Encoding
        Get
            ' UTF-8 unless a layout overrides it, as the Handelsregister layout does.
            Return System.Text.Encoding.UTF8
        End Get
    End Property
End Class
End Namespace
