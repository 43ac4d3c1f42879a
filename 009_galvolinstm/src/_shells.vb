Public Class CommunicationIndexFileRoutines
End Class
Partial Public Class STMdataset
    Inherits DataSet
    Public Class AdressenTabDataTable
        Inherits DataTable
    End Class
    Public Class AktentabDataTable
        Inherits DataTable
    End Class
    Public Class VolltextTabDataTable
        Inherits DataTable
    End Class
End Class
