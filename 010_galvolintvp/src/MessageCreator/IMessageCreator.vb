' Defines the contract for building an outgoing message. Callers set the recipient, subject, file
' numbers, free text, signature level and message type, and add attachments to the list.
' CreateMessage and CreateStylesheet return their output as strings, and GetDestinationPath
' returns a path for a given root directory.
Imports System.Collections.Generic
Imports talrevik.business.core.document
Imports System.Text

Namespace MessageCreator

    Public Interface IMessageCreator


        Property Signaturniveau() As Signaturniveau


        Property NachrichtenTyp() As NachrichtenTyp

        Property Empfaengername() As String

        Property Empfaengerkennung() As String

        Property Betreff() As String

        Property AzEmpfaenger() As String

        Property AzAbsender() As String

        Property Freitext() As String

        ''' <summary>
        ''' Read-only, so the list itself can't be swapped, only its contents changed.
        ''' </summary>
        ReadOnly Property Anhaenge() As IList(Of Anlage)

        ReadOnly Property Encoding() As Encoding

        Function CreateMessage() As String

        Function CreateStylesheet() As String

        Function GetDestinationPath(ByVal destinationRootDir As String) As String

    End Interface

    Public Enum Signaturniveau

        Ohne

        Fortgeschritten

        Qualifiziert

    End Enum

    Public Enum NachrichtenTyp

        AlgemeineNachricht

        HrBeteiligter

        MahnAntrag

        Testnachricht

    End Enum

    Public Enum AnlageArt

        Anhang

        Empfangsbekenntnis

        SonstigeAnlage

    End Enum

    Public Enum MessageLayout

        Handelsregister

        EGVP

    End Enum
End Namespace
