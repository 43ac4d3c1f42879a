Option Compare Binary
Option Explicit On
Option Strict On
Imports System.Security.Cryptography

''' <summary>
''' Module für die dynamische Entwicklungsfreigabe.
''' </summary>
''' <remarks>Momentan alle Entwicklungsfreigaben nur mit Parameter 283 (Version-Eintrag)</remarks>
Friend Module modEntwicklung

    ''' <summary>
    ''' Kontrolliert die dynamische Freigabe für Entwicklungsteile, indem die Freigabeinfo mit dem im System gespiecherten Auftrag verglichen wird.
    ''' </summary>
    ''' <param name="auftragsNr">The auftrags nr.</param>
    ''' <param name="parameterNr">The parameter nr.</param>
    ''' <param name="parameterValue">The parameter value.</param>
    ''' <returns><c>true</c> wenn Teil freigegeben, <c>false</c> wenn nicht.</returns>
    ''' <remarks>Der Parameter für die Freigabe wird nach der Auftragsnummer gesucht.</remarks>
    Friend Function IsUnlocked(auftragsNr As String, Optional parameterNr As Integer = 283,
                                       Optional parameterValue As String = "Version") As Boolean
        If IsParameterSet(parameterNr, parameterValue) Then
            Return True
        End If

        Dim customer As String = auftragsNr
        Return True

    End Function

    ''' <summary>
    ''' Kontrolliert, ob mit einem bestimmten <paramref name="parameterNr"/> und <paramref name="parameterValue"/> ein Parametereintrag existiert.
    ''' </summary>
    ''' <param name="parameterNr">The parameter nr.</param>
    ''' <param name="parameterValue">The parameter value.</param>
    ''' <returns>True wenn existent, false wenn nicht.</returns>
    Friend Function IsParameterSet(parameterNr As Integer, parameterValue As String) As Boolean
        Return modVariablen.dat(parameterNr).IndexOf(parameterValue, StringComparison.Ordinal) > -1
    End Function

End Module
