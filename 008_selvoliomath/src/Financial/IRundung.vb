Namespace Financial
''' <summary>
''' Sammlung von allgemeinen Funktionen versch. Rundungsmethoden.
''' </summary>
Public Interface IRundung
    ''' <summary>
    ''' Rundet eine Zahl auf eine vorgegebene Anzahl von Nachkommastellen, dabei kann
    ''' eine von mehreren Regeln angewendet werden. Für eine genauere Beschreibung der
    ''' Rundungsregeln siehe <see cref="TRundungsmethode">TRundungsmethode</see>.
    ''' </summary>
    ''' <param name="wert">Der zu rundende Wert.</param>
    ''' <param name="nachkommastellen">Gewünschte Anzahl von Nachkommastellen des Ergebnisses.</param>
    ''' <param name="methode">Gewünschte Rundungsmethode.</param>
    ''' <returns>Der gerundete Wert.</returns>
    ''' <exception cref="System.ArgumentException">Unbekannte Rundungsmethode.
    ''' Tritt in Debug-Versionen auf.</exception>
    Function Runde(wert As Double, Optional nachkommastellen As Byte = 2,
                   Optional methode As TRundungsmethode = TRundungsmethode.rmKaufmaennisch) As Double
End Interface
End Namespace
