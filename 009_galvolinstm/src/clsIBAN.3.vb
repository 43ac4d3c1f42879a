' Works out which special IBAN rule applies to a bank code and account number, then hands the pair
' to the function for that rule. PruefeausnahmeADONET opens banken.mdb under the workstation data
' path through OLE DB. It reads the rule code, BIC, successor bank code and check-digit column for
' the bank code, may follow the successor once, and then dispatches on the rule code. BLZ and sBIC
' are passed by reference, so a rule can replace either one and the caller sees the new value. An
' empty return means no IBAN can be built; any other return is the account number to use.
Imports galvolin.common
Imports galvolin.common.ramain

Partial Public Class clsIBAN
  Implements IDisposable

#Region "Ausnahmeregelungen"

  ''' ------------------------------------------------------------------------------------
  '''   <summary>
  '''     Um die Program zu beschleunigen, wurde die Überprüfung der Bankdaten dann nciht mehr über die
  '''     eigenentliche Bankleitzahlen-Datei durchgeführt, sondern es wurde auf einer Kopie der Tabelle
  '''     die sich in Zugriffsdatenbankleitzahlen.mdb befindet gemacht. Diese Datei muss vom Serviceteam bei 
  '''     Routren 
  '''   </summary>
  ''' ------------------------------------------------------------------------------------
  Private Function PruefeausnahmeADONET(ByRef BLZ As String, Kontonummer As String, ByRef sBIC As String) As String


    Dim strSQLBase As String


    ' A 64-bit process cannot load the Jet 4.0 provider, so the ACE provider is chosen there; both
    ' open the same file.
    If Environment.Is64BitProcess Then
      strSQLBase = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" + RARuntime.Instance.RAPlatz.sDatPath & "\mdb\banken.mdb;"
    Else
      strSQLBase = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + RARuntime.Instance.RAPlatz.sDatPath & "\mdb\banken.mdb;"
    End If

    ' Opened once and shared by both lookups and by the 003xxx handlers, which receive it as a
    ' parameter.
    Dim oDB As New DBManager("BANKEN", strSQLBase, "system.data.oledb")

    Dim dtblzn As DataTable = Nothing

    Try
      ' Quotes inside BLZ are doubled so the value stays inside the SQL string literal. Only rows
      ' with imBankleitzahlenverzeichnis = 0 are read, so a bank code without such a row counts as
      ' unknown.
      dtblzn = oDB.GetDataTable("select IBAN,sBIC, sNachfolgeBLZ, Prüfziffer from BLZ where imBankleitzahlenverzeichnis=0 and BLZ='" & Replace(BLZ, "'", "''") & "'", CommandType.Text, Nothing)

      If dtblzn.Rows.Count > 0 Then

        ' Select() with no filter returns every row, so if a bank code has several rows only the
        ' first one is used.
        Dim dr As DataRow = dtblzn.Select.FirstOrDefault

        ' The successor is followed unless the successor column holds 00000000 or the rule code is
        ' 003101, 003200 or 000900; those three rules get the original bank code. It is followed
        ' only once, so a successor's own successor is never looked up.
        If dr("sNachfolgeBLZ").ToString <> "00000000" And dr("IBAN").ToString <> "003101" And dr("IBAN").ToString <> "003200" And dr("IBAN").ToString <> "000900" Then
          ' Because BLZ is ByRef, the caller gets the successor code back. Every rule below also
          ' works with this replaced value.
          BLZ = dr("sNachfolgeBLZ").ToString
          dtblzn = oDB.GetDataTable("select IBAN,sBIC, sNachfolgeBLZ, Prüfziffer from BLZ where imBankleitzahlenverzeichnis=0 and BLZ='" & Replace(BLZ, "'", "''") & "'", CommandType.Text, Nothing)
        End If

        ' After a successor jump this checks the new lookup. A successor with no matching row ends
        ' with the invalid-bank-code message, which shows the successor code.
        If dtblzn.Rows.Count > 0 Then

          dr = dtblzn.Select.FirstOrDefault

          ' The BIC from the row that was finally used is returned to the caller. Several handlers
          ' receive sBIC ByRef and may change it again.
          sBIC = dr("sBIC").ToString
          Select Case dr("IBAN").ToString
            Case "000100"
              Return Pruefeausnahme_000100(BLZ)
            Case "000200"
              Return Pruefeausnahme_000200(Kontonummer)
            Case "000300"
              Return Pruefeausnahme_000300(Kontonummer)
            Case "000400"
              Return Pruefeausnahme_000400(Kontonummer)
            Case "000502", "000503"
              ' Two rule codes share this handler, and only this rule also receives the
              ' check-digit column of the row.
              Return Pruefeausnahme_000502(Kontonummer, dr("prüfziffer").ToString, BLZ, sBIC)
            Case "000600"
              Return Pruefeausnahme_000600(Kontonummer)
            Case "000700"
              Return Pruefeausnahme_000700(Kontonummer)
            Case "000800"
              Return Pruefeausnahme_000800(BLZ, Kontonummer, sBIC)
            Case "000900"
              Return Pruefeausnahme_000900(BLZ, Kontonummer, sBIC)
            Case "001001"
              Return Pruefeausnahme_001001(BLZ, Kontonummer)
            Case "001100"
              Return Pruefeausnahme_001100(Kontonummer)
            Case "001201"
              Return Pruefeausnahme_001201(BLZ, Kontonummer, sBIC)
            Case "001301"
              Return Pruefeausnahme_001301(BLZ, Kontonummer, sBIC)
            Case "001400"
              Return Pruefeausnahme_001400(BLZ, Kontonummer, sBIC)
            Case "001501"
              Return Pruefeausnahme_001501(Kontonummer)
            Case "001600"
              Return Pruefeausnahme_001600(Kontonummer)
            Case "001700"
              Return Pruefeausnahme_001700(Kontonummer)
            Case "001800"
              Return Pruefeausnahme_001800(Kontonummer)
            Case "001900"
              Return Pruefeausnahme_001900(BLZ, Kontonummer, sBIC)
            Case "002002"
              Return Pruefeausnahme_002002(Kontonummer, BLZ)
            Case "002101"
              Return Pruefeausnahme_002101(BLZ, Kontonummer)
            Case "002200"
              Return Pruefeausnahme_002200(Kontonummer)
            Case "002300"
              Return Pruefeausnahme_002300(Kontonummer)
            Case "002400"
              Return Pruefeausnahme_002400(Kontonummer)
            Case "002500"
              ' The result is stored in the function name instead of being returned, so the BIC
              ' can be forced to a fixed value afterwards. Control then leaves the Select and the
              ' Try, and the function returns this stored value.
              PruefeausnahmeADONET = Pruefeausnahme_002500(BLZ, Kontonummer)
              sBIC = "SOLADEST600"
            Case "002600"
              ' Rule codes 002600, 002700, 003000, 004501, 000000 and any code not listed keep the
              ' account number unchanged.
              Return Kontonummer
            Case "002700"
              Return Kontonummer
            Case "002800"
              Return Pruefeausnahme_002800(BLZ, Kontonummer, sBIC)
            Case "002900"
              Return Pruefeausnahme_002900(Kontonummer)
            Case "003000"
              Return Kontonummer
            Case "003101"
              Return Pruefeausnahme_003101(Kontonummer, BLZ, oDB, sBIC)
            Case "003200"
              Return Pruefeausnahme_003200(Kontonummer, BLZ, oDB, sBIC)
            Case "003301"
              Return Pruefeausnahme_003301(Kontonummer, BLZ, oDB, sBIC)
            Case "003400"
              Return Pruefeausnahme_003400(Kontonummer, BLZ, oDB, sBIC)
            Case "003501"
              Return Pruefeausnahme_003501(Kontonummer, BLZ, oDB, sBIC)
            Case "003600"
              Return Pruefeausnahme_003600(BLZ, Kontonummer)
            Case "003700"
              Return Pruefeausnahme_003700(BLZ, Kontonummer, sBIC)
            Case "003800"
              Return Pruefeausnahme_003800(BLZ, Kontonummer, sBIC)
            Case "003900"
              Return Pruefeausnahme_003900(BLZ, Kontonummer)
            Case "004001"
              Return Pruefeausnahme_004001(BLZ, Kontonummer, sBIC)
            Case "004100"
              Return Pruefeausnahme_004100(BLZ, Kontonummer, sBIC)
            Case "004200"
              Return Pruefeausnahme_004200(Kontonummer)
            Case "004201"
              Return Pruefeausnahme_004201(Kontonummer)
            Case "004301"
              Return Pruefeausnahme_004301(BLZ, Kontonummer, sBIC)
            Case "004400"
              Return Pruefeausnahme_004400(Kontonummer)
            Case "004501"
              Return Kontonummer
            Case "004600"
              Return Pruefeausnahme_004600(BLZ, Kontonummer)
            Case "004700"
              Return Pruefeausnahme_004700(Kontonummer)
            Case "004800"
              Return Pruefeausnahme_004800(BLZ, Kontonummer, sBIC)
            Case "004900"
              Return Pruefeausnahme_004900(Kontonummer)
            Case "005000"
              Return Pruefeausnahme_005000(BLZ, Kontonummer, sBIC)
            Case "005100"
              Return Pruefeausnahme_005100(Kontonummer)
            Case "005200"
              Return Pruefeausnahme_005200(BLZ, Kontonummer, sBIC)
            Case "005300"
              Return Pruefeausnahme_005300(BLZ, Kontonummer, sBIC)
            Case "005400"
              Return Pruefeausnahme_005400(Kontonummer)
            Case "005500"
              Return Pruefeausnahme_005500(BLZ, Kontonummer, sBIC)
            Case "005600"
              Return Pruefeausnahme_005600(BLZ, Kontonummer)
            Case "005602"
              Return Pruefeausnahme_005602(BLZ, Kontonummer)
            Case "005603"
              Return Pruefeausnahme_005603(BLZ, Kontonummer)
            Case "005700"
              Return Pruefeausnahme_005700(BLZ, Kontonummer)
            Case "000000"
              Return Kontonummer
            Case Else
              Return Kontonummer
          End Select
        Else
          ' In silent mode the message is skipped, but the empty return still tells the caller
          ' that no IBAN can be built.
          If Not m_bSilentMode Then
            MsgBox("Ungültige BLZ: " & BLZ, MsgBoxStyle.Critical, "Bilden IBAN")
          End If
          Return ""
        End If
      Else
        If Not m_bSilentMode Then
          MsgBox("Ungültige BLZ: " & BLZ, MsgBoxStyle.Critical, "Bilden IBAN")
        End If
        Return ""
      End If
    Catch ex As Exception

      ' The error is traced only when the Fatal debug flag is on. Any database or conversion error
      ' ends in an empty return, just like an unknown bank code.
      If clsDebug.RADebugFlag(galvolin.common.contracts.XPtraceSysDebug.Fatal) Then TraceErrorComplete("PruefeausnahmeADONET", ex.Message)

      If Not m_bSilentMode Then
        MsgBox("Fehler prüfe IBAN: " & ex.Message, MsgBoxStyle.Critical, "Bilden IBAN")
      End If
      Return ""
    End Try

  End Function

