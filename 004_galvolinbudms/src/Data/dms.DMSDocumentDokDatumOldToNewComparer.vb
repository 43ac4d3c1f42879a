' Sorts DMSDocumentFields by ascending Dokumentdatum, so the earliest document comes first; it
' mirrors the new-to-old comparer and differs from it only by leaving out the negation.
Imports System.Collections.Generic
namespace Data
    ''' --------------------------------------------------------------------------------------------
    ''' <summary>
    ''' compares DMSDocumentfields by Dokumentdatum-Field
    ''' oldest documents first
    ''' </summary>
    ''' --------------------------------------------------------------------------------------------
    Public Class DMSDocumentDokDatumOldToNewComparer
        Implements IComparer(Of DMSDocumentFields)

        Public Function Compare(ByVal x As DMSDocumentFields, _
                                ByVal y As DMSDocumentFields) As Integer _
                                Implements IComparer(Of DMSDocumentFields).Compare
            ' The sign from CompareTo is returned unchanged, so an earlier x yields a negative
            ' value and sorts first, while equal dates yield 0 and leave their order to the sort
            ' routine.
            Return x.Dokumentdatum.CompareTo(y.Dokumentdatum)
        End Function
    End Class
End Namespace
