''' -----------------------------------------------------------------------------
''' <summary>
'''     Interface Definition für Konten
''' </summary>
''' -----------------------------------------------------------------------------
Public Interface iKontenDaten

    ''' <summary>
    ''' Same signature as iJournaldaten.listBuchungsjahre.
    ''' </summary>
    Function listBuchungsjahre(ByVal theFilePath As String, Optional ByVal iStartjahr As Integer = 0) As String()

    'Beachten: Function ist deshalb vom Typ Integer, weil die Anzahl Sätze in den Umbuchungs/Sammelsatz Konten sowohl als auch im Block Buchungszeile integriert sind.
    Function kontenFillBinary(ByRef theDS As FibuDataset, Optional ByVal sBuchungsJahr As String = "") As Integer

    ''' <summary>
    ''' Takes the dataset ByVal, unlike kontenFillBinary's ByRef, so saving cannot replace the
    ''' caller's reference.
    ''' </summary>
    Function kontenSave(ByVal myFibuDS As FibuDataset, ByVal sjahrgang As String) As Boolean

End Interface
