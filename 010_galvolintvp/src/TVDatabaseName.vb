''' <summary>
''' Names of the word processor's database tables and columns that the formatted-field specifications
''' (mdeRFCSpecification) bind their elements to.
''' </summary>
Public Class TVDatabaseName
    Public Class RFC_Spezifikation
        Public Const Tabelle As String = "RFC_Spezifikation"
        Public Const Spalte_memo As String = "memo"
    End Class
End Class

''' <summary>
''' The texts shown for those database fields.
''' </summary>
Public Class RAETVDatabaseFieldText
    Public Class RFC_Spezifikation
        Public Const _memo As String = "Spezifikation"
    End Class
End Class

''' <summary>
''' The input kind of a single box of a specification: free text.
''' </summary>
Public Class RInput_String
End Class
