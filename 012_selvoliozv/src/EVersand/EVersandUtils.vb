' Supports the output step for a document in three ways. It renames and moves the output file
' after a description, it words the success message and the default message body, and it turns an
' address into an EMessageAddress recipient. AusgabeartEnum drives most of this:
' AusgabeartToString supplies the label used in messages, and MapAusgabeartToKommunikationsweg and
' GetAdressString feed GetRecipient.
Imports System.IO
Imports selvolio.zv.Akten
Imports selvolio.zv.Adressen
Imports selvolio.zv.Core
Imports galvolin.stm


Namespace EVersand

  Public Class EVersandUtils
    ''' <summary>
    ''' Direktdruck is 0 and the rest follow in declaration order. AusgabeartToString and
    ''' AusgabeErfolgsmeldung switch on these members.
    ''' </summary>
    Public Enum AusgabeartEnum
      Direktdruck = 0
      BEA
      beBPo
      Briefdatei
      EBrief
      EGVP
      EMail
      Entwurf
      EVersand
      GoMandantApp
      WebAkte
    End Enum

    ''' <summary>
    ''' Returns the path where the file ends up. A blank destination falls back to the root of the
    ''' source path. For example, "C:\tmp\a.pdf" with description "Brief" and no destination gives
    ''' "C:\Brief.pdf", provided the cleaning leaves "Brief" unchanged.
    ''' </summary>
    Public Shared Function _
      GetFileNameFromDescriptionAndMoveOriginal(ByVal sourceFilename As String, ByVal description As String,
                                                ByVal destinationpath As String) As String
      Dim newFilename As String =
            IO.Path.Combine(If(String.IsNullOrWhiteSpace(destinationpath),
                               IO.Path.GetPathRoot(sourceFilename), destinationpath),
                            GetFileNameFromDescription(sourceFilename, description))

      ' A case-insensitive match means the file is already in place, so nothing is moved.
      If StrComp(newFilename, sourceFilename, CompareMethod.Text) <> 0 Then
        ' File.Move fails when the target exists, so an existing file with that name is deleted
        ' first and then replaced.
        If File.Exists(newFilename) Then
          File.Delete(newFilename)
        End If

        File.Move(sourceFilename, newFilename)
      End If
      Return newFilename
    End Function

    Private Shared Function GetFileNameFromDescription(ByVal sourceFilename As String,
                                                       ByVal description As String) As String
      ' The cleaned source name is the fallback when the description is blank or cleans down to
      ' nothing.
      Dim newName As String = Utils.RemoveUnwantedCharacters(Path.GetFileNameWithoutExtension(sourceFilename))
      Dim extension As String = Path.GetExtension(sourceFilename)

      If Not String.IsNullOrWhiteSpace(description) Then
        Dim validName As String = Utils.RemoveUnwantedCharacters(description.Lautumschrift)
        If Not String.IsNullOrWhiteSpace(validName) Then
          newName = validName
        End If
      End If

      ' Path.ChangeExtension replaces whatever follows the last dot in newName. A dot kept in the
      ' description therefore cuts the name at that point before the source extension is added
      ' back.
      newName = Path.ChangeExtension(newName, extension)
      Return newName
    End Function


    ''' <summary>
    ''' For example, context "Schreiben" with BEA gives "Schreiben wurde als beA-Nachricht im
    ''' Postausgang gespeichert." Direktdruck puts the label first: "Direktdruck von Schreiben ist
    ''' erfolgt." A value outside the enum gives an empty string.
    ''' </summary>
    Public Shared Function AusgabeErfolgsmeldung(ByVal context As String,
                                                 ByVal ausgabeart As AusgabeartEnum) As String
      Dim meld As String = ""
      Dim ausgabeartString As String = AusgabeartToString(ausgabeart)
      Select Case ausgabeart
        Case AusgabeartEnum.BEA, AusgabeartEnum.beBPo, AusgabeartEnum.EGVP
          ausgabeartString = ausgabeartString & "-Nachricht"
          meld = String.Format("{0} wurde als {1} im Postausgang gespeichert.", context, ausgabeartString)
        Case AusgabeartEnum.EBrief, AusgabeartEnum.EMail
          meld = String.Format("{0} wurde als {1} im Postausgang gespeichert.", context, ausgabeartString)
        Case AusgabeartEnum.Briefdatei, AusgabeartEnum.Entwurf
          meld = String.Format("{0} wurde als {1} gespeichert.", context, ausgabeartString)
        Case AusgabeartEnum.EVersand, AusgabeartEnum.GoMandantApp, AusgabeartEnum.WebAkte
          meld = String.Format("{0} wurde an {1} übergeben.", context, ausgabeartString)
        Case AusgabeartEnum.Direktdruck
          meld = String.Format("{0} von {1} ist erfolgt.", ausgabeartString, context)
      End Select

      Return meld
    End Function

    ''' <summary>
    ''' An empty or Nothing salutation or closing gets a default. The context is appended directly
    ''' to "beigefügte", so "n Unterlagen" gives "beigefügten Unterlagen".
    ''' </summary>
    Public Shared Function GetDefaultMessageBody(ByVal sAnrede As String,
                                                 ByVal sContext As String,
                                                 ByVal sGrußformel As String) As String
      If Len(sAnrede) = 0 Then
        sAnrede = "Sehr geehrte Damen und Herren,"
      End If

      If Len(sGrußformel) = 0 Then
        sGrußformel = "Mit freundlichen Grüßen|"
      End If

      ' Each "|" becomes a line break. Because this conversion runs after substitution, a "|"
      ' inside the arguments also turns into a line break.
      Return Replace(Replace(Replace("AAA||beigefügteCCC erhalten Sie mit der Bitte um Kenntnisnahme.|||GGG", "AAA", sAnrede), "CCC", sContext), "GGG", sGrußformel).ReplaceAll("|", vbCrLf)
    End Function

    Public Overloads Shared Function AusgabeartToString(ByVal ausgabe As AusgabeartEnum) As String
      Select Case ausgabe
        Case AusgabeartEnum.BEA
          Return "beA"

        Case AusgabeartEnum.beBPo
          Return "beBPo"

        Case AusgabeartEnum.Briefdatei
          Return "Briefdatei"

        Case AusgabeartEnum.Direktdruck
          Return "Direktdruck"

        Case AusgabeartEnum.EBrief
          Return "E-Brief"

        Case AusgabeartEnum.EGVP
          Return "EGVP"

        Case AusgabeartEnum.EMail
          Return "E-Mail"

        Case AusgabeartEnum.Entwurf
          Return "Entwurf"

        Case AusgabeartEnum.EVersand
          Return "E-Versand"

        Case AusgabeartEnum.GoMandantApp
          Return "Go Mandant App"

        Case AusgabeartEnum.WebAkte
          Return "WebAkte"

        Case Else
          Return String.Empty

      End Select
    End Function

    ''' <summary>
    ''' Only beA, EGVP, beBPo, E-Mail and E-Versand have a channel, and every other kind maps to
    ''' Undefiniert.
    ''' </summary>
    Public Shared Function _
      MapAusgabeartToKommunikationsweg(ByVal ausgabeart As AusgabeartEnum) _
      As EMessageAddress.KommunikationswegEnum

      Select Case ausgabeart
        Case AusgabeartEnum.BEA
          Return EMessageAddress.KommunikationswegEnum.beA

        Case AusgabeartEnum.EGVP
          Return EMessageAddress.KommunikationswegEnum.Egvp

        Case AusgabeartEnum.beBPo
          Return EMessageAddress.KommunikationswegEnum.beBPo

        Case AusgabeartEnum.EMail
          Return EMessageAddress.KommunikationswegEnum.EMail

        Case AusgabeartEnum.EVersand
          Return EMessageAddress.KommunikationswegEnum.EVersand

        Case Else
          Return EMessageAddress.KommunikationswegEnum.Undefiniert
      End Select
    End Function


    ''' <summary>
    ''' The email name comes from Nach_Vorname, while the display name uses Vor_Nachname plus ",
    ''' Zus" when Zus is not empty.
    ''' </summary>
    Public Shared Function GetRecipient(ByVal adr As Adresse,
                                        ByVal ausgabeart As AusgabeartEnum) As EMessageAddress
      Dim emailname As String = adr.Nach_Vorname
      Dim kommunikationsweg As EMessageAddress.KommunikationswegEnum = EVersandUtils.MapAusgabeartToKommunikationsweg(ausgabeart)
      Dim address As String = GetAdressString(adr, ausgabeart)
      Dim displayname As String = adr.Vor_Nachname & If(Len(adr.Zus) = 0, String.Empty, String.Format(", {0}", adr.Zus))

      ' Integer.Parse throws when Nr is not a whole number, so the address needs a numeric Nr.
      Dim iAdressId As Integer = Integer.Parse(adr.Nr)

      Return New EMessageAddress(0, iAdressId, emailname, address, displayname, kommunikationsweg,
                                 EMessageAddress.EMessageAddressTypeEnum.Recipient)
    End Function

    Private Shared Function GetAdressString(ByVal adr As Adresse,
                                            ByVal ausgabeart As AusgabeartEnum) As String
      Select Case ausgabeart
        Case AusgabeartEnum.BEA
          ' Falls back to sGovelloID when the address has no beA id. Kinds other than BEA, EGVP
          ' and EMail get an empty address.
          Return If(AdressenExtensions.HasBeaId(adr), adr.BeaId, adr.sGovelloID)

        Case AusgabeartEnum.EGVP
          Return adr.sGovelloID

        Case AusgabeartEnum.EMail
          Return adr.MAIL

        Case Else
          Return ""
      End Select
    End Function

  End Class
End Namespace
