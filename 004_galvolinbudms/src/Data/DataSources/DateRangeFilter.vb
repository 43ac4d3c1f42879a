' Two search filters for date ranges on documents. One supplies Dokumentdatum and the other
' EinfuegeDatum as the value that DateRangeFilterBase checks against the range given to the
' constructor.
Imports System.Linq.Expressions
Imports galvolin.bu.dms.DMSData
Imports galvolin.bu.dms.Data.Fulltext

Namespace Data.DataSources
    Friend Class DokumentdatumDateRangeFilter
        Inherits DateRangeFilterBase(Of DMSDocumentFields)

        Public Sub New(dateFrom As DateTime, dateTo As DateTime)
            MyBase.New(dateFrom, dateTo)
        End Sub

        Public Overrides Function DateValue(data As DMSDocumentFields) As Date
            Return data.Dokumentdatum
        End Function
    End Class
    Friend Class EinfuegeDatumDateRangeFilter
        Inherits DateRangeFilterBase(Of DMSDocumentFields)

        Public Sub New(dateFrom As DateTime, dateTo As DateTime)
            MyBase.New(dateFrom, dateTo)
        End Sub

        Public Overrides Function DateValue(data As DMSDocumentFields) As Date
            Return data.EinfuegeDatum
        End Function
    End Class

End Namespace
