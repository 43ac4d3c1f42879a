' Holds the list classes for DMS documents and a comparer for them. DMSDocumentList and
' ViewDMSDocumentList pass each base-class notification on as their own public event.
' ViewDMSDocumentList also weights query hits. While its QueryDocuments runs, a handler on the
' base DocumentCheckedByQuery event stores a match weight in each checked document's Data. A
' non-empty result is then sorted by that weight and by document date. DMSDocumentRecordIDComparer
' equates, hashes and orders documents by RecordID alone.
#Region "Using"

Imports galvolin.bu.dms.Data.DataSources
Imports galvolin.common.ramain

#End Region ' Using

Namespace Data

#Region "Class DMSDocumentList"

    ''' <summary>
    ''' List of <see cref="DMSDocumentFields">dms documents</see>.
    ''' </summary>
    <Serializable()>
    Public Class DMSDocumentList
        Inherits DMSDocumentListBase(Of DMSDocumentFields)

#Region "Events"

#Region "Event Progress"

        ''' <summary>
        ''' Each On… override below calls the base first and then raises the list's own event, so
        ''' outside subscribers are notified after the base handling has run.
        ''' </summary>
        Public Event Progress As ProgressEventHandler
        Protected Friend Overrides Sub OnProgress(ByVal e As ProgressEventArgs)
            MyBase.OnProgress(e)

            RaiseEvent Progress(Me, e)
        End Sub
#End Region ' Event Progress

#Region "Event DMSDocumentAdded"

        Public Event DMSDocumentAdded As DMSDocumentEventHandler
        Protected Friend Overloads Overrides Sub OnDMSDocumentAdded(ByVal e As DMSDocumentEventArgs)
            MyBase.OnDMSDocumentAdded(e)

            RaiseEvent DMSDocumentAdded(Me, e)
        End Sub

#End Region

#Region "Event DMSDocumentDeleted"

        Public Event DMSDocumentDeleted As DMSDocumentEventHandler
        Protected Friend Overloads Overrides Sub OnDMSDocumentDeleted(ByVal e As DMSDocumentEventArgs)
            MyBase.OnDMSDocumentDeleted(e)

            RaiseEvent DMSDocumentDeleted(Me, e)
        End Sub

#End Region

#Region "Event DocumentCheckedByQuery"

        Public Event DocumentCheckedByQuery As DMSDocumentQueryEventHandler
        Protected Friend Overrides Sub OnDocumentCheckedByQuery(ByVal e As DMSDocumentQueryEventArgs)
            MyBase.OnDocumentCheckedByQuery(e)

            RaiseEvent DocumentCheckedByQuery(Me, e)
        End Sub

#End Region

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Creates a new list.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Creates a new list.
        ''' </summary>
        Public Sub New(ByVal DataSource As DMSDocumentDataSourceBase)
            MyBase.New(DataSource)
        End Sub

#End Region

#Region "Protected method CreateInstance"

        ''' <summary>
        ''' Creates a new instance of the same type of
        ''' <see cref="DMSDocumentListBase">DMSDocumentListBase</see>.
        ''' </summary>
        Protected Friend Overrides Function CreateInstance() As DMSDocumentListBase
            ' The copy is built over the same DataSource, so lists the base creates through this
            ' method query the same store as this one.
            Return New DMSDocumentList(Me.DataSource)
        End Function

#End Region

    End Class

#End Region ' Class DMSDocumentList

