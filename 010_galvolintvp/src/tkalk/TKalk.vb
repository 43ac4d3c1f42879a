Option Strict Off
Option Explicit On
Imports galvolin.common.xptrace
Imports galvolin.common.contracts
Imports galvolin.common.ramain

Namespace tkalk

    ''' <summary>
    ''' Zweck: Daten lesen, um Kalkulation im Text vorzunehmen. 
    '''        Z.B.: ! 1+2 - 3 4 &!  ==> 1 - 3 4 &
    '''        Der letzte Buchstabe der eingegebenen Kalkulation wird (bei RTF = 0) abgeschnitten, wenn nötig.
    '''        Bei eingabe im RTF-Format werden die RTF-Anweisungen wieder dem Ergebnis-String angefügt, so als handle
    '''        es sich um einen Rest-String von der Position des letzten Ausrufezeichens.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class TKalk

#Region "Properties"

        Public ReadOnly Property OriginalstrRTF() As String
            Get
                OriginalstrRTF = s_OriginalRTF
            End Get
        End Property

        Public ReadOnly Property BerechneterStrRTF() As String
            Get
                BerechneterStrRTF = s_BerechneterStrRTF
            End Get
        End Property


        Public ReadOnly Property Versionsinfo() As String
            Get
                Versionsinfo = s_InfoString
            End Get
        End Property

        Protected ReadOnly Property KuerzungsfaktorNL() As Double
            Get
                Return LeseParameter.gdKuerzungNeueBL
            End Get
        End Property
        Public ReadOnly Property RechenfehlerAufgetreten() As Long
            Get
                RechenfehlerAufgetreten = i_RechenFehler
            End Get
        End Property

        ''' <summary>
        ''' True makes every instruction vanish instead of being replaced by blanks of its own
        ''' length.
        ''' </summary>
        Public Property DurchNullstringErsetzen() As Boolean
            Get
                DurchNullstringErsetzen = b_DurchNullstringErsetzenImmer
            End Get
            Set(value As Boolean)
                b_DurchNullstringErsetzenImmer = value
            End Set
        End Property

        Public Property RechenfehlerDetailliert() As Boolean
            Get
                RechenfehlerDetailliert = b_RechenFehlerDetailliert
            End Get
            Set(value As Boolean)
                b_RechenFehlerDetailliert = value
            End Set
        End Property

        Public Property RTFcodeBeruecksichtigen() As Boolean
            Get
                RTFcodeBeruecksichtigen = b_RTF
            End Get
            Set(value As Boolean)
                b_RTF = value
            End Set
        End Property

        Public Property TausenderTrennerBeiNichtWaehrung() As Boolean
            Get
                Return b_TausenderTrennerBeiNichtWaehrung
            End Get
            Set(value As Boolean)
                b_TausenderTrennerBeiNichtWaehrung = value
            End Set
        End Property

        <Obsolete("ehemals EUROGewaehlt")>
        Public Property GebuehrenInEURO() As Boolean
            Get
                ' Always True; the setter ignores its value.
                Return True
            End Get
            Set(Wert As Boolean)
                'Now EUROGewaehlt bei LeseParameter wird gelesen und abgefragt. 
            End Set
        End Property

        ''' <summary>
        ''' True selects RVG_7_2013 and GKG_7_2013 in EwertZuweisen; False (the default) selects
        ''' RVG_1_2021 and GKG_1_2021.
        ''' </summary>
        Public Property GebuehrenrechnungALT() As Boolean
            Get
                Return b_GebuehrenrechnungALT
            End Get
            Set(vbGebuALT As Boolean)
                b_GebuehrenrechnungALT = vbGebuALT
            End Set
        End Property

#End Region

#Region "Deklarationen"

#Region "Public"

#End Region

