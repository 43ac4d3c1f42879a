' Keeps a DataTable of signature-field rows and offers string helpers for a length-prefixed value
' string and for swapping text markers. addNewSigFieldsRow creates the table if it is Nothing and,
' if it has no columns yet, lets formSigFelds add two name columns before it appends a row.
' ReplaceApersand and ReplaceLineBreak form a pair. The first turns CRLF into a percent marker
' built from a siCrypt constant. The second turns that marker back into CRLF.
Imports talrevik.business.documentmanager.interfaces.Model
Imports System.Security.Cryptography

Namespace DocumentModel
Public Class DocumentModel
''' <summary>
''' Starts as an empty table with no columns. The setter also accepts Nothing, and
''' addNewSigFieldsRow later replaces it.
''' </summary>
Private _pdfSigFields As DataTable = New DataTable

#Region "Private Konstanten"

#End Region

#Region "Variablen und Konstanten"
    Public Property SigFields As DataTable
        Get
            Return Me._pdfSigFields
        End Get
        Set(value As DataTable)
            Me._pdfSigFields = value
        End Set
    End Property

#End Region

#Region "Eigenschaften"
    ''' <summary>
    ''' The new row is always the last one, so Rows.Count - 1 addresses it. A table assigned from
    ''' outside with exactly one column makes Item(1) throw.
    ''' </summary>
    Public Sub addNewSigFieldsRow()
        If Me.SigFields Is Nothing Then
            Me.SigFields = New DataTable
        End If
        If Me.SigFields.Columns.Count = 0 Then
            formSigFelds()
        End If
        Me.SigFields.Rows.Add()
        Me.SigFields.Rows(Me.SigFields.Rows.Count - 1).Item(0) = New Object
        Me.SigFields.Rows(Me.SigFields.Rows.Count - 1).Item(1) = New Object
        ' When formSigFelds built the columns there are only two, so this branch runs only for a
        ' table assigned through SigFields with three or more columns.
        If Me.SigFields.Columns.Count > 2 Then
            Me.SigFields.Rows(Me.SigFields.Rows.Count - 1).Item(2) = New Object
        End If
    End Sub

    Private Sub formSigFelds()
        Dim colFieldName As DataColumn = New DataColumn("Signaturfeldname")
        Dim colFormFieldname As DataColumn = New DataColumn("FormFieldName")

        Me.SigFields.Columns.Add(colFieldName)
        Me.SigFields.Columns.Add(colFormFieldname)
    End Sub

    Public ReadOnly Property Hashcode() As Integer
        Get
            Dim sNullHash As String
            ' Zero formatted to twenty digits is a fixed string, so every instance returns the
            ' same hash within a process.
            sNullHash = Format(CLng("0"), "00000000000000000000")
            Return sNullHash.GetHashCode
        End Get
    End Property


#End Region

#Region "öffentliche Routinen"
    Public Sub getTableString(ByVal ValueTable As DataTable, ByVal lIntRowLaenge As Integer, ByVal sPreSqlLaenge As Integer, ByRef sValue As String)
        ' The prefix is rows times row length plus the pre-length, padded to six digits. For
        ' example, 3 rows of 100 plus 20 gives "000320", and sums above 999999 print more digits.
        ' Only column 0 of each row is appended after it.
        sValue = (ValueTable.Rows.Count * lIntRowLaenge + sPreSqlLaenge).ToString("000000")
        For Each dtRow As DataRow In ValueTable.Rows
            sValue = sValue & dtRow.Item(0)
        Next
    End Sub

    ''' <summary>
    ''' Die Funktion retourniert für einen &$
    ''' </summary>
    ''' <param name="sInput"></param>
    Public Shared Sub ReplaceApersand(ByRef sInput As String)
        ' "#A#" is replaced first. ReplaceLineBreak later undoes only the line-break step, so the
        ' ampersand stays. Only the CRLF pair is matched, and a lone LF is left as it is.
        sInput = Replace(sInput, "#A#", "&")
        sInput = Replace(sInput, ControlChars.NewLine, String.Format("%{0}010", siCrypt.Constants.SICRYPT_DEC_VAL))
    End Sub

    Public Shared Sub ReplaceLineBreak(ByRef sInput As String)
        sInput = Replace(sInput, String.Format("%{0}010", siCrypt.Constants.SICRYPT_DEC_VAL), ControlChars.NewLine)
    End Sub
#End Region

#Region "private Routinen"
#End Region

#Region "Event - Constructor"

    Public Sub New()
    End Sub

#End Region

End Class
End Namespace
