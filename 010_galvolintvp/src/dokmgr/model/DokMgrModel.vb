' Component-style model holding an ArrayList of documents and an array of dokumentlisteEintrag
' entries. It implements IComponent directly: Site is an auto-property, the Disposed event is
' declared, and Dispose only sets a flag, so later calls return at once. The elitxml.x06 Document
' and x08 DocMgrModel classes derive from it.
Imports System.ComponentModel

Namespace dokmgr.model

Public Class DokMgrModel
    Implements IComponent

    Event Disposed As EventHandler Implements IComponent.Disposed

    Public Property Site() As ISite Implements IComponent.Site

    Private _disposed As Boolean = False

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        If _disposed Then Exit Sub

        _disposed = True
    End Sub

    Public Sub New()
    End Sub

    ''' <summary>
    ''' _Dokumente starts as an empty list, whereas _DokumentenListe stays Nothing until a caller
    ''' assigns an array.
    ''' </summary>
    Private _Dokumente As New ArrayList
    Public Property Dokumente() As ArrayList
        Get
            Return _Dokumente
        End Get
        Set(ByVal Value As ArrayList)
            _Dokumente = Value
        End Set
    End Property

    Private _DokumentenListe() As Global.galvolin.tvp.model.dokument.dokumentlisteEintrag
    Public Property DokumentenListe() As Global.galvolin.tvp.model.dokument.dokumentlisteEintrag()
        Get
            Return _DokumentenListe
        End Get
        Set(ByVal Value As Global.galvolin.tvp.model.dokument.dokumentlisteEintrag())
            _DokumentenListe = Value
        End Set
    End Property

End Class
End Namespace
