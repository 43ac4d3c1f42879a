Imports Selvolio.Central.GlobaleDefinitionen

Namespace printword
''' <summary>
''' Klasse, die einen kompletten Druckschema vollständig enthält
''' </summary>
Friend Class DruckSchema

    ''' <summary>
    ''' anzahl properties, zählung beginnt bei 0
    ''' </summary>
    Private Const kiAnzahl As Integer = 59
    ''' <summary>
    ''' erste property für Speichervariante (Bezeichnung in dieser Form zur Kommunikation nach außen)
    ''' </summary>
    Private Const kiSammelindexLast As Integer = 49

    ''' <summary>
    ''' iChanges counts edited ordinary values and iChangeSaving counts edited storage values.
    ''' Changed is true while either is above zero.
    ''' </summary>
    Private iChanges, iChangeSaving As Integer
    ''' <summary>
    ''' für Korrektur "Herausadden" der abhängigen Werte für andere Prozesse
    ''' </summary>
    Private bCorrectionDone As Boolean = False
    ''' <summary>
    ''' eindeutiger Bezeichner innerhalb der Collection (kann aber nie negativ sein)
    ''' </summary>
    Private iID As Integer = -1

    ''' <summary>
    ''' eindeutiger Bezeichner innerhalb der Collection (kann aber nie negativ sein)
    ''' </summary>
    Public ReadOnly Property ID() As Integer
        Get
            Return iID
        End Get
    End Property
    ''' <summary>
    ''' steht der Wert des Druckschemas, der sich nur in dieser Variable befindet, auf verändert (dzt nur die Wertezuweisung >Speichern_Original unterschiedlich)
    ''' </summary>
    Public ReadOnly Property Changed() As Boolean
        Get
            Return iChanges + iChangeSaving > 0
        End Get
    End Property

    ''' <summary>
    ''' sowohl die werte für die änderung als auch die originalwerte
    ''' bei gespeicherten Werten immer den singleton-Wert >Speichervarianten
    ''' aller anderen Werte sind Wert und >Speichervarianten separiert
    ''' </summary>
    Private arrWertAlt() As String, arrWertNeu() As String = Nothing

    ''' <summary>
    ''' wird bei geänderten Werten angewendet
    ''' bei ungeänderten Werten erfolgt direktes Betrachten der alten Werte
    ''' </summary>
    Private Function GetValuePure(ByVal eProp As DSchemawerte) As String
        If arrWertNeu Is Nothing Then
            GetValuePure = arrWertAlt(eProp)
        Else
            GetValuePure = arrWertNeu(eProp)
        End If
    End Function

    ''' <summary>
    ''' nur bei nicht vorhandenem SammelProperty: >Speichern_Original (kiSammelindexLast)
    ''' </summary>
    Public Function GetValueInt(ByVal eProp As DSchemawerte) As Integer
        ' Val reads the leading number, so an empty value gives 0.
        Return CType((Val(GetValuePure(eProp))), Integer)
    End Function

    ''' <summary>
    ''' nur bei Booleanngeswerten
    ''' unabhängig davon, ob Wert oder >Speichervariante steht jeweils immer derselbe BooleanWert
    ''' </summary>
    Public Function GetValueBool(ByVal eProp As DSchemawerte) As Boolean
        ' Only the exact text "1" is true. Empty, "0" and other digits are false.
        Return GetValuePure(eProp) = "1"
    End Function

    ''' <summary>
    ''' generell, Boolean wird als "0" oder "1" beschrieben zurückgegeben
    ''' </summary>
    Public Function GetValue(ByVal eProp As DSchemawerte, Optional ByVal bKeineNull As Boolean = False) As String
        GetValue = GetValuePure(eProp)
        If bKeineNull Then
            If GetValue = "0" Then
                GetValue = String.Empty
            End If
        End If
    End Function

    ''' <summary>
    ''' nur bei nicht vorhandenem SammelProperty: >Speichern_Original (kiSammelindexLast)
    ''' </summary>
    Public Sub SetValueInit(ByVal eProp As DSchemawerte, ByVal sValue As String)
        ' "0" is stored as an empty string, so GetValueInt reads 0 and GetValueBool reads False
        ' either way.
        If sValue = "0" Then sValue = String.Empty
        arrWertAlt(eProp) = sValue
    End Sub

    ''' <summary>
    ''' Boolean wird als "0" oder "1" gespeichert
    ''' </summary>
    Public Sub SetValueInit(ByVal eProp As DSchemawerte, ByVal bValue As Boolean)
        ' Unlike the string overload, False is kept as "0" here.
        arrWertAlt(eProp) = IIf(bValue, "1", "0")
    End Sub

    Public Function SetValue(ByVal eProp As DSchemawerte, ByVal bValue As Boolean) As Boolean
        Dim sValue As String = IIf(bValue, "1", "0")
        Return SetValue(eProp, sValue)
    End Function

    ''' <summary>
    ''' werte auf dieser Ebene als String speichern und entladen, konvertierungen in anderen Proceduren
    ''' singleton-Erweiterung für geänderte Datenstruktur 2020, >Speichervarianten werden automatisch
    ''' in geänderte Werte und Variante geteilt
    ''' </summary>
    Public Function SetValue(ByVal eProp As DSchemawerte, ByVal sValue As String) As Boolean
        Dim bInUse As Boolean = False

        Try
            ' Copy-on-write: the first value that differs from the original copies all kiAnzahl +
            ' 1 slots into arrWertNeu. Setting a value equal to the original before any edit does
            ' nothing.
            If arrWertNeu Is Nothing Then
                If arrWertAlt(eProp) <> sValue Then
                    ReDim arrWertNeu(kiAnzahl)
                    For iTeilerGeneration As Integer = 0 To kiAnzahl
                        arrWertNeu(iTeilerGeneration) = arrWertAlt(iTeilerGeneration)
                    Next
                Else
                    Exit Try
                End If
            End If
            If arrWertNeu(eProp) <> sValue Then
                ' The counter moves only when a value leaves or returns to its original. Changing
                ' one edited value to another edited value leaves the counters unchanged and
                ' returns False.
                If arrWertNeu(eProp) <> arrWertAlt(eProp) Then
                    If sValue = arrWertAlt(eProp) Then
                        ' Indices 49 to 51 and Speichern_Endfassung are counted in iChangeSaving.
                        ' All others are counted in iChanges.
                        If (eProp >= kiSammelindexLast AndAlso eProp <= 51) OrElse eProp = DSchemawerte.Speichern_Endfassung Then
                            iChangeSaving -= 1
                        Else
                            iChanges -= 1
                        End If
                        bInUse = True
                    End If
                Else
                    If (eProp >= kiSammelindexLast AndAlso eProp <= 51) OrElse eProp = DSchemawerte.Speichern_Endfassung Then
                        iChangeSaving += 1
                    Else
                        iChanges += 1
                    End If
                    bInUse = True
                End If
                arrWertNeu(eProp) = sValue
            End If
        Catch ex As Exception
            MsgBox("ungültiger Enumswert!")
        End Try

        Return bInUse
    End Function


    ''' <summary>
    ''' Neubenennung eines Druckschemas zulassen
    ''' </summary>
    Public Function Rename(ByVal sNewName As String) As Boolean
        Dim bInUse As Boolean = False

        ' An empty name or the current name is ignored and returns False.
        If Not String.IsNullOrEmpty(sNewName) Then
            If GetValue(DSchemawerte.Name) <> sNewName Then
                ' Both arrays take the new name, so a rename is not counted as a change and
                ' survives ChangesSaved.
                If Not arrWertNeu Is Nothing Then arrWertNeu(0) = sNewName
                arrWertAlt(0) = sNewName
                bInUse = True
            End If
        End If

        Return bInUse
    End Function

    ''' <summary>
    ''' für alle Prozeduren die das Originalschema lesen wollen (kann nur ein Speichern_Original haben) 
    ''' sind die Werte grundsätzlich so hinzuzufügen,
    ''' das beim Drucken kein Konflikt auftritt, bei der Speicherung ist es hier bereits gefixt, um die Unterscheidung zu reduzieren,
    ''' das Speicherholen von Eintragungen früherer Versionen zum Initialisieren siehe unter new
    ''' bei ungeänderten Werten erfolgt direktes Betrachten der alten Werte
    ''' Einstellungen für >Speichervarianten, Drucken EAkte + Textdatei sind zwingend bei einem Erstellungsvorgang vollständig anzugeben
    ''' nicht enthalten sind Values, welche die Berechtigungen der externen Postkanäle auf der Code-Vererbungsebene gleich halten
    ''' bloß noch bei neuen Close_Dokument behandelt
    ''' </summary>
    Private Sub KorrigiereAbhaengigeWerte()
        ' Speichern is true if any one of the three storage targets is set. The value goes through
        ' SetValue, so it counts as a change.
        Dim bErstellen As Boolean = GetValueBool(DSchemawerte.Speichern_Druckdatei) _
                                 Or GetValueBool(DSchemawerte.Speichern_Text) _
                                 Or GetValueBool(DSchemawerte.Speichern_EAkte)
        SetValue(DSchemawerte.Speichern, bErstellen)
    End Sub

    ''' <summary>
    ''' gibt die Werte als String zurück holt für geänderte Datenstruktur die >Speichervariante wieder (bzw. legt die original Einstellung an)
    ''' wird durch Gegenstück new mit dem Aufbereiten beim Laden aus der ini-Datei komplementiert
    ''' Reihenfolge der Parameter ist zwingemd identisch mit new()
    ''' </summary>
    Public Function GetFullStringForINI(ByVal bSavingValues As Boolean, ByVal bWithChanges As Boolean) As String
        Dim sWert, sKorrektur As String, iIndexKorrektur As Integer
        GetFullStringForINI = String.Empty
        'korrektur der abhängigen Werte einmalig (auch wenn aufgerufen wird nach dem ersten Drucken)
        If bWithChanges And Not bCorrectionDone Then
            KorrigiereAbhaengigeWerte()
            bCorrectionDone = True
        End If

        ' The four storage flags 49, 50, 51 and kiAnzahl are joined without separators, one
        ' character each. This matches how the constructor reads sValueSaving. For example,
        ' "1100".
        If bSavingValues Then
            For iIndex As Integer = kiSammelindexLast To 51
                If bWithChanges Then GetFullStringForINI &= arrWertNeu(iIndex) Else GetFullStringForINI &= arrWertAlt(iIndex)
            Next
            If bWithChanges Then GetFullStringForINI &= arrWertNeu(kiAnzahl) Else GetFullStringForINI &= arrWertAlt(kiAnzahl)
        Else
            ' Only indices 0 to 49 are written, separated by "|". Indices 50 to 59 reach the line
            ' only by being folded into 10, 41, 44 and 49.
            For iIndex As Integer = 0 To kiSammelindexLast
                ' Index 49 is rebuilt from the flags 54, 55 and 56 as bit values 1, 2 and 4. This
                ' is the inverse of the split done in the constructor. For example, 54 = "1" and
                ' 56 = "1" write "5".
                If iIndex = kiSammelindexLast Then
                    iIndexKorrektur = 0
                    For iSammelindex As Integer = 54 To 56
                        If bWithChanges Then sWert = arrWertNeu(iSammelindex) Else sWert = arrWertAlt(iSammelindex)
                        If Val(sWert) = 1 Then
                            Select Case iSammelindex
                                Case 54
                                    iIndexKorrektur += 1
                                Case 55
                                    iIndexKorrektur += 2
                                Case 56
                                    iIndexKorrektur += 4
                            End Select
                        End If
                    Next
                    sWert = iIndexKorrektur.ToString
                ElseIf iIndex = 44 Then
                    iIndexKorrektur = 0
                    For iSammelindex As Integer = 57 To 58
                        If bWithChanges Then sWert = arrWertNeu(iSammelindex) Else sWert = arrWertAlt(iSammelindex)
                        If Val(sWert) = 1 Then
                            Select Case iSammelindex
                                Case 57
                                    iIndexKorrektur += 2
                                Case 58
                                    iIndexKorrektur += 4
                            End Select
                        End If
                    Next
                    sWert = iIndexKorrektur.ToString
                Else
                    ' Flag 53 goes back into field 41 as the value 2. For example, 41 = "0" and 53
                    ' = "1" write "2", which the constructor splits again.
                    If iIndex = 41 Then
                        iIndexKorrektur = 53
                        If bWithChanges Then
                            sKorrektur = arrWertNeu(iIndexKorrektur)
                        Else
                            sKorrektur = arrWertAlt(iIndexKorrektur)
                        End If
                        If sKorrektur = "1" Then sKorrektur = "2"
                    ElseIf iIndex = 10 Then
                        iIndexKorrektur = 52
                        If bWithChanges Then
                            sKorrektur = arrWertNeu(iIndexKorrektur)
                        Else
                            sKorrektur = arrWertAlt(iIndexKorrektur)
                        End If
                    Else
                        iIndexKorrektur = -1
                        sKorrektur = Nothing
                    End If

                    If bWithChanges Then sWert = arrWertNeu(iIndex) Else sWert = arrWertAlt(iIndex)
                    ' Val treats empty fields as 0, so the sum is always a number.
                    If Not sKorrektur Is Nothing Then sWert = (Val(sWert) + Val(sKorrektur)).ToString
                End If
                GetFullStringForINI &= sWert & "|"
            Next
        End If

        ' Removes the trailing separator of the last field. The storage string never contains one.
        If GetFullStringForINI.EndsWith("|") Then GetFullStringForINI = GetFullStringForINI.Substring(0, GetFullStringForINI.Length - 1)
    End Function

    Public Sub New(ByVal sName As String, ByVal iIndex As Integer)
        ' All kiAnzahl + 1 slots start empty. Slot 0 holds the name.
        ReDim Preserve arrWertAlt(kiAnzahl)
        For iTeilerGeneration As Integer = 0 To kiAnzahl
            arrWertAlt(iTeilerGeneration) = String.Empty
        Next

        arrWertAlt(0) = sName
        iID = iIndex
        iChanges = 0
        iChangeSaving = 0
    End Sub

    ''' <summary>
    ''' erzeugt Druckschema mit dem 'als String gespeicherten Document Property' (Aufruf aus ini-Datei)
    ''' wird durch Gegenstück new mit dem Aufbereiten der Daten für die ini-Datei komplementiert
    ''' auf Original-Datenstruktur abzustellen
    ''' Reihenfolge der Parameter ist zwingemd identisch mit GetFullStringForINI()
    ''' Speichervarianten für Drucken EAkte + Textdatei werden komponiert
    ''' nicht enthalten sind Values, welche die Berechtigungen der externen Postkanäle auf der Code-Vererbungsebene gleich halten
    ''' bloß noch bei neuen Close_Dokument behandelt
    ''' </summary>
    Public Sub New(ByVal sValue As String, ByVal sValueSaving As String, ByVal iIndex As Integer)
        Try
            If Not String.IsNullOrEmpty(sValue) Then
                ' Lines from older layouts with fewer fields are padded with empty strings up to
                ' kiAnzahl.
                arrWertAlt = sValue.Split("|"c)
                If arrWertAlt.GetUpperBound(0) < kiAnzahl Then
                    Dim iAlteObergrenze As Integer = arrWertAlt.GetUpperBound(0)
                    ReDim Preserve arrWertAlt(kiAnzahl)
                    For iNachrueckiteration As Integer = iAlteObergrenze + 1 To kiAnzahl
                        arrWertAlt(iNachrueckiteration) = String.Empty
                    Next
                End If
                iID = iIndex

                'alte Varianten in 'Speichervarianten' und 'Berechtigungsebene' teilen
                Dim sSaveOriginal As String = arrWertAlt(kiSammelindexLast)
                Dim iZiffer As Integer
                If Not String.IsNullOrEmpty(sSaveOriginal) Then
                    iZiffer = CInt(Val(sSaveOriginal))
                    arrWertAlt(54) = IIf((iZiffer And 1) = 1, "1", "0").ToString
                    arrWertAlt(55) = IIf((iZiffer And 2) = 2, "1", "0").ToString
                    arrWertAlt(56) = IIf((iZiffer And 4) = 4, "1", "0").ToString
                End If

                'alte Varianten in neue Struktur transferieren
                iZiffer = CInt(Val(arrWertAlt(44)))
                arrWertAlt(57) = IIf((iZiffer And 2) = 2, "1", "0").ToString
                arrWertAlt(58) = IIf((iZiffer And 4) = 4, "1", "0").ToString
                ' Stored 2 becomes 41 = "0", 53 = "1". Stored 1 becomes 41 = "1", 53 = "0". Any
                ' other value clears both.
                Select Case Val(arrWertAlt(41))
                    Case 2
                        arrWertAlt(41) = "0"
                        arrWertAlt(53) = "1"
                    Case 1
                        arrWertAlt(41) = "1"
                        arrWertAlt(53) = "0"
                    Case Else
                        arrWertAlt(41) = "0"
                        arrWertAlt(53) = "0"
                End Select
                ' Bit 1 stays in field 10 and bit 2 moves to 52. For example, "3" gives 10 = "1"
                ' and 52 = "1".
                iZiffer = CInt(Val(arrWertAlt(10)))
                arrWertAlt(52) = IIf((iZiffer And 2) = 2, "1", "0").ToString
                arrWertAlt(10) = IIf((iZiffer And 1) = 1, "1", "0").ToString

                iChanges = 0

                ' Index 49 has already been split into 54 to 56 above, so it can now be
                ' overwritten with the storage flag. Swapping these two steps would decode the
                ' storage flag instead of the old encoded value.
                If arrWertAlt(14) = "1" Then
                    arrWertAlt(kiSammelindexLast) = "1"
                    arrWertAlt(50) = "1"
                    arrWertAlt(51) = "0"
                    arrWertAlt(kiAnzahl) = "0"
                    ' Each character of sValueSaving fills one storage flag in the order 49, 50,
                    ' 51, kiAnzahl. A string shorter than 2 keeps the defaults "1", "1", "0", "0".
                    If Not String.IsNullOrEmpty(sValueSaving) AndAlso sValueSaving.Length >= 2 Then
                        arrWertAlt(kiSammelindexLast) = sValueSaving.Substring(0, 1)
                        arrWertAlt(50) = sValueSaving.Substring(1, 1)
                        If sValueSaving.Length >= 3 Then
                            arrWertAlt(51) = sValueSaving.Substring(2, 1)
                            If sValueSaving.Length >= 4 Then
                                arrWertAlt(kiAnzahl) = sValueSaving.Substring(3, 1)
                            End If
                        End If
                    End If
                Else
                    arrWertAlt(14) = "0"
                    arrWertAlt(kiSammelindexLast) = "0"
                    arrWertAlt(50) = "0"
                    arrWertAlt(51) = "0"
                    arrWertAlt(kiAnzahl) = "0"
                End If

                ' These fields are set to fixed values whatever the stored line holds.
                If arrWertAlt(43) = "2" Then arrWertAlt(43) = "1"
                arrWertAlt(15) = "1"
                arrWertAlt(17) = "1"
                arrWertAlt(18) = String.Empty
                arrWertAlt(16) = "0"
                iChangeSaving = 0
            End If
        Catch ex As Exception
            MsgBox(ex.Message, , "Druckschema Konstruktor")
        End Try
    End Sub

    ''' <summary>
    ''' alle Änderungen am geänderten static setzen
    ''' </summary>
    Public Sub ChangesSaved()
        If Changed Then
            ' The edited array becomes the original by reference. Clearing arrWertNeu makes reads
            ' fall back to it.
            arrWertAlt = arrWertNeu
            arrWertNeu = Nothing
            iChanges = 0
            iChangeSaving = 0
            bCorrectionDone = False
        End If
    End Sub

End Class
End Namespace
