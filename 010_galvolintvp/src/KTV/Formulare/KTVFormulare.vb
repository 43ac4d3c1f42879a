' A plain list of KTVFormular entries, as built by KTVFormularController.
Imports System.Collections.Generic

Namespace KTV.Formulare
    Public Class KTVFormulare
        Inherits List(Of KTVFormular)
    End Class
End Namespace
