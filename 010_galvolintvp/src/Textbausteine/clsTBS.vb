' Holds text-block entries as name and description pairs and formats each into one display line.
' clsTBSListe is a plain List(Of clsTBS) that only adds a read-only group name, set once in its
' constructor.
Imports System.Collections.Generic
Namespace Textbausteine
Public Class clsTBS

#Region "EigenschaftsDeklarationen - TBS"

    Private sTBSName As String = String.Empty

    Private sTBSBezeichnung As String = String.Empty

    Private bTabAlsTrenner As Boolean

#End Region

#Region "Accessoren - Textbaustein"

    Public ReadOnly Property TBSName() As String

        Get
            Return sTBSName
        End Get

    End Property

    Public ReadOnly Property TBSBezeichnung() As String

        Get
            Return sTBSBezeichnung
        End Get

    End Property

    Public ReadOnly Property Textbaustein() As String

        Get
            ' An empty name yields a separator of 125 dashes and ignores the description.
            ' Otherwise name and description are joined by a tab, or by default by spaces that pad
            ' the name to 7 characters. For example "AB" is followed by 5 spaces and then the
            ' description; a name of 7 or more characters runs straight into the description.
            Dim sTBS As String = sTBSName
            If sTBS = String.Empty Then
                sTBS = StrDup(125, "-")
            Else
                If bTabAlsTrenner Then
                    sTBS &= vbTab
                Else
                    If sTBSName.Length < 7 Then sTBS &= Space(7 - sTBSName.Length)
                End If
                sTBS &= sTBSBezeichnung
            End If
            Return sTBS
        End Get

    End Property

#End Region

#Region "Konstruktoren - Textbaustein"

    Public Sub New(ByVal TBSName As String,
                    ByVal TBSBezeichnung As String)

        sTBSName = TBSName
        sTBSBezeichnung = TBSBezeichnung
        ' The two-argument constructor always uses space padding.
        bTabAlsTrenner = False

    End Sub

    Public Sub New(ByVal TBSName As String,
                   ByVal TBSBezeichnung As String,
                   ByVal bTrennerIstTab As Boolean)

        sTBSName = TBSName
        sTBSBezeichnung = TBSBezeichnung
        bTabAlsTrenner = bTrennerIstTab

    End Sub

#End Region

End Class

Public Class clsTBSListe
    Inherits List(Of clsTBS)

#Region "EigenschaftsDeklarationen"

    Private sGruppe As String

#End Region

#Region "Accessoren - Gruppe"

    Public ReadOnly Property Gruppe() As String

        Get
            Return sGruppe
        End Get

    End Property

#End Region


#Region "Konstruktoren - Gruppe"

    Public Sub New(ByVal GruppenName As String)

        sGruppe = GruppenName

    End Sub

#End Region

End Class

End Namespace
