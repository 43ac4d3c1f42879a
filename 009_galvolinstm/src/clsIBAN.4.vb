Option Explicit On 
Option Strict On

Partial Public Class clsIBAN

    Implements IDisposable

#Region "Ausnahmeregelungen"
    'Aus Implementierungsleitfaden DK:
    'Die Daten für dieses Programm können über die Bundesbank bezogen werden.
    'Die jeweils gültige Datei wird im Summenverfahren überprüft.
    'Zur Überprüfung der Kontonummern wird empfohlen, die Bankleitzahl zu 
    'prüfen und gegebenenfalls die Kontonummer an das Kontoformat anzupassen. 
    'Erst im Anschluss daran sollte eine Prüfung des Kontos erfolgen. Die
    'erforderlichen Ausnahmen befinden sich in der Datei Ausnahmen.txt
    'Die Ausnahmen umfassen:
    '- die Ergänzung kurzer Kontonummern um führende Nullen
    '- die Rechenregel "Gewichtung im Verhältnis 2, 3, 4, ..." rechts nach
    '  links über das gesamte Konto (Rechenregel 53)
    '- die Rechenregel "Gewichtung 2, 1, 2..., rechter Block" (Rechenregel 55)
    'Die in der Datei dk_pruef.txt verwendeten Prüfziffernmethoden entsprechen
    'der offiziellen Doku der Bundesbank für die 69. Ausgabe. 
    'Positionsangaben wurden selbständig entsprechend korrigiert.
    '
    'Achtung: ist bei "53"-methode Prüfziffer = 10 => kein erfolg
    '                                     Prüfziffer = 11 => ERFOLG !!!
    '
    '********************************************************************
    '********************************************************************
    '********************************************************************
    '** Diese Änderungen wieder rausnehmen, wenn kein Kunde deswegen
    '** mehr nachfragt (Kreissparkasse Steinfurt):
    '********************************************************************
    '********************************************************************
    '********************************************************************

    Private Function Pruefeausnahme_000200(ByVal Kontonummer As String) As String

        ' Pads to ten digits, so 1234867 becomes 0001234867. Input longer than ten characters
        ' keeps its rightmost ten.
        Kontonummer = Right(New String("0"c, 10) & Kontonummer, 10)

        ' Refuses when digit 8 is 6 or digits 8–9 are 86. For example, 0001234867 has 86 there and
        ' is refused.
        If Mid(Kontonummer, 8, 2) = "86" Or Mid(Kontonummer, 8, 1) = "6" Then
            If Not m_bSilentMode Then
                MsgBox("Für die Kontonummer: " & Kontonummer & " kann keine IBAN gebildet werden.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical, "Bilden IBAN")
            End If


            ' The empty string is the refusal signal and is returned in silent mode as well.
            Pruefeausnahme_000200 = ""
        Else
            ' Callers get the padded ten-digit form, not the input as given.
            Pruefeausnahme_000200 = Kontonummer
        End If

    End Function


    Private Function Pruefeausnahme_000300(ByVal Kontonummer As String) As String

        ' Compares the input as given, without padding. A padded or otherwise reformatted form of
        ' this number does not match.
        If (Kontonummer = "6161604670") Then
            If Not m_bSilentMode Then
                MsgBox("Für die Kontonummer: " & Kontonummer & " kann keine IBAN gebildet werden.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical, "Bilden IBAN")
            End If
            Pruefeausnahme_000300 = ""
        Else
            ' Any other number is returned unchanged and unpadded.
            Pruefeausnahme_000300 = Kontonummer
        End If

    End Function


    Private Function Pruefeausnahme_000400(ByVal Kontonummer As String) As String
        ' Matches only the exact unpadded text. 0000000135 or a number with blanks falls to Case
        ' Else and is returned unchanged.
        Select Case Kontonummer
            Case "135"
                Pruefeausnahme_000400 = "0990021440"
            Case "1111"
                Pruefeausnahme_000400 = "6600012020"
            Case "1900"
                Pruefeausnahme_000400 = "0920019005"
            Case "7878"
                Pruefeausnahme_000400 = "0780008006"
            Case "8888"
                Pruefeausnahme_000400 = "0250030942"
            Case "9595"
                Pruefeausnahme_000400 = "1653524703"
            Case "97097"
                Pruefeausnahme_000400 = "0013044150"
            Case "112233"
                Pruefeausnahme_000400 = "0630025819"
            Case "336666"
                Pruefeausnahme_000400 = "6604058903"
            Case "484848"
                Pruefeausnahme_000400 = "0920018963"
            Case Else
                Pruefeausnahme_000400 = Kontonummer
        End Select

    End Function


    ''' <summary>
    ''' Returns the number to build the IBAN from, or an empty string when it is refused or no rule
    ''' yields one. Bic may be changed for method 13.
    ''' </summary>
    Private Function Pruefeausnahme_000502(ByVal Kontonummer As String,
                                    ByVal Berechnungsmethode As String,
                                    ByVal BLZ As String,
                                    ByRef Bic As String) As String

        Dim lBlz As Integer
        Dim sPz As String
        Dim sKonto As String
        Dim bAsPz As Boolean

        ' An empty string is the default and means no usable number.
        Pruefeausnahme_000502 = ""

        ' This is a text comparison and runs before padding. It matches only a full ten-digit
        ' number from 0998000000 to 0999499999; a nine-digit 998000000 compares as greater and
        ' falls outside.
        If (Kontonummer >= "0998000000" And Kontonummer <= "0999499999") Then
            ' Val skips blanks, so a BLZ written with spaces still matches one of these values.
            Select Case Val(BLZ)
                Case 10080000, 25780022, 42080082, 54280023, 65180005, 79580099,
                     12080000, 25980027, 42680081, 54580020, 65380003, 80080000,
                     13080000, 26080024, 43080083, 54680022, 66280053, 81080000,
                     14080000, 26281420, 44080055, 55080065, 66680013, 82080000,
                     15080000, 26580070, 44080057, 57080070, 67280051, 83080000,
                     16080000, 26880063, 44580070, 58580074, 69280035, 84080000,
                     17080000, 26981062, 45080060, 59080090, 70080056, 85080200,
                     18080000, 28280012, 46080010, 60080055, 70080057, 86080055,
                     20080055, 29280011, 47880031, 60080057, 70380006, 86080057,
                     20080057, 30080055, 49080025, 60380002, 71180005, 87080000,
                     21080050, 30080057, 50080055, 60480008, 72180002,
                     21280002, 31080015, 50080057, 61080006, 73180011,
                     21480003, 32080010, 50080082, 61281007, 73380004,
                     21580000, 33080030, 50680002, 61480001, 73480013,
                     22180000, 34080031, 50780006, 62080012, 74180009,
                     22181400, 34280032, 50880050, 62280012, 74380007,
                     22280000, 36280071, 51380040, 63080015, 75080003,
                     24080000, 36580072, 52080080, 64080014, 76080053,
                     24180001, 40080040, 53080030, 64380011, 79080052,
                     25480021, 41280043, 54080021, 65080009, 79380051
                    ' For these banks a number in that range is refused. The empty result comes
                    ' from the default set above. Refusals in this method never show a message,
                    ' whatever m_bSilentMode is.
                    Exit Function
            End Select
        End If

        ' Val ignores blanks and stops at the first non-digit, so a non-numeric BLZ gives 0 and
        ' matches no entry. A value beyond the Integer range makes CInt throw.
        lBlz = CInt(Val(BLZ))
        Select Case lBlz
            ' This bank always gets an empty result, whatever the number.
            Case 50040033
                Pruefeausnahme_000502 = ""
                Exit Function

            Case Else
                ' Pads to ten digits, so 36 becomes 0000000036, which is the form the table below
                ' compares against. Longer input keeps only its rightmost ten characters.
                Kontonummer = Right(New String("0"c, 10) & Kontonummer, 10)
                ' These first six entries exit at once, so their replacement is final whatever the
                ' check method.
                If lBlz = 30040000 And Kontonummer = "0000000036" Then
                    'SPARKASSE DORTMUND, DORTMUND
                    Pruefeausnahme_000502 = "0261103600"
                    Exit Function
                End If

                If lBlz = 47880031 And Kontonummer = "0000000050" Then
                    'VOLKSBANK Moenchengladbach MOENCHENGLADBACH
                    Pruefeausnahme_000502 = "0519899900"
                    Exit Function
                End If

                If lBlz = 47840065 And Kontonummer = "0000000050" Then
                    'VOLKSBANK Gelsenkirchen
                    Pruefeausnahme_000502 = "0150103000"
                    Exit Function
                End If

                If lBlz = 47840065 And Kontonummer = "0000000055" Then
                    'VOLKSBANK Gelsenkirchen
                    Pruefeausnahme_000502 = "0150103000"
                    Exit Function
                End If

                If lBlz = 70080000 And Kontonummer = "0000000094" Then
                    'Sparkasse Allgau
                    Pruefeausnahme_000502 = "0928553201"
                    Exit Function
                End If

                If lBlz = 70040041 And Kontonummer = "0000000094" Then
                    'VOLKSBANK im Oberallgau ( frueher Mittelallg. Immenstadt)
                    Pruefeausnahme_000502 = "0212808000"
                    Exit Function
                End If

                ' From here on an entry only sets the result and does not exit, so the method
                ' cases below can still replace it. Method 09 always overwrites it, 13 and 76
                ' overwrite it when a check passes, and 76 may also clear it.
                If lBlz = 47840065 And Kontonummer = "0000000099" Then
                    'VOLKSBANK Gelsenkirchen
                    Pruefeausnahme_000502 = "0150103000"
                End If

                If lBlz = 37080040 And Kontonummer = "0000000100" Then
                    'Deutsche Bank, Bonn
                    Pruefeausnahme_000502 = "0269100000"
                End If

                If lBlz = 38040007 And Kontonummer = "0000000100" Then
                    'Commerzbank, ZENTRALE
                    Pruefeausnahme_000502 = "0119160000"
                End If

                If lBlz = 37080040 And Kontonummer = "0000000111" Then
                    'Deutsche Bank, Sarstedt
                    Pruefeausnahme_000502 = "0215022000"
                End If

                If lBlz = 51080060 And Kontonummer = "0000000123" Then
                    'STADTSPARKASSE ERBACH-MICHELSTADT, MICHELSTADT
                    Pruefeausnahme_000502 = "0012299300"
                End If

                If lBlz = 36040039 And Kontonummer = "0000000150" Then
                    'SPARKASSE PFAFFENHOFEN, PFAFFENHOFEN
                    Pruefeausnahme_000502 = "0161620000"
                End If

                If lBlz = 68080030 And Kontonummer = "0000000202" Then
                    'VOLKSBANK KAISERSLAUTERN, KAISERSLAUTERN
                    Pruefeausnahme_000502 = "0416520200"
                End If

                If lBlz = 30040000 And Kontonummer = "0000000222" Then
                    'PSD BANK RUHR/REGENSBURG, *F FRIEDBERG
                    Pruefeausnahme_000502 = "0348010002"
                End If

                If lBlz = 38040007 And Kontonummer = "0000000240" Then
                    'COMMERZBANK AG, *USSELDORF
                    Pruefeausnahme_000502 = "0109024000"
                End If

                If lBlz = 69240075 And Kontonummer = "0000000444" Then
                    '*SPARKASSE HANAU, HANAU 1
                    Pruefeausnahme_000502 = "0445520000"
                End If

                If lBlz = 60080000 And Kontonummer = "0000000502" Then '*LBBW Stuttgart
                    Pruefeausnahme_000502 = "0901581400"
                End If

                If lBlz = 60040071 And Kontonummer = "0000000502" Then  '*Deutsche Apothekenund Aerztebank De
                    Pruefeausnahme_000502 = "0525950200"
                End If

                If lBlz = 55040022 And Kontonummer = "0000000555" Then  '*SPARDA-BANK FRANKFURT G., FRANKFURT
                    Pruefeausnahme_000502 = "0211050000"
                End If

                If lBlz = 39080005 And Kontonummer = "0000000556" Then  '*COMMERZBANK AG, DUISBURG
                    Pruefeausnahme_000502 = "0204655600"
                End If

                If lBlz = 39040013 And Kontonummer = "0000000556" Then  '*COMMERZBANK AG, RHEYDT
                    Pruefeausnahme_000502 = "0106555600"
                End If

                If lBlz = 57080070 And Kontonummer = "0000000661" Then  '*SPARKASSE ESSLINGEN-NUERTINGEN, ESSLIN
                    Pruefeausnahme_000502 = "0604101200"
                End If

                If lBlz = 26580070 And Kontonummer = "0000000700" Then '*COMMERZBANK AG, EMDEN
                    Pruefeausnahme_000502 = "0710000000"
                End If

                If lBlz = 50640015 And Kontonummer = "0000000777" Then  '*SPAR- UND KREDITBANK KONSTANZ, KONSTANZ
                    Pruefeausnahme_000502 = "0222222200"
                End If

                If lBlz = 30040000 And Kontonummer = "0000000999" Then  '*PSD BANK RUHR/REGENSBURG F. A. S.-BANK
                    Pruefeausnahme_000502 = "0123799900"
                End If

                If lBlz = 86080000 And Kontonummer = "0000001212" Then  '*APOBANK BERLIN
                    Pruefeausnahme_000502 = "0480375900"
                End If

                If lBlz = 37040044 And Kontonummer = "0000001888" Then '*DEUTSCHE BANK AG, DORTMUND
                    Pruefeausnahme_000502 = "0212129101"
                End If

                If lBlz = 25040066 And Kontonummer = "0000001919" Then  '*CREDIT.RAIFF.BK.LUENEBN. HARBURG-WINSEN
                    Pruefeausnahme_000502 = "0141919100"
                End If

                If lBlz = 10080000 And Kontonummer = "0000001987" Then  '*SPARKASSE MAERKISCH-ODERLAND
                    Pruefeausnahme_000502 = "0928127700"
                End If

                If lBlz = 50040000 And Kontonummer = "0000002000" Then  '*TARGOBANK AG & CO. KGAA FRANKFURT
                    Pruefeausnahme_000502 = "0728400300"
                End If

                If lBlz = 20080000 And Kontonummer = "0000002222" Then '*COMMERZBANK AG BUXTEHUDE
                    Pruefeausnahme_000502 = "0903927200"
                End If

                If lBlz = 38040007 And Kontonummer = "0000003366" Then  '*COMMERZBANK AG DUESSELDORF
                    Pruefeausnahme_000502 = "0385333000"
                End If

                If lBlz = 37080040 And Kontonummer = "0000004004" Then  '* Deutsche Bank, Essen
                    Pruefeausnahme_000502 = "0233533500"
                End If

                If lBlz = 37080040 And Kontonummer = "0000004444" Then  '*DEUTSCHE BANK AG. BOCHUM
                    Pruefeausnahme_000502 = "0233000300"
                End If

                If lBlz = 43080083 And Kontonummer = "0000004630" Then  '*SPARKASSE DER STADT BASSUM
                    Pruefeausnahme_000502 = "0825110100"
                End If

                If lBlz = 50080000 And Kontonummer = "0000006060" Then  '*POSTBANK FRANKFURT
                    Pruefeausnahme_000502 = "0096736100"
                End If

                If lBlz = 10040000 And Kontonummer = "0000007878" Then  '*DEUTSCHE BANK PGK AG BERLIN
                    Pruefeausnahme_000502 = "0267878700"
                End If

                If lBlz = 10080000 And Kontonummer = "0000008888" Then  '*SPARKASSE MAERKISCH ODERLAND, FRANKFURT
                    Pruefeausnahme_000502 = "0928126501"
                End If

                If lBlz = 50080000 And Kontonummer = "0000009000" Then  '*POSTBANK FRANKFURT AM MAIN
                    Pruefeausnahme_000502 = "0026492100"
                End If

                If lBlz = 79080052 And Kontonummer = "0000009696" Then  '*SPRAKASSE MARKTREDWITZ AUTOCARD MUENCHEN
                    Pruefeausnahme_000502 = "0300021700"
                End If

                If lBlz = 79040047 And Kontonummer = "0000009696" Then  '*HYPO   VEREINSBANK MARKTREDWITZ AUTOCAR
                    Pruefeausnahme_000502 = "0680210200"
                End If

                If lBlz = 39080005 And Kontonummer = "0000009800" Then  '*COMMERZBANK AG, DUISBURG
                    Pruefeausnahme_000502 = "0208457000"
                End If

                If lBlz = 50080000 And Kontonummer = "0000042195" Then  '*POSTBANK FRANKFURT AM MAIN
                    Pruefeausnahme_000502 = "0900333200"
                End If

                If lBlz = 32040024 And Kontonummer = "0000047800" Then  '*SPARKASSE HANNOVER, HANNOVER
                    Pruefeausnahme_000502 = "0155515000"
                End If

                If lBlz = 37080040 And Kontonummer = "0000055555" Then  '*DEUTSCHE BANK AG, LEVERKUSEN
                    Pruefeausnahme_000502 = "0263602501"
                End If

                If lBlz = 38040007 And Kontonummer = "0000055555" Then  '*COMMERZBANK AG FREIBURG I.BR.
                    Pruefeausnahme_000502 = "0305555500"
                End If

                If lBlz = 50080000 And Kontonummer = "0000101010" Then  '*POSTBANK FRANKFURT AM MAIN
                    Pruefeausnahme_000502 = "0090003500"
                End If

                If lBlz = 50040000 And Kontonummer = "0000101010" Then  '*TARGOBANK FRANKFURT AM MAIN
                    Pruefeausnahme_000502 = "0311011100"
                End If

                If lBlz = 37040044 And Kontonummer = "0000102030" Then  '*DEUTSCHE BANK, DORTMUND
                    Pruefeausnahme_000502 = "0222344400"
                End If

                If lBlz = 86080000 And Kontonummer = "0000121200" Then  '*APOBANK BERLIN
                    Pruefeausnahme_000502 = "0480375900"
                End If

                If lBlz = 66280053 And Kontonummer = "0000121212" Then  '*SPARKASS. OBER-NAHE-HUNSRUECK KIRN
                    Pruefeausnahme_000502 = "0625242400"
                End If

                If lBlz = 16080000 And Kontonummer = "0000123456" Then  '*BANK FUER KIRCHE UND DIAKONIE
                    Pruefeausnahme_000502 = "0012345600"
                End If

                If lBlz = 29080010 And Kontonummer = "0000124124" Then  '*BREMER SPARKASSE
                    Pruefeausnahme_000502 = "0107502000"
                End If

                If lBlz = 37080040 And Kontonummer = "0000182002" Then  '* DEUTSCHE BANK GLADBECK
                    Pruefeausnahme_000502 = "0216603302"
                End If

                If lBlz = 12080000 And Kontonummer = "0000212121" Then  '*COMMERZBANK AG, BERLIN
                    Pruefeausnahme_000502 = "4050462200"
                End If

                If lBlz = 37080040 And Kontonummer = "0000300000" Then  '*DEUTSCHE BANK BREMER
                    Pruefeausnahme_000502 = "0983307900"
                End If

                If lBlz = 37040044 And Kontonummer = "0000300000" Then  '*DEUTSCHE BANK DORTMUND, DORTMUND
                    Pruefeausnahme_000502 = "0300000700"
                End If

                If lBlz = 37080040 And Kontonummer = "0000333333" Then  '*DEUTSCHE BANK HANNOVER
                    Pruefeausnahme_000502 = "0270330000"
                End If

                If lBlz = 38040007 And Kontonummer = "0000336666" Then  '*COMMERZBANK AG MUENSTER
                    Pruefeausnahme_000502 = "0105232300"
                End If

                If lBlz = 55040022 And Kontonummer = "0000343434" Then  '*SPARDA- BANK BAYERN EG
                    Pruefeausnahme_000502 = "0217900000"
                End If

                If lBlz = 85080000 And Kontonummer = "0000400000" Then '*DRESDNER BANK DUISBURG
                    Pruefeausnahme_000502 = "0459488501"
                End If

                If lBlz = 37080040 And Kontonummer = "0000414141" Then  '*COMMERZBANK AG NEUWIED
                    Pruefeausnahme_000502 = "0041414100"
                End If

                If lBlz = 38040007 And Kontonummer = "0000414141" Then  '*COMMERZBANK AG NEUWIED
                    Pruefeausnahme_000502 = "0108000100"
                End If

                If lBlz = 20080000 And Kontonummer = "0000505050" Then '*COMMERZBANK AG RENDSBURG
                    Pruefeausnahme_000502 = "0500100600"
                End If

                If lBlz = 37080040 And Kontonummer = "0000555666" Then  '*DEUTSCHE BANK GELSENKIRCHEN
                    Pruefeausnahme_000502 = "0055566600"
                End If

                If lBlz = 20080000 And Kontonummer = "0000666666" Then  '*COMMERZBANK AG WILHELMSHAVEN
                    Pruefeausnahme_000502 = "0900732500"
                End If

                If lBlz = 30080000 And Kontonummer = "0000700000" Then  '*DEUTSCHE BANK BOCHUM
                    Pruefeausnahme_000502 = "0800005000"
                End If

                If lBlz = 70080000 And Kontonummer = "0000700000" Then  '*DRESDNER BANK, DRESDEN
                    Pruefeausnahme_000502 = "0750055500"
                End If

                If lBlz = 70080000 And Kontonummer = "0000900000" Then  '*Dresdner Bank, Dresden
                    Pruefeausnahme_000502 = "0319966601"
                End If

                If lBlz = 37080040 And Kontonummer = "0000909090" Then  '*DEUTSCHE BANK, BONN
                    Pruefeausnahme_000502 = "0269100000"
                End If

                If lBlz = 38040007 And Kontonummer = "0000909090" Then  '*COMMERZBANK AG, BONN
                    Pruefeausnahme_000502 = "0119160000"
                End If

                If lBlz = 70080000 And Kontonummer = "0000949494" Then  '*Dresdner Bank, Dresden
                    Pruefeausnahme_000502 = "0575757500"
                End If

                If lBlz = 70080000 And Kontonummer = "0001111111" Then  '*Dresdner Bank Mannheim
                    Pruefeausnahme_000502 = "0448060000"
                End If

                If lBlz = 70040041 And Kontonummer = "0001111111" Then  '*VERMBANK Zentrum eG, Soest
                    Pruefeausnahme_000502 = "0152140000"
                End If

                If lBlz = 10080000 And Kontonummer = "0001234567" Then  '*SPARKASSE MAERKISCH ODERLAND, FRANKFURT
                    Pruefeausnahme_000502 = "0920192001"
                End If

                If lBlz = 38040007 And Kontonummer = "0001555555" Then  '*COMMERZBANK AG FRANKFURT AM MAIN
                    Pruefeausnahme_000502 = "0258266600"
                End If

                If lBlz = 76040061 And Kontonummer = "0002500000" Then  '*BANK F. SOZIALWIRTSCHAFT, KARLSRUHE
                    Pruefeausnahme_000502 = "0482146800"
                End If

                If lBlz = 16080000 And Kontonummer = "0003030400" Then  '*BANK FUER KIRCHE UND DIAKONIE
                    Pruefeausnahme_000502 = "4205227110"
                End If

                If lBlz = 37080040 And Kontonummer = "0005555500" Then  '*DEUTSCHE BANK, LEVERKUSEN
                    Pruefeausnahme_000502 = "0263602501"
                End If

                If lBlz = 75040062 And Kontonummer = "0006008833" Then  '*BAYERN-SACHSEN -BANK EGEN, SCHWEINFURT
                    Pruefeausnahme_000502 = "0600883300"
                End If

                If lBlz = 12080000 And Kontonummer = "0007654321" Then  '*COMMERZBANK AG, BERLIN
                    Pruefeausnahme_000502 = "0144000700"
                End If

                If lBlz = 70080000 And Kontonummer = "0007777777" Then  '*DRESDNER BANK, DRESDEN
                    Pruefeausnahme_000502 = "0443540000"
                End If

                If lBlz = 70040041 And Kontonummer = "0007777777" Then  '*VOLKSBANK FRIESOYTHE EG, FRIESOYTHE
                    Pruefeausnahme_000502 = "0213600000"
                End If

                If lBlz = 64140036 And Kontonummer = "0008907339" Then  '* SPK KAUFLAND GBHT, NECKARSUELM
                    Pruefeausnahme_000502 = "0890733900"
                End If

                If lBlz = 70080000 And Kontonummer = "0009000000" Then  '*Deutsche Bank, Bonn
                    Pruefeausnahme_000502 = "0319966601"
                End If

                If lBlz = 61080006 And Kontonummer = "0009999999" Then  '* STADTSPARKASSE GAILDORF GMBH GAILDORF
                    Pruefeausnahme_000502 = "0202427500"
                End If

                If lBlz = 12080000 And Kontonummer = "0012121212" Then  '*COMMERZBANK AG, BERLIN
                    Pruefeausnahme_000502 = "4101725100"
                End If

                If lBlz = 29080010 And Kontonummer = "0012412400" Then  '*BREMER SPARKASSE, BREMEN
                    Pruefeausnahme_000502 = "0107502000"
                End If

                If lBlz = 34280032 And Kontonummer = "0014111935" Then  '*SPK E.T.R BARNTRUP GMBH, ESPELKAMP
                    Pruefeausnahme_000502 = "0645753800"
                End If

                If lBlz = 38040007 And Kontonummer = "0043434343" Then  '*COMMERZBANK AG, FRANKFURT
                    Pruefeausnahme_000502 = "0118163500"
                End If

                If lBlz = 30080000 And Kontonummer = "0070000000" Then  '*DEUTSCHE BANK BOCHUM
                    Pruefeausnahme_000502 = "0800005000"
                End If

                If lBlz = 70080000 And Kontonummer = "0070000000" Then  '*DRESDNER BANK, DRESDEN
                    Pruefeausnahme_000502 = "0750055500"
                End If

                If lBlz = 44040037 And Kontonummer = "0111111111" Then  '*DB PRIVAT- UND FIRMENKUNDENBK AG MUENCH
                    Pruefeausnahme_000502 = "0320565500"
                End If

                ' This entry maps the number to itself. It still sets a result, so a method other
                ' than 09, 13 or 76 returns this number instead of an empty string.
                If lBlz = 70040041 And Kontonummer = "0400500500" Then  '*FF. DEUTSCHE VOLKSBANK, NEVIGES
                    Pruefeausnahme_000502 = "0400500500"
                End If

                If lBlz = 60080000 And Kontonummer = "0500500500" Then  '*Landesbk Baden-Wuerttemberg, Stuttgart
                    Pruefeausnahme_000502 = "0901581400"
                End If

                If lBlz = 60040071 And Kontonummer = "0500500500" Then  '* DZ BANK DEUTSCHLAND FRANKFURT AM MAIN
                    Pruefeausnahme_000502 = "0512700600"
                End If

                ' Only methods 09, 13 and 76 are handled. Any other method returns the table
                ' replacement if one matched, and an empty string otherwise. The checks below test
                ' the padded input, never the table replacement.
                Select Case Berechnungsmethode
                    'Liegt ein  Ausnahmefall nach einer "53"- methode vor,
                    'so wird eine Kontonummer, die mit dreimal 0 beginnt
                    'zur Pruefung um zwei 0 verkuerzt

                    Case "09"
                        ' The padded number is taken without a check, replacing any table value.
                        Pruefeausnahme_000502 = Kontonummer

                    Case "13"
                        ' Every number starting with 000 is shifted two places left, because the
                        ' 0000 test is included in it. For example, 0001234567 becomes 0123456700.
                        If Mid(Kontonummer, 1, 3) = "000" Or
                               Mid(Kontonummer, 1, 4) = "0000" Then
                            Kontonummer = Right(Kontonummer & "00", 10)
                        End If
                        ' The first check covers digits 2–7 with the check digit at position 8. If
                        ' neither check passes, the result stays empty or keeps the table
                        ' replacement.
                        sKonto = Mid(Kontonummer, 2, 6)
                        sPz = KontoPruefziffer_13(sKonto)
                        If Right(sPz, 1) = Mid(Kontonummer, 8, 1) Then
                            Pruefeausnahme_000502 = Kontonummer
                        Else
                            ' The second check covers digits 4–9 with the check digit at position
                            ' 10. On success the number moves two more places left, so 0012345678
                            ' becomes 1234567800.
                            sKonto = Mid(Kontonummer, 4, 6)
                            sPz = KontoPruefziffer_13(sKonto)
                            If Right(sPz, 1) = Mid(Kontonummer, 10, 1) Then
                                Pruefeausnahme_000502 = Right(Kontonummer & "00", 10)
                            End If
                        End If
                        ' The BIC is overridden whether or not either check passed. The test reads
                        ' the raw BLZ text, so 38040007 gives 400 at positions 4–6. Bic is ByRef,
                        ' so the caller sees the change; otherwise it is left as passed in.
                        If Mid(BLZ, 4, 3) = "400" Then
                            Bic = "COBADEFFXXX"
                        End If

                    Case "76"
                        'laut talrevik-182
                        'Liegt ein  Ausnahmefall nach einer "76"- methode vor,
                        'so wird eine Kontonummer, die mit dreimal oder viermal 0 beginnt
                        'zur Pruefung um entsprechend eine 0 verkuerzt
                        'Ausnahmefälle:
                        '1, 2, 3, 5
                        sKonto = Mid(Kontonummer, 2, 6)

                        'Kontonummer anhand einer Prüfziffer maskieren
                        sPz = KontoPruefziffer_76(sKonto)
                        ' A check result of 10 ends the method with an empty string at once. Any
                        ' table replacement set above is discarded.
                        If sPz = "10" Then Return ""

                        'nur prüfen, wenn die Prüfzifferposition rechts in einem Klammerblock resp. =1 (10.-te Stelle, ganz rechts)
                        If Right(sPz, 1) = Mid(Kontonummer, 8, 1) Then
                            Pruefeausnahme_000502 = Kontonummer
                            ' Records that the first check passed, so the shorter form below is
                            ' not taken.
                            bAsPz = True
                        End If

                        ' Every number starting with 00 gets the second check, because the 000 and
                        ' 0000 tests are included in it.
                        If Mid(Kontonummer, 1, 3) = "000" Or
                               Mid(Kontonummer, 1, 4) = "0000" Or
                               Mid(Kontonummer, 1, 2) = "00" Then

                            sKonto = Mid(Kontonummer, 4, 6)
                            sPz = KontoPruefziffer_76(sKonto)
                            ' A result of 10 refuses the number even when the first check already
                            ' passed and set a result.
                            If sPz = "10" Then
                                Pruefeausnahme_000502 = ""
                                Exit Function
                            End If

                            'nur prüfen, wenn die Prüfzifferposition rechts in einem Klammerblock resp. =1 (10.-te Stelle, ganz rechts)
                            If (Right(sPz, 1) = Mid(Kontonummer, 10, 1)) _
                                    And Not bAsPz Then
                                ' The second check is used only when the first failed. For
                                ' example, 0012345678 becomes 1234567800.
                                Pruefeausnahme_000502 = Right(Kontonummer & "00", 10)
                            End If
                        End If

                        ' This filter runs on whatever the result holds: the padded input, the
                        ' shifted form or a table replacement. For example, 0012345678 shifted to
                        ' 1234567800 is refused here.
                        If Mid(Pruefeausnahme_000502, 1, 1) = "1" Or
                               Mid(Pruefeausnahme_000502, 1, 1) = "2" Or
                               Mid(Pruefeausnahme_000502, 1, 1) = "3" Or
                               Mid(Pruefeausnahme_000502, 1, 1) = "5" Then
                            Pruefeausnahme_000502 = ""
                        End If

                End Select

        End Select

    End Function
#End Region


End Class
