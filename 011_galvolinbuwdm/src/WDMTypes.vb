''' <summary>
''' Types of the Windows Datamanager that its files use and that were missing: variable status
''' flags, field lengths of the WDM tables, and the interfaces of masks and pools.
''' </summary>
<Flags>
Public Enum VARSTAT
    UNKNOWN = 0
    WDMVAR = 1
    VIRTUAL = 2
    DELETE = 4
    WDMVARDELPROTECT = 8
End Enum

''' <summary>
''' Field lengths of the WDM tables, used when the tables are created and for the input limits.
''' </summary>
Public Class WDMTypes
    Public ReadOnly WDM_LEN_POOLBESCHREIBUNG As Integer = 50
    Public ReadOnly WDM_LEN_MASKENNAME As Integer = 50
    Public ReadOnly WDM_LEN_MASKENBESCHREIBUNG As Integer = 100
    Public ReadOnly WDM_LEN_MASKENPUBLISHER As Integer = 100
    Public ReadOnly WDM_LEN_VARNAME As Integer = 20
    Public ReadOnly WDM_LEN_VARBESCHREIBUNG As Integer = 100
    Public ReadOnly WDM_LEN_AKTENNUMMER As Integer = 30
End Class

Public Interface IWDMMaske
    Property MaskenId As Integer
    Property MaskenGUID As String
    Property Name As String
    Property Beschreibung As String
    Property PoolId As Integer
    Property Referat As Integer
    Property IsText As Boolean
    Property Status As WDMMaskenClass.eMSKSTATUS
    Property Publisher As String
    Property LastChanged As Object
    Property MaskenText As String
    Function GetAllVariableNamesFromTemplate(wdm As WDMClass) As IEnumerable(Of String)
    Function GetAllVariableNames(wdm As WDMClass) As IEnumerable(Of String)
End Interface

Public Interface IWDMPool
    Property PoolId As Integer
    Property Referat As Integer
    Property Beschreibung As String
End Interface

Partial Public Class WDMClass

    Public Enum eVARNAMESORTORDER
        VNSORT_NONE = 0
        VNSORT_BY_NAME_ASC = 1
        VNSORT_BY_NAME_DESC = 2
        VNSORT_BY_LEN_ASC = 3
        VNSORT_BY_LEN_DESC = 4
        VNSORT_arMat = VNSORT_BY_LEN_DESC
    End Enum

    ''' <summary>
    ''' Values of Status (entry Run of section "* Wizard *" in WDM.LOG).
    ''' </summary>
    Public Enum eWDMSTATUS
        WDMSTAT_READY = 2
    End Enum

End Class

''' <summary>
''' Sorts the rows of a list view by the text of one column; a click on a column header sets
''' SortColumn and SortOrder and calls Sort.
''' </summary>
Friend Class ListViewComparer
    Implements IComparer

    Public SortColumn As Integer
    Public SortOrder As SortOrder

    Public Sub New(listView As ListView)
        listView.ListViewItemSorter = Me
    End Sub

    Public Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
        Dim a = CType(x, ListViewItem), b = CType(y, ListViewItem)
        Dim sA = If(SortColumn < a.SubItems.Count, a.SubItems(SortColumn).Text, "")
        Dim sB = If(SortColumn < b.SubItems.Count, b.SubItems(SortColumn).Text, "")
        Dim result = String.Compare(sA, sB, StringComparison.CurrentCultureIgnoreCase)
        If SortOrder = SortOrder.Descending Then Return -result
        Return If(SortOrder = SortOrder.None, 0, result)
    End Function
End Class

''' <summary>
''' Form editor of form masks; WDMVariables keeps one instance while a form mask is shown.
''' </summary>
Public Class frmFE
    Inherits Form
End Class

Namespace Helper
    Friend Enum CommandComparsionOperator
        Equals
        NotEquals
        [Like]
        NotLike
    End Enum
End Namespace

''' <summary>
''' How JetEngine.GetConnectionString opens a Jet database.
''' </summary>
Public Enum ConnectionOpenMode
    [ReadOnly]
    [WriteOnly]
    ExclusiveWrite
End Enum
