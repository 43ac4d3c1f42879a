Option Explicit On
Option Strict On
Option Infer On

Imports galvolin.bu.dms.Data
Imports galvolin.common.GenericIDValueTo


Namespace Data
''' <summary>
''' Eine Kollektion (zur Zuordnung) für Onlinespeicher von Beteiligtendaten wie BetDKSKey (DKS-Keys sind KEYS, BetDKSKeys sind ITEMS!)<br/>
''' UMBENANNT: Vorher: <see cref="BeteiligterDKSVonAnMappingCollection"/>
''' </summary>
Public Class DKSVonAnCollection
    Inherits Generic.Dictionary(Of String, DKSVonAnItem)


    ''' <summary>
    ''' Wird ausgelöst wenn die Collection erneut eingelesen wurde.
    ''' </summary>
    <ComponentModel.Description("Wird ausgelöst wenn die Collection erneut eingelesen wurde.")>
    Public Event Changed As EventHandler

#Region "Kollektion"

#Region "Collection"
    ''' <summary>
    ''' Notwendig für die Befüllung
    ''' </summary>
    Private WithEvents _dksKeyCollection As DKSKeyCollection

    ''' <summary>
    ''' Zugriff auf unsere DKSKeyCollection (wirft das Changed-Event der Underlying-DKSKeyCollection weiter)
    ''' </summary>
    Public ReadOnly Property TheDKSKeyCollection As DKSKeyCollection
        Get
            Return _dksKeyCollection
        End Get
    End Property

    Friend Sub New()
        init()
    End Sub

    Private Sub init()
        _dksKeyCollection = DKSKeyCollection.Instance
        Me.Clear()

        Dim iPrefixCount As Integer = DKSDefinition.TheDKSKeyPrefixCount


        ' Every key is added once per prefix, so the count is keys times prefixes.
        For Each oKeyEntry As Generic.KeyValuePair(Of String, DKSKeyItem) In _dksKeyCollection
            If iPrefixCount > 0 Then
                For i As Integer = 0 To iPrefixCount - 1
                    Dim oBDKSItem As New DKSVonAnItem(DKSDefinition.getDKSKeyPrefixAt(i), oKeyEntry.Value)
                    ' IDs are prefix plus key ID, so a duplicate arises only when two such
                    ' concatenations match. The first one is kept.
                    If Not Me.ContainsKey(oBDKSItem.ID) Then
                        Me.Add(oBDKSItem.ID, oBDKSItem)
                    End If
                Next
            Else
                ' With no prefixes defined, each key still gets one entry under the unknown
                ' prefix.
                Dim oBDKSItem As New DKSVonAnItem(DKSDefinition.TheUnknownDKSKeyPrefix, oKeyEntry.Value)
                If Not Me.ContainsKey(oBDKSItem.ID) Then
                    Me.Add(oBDKSItem.ID, oBDKSItem)
                End If
            End If
        Next
    End Sub


    Private Sub _dksKeyCollection_Changed(ByVal sender As Object, ByVal e As System.EventArgs) Handles _dksKeyCollection.Changed
        ' The rebuild runs before Changed is raised, so handlers already see the new contents.
        init()
        RaiseEvent Changed(Me, e)
    End Sub


#End Region

#Region "Shared"

    ''' <summary>
    ''' Created during type initialization. The Friend constructor keeps outside code to this single
    ''' instance.
    ''' </summary>
    Private Shared _Instance As New DKSVonAnCollection

    ''' <summary>
    ''' Liefert die Instanz der Kollektion
    ''' </summary>
    Public Shared ReadOnly Property Instance() As DKSVonAnCollection
        Get
            Return _Instance
        End Get
    End Property

#End Region

#End Region


End Class
End Namespace
