' Holds the rubric entries, each a key with a label and colour, as a single shared
' ColoredDataCollection keyed by string. The collection reads its data from Rubrik.msk, taken from
' the pool path when present there and otherwise from the data path. RubrikItem keeps keys as
' given and uses an empty key as its default.
Namespace Data
''' <summary>
''' Datenclass für Rubriken Kürzel + Bezeichnung + Farbe
''' </summary>
Public Class RubrikCollection
    Inherits ColoredDataCollection(Of String, RubrikItem)

#Region "Konstruktor"
    Friend Sub New()
    End Sub
#End Region

#Region "Properties"
    Friend Overrides ReadOnly Property Filename As String
        Get
            ' If the pool file is missing, the data path is returned without checking that it
            ' exists.
            Dim sMaskenFile As String = galvolin.common.ramain.StringExtensions.CombinePath(galvolin.common.ramain.RARuntime.Instance.RAPlatz.sPoolPath, "mas\Rubrik.msk")
            If Not System.IO.File.Exists(sMaskenFile) Then
                sMaskenFile = galvolin.common.ramain.StringExtensions.CombinePath(galvolin.common.ramain.RARuntime.Instance.RAPlatz.sDatPath, "mas\Rubrik.msk")
            End If
            Return sMaskenFile
        End Get
    End Property
#End Region

#Region "Shared Instance"
    ''' <summary>
    ''' Created when the type is initialized; the Friend constructor leaves Instance as the only way
    ''' in from outside the assembly.
    ''' </summary>
    Private Shared _Instance As New RubrikCollection

    ''' <summary>
    ''' Singleton der Collection
    ''' </summary>
    Public Shared ReadOnly Property Instance As RubrikCollection
        Get
            Return _Instance
        End Get
    End Property
#End Region
End Class

''' <summary>
''' Metadata-Klasse für Rubriken
''' </summary>
Public Class RubrikItem
    Inherits ColoredDataItem(Of String)

#Region "Constructor"
    Public Sub New()
    End Sub
#End Region

#Region "Methods"
    ''' <summary>
    ''' Keys are strings already, so the raw text is kept unchanged.
    ''' </summary>
    Protected Overrides Function ConvertString(value As String) As String
        Return value
    End Function
#End Region

#Region "Properties"
    Friend Overrides ReadOnly Property KeyDefaultValue As String
        Get
            Return String.Empty
        End Get
    End Property
#End Region
End Class
End Namespace