#Region "Alle Ausnahmeregelungen"

  ''' ------------------------------------------------------------------------------------
  ''' <summary>
  ''' Für die BLZ : 10 0100 00 kann keine IBAN gebildet werden.
  ''' </summary>
  Private Function Pruefeausnahme_000100(ByVal BLZ As String) As String
    ' This rule has no other branch, so every account at a bank code with this rule code yields an
    ' empty result.
    If Not m_bSilentMode Then
      MsgBox("Für die BLZ: " & BLZ & " kann keine IBAN gebildet werden.", MsgBoxStyle.Critical, "Bilden IBAN")
    End If
    Return ""
  End Function

  ''' ------------------------------------------------------------------------------------
  Private Function Pruefeausnahme_005700(ByRef BLZ As String, kontonummer As String) As String
    ' Only this one bank code is replaced, and through the ByRef chain the new code reaches the
    ' original caller. The account number is never changed.
    If BLZ = "50810900" Then BLZ = "66010200"
    Return kontonummer
  End Function

  ''' ------------------------------------------------------------------------------------
  Private Function Pruefeausnahme_005602(BLZ As String, kontonummer As String) As String
    ' A Nothing account number is passed back as it is, because TrimStart below would fail on it.
    If kontonummer Is Nothing Then Return kontonummer

    'Konto für 10er oder 9er Blocksätze
    Static setBlzFehlKonto As New HashSet(Of String) From {"10010111", "26510111", "36210111", "48010111", "60010111",
    "72010111", "13010111", "27010111", "37010111", "50010111", "63010111", "75010111", "16010111", "28010111", "38010111",
    "50510111", "65310111", "76010111", "20010111", "29010111", "39010111", "51010111", "66010111", "79010111", "21010111",
    "29210111", "40010111", "51310111", "66610111", "79510111", "21210111", "30010111", "41010111", "52010111", "67010111",
    "81010111", "23010111", "31010111", "42010111", "54210111", "67210111", "82010111", "25010111", "33010111", "42610112",
    "55010111", "68010111", "86010111", "25410111", "35010111", "43010111", "57010111", "68310111", "25910111", "35211012",
    "44010111", "58510111", "69010111", "26010111", "36010111", "46010111", "59010111", "70010111"}

    'hier werden die Zu streichenden nullen entfernt.
    If (setBlzFehlKonto.Contains(BLZ) = True AndAlso kontonummer.TrimStart("0"c).Length <> 10) Then
      Return ""
    End If
    Return kontonummer
  End Function

  ''' ------------------------------------------------------------------------------------
  ''' <summary>
  ''' ABER: es gibt Kontonummer (Haben-Konten) zu den oben genannten Bankleitzahlen mit 
  ''' max. 10 Stellen (max. 9 signifikante Stellen). Bei diesen Konten wurde die Prüfung 
  ''' der Prüfziffer laut Bundesbank unterlassen, um eine Duplikaterkennung (last-check) 
  ''' zu vermeiden!
  ''' </summary>
  Private Function Pruefeausnahme_005603(BLZ As String, kontonummer As String) As String
    ' A Nothing account number is returned as is so that TrimStart is never called on it.
    If kontonummer Is Nothing Then Return kontonummer

    'Konto der Haben-Konten mit max. 10 Stellen (max. 9 signifikante Stellen)
    Static setBlzFehlKtoNur910Stellig As New HashSet(Of String) From {"10010111",
      "13010111", "20010111", "21010111", "23010111", "25010111", "27010111",
      "30010111", "36010111", "37010111", "38010111", "39010111", "44010111",
      "50010111", "50510111", "51010111", "51310111", "55010111", "60010111",
      "70010111", "76010111", "86010111"}

    'hier werden die Zu streichenden nullen entfernt!
    If (setBlzFehlKtoNur910Stellig.Contains(BLZ) = True AndAlso kontonummer.TrimStart("0"c).Length <> 10) Then
      Return ""
    End If
    Return kontonummer
  End Function

#End Region


#End Region

End Class