#Region "Protected"

        Protected b_RTF As Boolean

        ''' <summary>Erlaubt das Setzen von Kalkerwerten auf Null, wenn eine Kalk-Variable auf
        ''' "leer" oder Sternchen (bzw. Wert "#") gesetzt wurde. 
        ''' </summary>
        ''' <remarks>
        ''' Wird immer auf "False" gesetzt, wenn im Kalk-String ein Dollarzeichen am Zeilenanfang vor einer leeren
        ''' oder mit Sternchen versehenen Kalkulation steht. Beispiel: $$ ! e4 & &
        ''' Wird für jede Zeile neu eingelesen. In den übergebenen Kalk-Angaben muss das Dollarzeichenpaar bei Aufrufen
        ''' über TxtLibw relativ am Anfang stehen. "Relativ" heißt, es darf an der ersten Stelle irgendein Zeichen 
        ''' stehen, muss aber nicht zwingenderweise ein Zeilenanfang sein. An ganz bestimmten Zeilen kann die 
        ''' Voraussetzung des Dollar-Paars unterwegs überprüft und ggf. ausgewertet werden. (Ersetzung durch Nullstring oder Leerstring)
        ''' </remarks>
        Protected b_DurchNullstringErsetzenZeile As Boolean
        ''' <summary>"Immer-Kalk". Immer auf Null setzen, wenn Kalk-Variable leer oder nicht mit Wert gefüllt ist.</summary>
        ''' <remarks>
        ''' Wird immer auf "True" gesetzt, wenn im Kalk-String ein doppeltes Dollarzeichen in einer Zeile steht. Beispiel: ! e4 $ &
        ''' </remarks>
        Protected b_DurchNullstringErsetzenImmer As Boolean

        Protected i_RechenFehler As Integer

        Protected b_RechenFehlerDetailliert As Boolean

        Protected s_OriginalRTF As String
        Protected s_BerechneterStrRTF As String

        Protected b_TausenderTrennerBeiNichtWaehrung As Boolean
        ''' <summary>
        ''' Gesetzliche Gebührenberechnung nach Anlage 2 zum Rechtsanwaltsvergütungsgesetz (RVG),
        ''' ab 5. August 2013
        ''' Hier kann die alte Gebührefaktorrechnung eingestellt werden.
        ''' </summary>
        ''' <remarks>
        ''' Standardmäßig False, also neue Gebührenrechnung
        ''' </remarks>
        Protected b_GebuehrenrechnungALT As Boolean

        Protected s_InfoString As String

        Protected bNichtAufZweiStellenFormatieren As Boolean

        ''' <summary>gib zurück, ob Gebühren im Systemparamteter RP_GEB_DM="3" bis zu EUR-Euphorie noch in DM gedacht sind</summary>
        ''' <remarks>siehe auch rarechner.vb</remarks>
        Protected b_GebuInDMsolangeBisE30 As Boolean

#End Region

#Region "Private"

#End Region

#End Region

#Region "Konstanten"

#End Region

        Private oXPTrace As XPTrace
        Private sAufrufer As String = String.Empty

        Public Sub New(Optional sAufrufinstanz As String = Nothing)
            Dim oMe As New clsAssemblyInfo(System.Reflection.Assembly.GetExecutingAssembly)
            If sAufrufinstanz IsNot Nothing Then
                sAufrufer = sAufrufinstanz
            End If
            oXPTrace = New XPTrace("TKalk", XPtraceAssemblyDebug.tkalk)
            If oXPTrace.RADebugFlag(XPtraceSysDebug.object_instanz) Then
                oXPTrace.Monitor("New", sAufrufer)
            End If
            ' RTF handling and thousands separators are on by default.
            b_RTF = True
            b_TausenderTrennerBeiNichtWaehrung = True
            s_InfoString = System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString
        End Sub

        '----------------------------------------------------------------------------------------------------------------------------
        ' Datum   :     13.08.2002 (Übernahme zu Vb7)
        ' Vers.   :     1.0
        ' Zweck   :     Aufruf der Subroutinen zur Rechnung
        '----------------------------------------------------------------------------------------------------------------------------
        ' Änderungen:
        ' 27.06.2015, Überprüfung: RTF-Unterstützung global bei Text-Deaktivierung ist vorhanden
        '----------------------------------------------------------------------------------------------------------------------------
        Public Function BerechneUndErsetze(ByVal sEingabe As String) As Integer

            ' Returns the number of calculation errors, or -1 if an exception reaches this point.
            ' i_RechenFehler is not reset, so the count includes errors from earlier calls on the
            ' same instance.
            Const subName As String = "BerechneUndErsetze"
            Try
                s_OriginalRTF = sEingabe
                s_BerechneterStrRTF = ErsetzeWasGeht(RARuntime.Instance, sEingabe)
                BerechneUndErsetze = i_RechenFehler
            Catch ex As Exception
                If oXPTrace.RADebugFlag(XPtraceSysDebug.exceptionhandling) Then
                    oXPTrace.Monitor(subName, "Fehler", ex.Message, ex.StackTrace)
                End If
                BerechneUndErsetze = -1
                i_RechenFehler = -1
            Finally
            End Try

        End Function

#Region "Berechnen und Ersetzen"

        '----------------------------------------------------------------------------------------------------------------------------
        ' Datum   :     13.08.2002 (Übernahme zu Vb7)
        ' Vers.   :     1.0
        ' Zweck   :     Gesamtprozedur zur Rechnung.
        '----------------------------------------------------------------------------------------------------------------------------
        ' Änderungen:
        ' 27.06.2015, Parameter RARuntime von aussen übergeben
        '----------------------------------------------------------------------------------------------------------------------------
        Private Function ErsetzeWasGeht(ByVal oRAMain As RARuntime, ByVal sTextZuBerechnen As String) As String
            ' Evaluates the text from the first "&&" on, line by line (plain text) or paragraph by
            ' paragraph (RTF), and joins the results. On any exception it shows a message box and
            ' returns the input unchanged.
            Dim sRueckgabe As String '   Rückgabewert der Function

            Dim sAbschnittAusgeklammert As String
            'Aufteilung des Strings in einzelne Kalk-Elemente
            Dim ArrStrKalk() As String
            Dim i As Integer
            Dim lZeilenstart As Integer

            Try
                sRueckgabe = sTextZuBerechnen

#Region "Vorab: RTF-Code mangels Paragraph wieder reininterpretieren"
                ' Joins "\par" with its line break, so paragraph marks take the form "\par " that
                ' the split below looks for.
                If sRueckgabe.Contains("\par") Then
                    'wenn nur ein Backslash da ist, wird er als z.B. "\√" in der Ausgabe erscheinen
                    sRueckgabe = sRueckgabe.Replace("\par" + vbCrLf, "\par ")
                End If
#End Region

#Region "Festlegen des Starts der Kalkulation"
                Dim bRTFvorhanden As Boolean
                If Not sRueckgabe.Contains("\par ") Then
                    bRTFvorhanden = False
                    'Kalkulation erfolgt im Bereich ab Anfang des Strings
                    lZeilenstart = 0
                Else
                    bRTFvorhanden = True
                    ' In RTF raw CR and LF carry no content. Removing them leaves "\par " as the
                    ' only line boundary.
                    sRueckgabe = Replace(sRueckgabe, Chr(13), String.Empty)
                    sRueckgabe = Replace(sRueckgabe, Chr(10), String.Empty)

                    ' "\title &&" is 9 characters long. The search for the real "&&" starts behind
                    ' it, so the one inside the title is skipped.
                    lZeilenstart = sRueckgabe.IndexOf("\title &&")
                    If lZeilenstart < 0 Then
                        lZeilenstart = 0
                    Else
                        lZeilenstart += 9
                    End If
                End If
#End Region

                'auf der Suche nach der Stelle, an der die Kalkulation des Strings beginnt (nach Rubra)
                lZeilenstart = sRueckgabe.IndexOf("&&", lZeilenstart)

                If lZeilenstart >= 0 Then
                    'schon vor der Kalkulation rausnehmen und später wieder einfügen
                    sAbschnittAusgeklammert = sRueckgabe.Substring(0, lZeilenstart)
#Region "String + mögl. RTF-Code in einzelne Texte separiert und ersetzen"

                    sRueckgabe = sRueckgabe.Substring(lZeilenstart)

#Region "String zur Zerlegung vorbereiten"
                    If bRTFvorhanden Then
                        'dazugehörige && mit einbeziehen
                        sRueckgabe = sRueckgabe.Replace("\par ", Chr(0) + "\par ")
                    Else
                        sRueckgabe = sRueckgabe.Replace(vbCr, Chr(0) + vbCr)
                    End If

#End Region

                    ArrStrKalk = sRueckgabe.Split(New Char() {Chr(0)})
                    Call LeseParameter.InitialisiereEVariablen(oRAMain)

                    Dim sParBefehl As String
                    'Versionsinfo ergänzen und neu zuweisen, weil's bei String nicht anders geht.
                    Dim s As String = "EURO"
                    'kleiner Masterswitch
                    s_InfoString &= " (Gebühren in " & s & ")"

                    If bRTFvorhanden Then
                        'Par nötig für zeilenweises Einlesen
                        sParBefehl = "\par "
                    Else
                        ' Plain-text input switches RTF handling off on this instance, so
                        ' RTFcodeBeruecksichtigen reads False afterwards.
                        b_RTF = False
                        sParBefehl = vbCrLf
                    End If

                    For i = 0 To ArrStrKalk.Length - 1
                        ' Elements consisting only of the separator are empty lines and are left
                        ' as they are.
                        If Not ArrStrKalk(i) = sParBefehl Then
                            ArrStrKalk(i) = ZeilenweisesErsetzen(ArrStrKalk(i))
                        End If
                    Next 'Ende For-Next

                    'Join und Chr(0) wieder elemieren machen aus den Kalkulationen wieder 
                    ' einen ganzen String. Da müsste jetzt alles klappen...
                    ErsetzeWasGeht = sAbschnittAusgeklammert & Join(ArrStrKalk, Chr(0))
                    ErsetzeWasGeht = ErsetzeWasGeht.Replace(Chr(0), String.Empty)

#End Region
                Else
                    ErsetzeWasGeht = sTextZuBerechnen
                End If

            Catch ex As Exception
                If oXPTrace.RADebugFlag(XPtraceSysDebug.exceptionhandling) Then
                    oXPTrace.Monitor("ErsetzeWasGeht", "Fehler", ex.Message, ex.StackTrace)
                End If
                MsgBox("Fehler (" & Err.Description & ") beim Ersetzen des Textbausteines!", vbExclamation, "TKalk - Ersetzen")
                ErsetzeWasGeht = sTextZuBerechnen
            Finally
            End Try

        End Function

        ''' <summary>
        ''' Evaluates one line (plain text) or one paragraph (RTF). Returns it with the instructions
        ''' replaced, or a reduced form when the line is to vanish.
        ''' </summary>
        Private Function ZeilenweisesErsetzen(ByVal sZeile As String) As String
            Dim iLoeschindex As Integer
            Dim bLoeschen As Boolean
            Dim sZeichenAnfang As String
            Try
                '-------------------------------------------------------------------
                ' Suche, ob "&!" am Anfang der Zeile vorkommt.
                'Wenn es da ist, kann es sich um eine
                ' Sternchen-Kalkulation handeln.
                ' Die muss immer mit "Null" behandelt werden.
                ' Dann muss der Restsstring von Null an mit
                ' Bedingungen durchsucht werden.
                '--------------------------------------------------------------------

                'wenn ARGM-Angabe a&&!# oder a&&# kommt, dann handelt es sich um eine Sternchenkalkulation
                iLoeschindex = sZeile.IndexOf("&&")

                ' After "&&", a "#" first clears e1–e21 and e25–e30. Then "#", " ", "*" or the end
                ' of the line drop the whole line. RTF keeps only what
                ' UeberzähligeGeschweifteKlammernAusgeben returns; plain text keeps an empty line
                ' break.
                If iLoeschindex >= 0 Then

                    ' Guards the Substring call when "&&" ends the line.
                    If iLoeschindex + 2 >= sZeile.Length Then
                        sZeichenAnfang = String.Empty
                    Else
                        sZeichenAnfang = sZeile.Substring(iLoeschindex + 2, 1)
                    End If
                    If sZeichenAnfang = "#" Then
                        'hier für Sternchenkalkulation löschen aller e-Variablen
                        NullsetzenEVariablen()
                    End If

                    'Null, Leerstring (jeweils nur wenn RTF) für irrelevante Kalkangaben
                    If " *#".Contains(sZeichenAnfang) Or sZeichenAnfang.Length = 0 Then
                        'schon hier überzählige geschweifte Klammern entfernen.
                        If b_RTF Then
                            ZeilenweisesErsetzen = GemeinsameFunktionen.UeberzähligeGeschweifteKlammernAusgeben(sZeile)
                        Else
                            ZeilenweisesErsetzen = vbCrLf
                        End If
                        Exit Function
                    End If

                End If

                ' This is tested after the "&&" check, so a "&&" line is dropped even if it
                ' contains "!!BK".
                If sZeile.Contains("!!BK") Then
                    'Berechnung soll hier unterbleiben. 
                    ZeilenweisesErsetzen = sZeile
                    Exit Function
                End If

                ' Must run before the "$$" replacement, which would otherwise turn "!$$!" into
                ' "!$!". The per-line flag is reset here for every line.
                If sZeile.Contains("!$$!") Then
                    'Zu übernehmende Leerzeichen
                    sZeile = sZeile.Replace("!$$!", String.Empty)
                    'Aktiviere Zeile für Nullstringeinsetzung
                    b_DurchNullstringErsetzenZeile = True
                Else
                    b_DurchNullstringErsetzenZeile = False
                End If

                ' A single "$" remains, which marks the value as unrounded in WerteZuweisungAus.
                If sZeile.Contains("$$") Then
                    'Zu übernehmende Leerzeichen
                    sZeile = sZeile.Replace("$$", "$")
                    'Aktiviere Zeile für Nullstringeinsetzung
                    b_DurchNullstringErsetzenZeile = True
                End If

                'wenn bis zum Zeilenende alle Kalkulationen zu Null werden, soll die Zeile
                'komplett geloescht werden (3. Parameter).
                bLoeschen = False

                sZeile = RestZeileBearbeiten(sZeile, bLoeschen)

                'Gibt es ein Problem? Dann ist alles verhauen.
                If sZeile.Contains("#PROBLEM:[") Then
                    ZeilenweisesErsetzen = sZeile
                    Exit Function
                End If
                If bLoeschen Then
                    'Zeile komplett loeschen
                    If b_RTF Then
                        ZeilenweisesErsetzen = GemeinsameFunktionen.UeberzähligeGeschweifteKlammernAusgeben(sZeile)
                    Else
                        ZeilenweisesErsetzen = String.Empty
                    End If
                    Exit Function
                End If

                'Haben wir hier schon einen Zeilenstart?
                bLoeschen = SuchePunktAmAnfang(sZeile)
                If bLoeschen Then
                    If b_RTF Then
                        ZeilenweisesErsetzen = GemeinsameFunktionen.UeberzähligeGeschweifteKlammernAusgeben(sZeile)
                    Else
                        ZeilenweisesErsetzen = String.Empty
                    End If
                Else
                    ZeilenweisesErsetzen = sZeile
                End If

            Catch ex As Exception
                If oXPTrace.RADebugFlag(XPtraceSysDebug.exceptionhandling) Then
                    oXPTrace.Monitor("ZeilenweisesErsetzen", "Fehler", ex.Message, ex.StackTrace)
                End If
                If b_RechenFehlerDetailliert Then
                    ZeilenweisesErsetzen = "#PROBLEM:[" & sZeile & "]:" _
                    & "/Fehler (" & Err.Description & ") beim zeilenweisen Ersetzen#"
                Else
                    ZeilenweisesErsetzen = String.Empty
                End If
                ' The error is counted even when the line becomes empty in non-detailed mode.
                i_RechenFehler += 1
            End Try
        End Function

        ''' <summary>
        ''' Replaces the first instruction in sZeile and recurses on the remainder, so recursion
        ''' depth grows with the number of instructions on a line. vbNurKlammerSuchen ignores "!"
        ''' and looks only for "(".
        ''' </summary>
        Private Function RestZeileBearbeiten(ByVal sZeile As String, ByRef bLoeschen As Boolean, Optional ByVal vbNurKlammerSuchen As Boolean = False) As String

            Dim i As Integer
            Dim iAnfangAnweisung As Integer = -1
            Dim iEndeAnweisung As Integer = -1
            Dim VorStringAnweisung As String
            Dim AnweisungsString As String
            Dim clsAnweisung As clsAnweisung
            Dim RestStringNachAnweisung As String
            Dim AlternativAnfang As String = String.Empty
            Dim oKopie As String
            Dim bin_Bedingung As Boolean
            Dim dErgebnis As Double
            Try

                '-------------------------------------------------------------
                ' Feststellung der Lage der ersten Anweisung (erstes "Ausrufezeichen") im String.
                '-------------------------------------------------------------

                If Not vbNurKlammerSuchen Then
                    ' AlternativAnfang holds the closing delimiter: "!" for "!...!" and ")" for
                    ' "(...)". Whichever opening comes first wins. Example: in "a (e1) !x!" the
                    ' instruction starts at the "(" at index 2.
                    i = sZeile.IndexOf("!")

                    If i >= 0 Then
                        iAnfangAnweisung = i
                        AlternativAnfang = "!"
                    End If

                End If
                i = sZeile.IndexOf("(")

                If i >= 0 AndAlso (i < iAnfangAnweisung Or iAnfangAnweisung < 0) Then
                    'Kalkulation beginnt mit "("
                    iAnfangAnweisung = i
                    AlternativAnfang = ")"
                End If

                If iAnfangAnweisung >= 0 Then

                    'Kalkulation beginnt so oder so
                    If iAnfangAnweisung > 0 Then
                        'es gibt etwas vor der Kalkulationsangabe
                        VorStringAnweisung = sZeile.Substring(0, iAnfangAnweisung)
                    Else
                        VorStringAnweisung = String.Empty
                    End If

                    'suchen bis jeweiliges Endzeichen
                    i = sZeile.IndexOf(AlternativAnfang, iAnfangAnweisung + 1)
                    ' The search starts at iAnfangAnweisung + 1, so any hit is above 0.
                    If i > 0 Then
                        'Kalkulationsanfangszeichen vorhanden

                        iEndeAnweisung = i
                        If AlternativAnfang = ")" Then
                            'Abgleich der Klammern
                            'sonst sind Probleme bei Bedingungssätzen zu erwarten
                            i = sZeile.IndexOf("(", iAnfangAnweisung + 1)
                            If i >= 0 And i < iEndeAnweisung Then
                                'danach kommt schon die nächste "(" oder "!"
                                'iAnfangAnweisung ist mal "(" oder "!"
                                iAnfangAnweisung = i
                                VorStringAnweisung = sZeile.Substring(0, iAnfangAnweisung - 1)
                                VorStringAnweisung = RestZeileBearbeiten(VorStringAnweisung, bLoeschen)
                            End If
                        End If

                        clsAnweisung = New clsAnweisung(oXPTrace, "TKalk")
                        AnweisungsString = sZeile.Substring(iAnfangAnweisung, iEndeAnweisung - iAnfangAnweisung + 1)

                        ' b_GebuDM is copied in and read back, so a change made by one instruction
                        ' carries over to the following ones.
                        clsAnweisung.GebuDM = b_GebuInDMsolangeBisE30
                        clsAnweisung.SteckDieAnweisungHinein(AnweisungsString, b_RTF, False, b_GebuehrenrechnungALT) 'bIstBedingung = False
                        b_GebuInDMsolangeBisE30 = clsAnweisung.GebuDM

                        '-------------------------------------------------------------------
                        ' Es handelt sich um eine bestimmte Anweisung.
                        ' Es folgt Verarbeitung entsprechend der Anweisung.
                        '--------------------------------------------------------------------

                        'Gibt es das im WE1.exe noch?
                        If Trim(clsAnweisung.OriginalOhneRTF) = "Creatuerer" Then

                            RestZeileBearbeiten = s_InfoString
                            If b_RTF Then
                                'wenn RTF-Berechnung, dann gleichzeitig: "\par "
                                RestZeileBearbeiten = "\par " & RestZeileBearbeiten
                            End If

                            Exit Function
                        End If

                        'Wenn erkennbar ist, daß es sich um einen Bedingungsteil handelt, haben
                        'wir hier was anderes zu tun.
                        If clsAnweisung.Anweisungsart = 33 AndAlso Trim(UCase(clsAnweisung.OriginalOhneRTF)) = "IF" Then

                            'den ggf. lauernden Textbaustein mit übergeben
                            VorStringAnweisung = VorStringAnweisung & EigenString(clsAnweisung.LaengeTextOhneRTF) _
                                                 & clsAnweisung.GeschweifteOffene

                            AnweisungsString = String.Empty
                            clsAnweisung = Nothing

                            'Darf nur passieren, wenn entweder andere Kalkulationsanweisung ermittelt oder keine mehr
                            RestStringNachAnweisung = sZeile.Substring(iEndeAnweisung + 1)

                            'hier innere Schleife für Durchsuchung des Bedingungsteils
                            Do
                                bin_Bedingung = False

                                i = InStr(RestStringNachAnweisung, "!")

                                If i < 0 Then
                                    'sonst keine Kalkulationsangaben mehr gefunden
                                    RestStringNachAnweisung = RestZeileBearbeiten(RestStringNachAnweisung, bLoeschen, True)
                                Else
                                    'Kalkulationsangabe erkannt
                                    iAnfangAnweisung = i
                                    'dazugehörige Stelle für Ende der Anweisung finden
                                    i = RestStringNachAnweisung.IndexOf("!", i)

                                    If i < 0 Then
                                        'wenn es einer ist, dann aber ohne zugehörige Stelle zum Zeilenende
                                        RestStringNachAnweisung = RestZeileBearbeiten(RestStringNachAnweisung, bLoeschen, True)
                                    Else
                                        'Kalkulationsangabe zu vermutender Bedingungsteil
                                        iEndeAnweisung = i
                                        ' Subtracting 1 converts InStr's 1-based position back to
                                        ' 0-based, and the length covers both "!". Example: the
                                        ' rest "ab!e1>0!cd" gives InStr 3 and IndexOf 7, so
                                        ' Substring(2, 6) is "!e1>0!".
                                        oKopie = RestStringNachAnweisung.Substring(iAnfangAnweisung - 1, iEndeAnweisung - iAnfangAnweisung + 2)
                                        clsAnweisung = New clsAnweisung(oXPTrace, "TKalk")
                                        clsAnweisung.SteckDieAnweisungHinein(oKopie, b_RTF, True, b_GebuehrenrechnungALT)

                                        If clsAnweisung.IstAnweisungAuswertbar Then
                                            ' Uses the same offset to copy the text before the
                                            ' opening "!".
                                            VorStringAnweisung = VorStringAnweisung & RestStringNachAnweisung.Substring(0, iAnfangAnweisung - 1)

                                            'zuerst: Rechenfehler-Ausgabe
                                            If clsAnweisung.RechenFehler Then

                                                'Kalkulation/Anweisung auswertbar, aber mit Rechenfehler behaftet
                                                If b_RechenFehlerDetailliert Then
                                                    VorStringAnweisung = VorStringAnweisung & clsAnweisung.Fehlerstring
                                                Else
                                                    VorStringAnweisung = VorStringAnweisung & _
                                                    EigenString(clsAnweisung.LaengeTextOhneRTF) & clsAnweisung.GeschweifteOffene

                                                End If
                                                RestStringNachAnweisung = RestStringNachAnweisung.Substring(iEndeAnweisung + 1)
                                                'neuer VorString für nächsten Schleifendurchlauf
                                                bLoeschen = False   'Alles vermurkst, Zeile nicht mehr löschen
                                                i_RechenFehler += 1
                                            Else
                                                'keine Fehler
                                                VorStringAnweisung = VorStringAnweisung & EigenString(clsAnweisung.LaengeTextOhneRTF) _
                                                 & clsAnweisung.GeschweifteOffene

                                                ' Wert 0 is a false condition. The text after it is
                                                ' replaced by what
                                                ' UeberzähligeGeschweifteKlammernAusgeben returns,
                                                ' so the conditional text is dropped. bLoeschen is
                                                ' set when "!ELSE.!" still follows, and
                                                ' ZeilenweisesErsetzen then removes the whole line.
                                                If clsAnweisung.Wert = 0 Then
                                                    'Anweisung löschen, Rest weiter durchgehen
                                                    'aber EIN-Ausrufezeichen dazu nehmen!
                                                    If InStr(RestStringNachAnweisung, ".!") <> 0 Then
                                                        'macht nur Sinn, wenn es auch hinten einen abschließenden Punkt gibt
                                                        RestStringNachAnweisung = RestStringNachAnweisung.ToUpper.Substring(iEndeAnweisung + 1)
                                                        'alles noch im Bedingungsteil behinhaltete löschen, denn sonst komm ein anderer Text hinten raus!
                                                        'Alles endet nur, wenn !ELSE.! erreicht wird.
                                                        If RestStringNachAnweisung.Contains(("!ELSE.!")) Then
                                                            bLoeschen = True
                                                        End If

                                                    End If
                                                    'unbedingt löschen diese Klammerstaßen!
                                                    RestStringNachAnweisung = GemeinsameFunktionen.UeberzähligeGeschweifteKlammernAusgeben(RestStringNachAnweisung)

                                                Else
                                                    ' A true condition keeps the following text and
                                                    ' evaluates it normally.
                                                    RestStringNachAnweisung = RestZeileBearbeiten(RestStringNachAnweisung.Substring(iEndeAnweisung + 1), bLoeschen)

                                                End If
                                            End If
                                        Else

                                            ' An instruction that cannot be evaluated yet is
                                            ' blanked, and the loop runs again on the remaining
                                            ' text.
                                            VorStringAnweisung = VorStringAnweisung & _
                                            RestStringNachAnweisung.Substring(0, iAnfangAnweisung - 1) & _
                                            EigenString(clsAnweisung.LaengeTextOhneRTF) & clsAnweisung.GeschweifteOffene

                                            RestStringNachAnweisung = RestStringNachAnweisung.Substring(iEndeAnweisung + 1)

                                            '-----------------------------------------------
                                            ' Wenn Kalkulationsanweisung erst noch ausgewertet werden muss,
                                            ' gibt es eine neue Inventur. 
                                            ' Also Schleifendurchlauf noch einmal starten.
                                            ' Kalkulationsanweisung ist im neuen VorString, hinter dem neuen Anweisungsanfang
                                            ' beginnt erst wieder die Durchsuchung nach Kalkulationsanweisungen.
                                            '-----------------------------------------------

                                            bin_Bedingung = True
                                            'Durchlauf wiederholen
                                        End If
                                    End If
                                End If

                            Loop While bin_Bedingung

                        Else
                            '----------------------------------------------------------------
                            ' Hier findet die eigentliche Weichenstellung der Verarbeitung statt.
                            ' Es gibt keine Ausrufezeichen zu überprüfen, der Gesamtstring kann zusammengebaut werden.
                            ' Gleichzeitig sind Teile der Fehlerstrings zusammenzubasteln.
                            '-----------------------------------------------------------------

                            If clsAnweisung.Anweisungsart = 33 Then
                                '-------------------------------------------------------------------------------
                                ' Es ist eine Anweisung mit Ausrufezeichen.
                                '-----------------------------------------------------------------------------
                                'EigenString für RestZeile behalten, 
                                '  Reststring aus weiter unterhalb
                                '  Außerdem Anweisungszähler erhöhen

                                'RTF-Code ist nicht mehr als Parameter zu berücksichtigen.
                                AnweisungsString = EigenString(clsAnweisung.LaengeTextOhneRTF) _
                                & clsAnweisung.GeschweifteOffene
                            Else
                                ' Content that cannot be evaluated gets its parentheses back, so
                                ' ordinary bracketed text such as "(see above)" passes through.
                                If clsAnweisung.IstAnweisungAuswertbar Then


                                    If clsAnweisung.RechenFehler Then
                                        '-------------------------------------------------------------------------------
                                        ' Es ist ein Rechenfehler aufgetaucht, mit Rechenfehler behaftete Klammerteile 
                                        ' nicht gewertet und Fehlerstring berechnet.
                                        ' Die eigene Länge wird gebraucht!
                                        '------------------------------------------------------------------------------
                                        'EigenString für RestZeile behalten, 
                                        '  Reststring aus weiter unterhalb
                                        '  Außerdem Anweisungszähler erhöhen
                                        i_RechenFehler += 1
                                        If b_RechenFehlerDetailliert Then
                                            AnweisungsString = clsAnweisung.Fehlerstring
                                        Else
                                            AnweisungsString = EigenString(clsAnweisung.LaengeTextOhneRTF)
                                        End If
                                    Else
                                        'Klammerteil errechnen
                                        '----------------------------------------------
                                        ' Hier findet die eigentliche Verarbeitung statt.
                                        '----------------------------------------------
                                        dErgebnis = clsAnweisung.Wert

                                        ' Uses the current culture's group and decimal separators.
                                        ' Example: 1234.5 becomes "1.234,50" under a German
                                        ' culture.
                                        If clsAnweisung.ImWaehrungsformatAnzeigen Then
                                            AnweisungsString = dErgebnis.ToString("#,###,###,##0.00")
                                        Else
                                            ' Splits ToString() at gsDezimaltrenner and regroups
                                            ' only the integer part, keeping all printed decimals.
                                            ' Example with ",": 12345.678 prints as "12345,678"
                                            ' and becomes "12.345" & ",678". The split only
                                            ' happens when gsDezimaltrenner matches the culture's
                                            ' decimal separator.
                                            AnweisungsString = dErgebnis.ToString()
                                            i = AnweisungsString.IndexOf(LeseParameter.gsDezimaltrenner)
                                            If i > 0 Then
                                                If b_TausenderTrennerBeiNichtWaehrung Then
                                                    dErgebnis = CDbl(AnweisungsString.Substring(0, i))
                                                    AnweisungsString = dErgebnis.ToString("#,###,###,##0") & AnweisungsString.Substring(i)
                                                Else
                                                    dErgebnis = CDbl(AnweisungsString.Substring(0, i))
                                                    AnweisungsString = dErgebnis.ToString("0") & AnweisungsString.Substring(i)
                                                End If
                                            Else
                                                If b_TausenderTrennerBeiNichtWaehrung Then
                                                    dErgebnis = CDbl(AnweisungsString)
                                                    AnweisungsString = dErgebnis.ToString("#,###,###,##0")
                                                Else
                                                    dErgebnis = CDbl(AnweisungsString)
                                                    AnweisungsString = dErgebnis.ToString("0")
                                                End If
                                            End If
                                        End If
                                    End If
                                    AnweisungsString = AnweisungsString & clsAnweisung.GeschweifteOffene
                                Else
                                    '[neu 17.1.] 20071022
                                    AnweisungsString = "(" & clsAnweisung.OriginalanweisungOhneBegrenzer & ")"
                                End If
                            End If

                            clsAnweisung = Nothing

                            If iEndeAnweisung < sZeile.Length - 1 Then
                                'dazwischen ist noch mehr als einen Zeichen. 
                                'Anweisung war also nicht am Ende. 
                                ' Deshalb: Reststring bis Zeilenende um gefundene Anweisung verkürzen.
                                RestStringNachAnweisung = sZeile.Substring(iEndeAnweisung + 1)
                            Else
                                'danach kommt nichts mehr
                                RestStringNachAnweisung = String.Empty
                            End If

                            If RestStringNachAnweisung <> String.Empty Then
                                'Nur wenn noch was kommt, soll weiterkalkuliert werden.
                                'ansonsten Ergebnis zurückgeben
                                RestStringNachAnweisung = RestZeileBearbeiten(RestStringNachAnweisung, bLoeschen)
                            End If

                        End If

                    Else
                        '------------------------------------------------------------------------------------
                        ' Es folgt Auswertung, wenn keine Anweisung mehr zu finden war
                        ' Deshalb: VorString unverändert als Ergebnis
                        '------------------------------------------------------------------------------------
                        ' Gibt es nochmal eine Klammeranfang? Dann ist es was anderes!
                        If Asc(AlternativAnfang) = 33 Then
                            'Fortsetzung mit neuer Auswertung
                            AnweisungsString = AlternativAnfang
                        Else
                            AnweisungsString = "("
                        End If

                        If iAnfangAnweisung < sZeile.Length - 1 Then
                            RestStringNachAnweisung = sZeile.Substring(iAnfangAnweisung + 1)
                        Else
                            RestStringNachAnweisung = String.Empty
                        End If

                        If RestStringNachAnweisung <> String.Empty Then
                            'Nur wenn noch was kommt, soll weiterkalkuliert werden.
                            'ansonsten Ergebnis zurückgeben
                            RestStringNachAnweisung = RestZeileBearbeiten(RestStringNachAnweisung, bLoeschen)
                        End If

                    End If
                    '-----------------------------------------
                    ' RestZeileBearbeiten wird rekursiv immer wieder aufgerufen.
                    ' Alle Teilergebnisse müssen in jeder Schleife immer nur zusammengebastelt werden.
                    '--------------------------------------------------------------------
                    'Zugeordneten Text übernehmen.
                    RestZeileBearbeiten = VorStringAnweisung & AnweisungsString & RestStringNachAnweisung
                    '-----------------------------------------
                Else
                    ' Keine Anweisungsklammern vorhanden. Rückgabe des Gesamtstrings.
                    RestZeileBearbeiten = sZeile
                End If

            Catch ex As Exception
                If oXPTrace.RADebugFlag(XPtraceSysDebug.exceptionhandling) Then
                    oXPTrace.Monitor("RestZeileBearbeiten", "Fehler", ex.Message, ex.StackTrace)
                End If
                If b_RechenFehlerDetailliert Then
                    RestZeileBearbeiten = "#PROBLEM:[" & sZeile & "]:" _
                    & "/Fehler (" & Err.Description & ") beim Bearbeiten der Restzeile#"
                Else
                    RestZeileBearbeiten = String.Empty
                End If
                i_RechenFehler += 1
            End Try

        End Function

        ''' <summary>
        ''' Blanks of the instruction's length keep plain-text columns aligned; with either
        ''' null-string flag set, the instruction vanishes. Example: "!e1=5!" becomes six spaces.
        ''' </summary>
        Private Function EigenString(ByVal iLaenge As Integer) As String

            EigenString = String.Empty

            If Not (b_DurchNullstringErsetzenZeile Or b_DurchNullstringErsetzenImmer) Then
                EigenString = Space(iLaenge)
            End If

        End Function

        ''' <summary>
        ''' e22 to e24 keep their values. e24 is the divisor in the fee conversion of
        ''' WerteZuweisungAus.
        ''' </summary>
        Private Sub NullsetzenEVariablen()
            Dim j As Integer
            'alle E1 bis E30 auf "0" zu setzen
            'dabei Sonderregelungen für Sternchenkalkulationen beachten
            For j = 1 To 21
                LeseParameter.e(j) = 0
            Next
            For j = 25 To 30
                LeseParameter.e(j) = 0
            Next j

        End Sub

        ''' <summary>
        ''' Returns True when the first "." of the line is preceded only by the line break or RTF
        ''' control words; ZeilenweisesErsetzen then drops the line. A "./." anywhere in the line
        ''' prevents this.
        ''' </summary>
        Private Function SuchePunktAmAnfang(ByVal sZeile As String) As Boolean
            Dim PunktZuFinden As Boolean
            Dim bAnfang As Boolean
            Dim EinschnittAnfang As Integer
            Dim EinschnittEnde As Integer
            Dim ZeilenlaengeNorm As Integer

            If sZeile.Contains("./.") Then
                'Ausnahme. 
                Return False
            End If

            If oXPTrace.RADebugFlag(XPtraceSysDebug.object_instanz) Then
                oXPTrace.Monitor("SuchePunktAmAnfang")
            End If

            EinschnittEnde = sZeile.IndexOf(".")

            If EinschnittEnde >= 0 Then
                If oXPTrace.RADebugFlag Then
                    oXPTrace.Monitor("SuchePunktAmAnfang", "Punkt da")
                    TraceComplete(sZeile)
                End If

                If b_RTF Then

                    ' Every RTF element starts with "\par " (5 characters), so a dot at index 5
                    ' directly follows the paragraph mark.
                    If EinschnittEnde = 5 Then
                        'Es gibt direkt einen Punkt am Anfang
                        If oXPTrace.RADebugFlag Then
                            oXPTrace.Monitor("SuchePunktAmAnfang", "direkt am Anfang")
                        End If
                        bAnfang = True
                    Else
                        'RTF-Code 
                        sZeile = sZeile.Substring(0, EinschnittEnde)
                        sZeile = sZeile.Replace("{", String.Empty)
                        sZeile = sZeile.Replace("}", String.Empty)

                        'Einschnitt muss vor Sonderzeichen 13, 10
                        'Suche: nach Steuerzeichen in Zeile
                        ZeilenlaengeNorm = sZeile.Length
                        EinschnittAnfang = -1

                        ' Walks the control words: each "\" must come right after the space that
                        ' ended the previous one. Example: "\par \b " has backslashes at 0 and 5
                        ' and spaces at 4 and 7. The walk ends at 7, the remainder is blank, and
                        ' the dot counts as first.
                        EinschnittEnde = sZeile.IndexOf("\")

                        Do
                            If EinschnittEnde = EinschnittAnfang + 1 Then
                                'nach jedem Sonderzeichen muss jetzt ein Leerzeichen zu finden sein
                                EinschnittAnfang = sZeile.IndexOf(" ", EinschnittEnde + 1)

                                If EinschnittAnfang >= 0 Then
                                    'da kommt ein backslash
                                    EinschnittEnde = sZeile.IndexOf("\", EinschnittAnfang)
                                Else
                                    PunktZuFinden = True
                                End If
                            Else
                                'innerhalb des Normaltextes...
                                PunktZuFinden = True
                            End If

                        Loop While Not (EinschnittAnfang = ZeilenlaengeNorm Or PunktZuFinden)

                        sZeile = sZeile.Substring(EinschnittAnfang).Trim
                        If oXPTrace.RADebugFlag Then
                            oXPTrace.Monitor("SuchePunktAmAnfang", "RTF bereinigt")
                            TraceComplete(sZeile)
                        End If

                        'Überprüfung, ob der Restsring etwas enthält
                        If sZeile = String.Empty Then
                            'Alles Müll vor Start abgetrennt. Ergo: Punkt am Anfang der Zeile
                            bAnfang = True
                        End If
                    End If
                Else
                    sZeile = sZeile.Substring(0, EinschnittEnde)
                    ' Only spaces are removed. Plain-text elements start with vbCr, so a length of
                    ' 1 means only vbCr precedes the dot; a length of 2 with a line feed second
                    ' means vbCrLf does.
                    sZeile = sZeile.Replace(" ", String.Empty)
                    ZeilenlaengeNorm = sZeile.Length

                    If oXPTrace.RADebugFlag Then
                        oXPTrace.Monitor("SuchePunktAmAnfang", "no RTF")
                        TraceComplete(sZeile)
                    End If

                    If sZeile = "\par" Then
                        'Zeile begann vorher schon mit "\par". Ergo: Punkt am Anfang der Zeile
                        bAnfang = True
                    Else
                        If ZeilenlaengeNorm = 1 Then
                            'Alles Müll vor Start abgetrennt. Ergo: Punkt am Anfang der Zeile
                            bAnfang = True
                        Else
                            If ZeilenlaengeNorm = 2 AndAlso Asc(sZeile.Substring(1, 1)) = 10 Then
                                'kam Kalkulation nach "\par", nun kommt ein LineFeed mit (vbLf)
                                bAnfang = True
                            End If
                        End If
                    End If
                End If

            End If

            If oXPTrace.RADebugFlag(XPtraceSysDebug.systemfunktionen) Then
                oXPTrace.Monitor("SuchePunktAmAnfang", bAnfang.ToString())
            End If

            SuchePunktAmAnfang = bAnfang

        End Function

        ''' <summary>
        ''' Splits long text into 74-character pieces, each traced as a 30- and a 44-character part.
        ''' Example: 100 characters give one pair (0–29, 30–73) followed by a single 26-character
        ''' entry.
        ''' </summary>
        Private Sub TraceComplete(sZeile As String)
            'Das dient der Korrektur eines alten Aufrufes
            If String.IsNullOrEmpty(sZeile) Then
                oXPTrace.Monitor("LEER")
                Return
            End If

            Do While sZeile.Length >= 74
                oXPTrace.Monitor(sZeile.Substring(0, 30), sZeile.Substring(30, 44))
                sZeile = sZeile.Substring(74)
            Loop

            If sZeile.Length > 30 Then
                oXPTrace.Monitor(sZeile.Substring(0, 30), sZeile.Substring(30))
            ElseIf sZeile.Length > 0 Then
                oXPTrace.Monitor(sZeile)
            End If
        End Sub


