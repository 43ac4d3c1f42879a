Namespace elitxml.components
Public Class ElitXMLTempFileCollection
    Inherits CollectionBase


#Region "Elementzugriff (Public)"

    ''' <summary>
    ''' Gibt das Element der Liste mit dem angegebenen Wert zurück.
    ''' </summary>
    ''' <param name="id">Der Index des gesuchten Elements.</param>
    <System.ComponentModel.Bindable(True)> _
    Public Default ReadOnly Property Item(ByVal id As Integer) As model.dokument.dokumentlisteEintrag
        Get
            Return DirectCast(List.Item(id), model.dokument.dokumentlisteEintrag)
        End Get
    End Property
#End Region

#Region "Elementzugriff (Private)"
#End Region

#Region "Hinzufügen und Entfernen von Elementen (Public)"

    ''' <summary>
    ''' Fügt oItem hinzu.
    ''' </summary>
    ''' <param name="oItem">Das hinzuzufügende Element.</param>
    Public Sub Add(ByVal oItem As model.dokument.dokumentlisteEintrag)
        List.Add(oItem)
    End Sub

#End Region

#Region "Hinzufügen und Entfernen von Elementen (Private)"
#End Region
End Class
End Namespace
