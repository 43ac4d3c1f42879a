''' -----------------------------------------------------------------------------
''' <summary>
'''     Interface Definition für Journaldaten. 
''' </summary>
''' -----------------------------------------------------------------------------
Friend Interface iJournaldaten

    ''' <summary>
    ''' Lists the posting years under the given path; iStartJahr defaults to 0.
    ''' </summary>
    Function listBuchungsjahre(ByVal theFilePath As String, Optional ByVal iStartJahr As Integer = 0) As String()

    ''' <summary>
    ''' Loads one year's journal. The optional flags decide whether to clear the dataset first,
    ''' check the data, stay silent when there are no errors, build group sums, or use another pool
    ''' path.
    ''' </summary>
    Function journalFillBinary(ByVal theBuchungsjahr As String, Optional ByVal bDatasetLöschen As Boolean = True, Optional ByVal bDatenprüfen As Boolean = False, Optional ByVal bKeineMeldungOhneFehler As Boolean = True, Optional ByVal Gruppensumme As clsFunktionen.eJournalGruppensummen = clsFunktionen.eJournalGruppensummen.Keine, Optional ByVal sAlternativerPoolPath As String = "") As Boolean


    Property afibuds() As FibuDataset
    WriteOnly Property poolPath() As String

    Property DataCheckErrMsg() As Boolean

End Interface
