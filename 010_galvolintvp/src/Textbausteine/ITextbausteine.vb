Imports talrevik.business.stammdaten.core
Imports talrevik.business.stammdaten
Imports talrevik.business.documentmanager


Namespace Textbausteine

    ''' <summary>
    ''' Schnittstelle für die Implementation der Verwaltung der Textbausteine. 
    ''' Textbausteine können an verschiedenen Stellen, z.B. im Rahmen von
    ''' Dokumentenvorlagen, eingesetzt werden.
    ''' </summary>
    Public Interface ITextbausteine


        ''' <summary>
        ''' The interface exposes only this count; callers cannot add or remove text modules through
        ''' it.
        ''' </summary>
        ReadOnly Property TBSListCount() As Integer
        ReadOnly Property TBSListe(ByVal iIndex As Integer) As clsTBSListe

    End Interface

End Namespace
