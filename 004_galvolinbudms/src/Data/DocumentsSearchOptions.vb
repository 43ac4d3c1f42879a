Imports galvolin.common.ramain

Namespace Data
''' <summary>
''' This class contains the search parameters for the DMS.
''' Note that in the SearchText property, operators are allowed. The property will reform the operators and register the logical
''' connector in the SearchText_OrArrayOfAndArray property.
''' </summary>
Public Class DocumentsSearchOptions

    ''' <summary>
    ''' OpUndefined only marks the state before the first token has been read.
    ''' </summary>
    Private Enum OperationType
        OpAND = 0
        OpOR = 1
        OpNone = 2
        OpUndefined = 3
    End Enum

    Private _SearchText As String

    ''' <summary>
    ''' Contains the collection of searched terms (can include AND and OR operators as string).
    ''' When setting, the two operators AND and OR will be identified in order to refill the 
    ''' SearchText_OrArrayOfAndArray property, which will contain the final collection of terms
    ''' (the search text is retrieved as array of OR's holding an array of AND's).
    ''' Note: duplicated spaces will be removed internally, before any operation is done.
    ''' If no AND or OR operator is held inside, no operators will be identified (as always).
    ''' </summary>
    Public Property SearchText As String
        Get
            Return Me._SearchText
        End Get
        Set(value As String)
            ' Parse the passed string and strip protential "AND" and "OR" to work with them 
            ' instead of strings.
            Dim lsTrimmedValue As String = value.RANoNothing.Trim
            ' A single Replace pass halves runs of spaces but does not fully collapse them. Four
            ' spaces become two, and only the next pass makes them one.
            Do While lsTrimmedValue.Contains("  ")
                lsTrimmedValue = lsTrimmedValue.Replace("  ", " ")
            Loop
            ' The getter returns this cleaned text, not the value that was assigned.
            Me._SearchText = lsTrimmedValue
            Dim lSearchTextSplitted() As String = lsTrimmedValue.Split(" "c)
            Dim lOrCollection As New LinkedList(Of IEnumerable(Of String))
            Dim lAndCollection As LinkedList(Of String) = Nothing
            Dim lLastOperation As OperationType = OperationType.OpUndefined
            Dim liIndex As Integer = 0
            For Each lSearchTextDetail As String In lSearchTextSplitted
                ' by default: _SearchText_OrArrayOfAndArray is nothing.
                ' when setting _SearchText, if an OR found:
                '   * an OR item is used
                '   * an AND item as well;
                ' otherwise:
                '   * only the OR item is used without adding anything to the AND item
                ' Hence: only the OR array item will hold the searched item!
                Dim lOldOperation As OperationType = lLastOperation
                If String.IsNullOrEmpty(lSearchTextDetail) = False Then
                    If lSearchTextDetail = "AND" OrElse lSearchTextDetail = "UND" Then
                        lLastOperation = OperationType.OpAND
                    Else
                        If lSearchTextDetail = "OR" OrElse lSearchTextDetail = "ODER" Then
                            lLastOperation = OperationType.OpOR
                        Else
                            lLastOperation = OperationType.OpNone
                        End If
                    End If
                Else
                    lLastOperation = OperationType.OpAND
                End If
                ' A repeated operator is skipped, so "a OR OR b" splits the same way as "a OR b".
                If lOldOperation.Equals(lLastOperation) AndAlso lLastOperation <> OperationType.OpNone Then
                    ' DO NOTHING IF
                    ' * NEW (old) AND OLD (next) ARE OF THE SAME KIND,
                    ' * EXCEPT if they are opNone.
                    ' ONLY check for: new = OpNone | OpUndefined
                Else
                    ' An operator at the very start is not treated as a connector and is added as
                    ' a literal search term.
                    If lOldOperation = OperationType.OpUndefined And lLastOperation <> OperationType.OpNone Then
                        ' first loop with any item other than EMPTY, AND or OR starts with a "Or" implicitly
                        lLastOperation = OperationType.OpNone
                    End If
                    ' stop saving the last OR or AND if it's the last value
                    If liIndex = lSearchTextSplitted.Length - 1 AndAlso (lLastOperation = OperationType.OpAND Or lLastOperation = OperationType.OpOR) Then
                        ' An operator in last position is likewise kept as a literal term.
                        lLastOperation = OperationType.OpNone
                    End If
                    ' search 4 operators
                    Select Case lLastOperation
                        ' No action is needed, because the next term joins the current AND group
                        ' anyway. Plain adjacent words are ANDed the same way.
                        Case OperationType.OpAND
                            ' lastoperation will end as AND... so, now do nothing
                        Case OperationType.OpOR
                            ' because last operator was AND
                            ' an OR collection is needed because it will contain the AND collection.
                            ' new OR collection:
                            lAndCollection = New LinkedList(Of String)
                            ' Each OR opens a new AND group, and the terms after it go into that
                            ' group.
                            lOrCollection.AddLast(lAndCollection)
                        Case OperationType.OpNone ' {important since now AND and OR are also catched here}
                            ' The first group is only created once there is a term to put into it.
                            If lAndCollection Is Nothing Then
                                lAndCollection = New LinkedList(Of String)
                                lOrCollection.AddLast(lAndCollection)
                            End If
                            lAndCollection.AddLast(lSearchTextDetail)
                        Case Else ' undefined
                            ' DO NOTHING
                    End Select
                End If
                liIndex += 1
            Next

            ' For example, "a b OR c AND d" gives {{a, b}, {c, d}}.
            Me.SearchText_OrArrayOfAndArray = lOrCollection

        End Set
    End Property

    ''' <summary>
    ''' Only the SearchText setter refills this. Assigning it directly does not update SearchText.
    ''' </summary>
    Public Property SearchText_OrArrayOfAndArray As IEnumerable(Of IEnumerable(Of String))
    Public Property SearchTextIn_FileContents As Boolean
    Public Property SearchTextIn_FileName As Boolean
    Public Property SearchTextBemerkung As String
    Public Property SearchTextSchlagwort As String()
    Public Property SearchTextRubrik As String()

    Public Property Search_DateFrom As Date?
    Public Property Search_DateTo As Date?

    Public Property SearchTextIn_AbsenderEmpfaenger As Boolean
    Public Property SearchTextIn_Sachbearbeiter As Boolean
    Public Property SearchTextIn_Diktatzeichen As Boolean



End Class
End Namespace
