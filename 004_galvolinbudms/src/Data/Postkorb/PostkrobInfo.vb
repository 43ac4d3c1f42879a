Imports galvolin.bu.dms.Data.DataSources

Namespace Data.Postkorb

    ''' <summary>
    ''' The unread documents of a user's E-Postkorb, kept as an XML file per user and pool beside the
    ''' archive (DMSDocumentDataSourceBase.QueryPostkorbInfo / SavePostkorbInfo).
    ''' </summary>
    <Serializable()>
    Public Class PostkrobInfo

        Public Property UserID As Short
        Public Property NewDocumentsRecordIDs As List(Of Integer) = New List(Of Integer)

        Public Sub markAsRead(recordID As Integer)
            If NewDocumentsRecordIDs IsNot Nothing Then NewDocumentsRecordIDs.RemoveAll(Function(id) id = recordID)
        End Sub

        Public Sub addAsUnread(recordID As Integer)
            If NewDocumentsRecordIDs Is Nothing Then NewDocumentsRecordIDs = New List(Of Integer)
            If Not NewDocumentsRecordIDs.Contains(recordID) Then NewDocumentsRecordIDs.Add(recordID)
        End Sub

        ''' <summary>Saves this info through the default data source.</summary>
        Public Sub save()
            Using ds As DMSDocumentDataSourceBase = DMSDocumentDataSourceBase.CreateNewDefaultDataSource
                ds.SavePostkorbInfo(Me)
            End Using
        End Sub

        Public Shared Function QueryPostkorbInfo(ds As DMSDocumentDataSourceBase, userID As Short) As PostkrobInfo
            Return ds.QueryPostkorbInfo(userID)
        End Function

        Public Shared Sub SavePostkorbInfo(ds As DMSDocumentDataSourceBase, info As PostkrobInfo)
            ds.SavePostkorbInfo(info)
        End Sub

    End Class

End Namespace
