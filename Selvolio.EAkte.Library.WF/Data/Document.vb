' Selvolio.EAkte.Library.WF (no part holds it): a document with the Verfügungen and Notizen entered for it.
Imports galvolin.bu.dms.DMSData

Namespace Data

    ''' <summary>
    ''' A document of a case file as the Verfügung and Notiz dialogs see it. The lists stay Nothing
    ''' until something is entered; attachments share the case file of their document.
    ''' </summary>
    Public Class Document
        Public Sub New(akte As Aktennummer)
            oAktennummer = akte
        End Sub

        Public Property oAktennummer As Aktennummer
        ''' <summary>The DMS object behind it (document fields or an attachment).</summary>
        Public Property oDMSDocumentObject As Object
        Public Property lRecordID As Integer
        Public Property sBemerkung As String = String.Empty
        Public Property dtDatum As Date
        ''' <summary>Whether the entries also go to this (attachment) document.</summary>
        Public Property bSelected As Boolean = True
        Public Property Attachment As List(Of Document)
        Public Property Verfuegungen As List(Of Verfuegung)
        Public Property Notizen As List(Of Notiz)
    End Class

    ''' <summary>A Verfügung: an instruction from one user to another about the document.</summary>
    Public Class Verfuegung
        Private _text As String = String.Empty
        Private _toUserId As Short

        Public Property DMSVerfuegungObject As Object
        Public Property DMSVerfuegungRecordID As Integer
        ''' <summary>The kind (Postkorb, Verfügung, Frist, Wiedervorlage ...) as the DMS numbers it.</summary>
        Public Property Type As Integer
        Public Property FromUserId As Short
        Public Property [Date] As Date = Now
        Public Property IsErledigt As Boolean
        Public Property isAlsSofortnachricht As Boolean
        Public Property IsDirty As Boolean
        ''' <summary>The caller's mark, e.g. "Invalid" for a Verfügung whose recipient lacks the rights.</summary>
        Public Property Tag As Object

        Public Property ToUserId As Short
            Get
                Return _toUserId
            End Get
            Set(value As Short)
                If value <> _toUserId Then IsDirty = True
                _toUserId = value
            End Set
        End Property

        Public Property Text As String
            Get
                Return _text
            End Get
            Set(value As String)
                If value <> _text Then IsDirty = True
                _text = value
            End Set
        End Property

        ''' <summary>Whether the recipient may see case files of the case file's Referat.</summary>
        Public Function hatEmpfaengerReferatRechte(akte As Aktennummer) As Boolean
            Return akte Is Nothing OrElse galvolin.bu.dms.RAM.CRechteEWF.hasReferatRightX(ToUserId, akte.Referat)
        End Function

        ''' <summary>Whether the recipient may see case files of the case file's Sachbearbeiter.</summary>
        Public Function hatEmpfaengerSBRechte(akte As Aktennummer) As Boolean
            Return akte Is Nothing OrElse galvolin.bu.dms.RAM.CRechteEWF.hasSBRightX(ToUserId, akte.AktenSachbearbeiter)
        End Function
    End Class

    ''' <summary>A Notiz: a note on the document, kept as RTF.</summary>
    Public Class Notiz
        Public Property DMSNotizObject As Object
        Public Property DMSNotizRecordID As Integer
        Public Property FromUserId As Short
        Public Property [Date] As Date = Now
        Public Property RTFText As String = String.Empty

        ''' <summary>The text as it is saved: headed by the author and the time it was written.</summary>
        Public ReadOnly Property RTFTextWithStampForSaving As String
            Get
                Dim stamp = String.Format("{0:dd.MM.yyyy HH:mm} ({1})", [Date], FromUserId)
                Dim rtf = If(RTFText, String.Empty)
                If Not rtf.StartsWith("{\rtf") Then Return "{\rtf1\ansi " & stamp & "\par " & rtf.Replace("\", "\\").Replace("{", "\{").Replace("}", "\}").Replace(vbCrLf, "\par ") & "}"
                Dim body = rtf.IndexOf("\pard", StringComparison.Ordinal)
                If body < 0 Then body = rtf.IndexOf(" "c) + 1
                Return rtf.Insert(body, "\pard " & stamp & "\par ")
            End Get
        End Property
    End Class
End Namespace
