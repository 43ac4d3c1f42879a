' Fixed numbers 101 to 154, most tagged by a trailing note; the caller-named members follow
' implicitly from 155 to 176, directly after RATEXT_EU_LAENDER with no gap.
Namespace common.contracts
Public Enum RAResStringID
    ''' <summary>
    ''' The explicit values leave out 103 to 105, 117 to 121, 125 to 127, 135, 137 to 139, 141 to
    ''' 149 and 152, so no member carries those numbers.
    ''' </summary>
    RASORT_TOOLTIPTEXT = 101                                'Sortieren-Tooltiptext
    RASUBTITELTEXT = 102                                    'Sub-Titel-Textkomponente
    RACLIPMSGTEXT = 106                                     'RaClipMsgText
    RASACHSTAND_TOOLTIPPTEXT = 107                          'SACHSTAND_TOOLTIPPTEXT
    RASUBTITLETEXTSQL = 108                                 'Subtitle-Text-SQL Zinstd
    VBFORM_CLASSNAME = 109                                  'VbForm
    VBFORMDC_CLASSNAME = 110                                'VbFormDC
    VBMDIFORM_CLASSNAME = 111                               'VbMDIForm
    RATITEL_AKTKO_ABRECHNEN = 112                           '"mitgehende Kosten abrechnen"
    RAMAXIMUMAKTENTEXT = 113
    RAUNTERAKTE_NICHT_ANGELEGT = 114
    RAPLATZHALTER_UNTERAKTE = 115
    RASUBTITLETEXTKOMPAKT = 116
    RASUBTITLETEXTSTART = 122
    RAURLNEWSLETTER = 123
    RANOUSERID = 124
    RASUBTITLETEXT_TYPING_POOL = 128
    RASUBTITLETEXTPREMIUM = 129
    RASUBTITLETEXT_EXPRESS_STARTERPAKET = 130
    RAID_CRYPTODLL_ERROR = 131
    RASUBTITLETEXT_SELVOLIO_E = 132
    RASUBTITLETEXT_SELVOLIO_F = 133
    RASUBTITLETEXT_SELVOLIO_S = 134
    RATOOLTIPTEXT_MULTISELECT = 136
    RATEXT_E_POSTFACH = 140
    RASUBTITLETEXT_SELVOLIO_E09 = 150
    RASUBTITLETEXT_SELVOLIO_S09 = 151
    RATITLETEXT_SELVOLIO_VERSION = 153
    RATEXT_EU_LAENDER = 154                                 ' Alle Länder der Europäischen Union
    ' Named by callers in other parts.
    Auslandskennzeichen_EU_nicht_erfassen
    LaenderLists
    ''' <summary>
    ''' Is 157, a different value from RAMAXIMUMAKTENTEXT = 113, so the two names cannot stand in
    ''' for each other.
    ''' </summary>
    Maximale_Anzahl_von_Akten_erreicht
    ra_resstrHAUPTMENUE_KLASSENNAME
    ra_resstrHAUPTMENUE_TITEL
    ra_resstrVERSION_RAMAIN
    raAppTitleMicroWRTxt
    raAppTitleTxt
    raBranchenname_EIG
    raBranchenname_FieldService
    raDerzeitigerStand_ldStrich
    raKFZ_Nutzfahrzeuge
    raKMDS_KM_8KM_SepTxt
    raKMDS_KM_8Txt
    raKopfdaten_KaAuListe
    raKopfdaten_Kauflistensystem
    raMIKRO_DMS
    raMIKRO_FiBu
    raNoID
    RASQLAKte_Gefüllt
    raWartezimmersystem
    ''' <summary>
    ''' Last implicit member, 176; a name appended after it would take 177.
    ''' </summary>
    stm163313_Meldung_Alle_Akten_angelegt
End Enum

End Namespace
