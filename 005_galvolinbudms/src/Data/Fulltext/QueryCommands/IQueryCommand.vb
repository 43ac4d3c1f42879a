Option Strict On
Option Explicit On
Option Compare Binary

Namespace Data.Fulltext.QueryCommands
  ''' <summary>
  ''' Verallgemeinerung einer Query-Operation
  ''' </summary>
  ''' <remarks></remarks>
  Public Interface IQueryCommand

    ''' <summary>
    ''' Führt die Vergleichsoperation aus
    ''' </summary>
    ''' <param name="expression">Pfad + Text des Dokuments</param>
    ''' <returns>true bei Erfolg, sonst false</returns>
    ''' <remarks></remarks>
    Function Compare(ByVal expression As String) As Boolean

    ''' <summary>
    ''' Formatiert den Suchausdruck gemaess der Implementierung (z.B. 
    ''' Anfuehrungszeichen oder Fuzzy-Syntax bei der Advanced Query)
    ''' </summary>
    ''' <param name="var">Tabellenreferenz</param>
    ''' <param name="expression">Suchausdruck, z.B. "text" oder "a AND b" oder "a OR b"</param>
    ''' <returns>formatierter (zusammengesetzter) Suchausdruck</returns>
    ''' <remarks></remarks>
    Function Format(ByVal var As String, ByVal expression As String) As String

  End Interface
End Namespace
