Namespace Global.galvolin.bu.dms

    ''' <summary>
    ''' Access modes of the document management (flags), as RARuntime.RAGetActiveDMSModes reads them
    ''' from global.ini [SELVOLIO_DMS] DMS. galvolin.bu.dms's type: it belongs with the contracts in
    ''' 020 once the DMS parts (004/005/010/012/045) add their members.
    ''' </summary>
    <Flags>
    Public Enum DMSModes As Integer
        Die_Minimalen_DMS_Berechtigungen = 1
        Minimaler_Zugriff_auf_eigene_Dokumente = 2
        Volle_Rechte_laut_MA_Organisation = 4
        Mit_Lesen = 8
        All = Die_Minimalen_DMS_Berechtigungen Or Minimaler_Zugriff_auf_eigene_Dokumente Or Volle_Rechte_laut_MA_Organisation Or Mit_Lesen

        None = 0
        ' How a document's source (DMSDocumentFields.GetDMSMode) is kept: a letter file with its preview,
        ' text views for the office's word processor or Word, handled by the archive, or no valid source.
        DocAndPreview = &H10
        TextViewKTV = &H20
        TextViewWordTV = &H40
        HandledByA7 = &H80
        NotValid = &H100
        ' Sets of documents by those modes (a document belongs when its mode holds all bits of the set;
        ' AlleDokumente holds none, so every document belongs).
        AlleDokumente = None
        nurDokumente = DocAndPreview
        nurDokumenteDD = DocAndPreview
        nurSonstigeDokumente = HandledByA7
        Brief = DocAndPreview
        Text = TextViewKTV Or TextViewWordTV
        Druck = TextViewKTV Or TextViewWordTV
        DMS_PRINTABLE_FILES = TextViewKTV Or TextViewWordTV
        Standard = DocAndPreview Or TextViewKTV Or TextViewWordTV
        Posteingang = HandledByA7
        ' Parts of the document management that are switched on (global.ini [SELVOLIO_DMS] DMS).
        EAkte = &H200
        RADMS = EAkte
        EAkteZwei = EAkte
        dmsActive = EAkte
        Drucker = &H400
        Druckdatei = Drucker
        Druckdateien = Drucker
        File = &H800
        Dokumente = File
        Container = &H1000
        ' The names the save options of the word processing (010) test for: e-file, print file, text file.
        DMSEakte = EAkte
        DMSPapierformat = Druckdatei
        DMSTextformat = File
        dmsBriefDirect = &H2000
        ' Which documents a query of a case file returns.
        Akte = &H4000
        Active = &H8000
        classic = &H10000
    End Enum

End Namespace