#Region "Class ViewDMSDocumentList"

    ''' <summary>
    ''' List for view dialog of <see cref="DMSDocumentFields">DMS-Documents</see>.
    ''' </summary>
    ''' <remarks>
    ''' In order to set the search term color for search results in the views, the Data property
    ''' is used to set/save the corresponding search term key. (Auskunftsbereich, Diktatzeichen, etc.)
    ''' </remarks>
    Public Class ViewDMSDocumentList
        Inherits DMSDocumentListBase(Of ViewDMSDocumentFields)

#Region "Events"

#Region "Event Progress"

        Public Event Progress As ProgressEventHandler
        Protected Friend Overrides Sub OnProgress(ByVal e As ProgressEventArgs)
            MyBase.OnProgress(e)

            RaiseEvent Progress(Me, e)
        End Sub
#End Region ' Event Progress

#Region "Event DMSDocumentAdded"

        Public Event DMSDocumentAdded As DMSDocumentEventHandler
        Protected Friend Overloads Overrides Sub OnDMSDocumentAdded(ByVal e As DMSDocumentEventArgs)
            MyBase.OnDMSDocumentAdded(e)

            RaiseEvent DMSDocumentAdded(Me, e)
        End Sub

#End Region

#Region "Event DMSDocumentDeleted"

        Public Event DMSDocumentDeleted As DMSDocumentEventHandler
        Protected Friend Overloads Overrides Sub OnDMSDocumentDeleted(ByVal e As DMSDocumentEventArgs)
            MyBase.OnDMSDocumentDeleted(e)

            RaiseEvent DMSDocumentDeleted(Me, e)
        End Sub

#End Region

#Region "Event DocumentCheckedByQuery"

        Public Event DocumentCheckedByQuery As DMSDocumentQueryEventHandler
        Protected Friend Overrides Sub OnDocumentCheckedByQuery(ByVal e As DMSDocumentQueryEventArgs)
            MyBase.OnDocumentCheckedByQuery(e)

            RaiseEvent DocumentCheckedByQuery(Me, e)
        End Sub

#End Region

#End Region

#Region "Constructor"

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Inicialise a new instance of the <see cref="ViewDMSDocumentList"/> class.
        ''' </summary>
        ''' <param name="DataSource">the database which affects the query</param>
        Friend Sub New(ByVal DataSource As DMSDocumentDataSourceBase)
            ' Friend, so only code in the same assembly can bind a view list to a data source;
            ' outside callers get the parameterless constructor.
            MyBase.New(DataSource)
        End Sub

#End Region ' Constructor

#Region "Protected method CreateInstance"

        ''' <summary>
        ''' Creates a new instance of the same type of
        ''' <see cref="DMSDocumentListBase">DMSDocumentListBase</see>.
        ''' </summary>
        Protected Friend Overrides Function CreateInstance() As DMSDocumentListBase
            Return New ViewDMSDocumentList(Me.DataSource)
        End Function

#End Region ' Protected method CreateInstance

#Region "QueryDocuments"

        ''' <summary>
        ''' Weights are assigned by Document_CheckedByQuery while the base query checks each
        ''' document, so the handler must be attached before the base call. The Finally block
        ''' detaches it even when the query throws, so a later call does not attach it a second
        ''' time. The count from the base is returned unchanged.
        ''' </summary>
        Public Overrides Function QueryDocuments(ByVal options As DocumentsSearchOptions,
                                                 ByVal NewQuery As Boolean) As Integer
            AddHandler MyBase.DocumentCheckedByQuery, AddressOf Document_CheckedByQuery
            Try
                Dim count As Integer = MyBase.QueryDocuments(options, NewQuery)
                ' An empty result is not sorted.
                If (count > 0) Then
                    Sort(AddressOf Comparsion)
                End If

                Return count

            Finally
                RemoveHandler MyBase.DocumentCheckedByQuery, AddressOf Document_CheckedByQuery
            End Try
        End Function

        ''' <summary>
        ''' Orders by weight ascending, then by Dokumentdatum ascending. Example: weights 2 and 7
        ''' give 2 - 7 = -5, so x sorts first. With equal weights, x dated one day after y gives
        ''' Math.Sign(86400) = 1, so x sorts after y. A pair compares as equal (0) when either item
        ''' is Nothing, is not a ViewDMSDocumentFields, or has no Data.
        ''' </summary>
        Private Function Comparsion(ByVal x As DMSDocumentFields,
                                    ByVal y As DMSDocumentFields) As Integer
            If x IsNot Nothing AndAlso y IsNot Nothing Then
                Dim xvd As ViewDMSDocumentFields = TryCast(x, ViewDMSDocumentFields)
                Dim yvd As ViewDMSDocumentFields = TryCast(y, ViewDMSDocumentFields)
                If xvd IsNot Nothing AndAlso yvd IsNot Nothing AndAlso
                    xvd.Data IsNot Nothing AndAlso yvd.Data IsNot Nothing Then
                    ' Data holds the Integer set in Document_CheckedByQuery, so CInt recovers the
                    ' weight. Weights range from 0 to 10, so the subtraction cannot overflow.
                    Dim ret As Integer = CInt(xvd.Data) - CInt(yvd.Data)
                    If ret.Equals(0) Then
                        ' The time difference is reduced to its sign, so the result is -1, 0 or 1
                        ' and is not truncated into an Integer.
                        ret = Math.Sign((x.Dokumentdatum - y.Dokumentdatum).TotalSeconds)
                    End If

                    Return ret
                End If
            End If

            Return 0
        End Function

        ''' <summary>
        ''' Sums a weight over the kinds of match reported for the document. File contents count 5,
        ''' sender/recipient 2, and each of Sachbearbeiter, Diktatzeichen and filename 1, so the
        ''' maximum is 10. Example: a hit in the file contents and the filename gives 5 + 1 = 6.
        ''' </summary>
        Private Sub Document_CheckedByQuery(sender As Object, e As DMSDocumentQueryEventArgs)
            Dim weight As Integer = 0
            If e.Match.Contains(DMSDocumentQueryEventArgs.QueryMatch.Fulltext_FileContents) Then
                weight += 5
            End If
            If e.Match.Contains(DMSDocumentQueryEventArgs.QueryMatch.Fulltext_AbsenderEmpfaenger) Then
                weight += 2
            End If
            If e.Match.Contains(DMSDocumentQueryEventArgs.QueryMatch.Fulltext_Sachbearbeiter) Then
                weight += 1
            End If
            If e.Match.Contains(DMSDocumentQueryEventArgs.QueryMatch.Fulltext_Diktatzeichen) Then
                weight += 1
            End If
            If e.Match.Contains(DMSDocumentQueryEventArgs.QueryMatch.Fulltext_Filename) Then
                weight += 1
            End If
            ' Data is written even when the weight is 0, so every checked document has a value for
            ' Comparsion. The cast requires the item to be a ViewDMSDocumentFields, the type
            ' CreateItemInstance returns.
            CType(e.Document, ViewDMSDocumentFields).Data = weight
        End Sub
