' Holds flags that record how a document record changed: whether it is new, has new files, was
' archived or changed only through preview creation. Two further switches control inheritance to
' children and from the parent. The class is hidden from designers and IntelliSense and is copied
' with Clone.
Imports Selvolio.EAkte.WebAkte.ORM

Imports talrevik.business.documentmanager
Imports talrevik.business.starttextverarbeitung
Imports talrevik.business.textverarbeitung
Imports Selvolio.Central.Global.Definitions
Imports talrevik.central.routines
Imports Selvolio.EAkte.Metadaten.Defaults
Imports Selvolio.EAkte.Metadaten
Imports Selvolio.Conversion.Interface
Imports talrevik.central.trace.utility
Imports talrevik.central.global.definitions
Imports talrevik.business.stammdaten
Imports talrevik.business.documentmanager.interfaces
Imports galvolin.bu.dms.authentication.interfaces
Imports talrevik.central.compression
Imports ram.shared.definitions.GlobalDefinitions

Imports talrevik.central.user.interface.components
Imports talrevik.business.windowsdatamanager
Imports Selvolio.EAkte.Metadaten.Lucene

Imports galvolin.bu.dms.Extensions

<System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Advanced)> _
<System.ComponentModel.Browsable(False)> _
Public Class DMSDocumentChangedAttributes
    Implements ICloneable
    ''' <summary>
    ''' Both inheritance switches start as True; every other flag starts as False.
    ''' </summary>
    Public Sub New()
        Me.InheritVSToChildren = True
        Me.InheritVSFromParent = True
    End Sub
    Public Property ChangedDueToCreatePreview As Boolean
    Public Property NewFiles As Boolean
    Public Property NewRecord As Boolean
    Public Property DD_Archived As Boolean
    Public Property InheritVSToChildren As Boolean
    Public Property InheritVSFromParent As Boolean

    ''' <summary>
    ''' A shallow copy suffices because every field is a Boolean, so the copy shares no state with
    ''' the original.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        Return Me.MemberwiseClone()
    End Function
End Class