#End Region

#Region "clsAnweisung als interne Klasse fürs erste"
        ''' <summary>
        ''' Gibt es (noch) eine Möglichkeit direkt in die Kalkulationsklasse in TKalk mit API zuzugreifen und
        ''' deren Rechnungsergebnis ohne schriftliche Begrenzungszeichen in die Zwischenablage zu bringen?
        ''' </summary>
        ''' <remarks>
        ''' Für TKalk48.dll wohl ausgeschlossen!
        ''' </remarks>
        Friend Class clsAnweisung

            ''' <summary>
            ''' The values are the character codes of the delimiters ("!" 33, ")" 41, "&lt;" 60).
            ''' TKalk compares Anweisungsart with the literal 33, so Ausrufezeichen must keep that
            ''' value.
            ''' </summary>
            Private Enum enumAnweisungsart As Integer
                Ausrufezeichen = 33
                Klammern = 41       ' )
                Bedingung = 60      ' <
            End Enum
            Private Enum enumVergleich As Integer
                ungueltig = 0
                groesser = 1
                groesserGleich = 2
                gleich = 3
                kleinerGleich = 4
                kleiner = 5
                ungleich = 6
            End Enum

            '/ global fuer Klamraum
            Private Const kd_Rechenfehler As Double = -1.23
            '-------------------------------------------------------------------------------------

            Private b_RTF As Boolean

            Private s_Original As String
            'geklammerte Originalzeile ohne RTF-Code
            Private s_OrigOhneRTF As String

            Private b_Initialisiert As Boolean

            'Kalkulationsergebnis fuer Klammerteil
            Private d_Ergebnis As Double

            'für Bedingungsergebnis; kann dann mit DokGetVariable abgefragt werden...
            Private b_BedingungsErgebnis As Boolean

            Private E_Anweisungsart As enumAnweisungsart
            'es konnte ggf. ein Ergebnis herausgefunden werden
            Private b_Auswertbar As Boolean

            'dabei kann aber ein Rechenfehler aufgetaucht sein
            Private b_RechenFehler As Boolean
            Private s_Fehlerstring As String = String.Empty

            'In Kalkulation wurden e-Variable zugewiesen; darf nicht gerundet werden, wenn sie wieder zugewiesen wird !
            Private b_UngerundeteZahlZuweisen As Boolean

            'normalerweise wird das Ergebnis als Rechenwert auf zwei Stellen formatiert 
            Private b_AusgabeMit2Stellen As Boolean

            'Länge der Original-Kalkulationsanweisung incl. geklammerten Teil ohne RTF-Code
            Private l_Länge As Integer

            'Länge der Original-Kalkulation ohne geklammerten Teil ohne RTF-Code
            Private l_LängeOrigOhneRTF As Integer

            'Gibt es geschweifte Klammern vor Beginn der Kalkulation?
            Private s_GeschweifteKlammern As String


            'Sonderregelung für Gebührendatensätze (z.B. RVG, Stand ab Juli 2002)
            'Bis zum 1.7.2002 wird in DM gerechnet. Ab den 1.7.2002 werden Gebühren in Euro berechnet. 
            Private b_GebuALT As Boolean

            'Aktuell ist Gebührenberechnung noch in DM 
            'Die Rechnung beginnt zunächst in DM. Sobald eine Gebührenvariable auftaucht, wird in Euro gerechnet.
            Private b_GebuDM As Boolean
            Public Property GebuDM As Boolean
                Get
                    Return b_GebuDM
                End Get
                Set(value As Boolean)
                    b_GebuDM = value
                End Set
            End Property

            Private oXPTrace As XPTrace
            Private sAufrufer As String = String.Empty
            'Wenn Trace hier erzeugt wird, sollte er von hier aus auch zerstört werden.
            Private bDestroyTrace As Boolean = False

            Public ReadOnly Property OriginalanweisungOhneBegrenzer() As String
                Get
                    OriginalanweisungOhneBegrenzer = s_Original
                End Get
            End Property

            Public ReadOnly Property OriginalOhneRTF() As String
                Get
                    OriginalOhneRTF = s_OrigOhneRTF
                End Get
            End Property

            Public ReadOnly Property Anweisungsart() As Integer
                Get
                    Anweisungsart = E_Anweisungsart
                End Get
            End Property

            Public ReadOnly Property LaengeOrig() As Integer
                Get
                    LaengeOrig = l_Länge
                End Get
            End Property

            Public ReadOnly Property LaengeTextOhneRTF() As Integer
                Get
                    LaengeTextOhneRTF = l_LängeOrigOhneRTF
                End Get
            End Property

            Public ReadOnly Property Wert() As Double
                Get
                    ' CDbl(True) is -1 and CDbl(False) is 0, so a true condition has Wert -1.
                    ' Callers only test for 0.
                    If E_Anweisungsart = enumAnweisungsart.Bedingung Then
                        Return CDbl(b_BedingungsErgebnis)
                    Else
                        Return d_Ergebnis
                    End If
                End Get
            End Property

            Public ReadOnly Property IstAnweisungAuswertbar() As Boolean
                Get
                    IstAnweisungAuswertbar = b_Auswertbar
                End Get
            End Property

            Public ReadOnly Property RechenFehler() As Boolean
                Get
                    RechenFehler = b_RechenFehler
                End Get
            End Property

            Public ReadOnly Property ImWaehrungsformatAnzeigen() As Boolean
                Get
                    ImWaehrungsformatAnzeigen = b_AusgabeMit2Stellen
                End Get
            End Property

            ''' <summary>
            ''' Builds "#PROBLEM:[instruction]:/message1 /message2# ". ZeilenweisesErsetzen looks
            ''' for "#PROBLEM:[", so that prefix must not change.
            ''' </summary>
            Public ReadOnly Property Fehlerstring() As String
                Get
                    Dim s As String
                    If b_RechenFehler Then
                        s = "#PROBLEM:["
                        If s_OrigOhneRTF.Contains("\") Then
                            'wenn die Kalkulation RTF-Reste hat, dann immer als "Original" wieder ausgeben
                            s = s & Trim(s_Original)
                        Else
                            'ist garantiert RTF-frei, somit RTF auch in diesem Fall korrekt ausgeben
                            s = s & Trim(s_OrigOhneRTF)
                        End If
                        Fehlerstring = s & "]:" & s_Fehlerstring.Trim & "# "
                    Else
                        Fehlerstring = String.Empty
                    End If

                End Get
            End Property

            Public ReadOnly Property GeschweifteOffene() As String
                Get
                    GeschweifteOffene = s_GeschweifteKlammern
                End Get
            End Property

            '--------------------------------------------------------------------------------------
            Public Sub New(ByVal oTrace As XPTrace, Optional sAufrufinstanz As String = Nothing)
                ' Each instance handles exactly one instruction. If no trace is passed in, it
                ' creates its own. l_LängeOrigOhneRTF stays -1 until an instruction is accepted.
                If sAufrufinstanz IsNot Nothing Then
                    sAufrufer = sAufrufinstanz
                End If
                If oTrace Is Nothing Then
                    oXPTrace = New XPTrace("clsAnweisung", XPtraceAssemblyDebug.tkalk)
                    bDestroyTrace = True
                Else
                    oXPTrace = oTrace
                End If
                If oXPTrace.RADebugFlag(XPtraceSysDebug.object_instanz) Then
                    oXPTrace.Monitor("New", sAufrufer)
                End If
                l_LängeOrigOhneRTF = -1
                b_AusgabeMit2Stellen = True
                b_RTF = True
            End Sub

            ''' <summary>
            ''' Accepts only text that starts and ends with "!", or starts with "(" and ends with
            ''' ")". Anything else leaves the instance uninitialized and not evaluable. sAnweisung
            ''' must not be empty, since Asc throws on an empty string. A second call only shows a
            ''' message.
            ''' </summary>
            Public Sub SteckDieAnweisungHinein(ByVal sAnweisung As String, ByVal bRTF As Boolean, _
                    Optional ByVal bBedingung As Boolean = False, Optional bGebuALT As Boolean = False)
                '--------------------------------------------------------------------

                If oXPTrace.RADebugFlag(XPtraceSysDebug.object_instanz) Then
                    oXPTrace.Monitor("InputAnweisung", "RTF =" & bRTF.ToString() & ", Bedingung =" & bBedingung.ToString(), sAnweisung)
                    oXPTrace.Monitor("InputAnweisung", "GebVor2021 =" & bGebuALT.ToString())
                End If

                If Not b_Initialisiert Then
                    If Asc(sAnweisung) = 33 Then
                        If Right(sAnweisung, 1) = "!" Then
                            'Anweisung beginnt mit Ausrufezeichen, endet auch so
                            l_Länge = Len(sAnweisung)

                            'Anweisung einschl. Klammern ohne Ausrufezeichen umrandet
                            s_Original = Mid(sAnweisung, 2, Len(sAnweisung) - 2)
                            ' bBedingung only matters for "!...!" instructions.
                            If bBedingung Then
                                E_Anweisungsart = enumAnweisungsart.Bedingung
                            Else
                                E_Anweisungsart = enumAnweisungsart.Ausrufezeichen
                            End If
                            b_Initialisiert = True
                        End If
                    ElseIf Asc(sAnweisung) = 40 Then
                        If Asc(Right(sAnweisung, 1)) = 41 Then
                            l_Länge = Len(sAnweisung)
                            'Anweisung einschl. Klammer-Auf und Klammer-Zu
                            s_Original = Mid(sAnweisung, 2, Len(sAnweisung) - 2)
                            E_Anweisungsart = enumAnweisungsart.Klammern
                            b_Initialisiert = True
                        End If
                    End If

                    If b_Initialisiert Then
                        'Berechnen nur bei korrektem Aufruf
                        b_RTF = bRTF
                        b_GebuALT = bGebuALT
                        ' Order matters: AnweisungErsetzen reads s_OrigOhneRTF and its length.
                        EntferneRTFcode()
                        AnweisungErsetzen()
                    End If
                Else
                    'muss wirklich nicht in Klammer-Auf-Zu erfolgen. 
                    If oXPTrace.RADebugFlag(XPtraceSysDebug.exceptionhandling) Then
                        oXPTrace.Monitor("InputAnweisung", "doppelte Initialisierung!")
                    End If
                    MsgBox("Es wird versucht, eine Anweisung zweimal auszuwerten!", vbInformation, _
                    "TKalk - Aufruffehler der Klasse clsAnweisung")
                End If

                If oXPTrace.RADebugFlag(XPtraceSysDebug.systemfunktionen) Then
                    oXPTrace.Monitor("InputAnweisung")
                End If
            End Sub

#Region "Hilfsfunktionen"

            ''' <summary>
            ''' Each message gets the prefix " /". Example: after Trim, "/Division durch Null".
            ''' </summary>
            Private Sub AddToErrorList(ByVal sNewFehler As String)

                'Es wäre nicht sinnvoll, hier IIf() zu verwenden, da das ganze ad absurdum geführt würde.
                s_Fehlerstring &= " /" & sNewFehler

                If oXPTrace.RADebugFlag(XPtraceSysDebug.exceptionhandling) Then
                    oXPTrace.Monitor("TKalk", sNewFehler)
                End If

            End Sub

            ''' <summary>
            ''' Reading 0 from one of these variables is reported as an undefined fee instead of
            ''' computing with zero.
            ''' </summary>
            Private Function IstGebuehrenvariable(iValue As Integer) As Boolean
                Select Case iValue
                    Case 20, 25, 26, 28, 29
                        Return True
                    Case Else
                        Return False
                End Select
            End Function

            Private Sub EntferneRTFcode()

                If b_RTF Then
                    s_OrigOhneRTF = RTFersetzen(s_Original)
                    ' The two delimiters are added back, matching l_Länge in plain text. Example:
                    ' "!e1=5!" gives s_Original "e1=5" and a length of 6.
                    l_LängeOrigOhneRTF = Len(s_OrigOhneRTF) + 2
                Else
                    s_OrigOhneRTF = s_Original
                    l_LängeOrigOhneRTF = l_Länge
                End If

            End Sub


            Private Function RTFersetzen(ByVal sRTFstring As String) As String

                'Fehlermeldung kommt mit falschen Geschweiften Klammern daher, die hier entfernt werden.
                If sRTFstring.Contains("}") Or sRTFstring.Contains("{") Then
                    'diese werden dann hinten wieder hinzugefügt
                    s_GeschweifteKlammern = GemeinsameFunktionen.UeberzähligeGeschweifteKlammernAusgeben(sRTFstring)
                    sRTFstring = Replace(sRTFstring, "}", "")
                    sRTFstring = Replace(sRTFstring, "{", "")
                End If

                If sRTFstring.Contains("\'") Then
                    ' The decoded characters are the ones GültigeOperation and BerechneAusdruck
                    ' accept as operators under the codes 196, 248, 133 and 175.
                    sRTFstring = Replace(sRTFstring, "\'c4", Chr(196))
                    sRTFstring = Replace(sRTFstring, "\'f8", Chr(248))
                    sRTFstring = Replace(sRTFstring, "\'85", Chr(133))
                    sRTFstring = Replace(sRTFstring, "\'af", Chr(175))
                    ' This becomes a doubled backslash, which RTFrauswerfenRekursiv collapses into
                    ' one literal backslash instead of reading a control word.
                    sRTFstring = Replace(sRTFstring, "\'5c", "\\")

                    ' Any "\'" escape other than the five above makes the whole body empty, and
                    ' AnweisungErsetzen then stops at its length-2 check.
                    If sRTFstring.Contains("\'") Then
                        Return String.Empty
                    End If
                End If

                RTFersetzen = RTFrauswerfenRekursiv(sRTFstring)

            End Function

            ''' <summary>
            ''' Removes RTF control words, each from its backslash up to and including the next
            ''' space, and recurses on the rest. Example: "\b e1+2" becomes "e1+2". A backslash
            ''' followed by a space, "e" plus a digit or space, "$", another backslash or a digit is
            ''' taken as calculation text, and the search moves to the next backslash. If there is
            ''' no further backslash, the input comes back unchanged.
            ''' </summary>
            Private Function RTFrauswerfenRekursiv(ByVal sRest As String) As String

                Dim lLeerzeichenIndex As Integer
                Dim lBackslashIndex As Integer
                Dim bEprüfen As Boolean
                Dim sAnfang As String
                Dim sZeichen As String

                sAnfang = sRest

                lBackslashIndex = InStr(sRest, "\")

                If lBackslashIndex > 0 Then

                    ' One of three consecutive backslashes is dropped before the general handling
                    ' below.
                    If InStr(Mid(sRest, lBackslashIndex), "\\\") > 0 Then

                        'sonst gibt's zu viele Backslashs
                        If Mid(sRest, lBackslashIndex, 3) = "\\\" Then
                            'es gibt also ein Zeichen vor und danach
                            sRest = Mid(sRest, 1, lBackslashIndex) & Mid(sRest, lBackslashIndex + 2)
                            lBackslashIndex += 1
                        End If

                    ElseIf InStr(Mid(sRest, lBackslashIndex), "\\") > 0 Then

                        ' "\\" keeps one backslash and continues after the second, so an escaped
                        ' backslash survives as the "\" operator.
                        If Mid(sRest, lBackslashIndex, 2) = "\\" Then
                            'doppelte Backslashs gesehen: 
                            'bis zum ersten Backslash behalten, erneut mit restlichem String aus dem zweiten Backslash starten
                            RTFrauswerfenRekursiv = Mid(sRest, 1, lBackslashIndex) & RTFrauswerfenRekursiv(Mid(sRest, lBackslashIndex + 2))
                            Exit Function
                        End If
                    End If

                    If lBackslashIndex < Len(sRest) Then

                        sZeichen = Mid(sRest, lBackslashIndex + 1, 1)
                        'Es könnte Kalkulationsangabenreiter sein.
                        If " e$\".Contains(sZeichen) OrElse IsNumeric(sZeichen) Then

                            If sZeichen = "e" AndAlso lBackslashIndex < Len(sRest) - 1 Then
                                'dann können nur noch Zahlen oder Leerzeichen kommen
                                sZeichen = Mid(sRest, lBackslashIndex + 2, 1)
                                If sZeichen = " " OrElse IsNumeric(sZeichen) Then
                                    'e ist definitiv oder wahrscheinlich nicht mehr RTF, sondern Kalkulation
                                    bEprüfen = True
                                End If
                            Else
                                bEprüfen = True
                            End If
                        End If

                        If bEprüfen Then
                            'es kommt etwas unklares ...Suche nach nacktem Backslash
                            lBackslashIndex = InStr((lBackslashIndex + 1), sRest, "\")
                            'Backshslash nicht gefunden, String als Ergebnis direkt zurückgeben.
                            If lBackslashIndex = 0 Then
                                RTFrauswerfenRekursiv = sAnfang
                                Exit Function
                            End If
                        End If
                    End If

                    ' InStr is 1-based here, and Left(..., idx - 1) keeps the text before the
                    ' backslash.
                    lLeerzeichenIndex = InStr(lBackslashIndex, sRest, " ")

                    ' Without a space after the control word the string is returned as it came.
                    If lLeerzeichenIndex > 0 Then
                        'nach RTF Command wegwerfen
                        If lLeerzeichenIndex < Len(sRest) Then
                            sAnfang = Left(sRest, lBackslashIndex - 1) _
                                & RTFrauswerfenRekursiv(Mid(sRest, lLeerzeichenIndex + 1))
                        Else
                            sAnfang = Left(sRest, lBackslashIndex - 1)
                        End If
                    End If
                End If

                RTFrauswerfenRekursiv = sAnfang

            End Function

            Private Sub AnweisungErsetzen()

                Dim iVarIndex As Integer
                Dim iVergleichAnfang As Integer
                Dim iVergleichEnde As Integer
                Dim dWert As Double
                Dim dErgebnis As Double
                Dim bDollar As Boolean
                Dim iGleichIndex As Integer
                Dim iZuweisung As Integer
                Dim sLinks As String
                Dim sRechts As String
                Dim iIndex As Integer
                Dim iAnzahl As Integer
                Dim sTerm As String
                Dim sVergleich As String
                Dim dWert1 As Double
                Dim dWert2 As Double
                Dim eVergleich As enumVergleich
                Dim bLinksOK As Boolean
                Dim bRechtsOK As Boolean
                Dim sRund As String = String.Empty
                Dim oRAMain As RARuntime = RARuntime.Instance

                Try
                    If oXPTrace.RADebugFlag(XPtraceSysDebug.object_instanz) Then
                        oXPTrace.Monitor("AnweisungErsetzen")
                    End If

                    ' A length of 2 means an empty body. Either the delimiters enclose nothing, or
                    ' RTFersetzen returned empty for an unknown "\'" escape. b_Auswertbar stays
                    ' False, so "()" is printed back and "!!" becomes blanks.
                    If l_LängeOrigOhneRTF = 2 Then
                        Exit Try
                    End If
                    If UCase(Trim(s_OrigOhneRTF)) = "IF" Then
                        Exit Try
                    End If
                    If UCase(s_OrigOhneRTF) = "!ELSE.!" Then
                        Exit Try
                    End If

                    If E_Anweisungsart <> enumAnweisungsart.Bedingung Then
                        'Zuweisung oder Berechnung
                        iGleichIndex = InStr(s_OrigOhneRTF, "=")
                        If iGleichIndex > 0 Then
                            ' l_LängeOrigOhneRTF counts the two delimiters, so this only requires
                            ' that "=" is not the last character of the body. Example: the body
                            ' "e1+2=" has length 5 and l_LängeOrigOhneRTF 7; the "=" at position 5
                            ' fails 5 < 5.
                            If iGleichIndex < l_LängeOrigOhneRTF - 2 Then
                                sLinks = Left(s_OrigOhneRTF, iGleichIndex - 1)
                                sRechts = Trim(Mid(s_OrigOhneRTF, iGleichIndex + 1))
                                If Left(sRechts, 1) = "$" Then
                                    'Zuweisung ungerundet
                                    sRechts = LTrim(Mid(sRechts, 2))
                                    ' The result is then printed without the currency format.
                                    b_AusgabeMit2Stellen = False
                                    bDollar = True
                                End If
                                If Left(sRechts, 1) = "e" Then
                                    sRechts = LTrim(Mid(sRechts, 2))
                                    iVarIndex = PrüfeObE(sRechts)
                                Else
                                    AddToErrorList("keine gültige Zuweisung")
                                    b_Auswertbar = True
                                    b_RechenFehler = True
                                    ' Switching to Klammern makes RestZeileBearbeiten show the
                                    ' error marker (or blanks) for a "!...!" instruction, which
                                    ' would otherwise print nothing.
                                    E_Anweisungsart = enumAnweisungsart.Klammern
                                    Exit Try
                                End If
                                If iVarIndex = 0 Then
                                    AddToErrorList("keine gültige E-Variable für Zuweisung")
                                    b_Auswertbar = True
                                    b_RechenFehler = True
                                    E_Anweisungsart = enumAnweisungsart.Klammern
                                    Exit Try
                                End If
                            Else
                                AddToErrorList("keine gültige E-Variable für Zuweisung")
                                b_Auswertbar = True
                                b_RechenFehler = True
                                E_Anweisungsart = enumAnweisungsart.Klammern
                                Exit Try
                            End If
                            iZuweisung = WerteZuweisungAus(sLinks, dErgebnis, iVarIndex)
                        Else
                            sLinks = s_OrigOhneRTF
                            iZuweisung = WerteZuweisungAus(sLinks, dErgebnis, 0)
                            If iZuweisung > 0 Then
                                ' A calculation without a target is printed in currency format
                                ' unless an unrounded operand or operator was involved.
                                b_AusgabeMit2Stellen = Not b_UngerundeteZahlZuweisen
                            End If
                        End If

                        If iZuweisung > 0 Then
                            If iVarIndex > 0 Then
                                ' And binds tighter than Or. Rounding is skipped when an unrounded
                                ' operand or operator was seen. It is also skipped when the target
                                ' carries "$" and the expression was a single value (return 1).
                                ' Everything else goes through RARund.
                                If b_UngerundeteZahlZuweisen Or bDollar And iZuweisung = 1 Then
                                    dErgebnis = EwertZuweisen(dErgebnis, iVarIndex)
                                Else
                                    oRAMain.RARund(dErgebnis, sRund)
                                    ' Val reads only "." as decimal point and stops at the first
                                    ' other character, so the text in sRund must have that form.
                                    dErgebnis = EwertZuweisen(Val(sRund), iVarIndex)
                                End If
                            End If
                            d_Ergebnis = dErgebnis
                            b_Auswertbar = True
                        ElseIf dErgebnis = kd_Rechenfehler Then
                            If iVarIndex > 0 Then
                                dWert = EwertZuweisen(0.0#, iVarIndex)
                            End If
                            b_RechenFehler = True
                            E_Anweisungsart = enumAnweisungsart.Klammern
                            b_Auswertbar = True
                        End If

                    Else
                        'Bedingung auswerten
                        s_OrigOhneRTF = Replace(s_OrigOhneRTF, "_", "=")
                        iAnzahl = GemeinsameFunktionen.AnzahlZeichen(s_OrigOhneRTF, "=")
                        If iAnzahl > 0 Then
                            iVergleichAnfang = InStr(s_OrigOhneRTF, "=")
                            If iAnzahl > 1 Then
                                iVergleichEnde = InStrRev(s_OrigOhneRTF, "=")
                            Else
                                iVergleichEnde = iVergleichAnfang
                            End If
                        End If

                        ' The operator spans from the first to the last of "=", ">", "<" and "#",
                        ' so these characters must not appear inside either operand. Example: in
                        ' "e1 >= 100" the operator is ">=" at positions 4 to 5, with "e1 " on the
                        ' left and " 100" on the right.
                        iIndex = InStr(s_OrigOhneRTF, ">")
                        If iIndex > 0 Then
                            If iIndex > iVergleichEnde Then
                                iVergleichEnde = iIndex
                            End If
                            If iIndex < iVergleichAnfang Or iVergleichAnfang = 0 Then
                                iVergleichAnfang = iIndex
                            End If
                        End If

                        iIndex = InStr(s_OrigOhneRTF, "<")
                        If iIndex > 0 Then
                            If iIndex > iVergleichEnde Then
                                iVergleichEnde = iIndex
                            End If
                            If iIndex < iVergleichAnfang Or iVergleichAnfang = 0 Then
                                iVergleichAnfang = iIndex
                            End If
                        End If

                        iIndex = InStr(s_OrigOhneRTF, "#")
                        If iIndex > 0 Then
                            If iIndex > iVergleichEnde Then
                                iVergleichEnde = iIndex
                            End If
                            If iIndex < iVergleichAnfang Or iVergleichAnfang = 0 Then
                                iVergleichAnfang = iIndex
                            End If
                        End If

                        If iVergleichAnfang > 0 Then
                            sVergleich = Mid(s_OrigOhneRTF, iVergleichAnfang, iVergleichEnde - iVergleichAnfang + 1)
                            sTerm = Left(s_OrigOhneRTF, iVergleichAnfang - 1)
                            bLinksOK = WerteZuweisungAus(sTerm, dWert, 0) <> 0
                            ' The sentinel lets a failed side reach the operator check, but
                            ' bLinksOK or bRechtsOK stays False, so the branch below reports a
                            ' calculation error. If a side fails without the sentinel, nothing is
                            ' set and the condition stays not evaluable.
                            If bLinksOK Or dWert = kd_Rechenfehler Then
                                dWert1 = dWert
                                sTerm = Mid(s_OrigOhneRTF, iVergleichEnde + 1)
                                dWert = 0.0#
                                bRechtsOK = WerteZuweisungAus(sTerm, dWert, 0) <> 0
                                If bRechtsOK Or dWert = kd_Rechenfehler Then
                                    dWert2 = dWert
                                    eVergleich = VergleichsartBestimmen(sVergleich)
                                    If eVergleich = enumVergleich.ungueltig Then
                                        AddToErrorList("Ungültiger Vergleichsoperator")
                                    End If

                                    If eVergleich <> enumVergleich.ungueltig And bLinksOK And bRechtsOK Then
                                        b_Auswertbar = True
                                        Select Case eVergleich
                                            Case enumVergleich.groesser
                                                b_BedingungsErgebnis = dWert1 > dWert2
                                            Case enumVergleich.groesserGleich
                                                b_BedingungsErgebnis = dWert1 >= dWert2
                                            Case enumVergleich.gleich
                                                b_BedingungsErgebnis = dWert1 = dWert2
                                            Case enumVergleich.kleinerGleich
                                                b_BedingungsErgebnis = dWert1 <= dWert2
                                            Case enumVergleich.kleiner
                                                b_BedingungsErgebnis = dWert1 < dWert2
                                            Case enumVergleich.ungleich
                                                b_BedingungsErgebnis = Not (dWert1 = dWert2)
                                            Case Else
                                                b_BedingungsErgebnis = False
                                        End Select
                                    Else
                                        b_RechenFehler = True
                                        E_Anweisungsart = enumAnweisungsart.Klammern
                                        b_Auswertbar = True
                                    End If
                                End If
                            End If
                        End If
                    End If

                Catch ex As Exception
                    If oXPTrace.RADebugFlag(XPtraceSysDebug.exceptionhandling) Then
                        oXPTrace.Monitor("AnweisungErsetzen", "Fehler", ex.Message, ex.StackTrace)
                    End If
                    ' In RTF a single backslash would start a control word inside the error
                    ' marker. Once the text contains a backslash, Fehlerstring prints s_Original
                    ' instead.
                    If InStr(s_OrigOhneRTF, "\") <> 0 And b_RTF Then
                        s_OrigOhneRTF = Replace(s_OrigOhneRTF, "\", "\\")
                    End If
                    AddToErrorList("Ersetzen fehlgeschlagen (" & Err.Description & ").")
                    b_Auswertbar = True
                    b_RechenFehler = True
                    E_Anweisungsart = enumAnweisungsart.Klammern
                End Try

                If oXPTrace.RADebugFlag(XPtraceSysDebug.systemfunktionen) Then
                    oXPTrace.Monitor("AnweisungErsetzen")
                End If

            End Sub

            ''' <summary>
            ''' Spaces are ignored, and both orders of a two-character operator are accepted:
            ''' "=&gt;" equals "&gt;=" and "&gt;&lt;" equals "&lt;&gt;". "==" and anything longer
            ''' than two characters are invalid.
            ''' </summary>
            Private Function VergleichsartBestimmen(ByVal vsVergleich As String) As enumVergleich

                VergleichsartBestimmen = enumVergleich.ungueltig

                vsVergleich = Replace(vsVergleich, " ", "")

                If Len(vsVergleich) = 1 Then
                    Select Case vsVergleich
                        Case "="
                            VergleichsartBestimmen = enumVergleich.gleich
                        Case ">"
                            VergleichsartBestimmen = enumVergleich.groesser
                        Case "<"
                            VergleichsartBestimmen = enumVergleich.kleiner
                        Case "#"
                            VergleichsartBestimmen = enumVergleich.ungleich
                    End Select
                ElseIf Len(vsVergleich) = 2 Then
                    If vsVergleich = "=>" Or vsVergleich = ">=" Then
                        VergleichsartBestimmen = enumVergleich.groesserGleich
                    ElseIf vsVergleich = "=<" Or vsVergleich = "<=" Then
                        VergleichsartBestimmen = enumVergleich.kleinerGleich
                    ElseIf vsVergleich = "><" Or vsVergleich = "<>" Then
                        VergleichsartBestimmen = enumVergleich.ungleich
                    End If
                End If

            End Function


            '----------------------------------------------------------------------------------------------------------------------------
            ' Datum   :     13.08.2003 (Übernahme zu Vb7)
            ' Vers.   :     1.0
            ' Zweck   :     Globales Legen von Werten in die E-Variable im Array e( ).
            '           
            ' Aufrufer:    TKalk
            '----------------------------------------------------------------------------------------------------------------------------
            ' Änderungen:
            ' 24.02.2004: Ändern in Function. Damit kann aufrufende Apllikation byval sAuszuwerten (
            ' z. B. " e3 < e9") übergeben.
            '----------------------------------------------------------------------------------------------------------------------------

            Private Function WerteZuweisungAus(ByVal vsZuweisung As String, ByRef vdErgebnis As Double, _
                                               Optional ByVal vlIndex As Integer = 0) As Integer

                'Zurückgegebener Zahlenwert der Funktion ist der Index für das Ergebnis.
                'Null steht für unveränderte Zuweisung
                'Zielwert verbleibt, wenn Rückgabewert kleiner Null. Darin ist der Fehler übergeben.

                Dim sZahl As String
                Dim sZiffer As String
                Dim sZahlNeu As String
                Dim dWert As Double
                Dim DoppelterPunkt As String
                Dim dWertNeu As Double
                Dim bErstesWeifezeichen As Boolean
                Dim iVorzeichen As Integer
                Dim bErgebnis As Boolean
                Dim bUngerundeteZahl As Boolean
                Dim bGebuehrenberechnung As Boolean
                Dim sOperator As String

                ' Evaluates "operand [operator operand]". It returns 1 for a single value and 2
                ' for a computed operation. It returns 0 on failure, with vdErgebnis set to
                ' kd_Rechenfehler when the failure is an error. Empty, "-" or "$" alone yield 0
                ' with return 1.
                WerteZuweisungAus = 0

                Try

                    vsZuweisung = Trim(vsZuweisung)

                    If vsZuweisung = String.Empty Or vsZuweisung = "-" Or vsZuweisung = "$" Then
                        vdErgebnis = 0
                        Return 1
                    End If

                    'Übergebene Durchkalkulationsangabe verwursteln?
                    vsZuweisung = Replace(vsZuweisung, "D", "E")

                    '------------------------------------------------------------
                    'Alte RVG-Textbausteine mit "$" oder "D" auflösen. 
                    '------------------------------------------------------------
                    sZahl = NaechstesZeichen(vsZuweisung, False)

                    'Gibt es bei der Zuweisung in Stern-Ausstieg ein Dollarzeichen im vorderen Teil vor dem Wert?
                    '"$" steht für Wert ist noch gleich wie vorher (nicht bewegt)
                    If sZahl = "$" Then

                        'Wenn hinter dem Dollarzeichen "n" oder "t" steht, ist es Stern-Ausstieg bei Rubrumsvariablen
                        If InStr("vnxtf", Right(Trim(vsZuweisung), 1)) > 0 Then

                            'Sternn oder Dollarzeichen aus dem String entfernen und als Zahl auswerten
                            vsZuweisung = Trim(vsZuweisung)
                            vsZuweisung = Mid(vsZuweisung, 1, Len(vsZuweisung) - 1)
                            sZahl = GibMoeglicheZahlZurück(vsZuweisung)
                            If Len(sZahl) = Len(vsZuweisung) AndAlso ErsetzeMoeglicheZahl(sZahl, dWertNeu) Then
                                vdErgebnis = kd_Rechenfehler
                                AddToErrorList("Diese Rubrum-Platzhalter werden nicht mehr unterstützt!")
                                Exit Function
                            End If
                        Else
                            'nur das $ steht am Anfang
                            bErstesWeifezeichen = True

                            'Altes Dollarzeichen aus dem String entfernen
                            sZahl = NaechstesZeichen(vsZuweisung, True)
                        End If
                    End If

                    'Steht hier immer noch das E für Kalkulationsvariable... oder sogar ein Vorzeichen?
                    If Asc(sZahl) = 45 Then
                        iVorzeichen = -1
                        sZahl = NaechstesZeichen(vsZuweisung, True)
                    Else
                        iVorzeichen = 1
                        If Asc(sZahl) = 43 Then
                            sZahl = NaechstesZeichen(vsZuweisung, True)
                        End If
                    End If

                    If sZahl = "$" Then
                        'Weiteres Feststellungszeichen für Wert unveraendert
                        bErstesWeifezeichen = True
                        sZahl = NaechstesZeichen(vsZuweisung, True)
                        'Ab hier ist unverändert wie nachher
                    End If

                    If sZahl = ("e") Then
                        'es folgt irgendwas
                        'Achtung! N500 dürfte als "n50" ausgewertet werden. Schutz: Stellung an der "N500" steht.

                        If IstBereich250plus(CInt(Val(vsZuweisung))) Then
                            vdErgebnis = kd_Rechenfehler
                            Return 0
                        End If

                        ' A variable number has at most two digits. DoppelterPunkt holds the
                        ' second digit or is emptied. Example: "e5+3" reads "5" and then the
                        ' operator "+".
                        sZiffer = NaechstesZeichen(vsZuweisung, True)
                        If IsNumeric(sZiffer) = True Then
                            'E ist Kalkvariable
                            DoppelterPunkt = NaechstesZeichen(vsZuweisung, False)
                            If Not IsNumeric(DoppelterPunkt) Then
                                'dazugehörige Zahl hören
                                If DoppelterPunkt = " " Then
                                    sZahl = NaechstesZeichen(vsZuweisung, True)
                                Else
                                    'so, mal wieder Blech geredet...
                                    sZahl = DoppelterPunkt
                                End If
                                DoppelterPunkt = ""
                            Else
                                sZahl = NaechstesZeichen(vsZuweisung, True)
                            End If
                            Dim iVarindex As Integer
                            iVarindex = PrüfeObE(sZiffer & DoppelterPunkt)
                            If iVarindex > 0 Then
                                If bErstesWeifezeichen Then
                                    bUngerundeteZahl = True
                                End If

                                'Zahl ist nun verschoben, wenn negativ

                                dWert = LeseParameter.e(iVarindex) * iVorzeichen

                                If dWert = 0.0# AndAlso IstGebuehrenvariable(iVarindex) Then
                                    vdErgebnis = kd_Rechenfehler
                                    AddToErrorList("Gebührenvariable ist undefiniert")
                                    Exit Function
                                End If

                                ' Only e20 and e25 trigger the fee conversion and the minimum
                                ' below. e26, e28 and e29 are only checked for zero.
                                bGebuehrenberechnung = (iVarindex = 20 Or iVarindex = 25)

                            Else
                                vdErgebnis = kd_Rechenfehler
                                AddToErrorList("ungültige E-Variable")
                                Exit Function
                            End If
                        Else
                            Exit Function
                        End If

                    Else
                        'Da ist was anderes als "e"!
                        sZahl = GibMoeglicheZahlZurück(sZahl & vsZuweisung)
                        If Len(sZahl) > 0 Then
                            bErgebnis = ErsetzeMoeglicheZahl(sZahl, dWertNeu)
                        End If
                        If bErgebnis Then
                            'Zahl ist nun verschoben, wenn negativ
                            dWert = dWertNeu * iVorzeichen
                            Dim intLaenge As Integer
                            intLaenge = Len(sZahl)
                            ' The first character was already taken from vsZuweisung, so starting
                            ' at position Len(sZahl) skips the rest of the number. Example:
                            ' "12.5+3" leaves "2.5+3"; the number "12.5" has length 4; Mid(..., 4)
                            ' gives "+3".
                            vsZuweisung = Mid(vsZuweisung, intLaenge)
                        Else
                            'Wert der Kalkvariable hat sich unverändert ergeben
                            vdErgebnis = dWertNeu
                            Exit Function
                        End If
                        sZahl = NaechstesZeichen(vsZuweisung, True)
                        'Ab hier weiter wie bei "e" als Anfangszeichen
                    End If

                    If sZahl = "" Then
                        vdErgebnis = dWert
                        If bUngerundeteZahl Then
                            b_UngerundeteZahlZuweisen = True
                        End If
                        Return 1
                    End If

                    ' Characters between the first operand and the operator are skipped. Example:
                    ' "5 abc + 3" gives 8.
                    If GültigeOperation(sZahl) Then
                        sOperator = sZahl
                    Else
                        sZahl = SucheGueltigeOperation(vsZuweisung)
                        sOperator = sZahl
                    End If

                    If sOperator <> "" Then
                        '-----------------------------------------------------------------------------------
                        ' Ermittlung des Anweisungsendes
                        'Ende der Zuweisungsanweisung gefunden
                        ' Nächste Baustelle: Wert 2 ist entweder E-Variable oder Zahl
                        '------------------------------------------------------------------------------------
                        If Not b_RTF Then
                            Dim iOperatorZeichen As Integer = Asc(sZahl)

                            'Ohne RTF vor dem Backslash nachsehen, ob da noch ein vbSpace kommt.
                            sZahl = NaechstesZeichen(vsZuweisung, True)
                            ' In plain text a doubled backslash stands for a single "\" operator.
                            If (iOperatorZeichen = 92) And (sZahl = "\") Then
                                'Backslash + Backslash bewirken eine einzelnen Backslash
                                sZahl = NaechstesZeichen(vsZuweisung, True)
                            End If
                        Else
                            sZahl = NaechstesZeichen(vsZuweisung, True)
                        End If

                        'Dollarzeichen überprüfen.
                        bErstesWeifezeichen = False
                        ' A "$" before the second operand marks the result as unrounded.
                        If sZahl = "$" Then
                            'Dollarzeichen VOR Zahl bedeutet "Zahl ist exakt 00,00 DM"
                            bErstesWeifezeichen = True
                            sZahl = NaechstesZeichen(vsZuweisung, True)
                        End If

                        If sZahl = "e" Then

                            If IstBereich250plus(CInt(Val(vsZuweisung))) Then
                                vdErgebnis = kd_Rechenfehler
                                Return 0
                            End If

                            sZiffer = NaechstesZeichen(vsZuweisung, True)
                            If IsNumeric(sZiffer) = True Then
                                'E ist Kalkvariable
                                DoppelterPunkt = NaechstesZeichen(vsZuweisung, False)
                                If Not IsNumeric(DoppelterPunkt) Then
                                    'dazugehörige Zahl hören
                                    If DoppelterPunkt = " " Then
                                        sZahl = NaechstesZeichen(vsZuweisung, True)
                                    Else
                                        'so, mal wieder Blech geredet... Beispiel: E1=22M1!
                                        sZahl = DoppelterPunkt
                                    End If
                                    DoppelterPunkt = ""
                                Else
                                    sZahl = NaechstesZeichen(vsZuweisung, True)
                                End If

                                Dim iVarindexneu As Integer

                                iVarindexneu = PrüfeObE(sZiffer & DoppelterPunkt)
                                If iVarindexneu > 0 Then
                                    sZahl = String.Empty
                                    If bErstesWeifezeichen Then
                                        bUngerundeteZahl = True
                                    End If

                                    ' Using e30 as the second operand reads the assignment target
                                    ' instead, through AufEineStelleGerundet. Without a target the
                                    ' instruction is not evaluated.
                                    If iVarindexneu = 30 Then
                                        If vlIndex > 0 Then
                                            'hier mit kaufmännischer Rundung arbeiten
                                            dWertNeu = GemeinsameFunktionen.AufEineStelleGerundet(LeseParameter.e(vlIndex))
                                        Else
                                            Exit Function
                                        End If
                                    Else
                                        dWertNeu = LeseParameter.e(iVarindexneu)
                                        If dWertNeu = 0.0# AndAlso IstGebuehrenvariable(iVarindexneu) Then
                                            vdErgebnis = kd_Rechenfehler
                                            AddToErrorList("Gebührenvariable ist undefiniert")
                                            Exit Function
                                        End If

                                        'Gebühren erkennen
                                        bGebuehrenberechnung = (iVarindexneu = 20 Or iVarindexneu = 25)
                                    End If
                                Else
                                    vdErgebnis = kd_Rechenfehler
                                    AddToErrorList("ungültige E-Variable")
                                    Exit Function
                                End If
                            Else
                                Exit Function
                            End If
                        Else
                            ' An operator at the end uses 0 as second operand: "5+" gives 5, and
                            ' "5/" reports division by zero.
                            If sZahl = "" Then
                                'nach dem Operator kam nichts mehr
                                dWertNeu = 0.0#
                            Else
                                sZahlNeu = GibMoeglicheZahlZurück(sZahl & vsZuweisung)
                                bErgebnis = ErsetzeMoeglicheZahl(sZahlNeu, dWertNeu)
                                If bErgebnis Then
                                    'Zahl ist nun verschoben
                                    Dim iLaenge As Integer
                                    iLaenge = Len(sZahlNeu)
                                    ' Same offset as above: the first digit was already consumed
                                    ' by NaechstesZeichen.
                                    vsZuweisung = Mid(vsZuweisung, iLaenge)
                                Else
                                    Exit Function
                                End If
                            End If
                        End If
                        '-----------------------------------------------------------------------------------
                        ' ErgebnisString wird verknüpft
                        '------------------------------------------------------------------------------------
                        If bUngerundeteZahl Then
                            b_UngerundeteZahlZuweisen = True
                        End If

                        ' Only one binary operation is evaluated per instruction. Anything after
                        ' the second operand is ignored, so "1+2+3" yields 3.
                        bErgebnis = BerechneAusdruck(dWert, dWertNeu, sOperator, vdErgebnis)

                        If bErgebnis Then
                            'Ergebnis richtig berechnet

                            'Gebühren umrechnen. Der DM-Anteil ist bis zum ersten Gebührenanteil (e20) "
                            'nicht zu runden. Solange alles zusammen zu rechnen ist, wird in DM gedacht.
                            'Erst mit dem ersten Gebührenanteil in Euro folgt zu irgendeinem Zeitpunkt eine "Rundung"
                            'Die zu rundende Gebühr kann individuell gewählt sein.
                            If bGebuehrenberechnung And b_GebuDM Then
                                'Runden der e20 in DM
                                vdErgebnis = GemeinsameFunktionen.AufEineStelleGerundet(vdErgebnis)
                                'Umrechnung der Gebühr in Euro
                                vdErgebnis = vdErgebnis / LeseParameter.e(24) '                 ' gibUmrechnungskurs
                                b_GebuDM = False
                            End If

                            ' b_UngerundeteZahlZuweisen is set by "$" operands and by the "\" and
                            ' "~" operators. Everything else is rounded by RARund.
                            If Not b_UngerundeteZahlZuweisen Then
                                'wenn vorab nicht ungerundete Zahl zugewiesen wurde, so ist das hier 
                                'alles zu runden 
                                RARuntime.Instance.RARund(vdErgebnis, sZahl)
                            End If

                            ' Fee results below gdMindestWertGebu are raised to it unless an
                            ' operand carried "$".
                            If bGebuehrenberechnung And Not bUngerundeteZahl Then
                                'Prüfung auf Mindestgebühr
                                If vdErgebnis < LeseParameter.gdMindestWertGebu Then
                                    vdErgebnis = LeseParameter.gdMindestWertGebu
                                End If
                            End If

                            WerteZuweisungAus = 2
                        Else
                            vdErgebnis = kd_Rechenfehler
                        End If

                    Else
                        '------------------------------------------------------------------------------------
                        ' Es folgt Auswertung, wenn keine Anweisung mehr zu finden war
                        ' Deshalb: VorString unverändert als Ergebnis
                        '------------------------------------------------------------------------------------
                        vdErgebnis = dWert
                        'für Zuweisung in GetVariable()
                        If bUngerundeteZahl Then
                            b_UngerundeteZahlZuweisen = True
                        End If
                        Return 1
                    End If

                Catch ex As Exception
                    If oXPTrace.RADebugFlag(XPtraceSysDebug.exceptionhandling) Then
                        oXPTrace.Monitor("WerteZuweisungAus", "Fehler", ex.Message, ex.StackTrace)
                    End If
                End Try

            End Function
            ''' <summary>
            ''' Removes and returns the first character; an empty string returns "" and stays empty.
            ''' With vbTrim, leading spaces are removed first.
            ''' </summary>
            Private Function NaechstesZeichen(ByRef vsRest As String, ByVal vbTrim As Boolean) As String

                'Wenn gewünscht, Leerzeichen entfernen 
                If vbTrim Then vsRest = LTrim(vsRest)
                ''nächstes Zeichen übernehmen
                NaechstesZeichen = Left(vsRest, 1)
                'und Reststring bis Stringende um das gefundene Zeichen verkürzen
                vsRest = Mid(vsRest, 2)

            End Function


            ''' <summary>
            ''' Only the first character is tested. Codes 133, 175, 196 and 248 are the characters
            ''' RTFersetzen decodes.
            ''' </summary>
            Private Function GültigeOperation(ByVal vsOperator As String) As Boolean

                ''Hiermit werden potenzielle Anweisung als wahr oder falsch klassifiziert.
                ''Wert für vsOperator jeweils nach Zeichenable einer Anweisung übergeben.

                GültigeOperation = False

                Select Case Asc(vsOperator)
                    Case 37     '%
                        GültigeOperation = True
                    Case 38     '&
                        GültigeOperation = True
                    Case 42     '*
                        GültigeOperation = True
                    Case 43     '+
                        GültigeOperation = True
                    Case 45     '-
                        GültigeOperation = True
                    Case 47     '/
                        GültigeOperation = True
                    Case 58     ':
                        GültigeOperation = True
                    Case 92     '\
                        GültigeOperation = True
                    Case 94     '^
                        GültigeOperation = True
                    Case 126    '~
                        GültigeOperation = True
                    Case 133    '… als Klarstring
                        GültigeOperation = True
                    Case 175    '¯ als Klarstring
                        GültigeOperation = True
                    Case 196    'Ä als Klarstring
                        GültigeOperation = True
                    Case 248    'ø als Klarstring
                        GültigeOperation = True
                End Select

            End Function

            ''' <summary>
            ''' If no operator is found, vsTerm stays unchanged and "" is returned.
            ''' </summary>
            Private Function SucheGueltigeOperation(ByRef vsTerm As String) As String
                'Hohlstellensuche nach Anweisung
                Dim Ergeb As String = String.Empty
                Dim sRest As String

                Dim neuchar As String
                sRest = vsTerm
                neuchar = NaechstesZeichen(sRest, True)
                Do While neuchar.Length <> 0
                    If GültigeOperation(neuchar) Then
                        Ergeb = neuchar
                        vsTerm = sRest
                        Exit Do
                    End If
                    neuchar = NaechstesZeichen(sRest, True)
                Loop

                SucheGueltigeOperation = Ergeb
            End Function


            ''' <summary>
            ''' On failure it returns False and records a message, and vdErgebnis keeps the value
            ''' passed in. 196 acts as "-", 133 as "*", and ":" as "/".
            ''' </summary>
            Private Function BerechneAusdruck(ByVal vdWert1 As Double, ByVal vdWert2 As Double, _
                                              ByVal vsOperator As String, ByRef vdErgebnis As Double) As Boolean

                Dim f As Double
                Dim Wert As Double
                Dim i As Integer
                Dim j As Integer
                Dim iFaktor1 As Integer
                Dim dZwischenFaktor As Double
                Dim fTemp As Double

                'Funktion gibt aus, ob alles o.k. war
                'Wenn ja: Rückgabewert im Parameter vfErgebnis
                'Wenn nicht:  "-1" im Ergebnis. Damit zur Untersuchung heben.
                BerechneAusdruck = True

                Try
                    Select Case Asc(vsOperator)
                        Case 43
                            ' +
                            vdErgebnis = vdWert1 + vdWert2
                        Case 45, 196
                            ' -
                            vdErgebnis = vdWert1 - vdWert2
                        Case 42, 133
                            '*
                            vdErgebnis = vdWert1 * vdWert2
                        Case 47, 58
                            '/  :
                            'zunächst mit Wert 1 dividieren
                            If vdWert2 <> 0 Then
                                vdErgebnis = vdWert1 / vdWert2
                            Else
                                BerechneAusdruck = False
                                AddToErrorList("Division durch Null")
                            End If
                        ' Works like "/", but the result stays unrounded and is not printed in
                        ' currency format.
                        Case 92
                            '\
                            'zunächst mit Wert 1 dividieren
                            If vdWert2 <> 0 Then
                                vdErgebnis = vdWert1 / vdWert2
                                b_UngerundeteZahlZuweisen = True
                                b_AusgabeMit2Stellen = False
                            Else
                                BerechneAusdruck = False
                                AddToErrorList("Division durch Null")
                            End If

                        ' Example: 7200 ~ 5 gives 7200 × 5 / 360 = 100, unrounded.
                        Case 126                'zinsrechnung   '~
                            'Die Tilde (~) steht als Formelzeichen für die Zinsrechnung
                            'zur Verfügung - nach der Formel:  KE*p*Anz./360
                            vdErgebnis = vdWert1 * vdWert2 / 360.0#
                            b_UngerundeteZahlZuweisen = True
                            b_AusgabeMit2Stellen = False
                        ' Computes 100 / (1 + p/1200)^n, with n cut to a whole number by Int,
                        ' which rounds down (-1.5 becomes -2). Example: 12 ø 12 gives f = 1.01 and
                        ' about 88.74.
                        Case 248    'zinsrechnung 2 ø
                            'Barwert einer nachsch. zu bezahlenden Summe von K Euro heute aufzuwenden um den Betrag k_n zu erhalten
                            'K*(1+ (p/1200))^-n (275)
                            'Achtung, Sonderfälle testen!
                            'p=Zinssatz in12 tel Prozent
                            'n=Laufzeit in Monaten
                            '-- Zinsrechnung  Zinsen
                            vdWert2 = Int(vdWert2)
                            'Zinseszinsformel umgestellt, damit Nenner <> 0; dadurch wird eine Multiplikation mit unendlich vermieden
                            f = vdWert1 / 1200.0# + 1.0#
                            dZwischenFaktor = 1.0# / (f ^ vdWert2)
                            vdErgebnis = (100.0# * dZwischenFaktor)
                            b_UngerundeteZahlZuweisen = False
                            b_AusgabeMit2Stellen = True

                        Case 94                ' ^   Zinsrechnung aus Fibu
                            ' Sparkasseformelang. Stand 6.02.96
                            '     U2 = Formel : BW = KE*((1 + (p/100))exp z)

                            ' Es werden soviel Stellen angenommen, wie die Genauigkeit
                            ' innerhalb des Computers reicht.
                            ' Laufzeit muss d n auf Jahre umgerechnet werden.

                            'Zinsrechnung nach kaufmännischer Methode =(e125*(1±(e154/100))^(e186/$12))
                            'e154 Zinssatz als Prozent
                            'e186 Laufzeit in Monaten
                            i = CInt(vdWert2)
                            ' Whole years use annual compounding with p/100; other month counts
                            ' use monthly compounding with p/1200. Example: 6 ^ 24 gives 1.06² ×
                            ' 100 = 112.36, and 6 ^ 18 gives 1.005^18 × 100, about 109.39. CInt
                            ' rounds halves to even and throws outside the Integer range; the
                            ' Catch reports that.
                            iFaktor1 = 12                               ' Monate
                            If i Mod 12 = 0 Then
                                i = CInt(i / 12)
                                iFaktor1 = 1                            ' Jahre
                            End If
                            Wert = (1 + vdWert1 / (iFaktor1 * 100)) ^ i
                            vdErgebnis = 100 * Wert

                        Case 37         ' %      Prozentsatz = x%, dessen Barwert bei Jahresanweisungen 100,-
                            ' der Kapitalbetrag des zugrundegelegten Zinsfußes, nach z Jahren als Zinseszins aufgelaufen
                            ' wieder den wertsummenbetrag erreicht.
                            ' Formel = (1+(p/100))*(1-(1+(p/100))^-z)/(p/100)  p= zinssatz z= anzahl perioden

                            '-- Zinsrechnung  Zinsen
                            vdWert2 = Int(vdWert2)

                            'Zinseszinsformel umgestellt, damit eine Division durch Null vermieden wird
                            f = 1.0# + vdWert1 / 1200.0#
                            ' With a rate of 0 the formula would divide by zero, so vdErgebnis
                            ' keeps its incoming value. Example: 12 % 12 gives q = 0.01 and 100 ×
                            ' 1.01 × (1 − 1.01^−12) / 0.01, about 1136.76.
                            fTemp = f - 1.0#
                            If fTemp <> 0 Then
                                vdErgebnis = 100 * ((1.0# + vdWert1 / 1200.0#) * (1 - 1 / (1.0# + vdWert1 / 1200.0#) ^ vdWert2)) / (vdWert1 / 1200.0#)
                            End If


                        Case 38         ' &         Es ist die kontinuierliche Zahlung einer Zahlungsreihe
                            ' 1 Jahr lang zu versteuern und nach einem Jahr als Ergebnis der Barwert, in Summe
                            ' gerechnet herauszubekommen.
                            ' Formel = 1+(1+p/1200)^1+(1+p/1200)^2  usw. bis z.

                            ' Ermittele, wieviele Monate wir haben wollen, habe aber eine 1 als
                            ' Start vorgesprochen und berücksichtige zu recht beim Aufsummieren
                            ' dem höchsten Zeitpunkt nur als -1.
                            i = CInt(vdWert2) - 1
                            ' dieser Prozentsatz ist gleich und nur der Exponent entscheidet 
                            f = vdWert1 / 1200.0#

                            ' Und wieder ist 1 der absolute Startwert, bevor aufsummiert wird.
                            Wert = 1.0#

                            ' Sums (1 + p/1200)^j for j from 0 to n−1 and multiplies by 100.
                            ' Example: 12 & 3 gives 100 × (1 + 1.01 + 1.0201) = 303.01. An n of 1
                            ' or less gives 100.
                            For j = 1 To i
                                Wert = Wert + (1.0# + f) ^ j
                            Next

                            vdErgebnis = 100.0# * Wert

                        Case 175

                            ' ABRUNDEN  ¯ am Anfang der Klammer

                            'Ergebnis der Kalkulation bis zum Schluss UNGERUNDET
                            b_AusgabeMit2Stellen = False
                            vdErgebnis = 0

                        Case Else
                            BerechneAusdruck = False
                            AddToErrorList("Operation wird nicht unterstützt")
                    End Select
                Catch
                    BerechneAusdruck = False
                    AddToErrorList(Err.Description)
                Finally
                End Try

            End Function

            ''' <summary>
            ''' Records the message as a side effect; callers then return 0.
            ''' </summary>
            Private Function IstBereich250plus(iValue As Integer) As Boolean
                If iValue > 249 And iValue < 256 Then
                    AddToErrorList("Verwendung von e250-e255 nicht mehr möglich")
                    Return True
                End If

            End Function

            ''' <summary>
            ''' Returns 1 to 30, or 0. One digit allows 1–9; two digits allow 10–30 or "01" to "09".
            ''' Examples: "7" and "07" give 7; "31" and "0" give 0.
            ''' </summary>
            Private Function PrüfeObE(ByVal vsPrüfling As String) As Integer
                'beendet Prüfung, wenn true ist, als ganze Zahl, 
                'in welchem Index der Variablentabelle sich der Wert befindet.


                PrüfeObE = 0

                Try

                    Dim iVarIndex As Integer

                    'Annahme, alles funktioniert
                    iVarIndex = CInt(Val(vsPrüfling))

                    'Prüfung, ob wahrscheinlich nur eine Kalkulationsvariable für das Einläuten bestimmt ist.
                    If iVarIndex > 0 Then

                        Select Case Len(vsPrüfling)
                            Case 1
                                PrüfeObE = iVarIndex

                            Case 2
                                If iVarIndex > 9 And iVarIndex < 31 Then
                                    PrüfeObE = iVarIndex
                                ElseIf Asc(vsPrüfling) = 48 Then
                                    'e01-e09 auch  durchlassen
                                    PrüfeObE = iVarIndex
                                End If

                            Case Else
                                'Die Option mit "e250-e255" gilt nun 
                                If IstBereich250plus(iVarIndex) Then
                                    Return 0
                                ElseIf iVarIndex > 0 And iVarIndex < 31 Then
                                    PrüfeObE = iVarIndex
                                End If
                        End Select
                    End If

                Catch ex As Exception
                    If oXPTrace.RADebugFlag(XPtraceSysDebug.exceptionhandling) Then
                        oXPTrace.Monitor("PrüfeObE", If(vsPrüfling Is Nothing, "NOTHING", vsPrüfling).ToString, ex.Message, ex.StackTrace)
                    End If
                End Try

            End Function

            ''' <summary>
            ''' e20, e25, e26, e28 and e29 store a fee computed from the value, not the value
            ''' itself. e22 to e24 cannot be assigned and produce an error. Returns what was stored.
            ''' </summary>
            Private Function EwertZuweisen(ByVal vdOrigWert As Double, ByVal vlIndex As Integer) As Double

                'Index ist in gewählten Variablen 1 bis 30 möglich.
                'Gebuehrenart wird mit Konstante initialisiert

                'Wenn Zuweisung gemacht, dann wird auch als Ergebnis gewertet!

                'War auch Variable   Global e(30) As Double

                Try
                    Dim GeneralGebuehren As eurog.raGEBUEHRENART

                    Dim dAngebot As Double
                    Dim dMwst As Double
                    Dim dLaufNr As Double

                    Select Case vlIndex
                        Case Is < 20, 21, 27
                            'Zuweisung unverändert einfügen!
                            LeseParameter.e(vlIndex) = vdOrigWert
                            EwertZuweisen = vdOrigWert

                        Case 20
                            dAngebot = vdOrigWert
                            GeneralGebuehren = eurog.raGEBUEHRENART.RVG_7_2013
                            ' GebuehrenrechnungALT selects RVG_7_2013, otherwise RVG_1_2021 is
                            ' used. e25 always uses KostO_7_2013.
                            If Not b_GebuALT Then
                                GeneralGebuehren = eurog.raGEBUEHRENART.RVG_1_2021
                            End If

                            dMwst = eurog.EUROGebuehr(GeneralGebuehren, dAngebot, LeseParameter.gdKuerzungNeueBL)

                            ' An e21 above 1 raises the e20 fee by 0.3 per step beyond the first,
                            ' capped at +2. Example: e21 = 3 gives × 1.6; e21 = 8 gives 2.1, which
                            ' is capped, so × 3.
                            If LeseParameter.e(21) > 1 Then
                                dLaufNr = (LeseParameter.e(21) - 1) * 0.3
                                If dLaufNr > 2 Then
                                    dLaufNr = 2
                                End If
                                If dLaufNr > 0 Then
                                    dMwst = dMwst * (dLaufNr + 1)
                                End If
                            End If

                            LeseParameter.e(20) = dMwst
                            EwertZuweisen = dMwst

                        Case 25
                            'Gebührenberechnung nach Gerichtskosten
                            dAngebot = vdOrigWert
                            ' letzter SWITCH vor Einführung der neuen Tabellen
                            GeneralGebuehren = eurog.raGEBUEHRENART.KostO_7_2013
                            dMwst = eurog.EUROGebuehr(GeneralGebuehren, dAngebot, LeseParameter.gdKuerzungNeueBL)
                            LeseParameter.e(25) = dMwst
                            EwertZuweisen = dMwst

                        Case 26
                            'Gebührenberechnung nach Gerichtsverfahren
                            dAngebot = vdOrigWert

                            GeneralGebuehren = eurog.raGEBUEHRENART.GKG_7_2013
                            If Not b_GebuALT Then
                                GeneralGebuehren = eurog.raGEBUEHRENART.GKG_1_2021
                            End If

                            dMwst = eurog.EUROGebuehr(GeneralGebuehren, dAngebot, LeseParameter.gdKuerzungNeueBL)
                            LeseParameter.e(26) = dMwst
                            EwertZuweisen = dMwst

                        Case 28, 29
                            LeseParameter.e(vlIndex) = eurog.EUROHebeGebuehr(vdOrigWert, LeseParameter.gdKuerzungNeueBL)
                            EwertZuweisen = LeseParameter.e(vlIndex)

                        Case 30
                            'Kalkulationsvariable gerundet einsetzen
                            LeseParameter.e(30) = GemeinsameFunktionen.AufEineStelleGerundet(vdOrigWert)
                            EwertZuweisen = LeseParameter.e(30)

                        Case Else
                            AddToErrorList(" Zuweisung an e" & vlIndex & " unzulässig")
                            b_RechenFehler = True
                            Me.E_Anweisungsart = enumAnweisungsart.Klammern
                            Return 0.0#

                    End Select

                    ' Every assignment to e1–e29 also copies the stored value into e30. The error
                    ' branch returns before this, leaving e30 unchanged.
                    If vlIndex < 30 Then
                        LeseParameter.e(30) = EwertZuweisen
                    End If

                Catch
                    AddToErrorList("Zuweisung an E fehlgeschlagen (" & Err.Description & ")")
                    b_RechenFehler = True
                    E_Anweisungsart = enumAnweisungsart.Klammern
                Finally
                End Try

            End Function


            '-----------------------------------------------------------------------------------------------
            '  Überarbeitung 850313
            '  Überarbeitung 22.04.1986:     saubere Return-Werte geliefert
            '-------------------------------------------------------------------------------------------------
            Private Function GibMoeglicheZahlZurück(ByVal vsZahlOderWas As String) As String

                ' Returns the leading number-like part: digits, "," and ".", and one "E" with an
                ' optional sign or digit after it. After the "E", further separators end the scan.
                ' Example: "1.234,5E-2+x" gives "1.234,5E-2". A trailing "E" is dropped, so "12E"
                ' gives "12". Text that starts with anything else gives "".
                Dim s As String = ""
                Dim Z As String = ""
                Dim Ez As Integer = 0 ' endezeichen
                Dim ep As Boolean
                Dim bEnde As Boolean
                Dim iLaenge As Integer

                Try
                    If vsZahlOderWas.Length = 0 Then
                        Return String.Empty
                    End If
                    iLaenge = Len(vsZahlOderWas)

                    Do
                        Ez = Ez + 1
                        Z = Mid(vsZahlOderWas, Ez, 1)

                        If IsNumeric(Z) OrElse (",.".Contains(Z) Or Z = "E") And Not ep Then
                            'nur eine wahrscheinliche Zahl gefunden
                            If Z = "E" Then
                                s = s & "E"
                                ep = True
                                If Ez < iLaenge Then
                                    'E kommt nicht am Ende
                                    Z = Mid(vsZahlOderWas, Ez + 1, 1)
                                    If "+-".Contains(Z) OrElse IsNumeric(Z) Then
                                        s = s & Z
                                        Ez = Ez + 1
                                    Else
                                        bEnde = True
                                    End If
                                End If
                            Else
                                s = s & Z
                            End If
                        Else
                            bEnde = True
                        End If
                    Loop While Not (Ez = iLaenge Or bEnde)

                    If Right(s, 1) = "E" Then
                        s = Left(s, Len(s) - 1)
                    End If

                    GibMoeglicheZahlZurück = s

                Catch ex As Exception

                    If oXPTrace.RADebugFlag(XPtraceSysDebug.exceptionhandling) Then
                        oXPTrace.Monitor("GibMoeglicheZahl", If(vsZahlOderWas Is Nothing, "NOTHING", vsZahlOderWas).ToString, ex.Message, ex.StackTrace)
                    End If
                    GibMoeglicheZahlZurück = vsZahlOderWas

                End Try
            End Function


            ''' <summary>
            ''' A lone "," or "." counts as 0. Error 13, which CDbl raises for text that is not a
            ''' number, returns False without a message, so the caller treats the text as not a
            ''' number. Other errors, such as overflow, store the sentinel and a message.
            ''' </summary>
            Private Function ErsetzeMoeglicheZahl(vsZahlOderWas As String, ByRef vdWert As Double) As Boolean

                ' init false, bei Fehler resnull
                ErsetzeMoeglicheZahl = False

                Try
                    If vsZahlOderWas = "." Or vsZahlOderWas = "," Then
                        vdWert = 0
                    Else
                        'für die Berechnung mit doubles: ggf. Kommas in Punkte umwandeln
                        Dim dblErgebnis As Double
                        dblErgebnis = CDbl(KommasUndPunkteOrdnen(vsZahlOderWas))
                        vdWert = dblErgebnis
                    End If
                    ErsetzeMoeglicheZahl = True
                Catch
                    If Err.Number <> 13 Then
                        vdWert = kd_Rechenfehler
                        AddToErrorList(Err.Description)
                    End If
                Finally
                End Try

            End Function


            ''' <summary>
            ''' Normalises "," and "." to gsDezimaltrenner, which CDbl then parses with the current
            ''' culture, so the two must agree. Any exponent part is split off first and reattached
            ''' unchanged.
            ''' </summary>
            Private Function KommasUndPunkteOrdnen(ByVal vsZahl As String) As String
                Dim lLaenge As Integer
                Dim lSchleife As Integer
                Dim lKommaIndex, lPunktIndex As Integer
                Dim bEinzigesTrennzeichen As Boolean
                Dim sTrenner As String
                Dim sExponent As String = String.Empty
                Dim lExponentIndex As Integer
                Dim sZahlOhneExponenten As String

                Try

                    'ZahlString mit Punkt als Dezimaltrenner umrechnen
                    'ggf. Kommas und Punkte entfernen.

                    'Neu 21.05.2004: Vorhandensein Exponent wegen E-Variable noch wichtig
                    'Neuer Aufbau der Auswertung:
                    lExponentIndex = InStr(vsZahl, "E")
                    If lExponentIndex > 0 Then
                        'Exponent auswerten und nach hinten merken
                        sExponent = Mid(vsZahl, lExponentIndex)
                        sZahlOhneExponenten = Left(vsZahl, lExponentIndex - 1)
                    Else
                        sZahlOhneExponenten = vsZahl
                    End If

                    lLaenge = Len(sZahlOhneExponenten)

                    ' Single-character input is returned unchanged.
                    If lLaenge > 1 Then

                        lKommaIndex = InStrRev(sZahlOhneExponenten, ",")
                        lPunktIndex = InStrRev(sZahlOhneExponenten, ".")

                        bEinzigesTrennzeichen = ((lKommaIndex = 0) Xor (lPunktIndex = 0))

                        If bEinzigesTrennzeichen Then
                            'es gibt Kalkrest mit Komma oder Punkt
                            'evtl. Punkt am Schluss vorhanden

                            'ist bisher immer der Dezimaltrenner als begrenzendes Zeichen. 
                            'Die Frage ist nur: Was ist als "Info" gedacht: Dezimaltrenner oder Tausendertrennzeichen???

                            'bisheriger Kalkrest nach Trennzeichen wird entfernt.
                            lSchleife = lPunktIndex + lKommaIndex
                            sTrenner = Mid(sZahlOhneExponenten, lSchleife, 1)

                            Dim lVorkommen As Integer
                            lVorkommen = GemeinsameFunktionen.AnzahlZeichen(sZahlOhneExponenten, sTrenner)

                            If lVorkommen = 1 Then
                                'kommt einmal vor
                                If Not (lLaenge - lSchleife = 3) Or lSchleife = 1 Or Left(sZahlOhneExponenten, 1) = "0" _
                                                    Or lLaenge > 7 Then
                                    'alle Zahlen kleiner als 1,00 bzw. nicht mit genau 3 Nachkommastellen 
                                    'interpretieren wir als Komma; damit auch ganz kleine Zahlen sauber richtig berechnet werden

                                    'ein Trennzeichen Punkt oder Komma kommt vor, weiß aber nicht, ob es als Dezimaltrenner oder nur Tausendertrenner gilt.
                                    'Alles macht am Ende einen normalen Dezimaltrenner daraus
                                    sZahlOhneExponenten = Replace(sZahlOhneExponenten, sTrenner, LeseParameter.gsDezimaltrenner)
                                ElseIf sTrenner <> LeseParameter.gsDezimaltrenner Then
                                    'Trenner ist offenbar nur Tausenderpunkt/-komma!
                                    'Punkt/Komma kann weg.
                                    sZahlOhneExponenten = Replace(sZahlOhneExponenten, sTrenner, String.Empty)
                                End If

                            Else
                                'das Trennzeichen kommt mehrfach  vor. Es kann also nur ein 
                                'Tausendertrenner gewesen sein. Deshalb entfernen.
                                sZahlOhneExponenten = Replace(sZahlOhneExponenten, sTrenner, String.Empty)
                            End If

                        ElseIf lKommaIndex <> 0 Then
                            'wenn es Kommas und Punkte mischt, ist das als normales 
                            'Dezimaltrennzeichen zu werten
                            'Komma ist im Kalkrest

                            If lKommaIndex < lPunktIndex Then
                                sZahlOhneExponenten = Replace(sZahlOhneExponenten, ",", String.Empty)
                                sZahlOhneExponenten = Replace(sZahlOhneExponenten, ".", LeseParameter.gsDezimaltrenner)
                            Else
                                'Punkt ist im Kalkrest
                                sZahlOhneExponenten = Replace(sZahlOhneExponenten, ".", String.Empty)
                                sZahlOhneExponenten = Replace(sZahlOhneExponenten, ",", LeseParameter.gsDezimaltrenner)
                            End If

                        End If

                    End If
                    'Exponent zurückfügen, wenn vorhanden
                    If lExponentIndex > 0 Then
                        sZahlOhneExponenten = sZahlOhneExponenten & sExponent
                    End If

                    KommasUndPunkteOrdnen = sZahlOhneExponenten

                Catch ex As Exception
                    If oXPTrace.RADebugFlag(XPtraceSysDebug.exceptionhandling) Then
                        oXPTrace.Monitor("KommasUndPunkteOrdnen", vsZahl, ex.Message)
                    End If
                    KommasUndPunkteOrdnen = vsZahl
                End Try

            End Function
#End Region
        End Class
#End Region

    End Class


End Namespace
