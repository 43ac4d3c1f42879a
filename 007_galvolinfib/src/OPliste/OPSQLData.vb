' Derives from OPData and overrides its open-item read, insert, update and undo members with
' bodies that do no work. The lookups and inserts return Nothing, and every Boolean operation
' returns False, so callers must handle these results without receiving any open-item data.
Option Explicit On

Namespace OPliste

Public Class OPSQLData
    Inherits OPData

    Public Overrides Function Get_OPsatz(ByVal RgNr As String) As OPBuchSatz
        Return Nothing
    End Function

    Friend Overrides Function Read_OPliste(ByVal Filter As galvolin.fib.Fibu.clsFilter, ByVal Anzeigeart As OPFunktionen.eAnzeigeart) As List(Of COPSatz)
        Return Nothing
    End Function

    Public Overrides Function SaveNew_OP(ByVal OPSatz As OPBuchSatz) As String
        Return Nothing
    End Function

    Public Overrides Function SaveNew_TeilOP(ByVal RgNr As String, ByVal OPTeilsatz As OPBuchTeilSatz) As Boolean
        Return False
    End Function

    Public Overrides Function Mahnlauf_Undo() As Boolean
        Return False
    End Function

    Public Overrides Function Update_OPHauptsatz(ByVal opsatz As OPBuchSatz) As Boolean
        Return False
    End Function

    Public Overrides Function Update_TeilOP(ByVal RgNr As String, ByVal OPTeilsatz As OPBuchTeilSatz) As Boolean
        Return False
    End Function

End Class
End Namespace
