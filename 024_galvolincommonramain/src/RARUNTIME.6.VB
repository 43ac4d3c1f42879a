Imports galvolin.common.contracts
Imports System.Globalization
Imports System.Windows.Forms
Imports galvolin.common.types
Imports System.Runtime.InteropServices


Imports System.IO
Imports galvolin.apps.contracts
Imports galvolin.middleware.app


Partial Public NotInheritable Class RARuntime

    ''' <summary>Wandelt eine HexZahl in eine Dezimale Zahl um</summary>
    ''' <param name="s"></param>
    ''' <remarks></remarks>
    Public Function RAHVal(ByVal s As String) As Integer
        Try

            ' Parameter s nur mit Hex auffüllen...
            If RAIsHexString(s) = False Then Return 0

            Dim lPos As Short
            Dim lBasis As Short

            Dim lValueDez As Integer
            Dim lWertDez As Integer
            Dim lInt As Short
            Dim sValue As String

            lValueDez = 0
            s = UCase$(Trim$(s))

            For lPos = Len(s) To 1 Step -1
                lBasis = Len(s) - lPos

                'Zu verrechnende Power
                lWertDez = CInt(16 ^ lBasis)


                sValue = Mid$(s, lPos, 1)
                Select Case sValue

                    Case "1" To "9"
                        lValueDez = CInt(lValueDez + (lWertDez * Val(sValue)))


                    Case "A" To "F"

                        'Lbasis haartes limit, darf kleiner acht sein, sonst kein Longwert daraus zu machen!
                        If lBasis < 8 Then
                            lInt = Asc(sValue) - 55
                            lValueDez = lValueDez + (lWertDez * lInt)
                        End If

                End Select
            Next lPos
            RAHVal = lValueDez

        Catch ex As Exception
            Trace(contracts.XPtraceSysDebug.Error, "RAHVal", "Fehler: " & Err.Number, Err.Description)
            Return 0
        End Try
    End Function

    ''' <summary>Linksbündiges Zeichenketten erzeugen ersetzt Oct-Funktion verbose</summary>
    ''' <param name="i">Zahl</param>
    ''' <param name="l">max Länge</param>
    ''' <remarks></remarks>
    Public Function RAHx(ByVal i As Short, ByVal l As Short) As String

        Dim s As String

        ' Hex String bilden mit max. l Zeichen
        s = Hex$(i)

        ' ggf. mit Nullen auffüllen
        While Len(s) < l
            s = "0" & s
        End While

        ' Abschneiden ist untere Nullen sind voranstehend
        If Len(s) > l Then
            s = Right$(s, l)
        End If

        ' fertig!
        RAHx = s

    End Function

    ''' <summary>Wert aus einem Boolean in  einen Zeichenkettenwert J,N konvertieren (csv)</summary>
    ''' <param name="bValue">Wahr oder Falsch</param>
    ''' <remarks></remarks>
    Public Function RAIniJN(ByVal bValue As Boolean) As String

        If bValue Then
            RAIniJN = "J"
        Else
            RAIniJN = "N"
        End If

    End Function

    ''' <summary>Ermittelt, ob der übergebene Wert im Wertebereich eines boolean liegt</summary>
    ''' <param name="vValue"></param>
    ''' <remarks>Pru\00FCft, ob ein Wert ein boolscher Wert ist
    ''' Zul\00E4ssiger Wert: (TRUE oder FALSE)
    ''' Fehlerhafter Wert : Alle anderen Werte. Als Bool\00B4scher Ausdruck.
    ''' </remarks>
    <Obsolete("Bitte benutzen Sie die Boolean.Parse- oder Boolean.TryParse-Funktionen des .NET-Frameworks oder passen Sie Ihren Code an den geänderten Wertebereich des .NET-Frameworks an.", False)>
    Public Function RAIsBoolean(ByVal vValue As Object) As Boolean

        If IsDBNull(vValue) Then
            RAIsBoolean = False
        Else
            RAIsBoolean = IsNumeric(vValue)
        End If

    End Function

    ''' <summary>Ermittelt, ob der übergebene Wert im Wertebereich eines Byte liegt</summary>
    ''' <param name="vValue"></param>
    ''' <remarks></remarks>
    <Obsolete("Bitte benutzen Sie die Byte.Parse- oder Byte.TryParse-Funktionen des .NET-Frameworks oder passen Sie Ihren Code an den geänderten Wertebereich des .NET-Frameworks an.", False)>
    Public Function RAIsByte(ByVal vValue As Object) As Boolean

        If IsDBNull(vValue) Then
            RAIsByte = False
        ElseIf (IsNumeric(vValue)) Then
            RAIsByte = ((0 <= vValue) And (vValue <= 255))
        Else
            RAIsByte = False
        End If

    End Function

    ''' <summary>Ermittelt, ob der übergebene Wert im Wertebereich eines Currency-Werts liegt</summary>
    ''' <param name="vValue"></param>
    ''' <remarks></remarks>
    <Obsolete("Currency wird in .NET nicht mehr unterstützt. Verwenden Sie stattdessen den 'Decimal'-Type!", False)>
    Public Function RAIsCurrency(ByVal vValue As Object) As Boolean

        If IsDBNull(vValue) Then
            RAIsCurrency = False
        ElseIf (IsNumeric(vValue)) Then
            RAIsCurrency = ((-922337203685477.5807D <= vValue) And (vValue <= 922337203685477.5807D))
        Else
            RAIsCurrency = False
        End If

    End Function

    ''' <summary>Überprüft, ob ein Wert vom Datentyp Date ist</summary>
    ''' <param name="vValue"></param>
    ''' <remarks>Prüft, ob ein Wert ein Datum ist.
    ''' Zulässiger Wert: tt.mm.jj Datumswert
    ''' Fehlerhafter Wert : Alle anderen Zeichenketten
    ''' </remarks>
    Public Function RAIsDatum(ByVal vValue As Object) As Boolean

        Dim i As Object

        If IsDBNull(vValue) Then
            RAIsDatum = False
        ElseIf VarType(vValue) <> VariantType.String And VarType(vValue) <> VariantType.Date Then
            RAIsDatum = False
        ElseIf Len(Trim$(vValue)) = 0 Then
            RAIsDatum = False
        ElseIf Not IsDate(vValue) Then
            RAIsDatum = False
        ElseIf vValue Like "##:##:##" Then
            RAIsDatum = True
        Else
            i = Strings.Split(vValue, ".")
            If UBound(i) <> 2 Then
                RAIsDatum = False
            ElseIf (RABetween(CInt(i(1)), 1, 12) = False) Then
                RAIsDatum = False
            Else
                i(2) = Fragment((i(2)), 0, " ")
                If (i(2).length = 2) Then
                    If CInt(i(2)) < 70 Then
                        i(2) = "20" + i(2)
                    Else
                        ' Fehler: 100 Mark..Y2k
                        i(2) = "19" + i(2)
                    End If
                End If
                RAIsDatum = RABetween(Val(i(0)), 1, RAMaxDay(i(1), i(2)))
            End If
        End If

    End Function

    ''' <summary>Ermittelt, ob der übergebene Wert im Wertebereich eines Doubles liegt</summary>
    ''' <param name="vValue"></param>
    ''' <remarks></remarks>
    Public Function RAIsDouble(ByVal vValue As Object) As Boolean

        If IsDBNull(vValue) Then
            RAIsDouble = False
        ElseIf (IsNumeric(vValue)) Then
            RAIsDouble = (((-1.79769313486232E+307 <= vValue) And (vValue <= -Double.Epsilon)) Or _
                         ((Double.Epsilon <= vValue) And (vValue <= 1.79769313486232E+307)))
        Else
            RAIsDouble = False
        End If

    End Function

    ''' <summary>IsHexString Überprüft, ob der Speicherauszug eine gültige Hexdigit-Kombination enthält</summary>
    ''' <param name="value">String 1 bis x hexadezimale Zeichen (0-9,A-F)</param>
    ''' <returns>Returns</returns>
    ''' <remarks>
    ''' </remarks>
    Public Function RAIsHexString(ByVal value As String) As Boolean
        Return Array.TrueForAll(value.ToCharArray(), _
                                Function(ch As Char) ch = "&" Or (ch >= "0" AndAlso ch <= "9") Or (ch >= "a" AndAlso ch <= "f") Or (ch >= "A" AndAlso ch <= "F"))
    End Function

    ''' <summary>Liefert zurück, ob der übergebene Wert im Wertebereich einer ganzen Zahl liegt</summary>
    ''' <param name="vValue"></param>
    ''' <remarks>Pruft, ob ein Wert eine ganze Zahl ist
    ''' Zulässiger Wert: -32768 bis +32767
    ''' Fehlerhafter Wert : Alle Dezimalzahlen, Alle anderen Zeichenketten
    ''' </remarks>
    <Obsolete("Bitte benutzen Sie die Short.Parse- oder Short.TryParse-Funktionen des .NET-Frameworks oder passen Sie Ihren Code an den geänderten Wertebereich des .NET-Frameworks an.", False)>
    Public Function RAIsInteger(ByVal vValue As Object) As Boolean

        If IsDBNull(vValue) Then
            RAIsInteger = False
        ElseIf (IsNumeric(vValue)) Then
            RAIsInteger = ((-32768 <= vValue) And (vValue <= 32767))
        Else
            RAIsInteger = False
        End If

    End Function

    ''' <summary>Ermittelt, ob der übergebene Wert im Wertebereich eines Longs liegt</summary>
    ''' <param name="vValue"></param>
    ''' <remarks>Returns</remarks>
    <Obsolete("Bitte benutzen Sie die Int32.Parse- oder Int32.TryParse-Funktionen des .NET-Frameworks oder passen Sie Ihren Code an den geänderten Wertebereich des .NET-Frameworks an.", False)>
    Public Function RAIsLong(ByVal vValue As Object) As Boolean

        If IsDBNull(vValue) Then
            RAIsLong = False
        ElseIf (IsNumeric(vValue)) Then
            RAIsLong = ((-2147483647 <= vValue) And (vValue <= 2147483647))
        Else
            RAIsLong = False
        End If

    End Function

    ''' <summary>RAIsModulRecht Überprüft, ob das Benutzerrecht für diese Sprache abrufbar ist.</summary>
    ''' <param name="Flag">Benutzerrecht einer Sprache</param>
    ''' <param name="ModulFlag">Recht der Sprache</param>
    ''' <returns>Ob das aufgerufene Modul vom Benutzer ausgeführt werden darf</returns>
    ''' <remarks>Diese Funktion wird von der RAParseLanguageModuleName Funktion aufgerufen.
    ''' Benötigte Resourcedateien für diese Funktion: Keine.
    ''' Benötigte externe Software für diese Funktion: Keine
    ''' </remarks>
    Public Function RAIsModulRecht(ByVal Flag As Integer, ByVal ModulFlag As Integer) As Short

        Dim nRC As Short
        nRC = CShort(CBool(ModulFlag And Flag))


        pclsPublic.TryMonitorInLogFileEx("RARuntime.RAIsModulRecht", _
                        Function() "Flag     : " + Flag.ToString(CultureInfo.InvariantCulture), _
                        Function() "ModulFlag: " + ModulFlag.ToString(CultureInfo.InvariantCulture))

        RAIsModulRecht = nRC

    End Function

    ''' <summary>Überprüft, ob der angemeldete Benutzer über das aufgeführte Recht verfügt. Bitte ausschließlich Benutzerrechte suchen, die auf einer Länderversion verfügbar identisch sind!</summary>
    ''' <param name="RecheVar"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function RAIsRecht(ByVal r As Integer) As Integer
        Dim nRC As Integer

        ' klar, ich bin der "alte Mann" also bekomme ich immer alle Rechte...
        If Me.HasCurrentUserHasAllRightsInCurrentPool OrElse dat(696).Contains("M") Then
            Return &HFFFFFFFF
        End If

        nRC = CInt(CBool(Me.RABenutzer.lRechte And r))

        pclsPublic.TryMonitorInLogFileEx("RARuntime.RAIsRecht", _
                                        Function() "lRechte: " + Me.RABenutzer.lRechte.ToString(CultureInfo.InvariantCulture), _
                                        Function() "Recht  : " + r.ToString(CultureInfo.InvariantCulture))

        RAIsRecht = nRC

    End Function

    ''' <summary>Überprüft, ob der angemeldete Benutzer über das aufgeführte Recht verfügt.</summary>
    ''' <param name="RecheVar"></param>
    Public Function RAIsRecht(ByVal r As Rechtvariable) As Boolean

        Dim bRC As Boolean

        If Me.HasCurrentUserHasAllRightsInCurrentPool OrElse dat(696).Contains("M") Then
            Return True
        End If

        bRC = CBool(((Me.RABenutzer.lRechte And r) = r))

        pclsPublic.TryMonitorInLogFileEx("RARuntime.RAIsRecht", _
                                        Function() "lRechte: " + Me.RABenutzer.lRechte.ToString(CultureInfo.InvariantCulture), _
                                        Function() "Recht  : " + r.ToString(CultureInfo.InvariantCulture))

        Return bRC

    End Function

    ''' <summary>Überprüft, ob der aufgeführte Benutzer über das aufgeführte Recht verfügt.</summary>
    ''' <param name="RecheVar"></param>
    Public Function RAIsRecht(ByVal r As Rechtvariable, poolPath As String, userNr As Integer) As Boolean
        Return RAIsRecht(CType(r, Integer), poolPath, userNr)
    End Function

    ''' <summary>Überprüft, ob der aufgeführte Benutzer über das aufgeführte Recht verfügt.</summary>
    ''' <param name="RecheVar"></param>
    Public Function RAIsRecht(ByVal r As Integer, poolPath As String, userNr As Integer) As Boolean
        Dim Rechte As String
        Dim xRechte As Integer
        Dim RecheVar As Integer

        RecheVar = r

        ' Aktuelle Rechte im oder String holen
        Rechte = RAGetProfile(userNr.ToString, "Rechte", Nothing, Path.Combine(poolPath, "RECHTE.INI"))

        ' Aktuelle Rechte im Integer auffangen
        xRechte = 0
        If RACheckRechte(Rechte) = True Then
            xRechte = RAHVal(Rechte)
        Else
            xRechte = 0
        End If

        ' Rückgabe Bool 
        RAIsRecht = CBool(((xRechte And RecheVar) = RecheVar))

        pclsPublic.TryMonitorInLogFileEx("RARuntime.RAIsRecht", _
                                         Function() "lRechte: " + Rechte.ToString(CultureInfo.InvariantCulture), _
                                         Function() "Recht  : " + RecheVar.ToString(CultureInfo.InvariantCulture))

    End Function

    ''' <summary>Überprüft, ob der angemeldete Benutzer über das aufgeführte Recht verfügt.</summary>
    ''' <param name="RecheVar"></param>
    Public Function RAIsRechtII(ByVal xValue As RARechteII) As Boolean

        Dim bRC As Boolean

        ' klar, ich bin der "alte Mann" also bekomme ich immer alle Rechte...
        If Me.HasCurrentUserHasAllRightsInCurrentPool Or dat(696).Contains("M") Then
            Return True
        End If

        bRC = CBool(((Me.RABenutzer.lRechteII And xValue) = xValue))

        pclsPublic.TryMonitorInLogFileEx("RARuntime.RAIsRechtII", _
                                        Function() "lRechte: " + Me.RABenutzer.lRechteII.ToString(CultureInfo.InvariantCulture), _
                                        Function() "Recht  : " + xValue.ToString(CultureInfo.InvariantCulture))

        Return bRC

    End Function

    ''' <summary>Überprüft, ob der aufgeführte Benutzer über das aufgeführte Recht verfügt.</summary>
    ''' <param name="RecheVar"></param>
    Public Function RAIsRechtII(ByVal xValue As RARechteII, poolPath As String, userNr As Integer) As Boolean
        Dim Rechte As String
        Dim xRechte As Integer
        Dim RecheVar As RARechteII

        RecheVar = xValue

        ' Aktuelle Rechte im oder String holen
        Rechte = RAGetProfile(userNr.ToString, "RechteII", Nothing, Path.Combine(poolPath, "RECHTE.INI"))

        ' Aktuelle Rechte im Integer auffangen
        xRechte = 0
        If RACheckRechte(Rechte) = True Then
            xRechte = RAHVal(Rechte)
        Else
            xRechte = 0
        End If

        ' Rückgabe Bool 
        RAIsRechtII = CBool(((xRechte And RecheVar) = RecheVar))

        pclsPublic.TryMonitorInLogFileEx("RARuntime.RAIsRechtII", _
                                         Function() "lRechteII: " + Rechte.ToString(CultureInfo.InvariantCulture), _
                                         Function() "Recht    : " + RecheVar.ToString(CultureInfo.InvariantCulture))

    End Function

    <Obsolete("Bitte benutzen Sie die Single.Parse- oder Single.TryParse-Funktionen des .NET-Frameworks oder passen Sie Ihren Code an den geänderten Wertebereich des .NET-Frameworks an.", False)>
    Public Function RAIsSingle(ByVal vValue As Object) As Boolean

        If IsDBNull(vValue) Then
            RAIsSingle = False
        ElseIf (IsNumeric(vValue)) Then
            RAIsSingle = (((1.401298E-45 <= vValue) And (vValue <= 3.402823E+38)) Or _
                         ((-3.402823E+38 <= vValue) And (vValue <= -1.401298E-45)))
        Else
            RAIsSingle = False
        End If

    End Function

    ''' <summary>Anzahl Tage seit Beginn eines Jahres errechnen</summary>
    ''' <param name="a">Datumsstring dd.mm.yyyy</param>
    ''' <returns>Anzahl Tage seit Beginn dieses Jahres</returns>
    ''' <remarks>
    ''' </remarks>
    Public Function RAJTag(ByRef a As String) As Integer

        Dim nTag As Short
        Dim nMonat As Short

        If (a <> vbNullString) Then
            nTag = CShort(Val(Left(a, 2)))
            nMonat = CShort(Val(Mid$(a, 4, 2)))
            RAJTag = CShort(((nMonat - 1) * 31) + nTag)
        End If

    End Function

    ''' <summary>Ermittelt unmittelbar aus der SELVOLIO.INI die zuletzt verwendete Aktennummer zurück.</summary>
    ''' <returns>Als Ergebnis der Funktion wird die letzte Aktennummer zurückgegeben wie "201234-11".</returns>
    ''' <remarks>
    ''' Diese Funktion wird aufgerufen von vRAInitialisierungen, vRASteKonten, vRASteDateneingabe, RAGrBld, RA7HD2, agr1In  und vRAInitFinanz.
    ''' Benötigte Resourcedateien für diese Funktion: sysres.rc, sysres1.rc, sysres2.rc, sysres3.rc und sysres7.rc
    ''' Benötigte externe Software für diese Funktion: Keine
    ''' </remarks>
    Public Function RALetzte_Aktennummer_holen() As String
        Dim Rx As String
        Dim rc As Integer

        Rx = String.Empty
        Trace("RALetzte_Aktennummer_holen")

        ' Recover gelöscht
        If dat(182) = "200" Then
            Rx = ""
            rc = 0
        Else
            With New RAclsRegistry
                .Company = "SELVOLIO"
                .ProductName = "SELVOLIO"
                rc = .QueryUserInformationString("Global", "letzte Aktennummer", Rx)
            End With
        End If

        RALetzte_Aktennummer_holen = Rx
    End Function

    Public Sub RALetzte_Aktennummer_schreiben(ByVal sAktennummer As String)

        Dim lclsRegistry As RAclsRegistry
        Dim lLen As Integer
        Dim sRight As String

        Dim sLastAkte, sLastUnter As String
        Dim rc As Integer

        sLastAkte = String.Empty
        sLastUnter = String.Empty


        lLen = Len(sAktennummer)

        If lLen > 0 Then
            sRight = Right$(sAktennummer, 1)
            If sRight < "0" Or sRight > "9" Then
                sAktennummer = Left$(sAktennummer, lLen - 1)
            End If
        End If

        lclsRegistry = New RAclsRegistry()
        lclsRegistry.Company = "SELVOLIO"
        lclsRegistry.ProductName = "SELVOLIO"
        Dim bWriteLastAkte As Boolean = True

        If (mvarlKonvertierung And 32) = 32 Then
            rc = lclsRegistry.QueryUserInformationString("Global", "Letztes Unterkonto", sLastUnter)
            If Len(sLastUnter) > 0 Then
                rc = lclsRegistry.QueryUserInformationString("Global", "Letzte Aktennummer", sLastAkte)
                If sLastAkte = sAktennummer Then
                    bWriteLastAkte = False
                Else
                    lclsRegistry.DeleteUserInformationValue("Global", "Letztes Unterkonto")
                End If
            End If
        End If

        If bWriteLastAkte Then
            rc = lclsRegistry.WriteUserInformationString("Global", "letzte Aktennummer", sAktennummer)

        End If


        mvarsLastAkte = sAktennummer

    End Sub

    ''' <summary>Bittel die letzte Aktennummer aus der Registry holen.
    '''  Ermittelt Aktenummer einer angelegten Akte. Diese Aktennummer ist aus sicht des Anwenders 
    '''  genau eins größer, als die zuletzt vergebene.
    ''' </summary>
    ''' <param name="sJahrgang">Jahrgang der "empfangene" Aktennummer aus berschluss-nr</param>
    ''' <param name="bneueNummerbilden">true = neue Aktennummer wird berechnet und in die Datendatei zurückgeschrieben</param>
    Public Function RALetzteAktennummer(ByVal sJahrgang As String, ByVal bneueNummerbilden As Boolean) As String

        Dim sFormat As String
        Dim lDatum As Integer
        Dim nAkte As Integer
        Dim x As Integer

        RALetzteAktennummer = ""

        x = CInt(Val(sJahrgang))
        x = x Mod 100
        Select Case x
            Case 99
                x = 399
            Case 0 To 49
                x += 400
            Case Else
        End Select
        lDatum = x

        ' Aktennummer aus DateiLetzteAktenNummer

        sFormat = String.Empty

        'letzte aktennummer holen
        If RADatDollarEx(lDatum, sFormat) = 0 Then
            If bneueNummerbilden Then
                nAkte = CInt(Val(sFormat))
            End If

            'Ist "/" enthalten oder ist es bneueNummerbilden
            If (InStr(sFormat, "/") = 0) Or bneueNummerbilden Then
                'Nullwert abfangen
                If Val(sFormat) = 0 Then
                    sFormat = "0/" & Right$("0" & sJahrgang, 2)
                Else
                    'akte erhöhen
                    sFormat = CStr(nAkte + 1) & "/" & Right$("0" & sJahrgang, 2)
                End If
                'neue aktennummer in dat zurückschreiben
                RAWriteDatDollar(lDatum, sFormat)
            End If

            RALetzteAktennummer = sFormat

        End If

    End Function

    ''' <summary>Bildung einer Aktennummer aus einem Bd(n) Aufruf</summary>
    ''' <remarks>
    ''' </remarks>
    Public Function RAMakeLongFromString(ByVal sFourBytes As String) As Integer
        Dim data As Byte()
        Dim value As Integer
        If Len(sFourBytes) < 4 Then sFourBytes = Left(sFourBytes & New String(CChar(vbNullChar), 4), 4)
        data = System.Text.Encoding.Default.GetBytes(sFourBytes)
        Dim handle As GCHandle = GCHandle.Alloc(value, GCHandleType.Pinned)
        Dim address As IntPtr = handle.AddrOfPinnedObject
        Marshal.Copy(data, 0, address, 4)
        value = Marshal.ReadInt32(address)
        handle.Free()
        RAMakeLongFromString = value
    End Function

    ''' <summary>Ermittle, wie viele Tage es in einem Jahr pro Monat gibt</summary>
    ''' <remarks>
    ''' </remarks>
    Public Function RAMaxDay(ByVal Monat As Integer, ByVal Jahr As Integer) As Integer
        Dim nRC As Integer

        Select Case Monat
            Case 1, 3, 5, 7, 8, 10, 12
                nRC = 31
            Case 4, 6, 9, 11
                nRC = 30
            Case 2
                nRC = 28
                If RASchaltJahr(Jahr) = True Then
                    nRC = 29
                End If
        End Select

        RAMaxDay = nRC
    End Function

    ''' <summary>Liefert den höheren Wert zweier Ausdrücke zurück</summary>
    ''' <param name="Wert1">erster Wert</param>
    ''' <param name="Wert2">zweiter Wert</param>
    ''' <returns>der größere Wert der beiden Ausdrücke</returns>
    ''' <remarks>
    ''' Diese Funktion setzt voraus, dass der Datentyp des Ausdrucks eine Interface-Instanz des Typs IComparable enthält.
    ''' Beispiele:
    '''  Dim x as Integer
    '''  Dim y as Integer
    '''  Dim z as Integer
    '''  Dim f from Double
    '''  Dim g from Double
    '''  Dim h from Double
    '''  x = {irgendeinWert}
    '''  y = {irgendeinWert}
    '''  z = RAMaximum(x, y)
    '''
    '''  f = {irgendeinWert}
    '''  g = {irgendeinWert}
    '''  h = RAMaximum(f, g)
    ''' </remarks>
    Public Function RAMaximum(ByVal Wert1 As Object, ByVal Wert2 As Object) As Object
        If (Wert1 > Wert2) Then
            RAMaximum = Wert1
        Else
            RAMaximum = Wert2
        End If

    End Function

    ''' <summary>Liefert den niedrigeren Wert zweier Ausdrücke zurück</summary>
    ''' <param name="Wert1">erster Wert</param>
    ''' <param name="Wert2">zweiter Wert</param>
    ''' <returns>der kleinere Wert der beiden Ausdrücke</returns>
    ''' <remarks>
    ''' Diese Funktion setzt voraus, dass der Datentyp des Ausdrucks eine Interface-Instanz des Typs IComparable enthält.
    ''' Beispiele:
    '''  Dim x as Integer
    '''  Dim y as Integer
    '''  Dim z as Integer
    '''  Dim f from Double
    '''  Dim g from Double
    '''  Dim h from Double
    '''  x = {irgendeinWert}
    '''  y = {irgendeinWert}
    '''  z = RAMinimum(x, y)
    '''
    '''  f = {irgendeinWert}
    '''  g = {irgendeinWert}
    '''  h = RAMinimum(f, g)
    ''' </remarks>
    Public Function RAMinimum(ByVal Wert1 As Object, ByVal Wert2 As Object) As Object

        If (Wert1 < Wert2) Then
            RAMinimum = Wert1
        Else
            RAMinimum = Wert2
        End If

    End Function

    ''' <summary>Ermittlung der Monatsnamen</summary>
    ''' <param name="lMonat">Zahl zwischen 1 und 12</param>
    ''' <returns>Monatsname, passend zur Zahl</returns>
    ''' <remarks>
    ''' </remarks>
    Public Function RAMonatsName(ByVal lMonat As Integer) As String
        RAMonatsName = MonthName(lMonat)
    End Function

    ''' <summary>Für Aktennummern ganzzahlig und fest auf zwei Stellen mit aufrunden</summary>
    ''' <param name="x">Fließkommawert</param>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    Public Function RAnNR(ByRef x As Object) As Object

        RAnNR = Int(CDbl(x)) + Int((x - Int(CDbl(x)) + 0.005) * 100) / 100

    End Function

    ''' <summary>Fließkommazahl auf zwei Stellen kaufmännisch runden (vgl. anNR)</summary>
    ''' <param name="x">Fließkommazahl (doppelte Präcision)</param>
    ''' <returns>Gerundete Fließkommazahl</returns>
    ''' <remarks>
    ''' </remarks>
    Public Function RAnnrd(ByRef x As Double) As Double
        RAnnrd = Int(x) + Int((x - Int(x) + 0.095) * 10) / 10
    End Function


    ''' <summary>Listbox Selektion</summary>
    ''' <param name="obj">Das Objekt (idR ein 'Me')</param>
    ''' <param name="sExactString">exakter Suchstring</param>
    ''' <remarks>
    ''' </remarks>
    Public Sub RAPosition(ByRef obj As Object, ByVal sExactString As String)
        Dim nIndex As Integer

        If TypeOf obj Is ComboBox Then
            With DirectCast(obj, ComboBox)
                nIndex = .FindStringExact(sExactString)
                If nIndex > -1 Then .SelectedIndex = nIndex
            End With

        ElseIf TypeOf obj Is ListBox Then
            With DirectCast(obj, ListBox)
                nIndex = .FindStringExact(sExactString)
                If nIndex > -1 Then .SetSelected(nIndex, True)
            End With
        Else
            Return
        End If
    End Sub

End Class
