' Defines containers.elitxml.x13.types with a Document class and two empty classes, Participants
' and GovData. Document keeps a title, a primary-document number and a structure element id, and
' the longer constructor adds registration data and a resolution month. The values go into private
' fields that no member of the class exposes. elitDataDocument returns an Object created together
' with the instance.
Namespace containers
Namespace elitxml
Namespace x13
Namespace types
Public Class Document

#Region "Konstruktoren und Destruktoren"

    ''' <summary>
    ''' The parameterless constructor leaves every field at Nothing or False.
    ''' </summary>
    Public Sub New()
        'because the xml-serializer needs a parameterless default constructor
    End Sub

    ''' <summary>
    ''' sSuffix is accepted in both overloads but not stored.
    ''' </summary>
    Public Sub New(ByVal sDocumentTitel As String, ByVal _
                    sPrimaerdokumentnummer As String, ByVal _
                    sStructureElementID As String, _
                    ByVal sSuffix As String)

        Me._strDocumentTitel = sDocumentTitel
        Me._strPrimaerdokumentnummer = sPrimaerdokumentnummer
        Me._sPrimaerdoumentstructureElementid = sStructureElementID
    End Sub

    Public Sub New(ByVal sDocumentTitel As String, ByVal _
                   sPrimaerdokumentnummer As String, ByVal _
                   sStructureElementID As String, _
                   ByVal sSuffix As String, _
                   ByVal sAktenzeichen As String, _
                   ByVal sRegistrationnumberAuthority As String, _
                   ByVal vbIsGovernmentProgress As Boolean, _
                   ByVal sDocumentResolutionMonth As String)

        Me._strDocumentTitel = sDocumentTitel
        Me._strPrimaerdokumentnummer = sPrimaerdokumentnummer
        Me._sPrimaerdoumentstructureElementid = sStructureElementID
        ' The sAktenzeichen argument is stored as _sRegistrationNumber.
        Me._sRegistrationNumber = sAktenzeichen
        Me._sRegistrationnumberAuthority = sRegistrationnumberAuthority
        Me._vbIsGovernmentProgress = vbIsGovernmentProgress
        Me._sDocumentResolutionMonth = sDocumentResolutionMonth
    End Sub

#End Region

#Region "Private Variablen und Routinen"

    Private _strDocumentTitel As String
    Private _strPrimaerdokumentnummer As String
    Private _sPrimaerdoumentstructureElementid As String
    Private _sRegistrationNumber As String
    Private _sRegistrationnumberAuthority As String
    Private _vbIsGovernmentProgress As Boolean
    Private _sDocumentResolutionMonth As String
#End Region

#Region "Eigenschaften"
    Private _elitDataDocument As Object = New Object
    ''' <summary>
    ''' Because this is a Function, not a property, XmlSerializer does not write it. That serializer
    ''' handles only public properties and fields.
    ''' </summary>
    Public Function elitDataDocument() As Object
        Return Me._elitDataDocument
    End Function


#End Region

#Region "Öffentliche Routinen"

#End Region

#Region "Events"
#End Region
End Class

Public Class Participants


End Class

Public Class GovData


End Class

End Namespace
End Namespace
End Namespace
End Namespace
