' Pairs a key with a Double amount that is parsed from text after any trailing non-numeric
' characters, such as a unit suffix, are trimmed off.
Imports System.Linq
Imports galvolin.fib.Kosten
Imports galvolin.fib.OPliste

Namespace Kosten

    Public Structure strucStundensatz
        Dim sSchluessel As String
        Dim dBetrag As Double

        Sub New(ByVal Schluessel As String, ByVal sBetrag As String)
            sSchluessel = Schluessel
            While Not IsNumeric(sBetrag.Last)
                sBetrag = sBetrag.Substring(0, sBetrag.Length - 1)
            End While
            dBetrag = sBetrag
        End Sub
    End Structure
End Namespace
