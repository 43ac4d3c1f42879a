' Sorts DMSDocumentFields so the most recent Dokumentdatum comes first, by negating the ascending
' date comparison; pass an instance to any sort that takes an IComparer(Of DMSDocumentFields).
Imports System.Collections.Generic
namespace Data
    ''' --------------------------------------------------------------------------------------------
    ''' <summary>
    ''' compares DMSDocumentfields by Dokumentdatum-Field
    ''' newest documents first
    ''' </summary>
    ''' --------------------------------------------------------------------------------------------
    Public Class DMSDocumentDokDatumNewToOldComparer
        Implements IComparer(Of DMSDocumentFields)
        Public Function Compare(ByVal x As DMSDocumentFields, _
                                ByVal y As DMSDocumentFields) As Integer _
                                Implements IComparer(Of DMSDocumentFields).Compare
            ' When x is dated later than y, CompareTo gives a positive value and the negation
            ' turns it negative, so x sorts before y; equal dates give 0 either way.
            Return x.Dokumentdatum.CompareTo(y.Dokumentdatum) * -1
        End Function
    End Class
End Namespace
