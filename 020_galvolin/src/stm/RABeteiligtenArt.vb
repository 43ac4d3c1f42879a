Namespace stm
Public Enum RABeteiligtenArt
    'siehe Tabelle: BETEILIGTENART

RAAlle = 0                                       'temp
RAMandant = 1
RAGegner = 2
RARechtsschutz = 3
RAKorrespondenz = 4
RAWeitereBeteiligte = 5
RAInstanz = 6
RAGegnerBevollmächtigter = 9

''' <summary>
''' The trailing notes give group and index, e.g. RAGericht_2_Instanz = 15 is A5. Group A runs 10 to
''' 21 and group B 22 to 31.
''' </summary>
RAMandantPrivat = 10                      'A1   |  1
RAMandantHaftpflicht = 11              'A2   |  2
RAGegnerRechtsschutz = 12          'A3   |  3
RAGegnerHaftplicht = 13              'A4   |  4
RAGericht_2_Instanz = 15             'A5   |  5
RAGericht_3_Instanz = 16             'A6   |  6
RAGericht_4_Instanz = 17             'A7   |  7
RASchlichtungsstelle = 18             'A9   |  9
RASchiedsgericht = 19                   'A10 | 10
RAUrkundsbeteiligter = 20             'A11 | 11
RABeteiligtenvertreter = 21           'A12 | 12

RASchuldner = 22                        'B1   |   1
RASchuldnervertreter = 23           'B2   |   2
RAGläubiger = 24                        'B3   |   3
RAGläubigervertreter = 25           'B4   |   4
RATreuhänder_VereinfachtesInsolvenzverfahren = 26 'B5 | 5
RATreuhänderVertretter_VereinfachtesInsolvenzverfahren = 27 'B6|  6
RATreuhänder_Restschuld = 28             'B7 |  7
RATreuhändervertreter_Restschuld = 29 'B8 |  8
RAInsolvenzgericht = 30               'B9 |  9
RABeschwerdegericht = 31             'B10 | 10

RAKorrespondenzanwalt = 32        '11
RASonstigerUnterbeteiligter = 33       '12
RASonstigerUnterbeteiligterGegner = 34           '13
''' <summary>
''' Shares 35 with the next member, so converting 35 back to a name yields only one of them.
''' </summary>
RMSonstigerUnterbeteiligterWeitererBeteiligter = 35   ' 14   CBTR
RMSonstigerUnterbeteiligterWeitere = 35               ' 30    CBTU
End Enum
End Namespace
