' In elitxml.x06, Document extends DokMgrModel. On construction it creates an ElitXMLContent and
' places one Base_DocumentRE in that content's AllegatoCollection, so each new Document starts
' with one entry there. Its Dispose replaces the base one with Overloads, sets its own flag, then
' calls MyBase.Dispose, so the derived and base levels each keep their own disposed state.
' Participants and GovData here are this namespace's own classes, distinct from those in x08 and
' x13.
Imports System.ComponentModel
Imports System.Xml.Serialization

Namespace elitxml.x06
Public Class Document
    Inherits galvolin.tvp.dokmgr.model.DokMgrModel
    Implements IComponent

#Region "traditionell nötige Routinen (öffentlich) [Implement IComponent]"

    Private _disposed As Boolean = False

    ''' <summary>
    ''' The flag is checked before MyBase.Dispose, so a second call reaches neither level.
    ''' </summary>
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        If _disposed Then Exit Sub
        _disposed = True

        MyBase.Dispose()
    End Sub

    Event Disposed As EventHandler Implements IComponent.Disposed

    Public Sub New()
        MyBase.New()

        ' ElitXMLContent must be assigned before the next step, which reaches AllegatoCollection
        ' through it.
        Me.ElitXMLContent = New ElitXMLContent
        Dim oBase_DocumentRE As New Base_DocumentRE
        Me.ElitXMLContent.AllegatoCollection.Add(oBase_DocumentRE)

    End Sub


#End Region

#Region "Member"
    ''' <summary>
    ''' An untyped auto-property, so callers cast whatever they stored.
    ''' </summary>
    Public Property ElitDataDocument As Object
#End Region

#Region "Properties"
    Private _elitContent As ElitXMLContent

    Public Property ElitXMLContent() As ElitXMLContent
        Get
            Return _elitContent
        End Get
        Set(ByVal Value As ElitXMLContent)
            _elitContent = Value
        End Set
    End Property

    Private _elitXMLClasseSub2 As ElitXMLClasseSub
    Public Property ElitXMLClasseSub2() As ElitXMLClasseSub
        Get
            Return _elitXMLClasseSub2
        End Get
        Set(ByVal Value As ElitXMLClasseSub)
            _elitXMLClasseSub2 = Value
        End Set
    End Property

    Public Function gibTitelEinesDokuments() As String
        Return ""
    End Function

#End Region


    Public Overloads Function append(ByVal element As Global.galvolin.tvp.model.dokument.dokumentlisteEintrag) As CollectionBase
        Return Nothing
    End Function
End Class


#Region "Doc Komponenten"
Namespace components
End Namespace

#End Region


Partial Public Class ElitXMLContent
End Class

Public Class Participants
    Public Sub New()

    End Sub
End Class

Public Class GovData
    Public Sub New()

    End Sub
End Class


End Namespace