#End Region ' QueryDocuments

#Region "Override method CreateItemInstance"

        ''' <summary>
        ''' Items of this list are ViewDMSDocumentFields, which supplies the Data property that
        ''' carries the query weight.
        ''' </summary>
        Protected Friend Overrides Function CreateItemInstance() As DMSDocumentFields
            Return New ViewDMSDocumentFields()
        End Function

#End Region

    End Class

#End Region ' Class ViewDMSDocumentList

#Region "Class DMSDocumentRecordIDComparer"

    ''' <summary>
    ''' Two documents with the same RecordID count as equal and sort together, whatever their other
    ''' fields hold. Neither argument may be Nothing, since each method reads RecordID straight from
    ''' its arguments.
    ''' </summary>
    Public Class DMSDocumentRecordIDComparer
        Implements IEqualityComparer(Of DMSDocumentFields)
        Implements IComparer(Of DMSDocumentFields)

#Region "Contructor"

        Public Sub New()
        End Sub

#End Region

#Region "Method Equals"

        Public Overloads Function Equals(ByVal x As DMSDocumentFields, ByVal y As DMSDocumentFields) As Boolean Implements IEqualityComparer(Of DMSDocumentFields).Equals
            Return (x.RecordID.Equals(y.RecordID))
        End Function

#End Region ' Method Equals

#Region "Method GetHashCode"

        Public Overloads Function GetHashCode(ByVal obj As DMSDocumentFields) As Integer Implements IEqualityComparer(Of DMSDocumentFields).GetHashCode
            ' The hash is taken from RecordID only, so documents that Equals treats as equal hash
            ' alike, as hash-based collections and Distinct require.
            Return obj.RecordID.GetHashCode()
        End Function

#End Region ' Method GetHashCode 

#Region "Method Compare"

        Public Overloads Function Compare(ByVal x As DMSDocumentFields, ByVal y As DMSDocumentFields) As Integer Implements IComparer(Of DMSDocumentFields).Compare
            ' The order follows RecordID's own CompareTo, so it is consistent with Equals for the
            ' same ID.
            Return (x.RecordID.CompareTo(y.RecordID))
        End Function

#End Region ' Method Compare 

    End Class

#End Region ' Class DMSDocumentRecordIDComparer

End Namespace
