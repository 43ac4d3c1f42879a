' Finds numbered BK*.RTF files, pairs each number with a description from WWBK.DSC, and keeps
' per-number print-schema presets that are stored in RAWORD.INI. LoadBriefkopfNummer returns
' display entries for a combo box in a single call. LeseEin instead fills the shared state:
' DateiArray, colBeschreibung, colBKsWW and, when MitDruckschema is True, the two schema lists.
' The Gib/Aktualisiere/Loesch methods read and edit that state and set dirty flags, and Dispose
' writes dirty data back. Call HasDruckSchema and set MitDruckschema before LeseEin, and call
' Dispose last, or nothing is saved.
Imports System.IO

Public Class clsBKsWW
  Implements IDisposable
    ''' <summary>
    ''' INI key for the schema presets stored as names; LiesDruckschemaVoreinstellungWertVBNet reads
    ''' it, and the classic key is DruckschemaBKs.
    ''' </summary>
    Private Const DRUCKSCHEMA_PROPERTY_NAME_VBNET As String = "DruckschemaBKsNeu"
    ''' <summary>
    ''' Set at the end of Dispose(Boolean), so saving and clearing run only on the first call.
    ''' </summary>
    Private disposedValue As Boolean

    ''' <summary>
    ''' In LoadBriefkopfNummer, e_Modus_combo puts the number in front of the display text; any
    ''' other value shows the text alone.
    ''' </summary>
    Public Enum e_Modus As Int16
    e_Modus_xpcombo = 1
    e_Modus_combo = 2
  End Enum

  ''' <summary>
  ''' Pairs a display text with a number. ToString returns the text, so a ComboBox holding these
  ''' objects shows the text. A Nothing text is stored as an empty string.
  ''' </summary>
  Public Class ComboFeldEintrag
    Private strAnzeige As String = String.Empty
    Private _BKNr As Integer = 0
    Public ReadOnly Property Anzeige As String
      Get
        Return strAnzeige
      End Get
    End Property
    Public ReadOnly Property BKNr As Integer
      Get
        Return _BKNr
      End Get
    End Property

    Public Sub New(strText As String, iNummer As Integer)
      If strText Is Nothing Then
        strAnzeige = String.Empty
      Else
        strAnzeige = strText
      End If
      _BKNr = iNummer
    End Sub
    ' private Access only
    Friend Sub SetAnzeige(sBezeichnung As String)
      If sBezeichnung IsNot Nothing Then
        strAnzeige = sBezeichnung
      Else
        strAnzeige = String.Empty
      End If
    End Sub
    ''' <summary>
    ''' Schema entries use this text in the form "number:schema", and the getters parse it back.
    ''' </summary>
    Public Overrides Function ToString() As String
      Return strAnzeige
    End Function
  End Class
  ' property values
  Public Property Modus As e_Modus
    Get
      Return sModus
    End Get
    Set(value As e_Modus)
      sModus = value
    End Set
  End Property
  ''' <summary>
  ''' Must be True before LeseEin, or the schema presets are not loaded. The Gib getters set it to
  ''' True themselves and show a warning when it was False.
  ''' </summary>
  Public Property MitDruckschema As Boolean
    Get
      Return mbMitDruckSchema
    End Get
    Set(value As Boolean)
      mbMitDruckSchema = value
    End Set
  End Property
  ''' <summary>
  ''' Stays Nothing until LoadBriefkopfNummer or LeseEin sets it to the pool STANDARD folder, or to
  ''' the DAT folder when only that folder holds letterhead files.
  ''' </summary>
  Public ReadOnly Property StandardPfad As String
    Get
      Return msStandardPfad
    End Get
  End Property

  Private sAufrufInstanz As String = String.Empty
  Private msIniPath As String
  Private mbMitDruckSchema As Boolean
  Private sModus As e_Modus = e_Modus.e_Modus_combo
  Private sOwnClass As String = String.Empty

  ''' <summary>
  ''' Created in the constructor and released in Dispose. Every trace call checks RADebugFlag first,
  ''' so the monitoring cost is paid only when debugging is on.
  ''' </summary>
  Private oXPTrace As galvolin.common.xptrace.XPTrace

  ''' <summary>
  ''' Count of classic schema entries. The methods test it directly in If, where any nonzero value
  ''' counts as True.
  ''' </summary>
  Private mlSchemasZugeordnetAnz As Integer
  Private mbSpeichernNoetigDrSch As Boolean ' wird gesetzt, wenn Eintrag gelöscht oder neu angelegt 
  ''' <summary>
  ''' Set by AktualisiereBeschreibung, and makes Dispose call SchreibeBeschreibungen.
  ''' </summary>
  Private mbSpeichernNoetig As Boolean

  ''' <summary>
  ''' Classic presets with text "bk:schemaIndex", such as "5:3". SchreibeDruckSchPre writes them to
  ''' the DruckschemaBKs key. LoadBriefkopfNummer also replaces this list with its display entries.
  ''' </summary>
  Private colBKsSchema As System.Collections.Generic.List(Of ComboFeldEintrag)
  Private colBeschreibung As Dictionary(Of String, String)
  ''' <summary>
  ''' Name-based presets with text "bk:schemaName". The VBNet variants of the getters and updaters
  ''' use this list.
  ''' </summary>
  Public colBKsSchemaMitString As List(Of ComboFeldEintrag)
  ''' <summary>
  ''' Items of the caller's schema combo. LeseDruckschemaVoreinstellung indexes them with a classic
  ''' schema number to get the schema name.
  ''' </summary>
  Private colDruckSchema As Windows.Forms.ComboBox.ObjectCollection
  Private bHasDruckSchema As Boolean
  ''' <summary>
  ''' Slot 0 is a placeholder holding 0. The numbers found start at index 1, and LoadBriefKopfNr
  ''' sorts only from index 1 on.
  ''' </summary>
  Private DateiArray As Integer() ' in aufsteigender Folge

  Private msStandardPfad As String

  ''' <summary>
  ''' Key is the number as a string, and the value is "number&lt;Tab&gt;&lt;Tab&gt;description".
  ''' SchreibeBeschreibungen turns the double tab into "|" when saving.
  ''' </summary>
  Public colBKsWW As Dictionary(Of String, String)



  ' property methoden

  ' return -1 if no entry
  Public Function GibDruckschemaVoreinstellungNext(vlBkNr As Integer) As Int32
    ' -1 is returned when no preset exists or none has been loaded.
    Dim myResult As Int32 = -1
    Dim myEntry As ComboFeldEintrag

    If mlSchemasZugeordnetAnz Then
      myEntry = GetSchemaEntry(vlBkNr)
      If myEntry IsNot Nothing Then
        Dim strEntry As String = myEntry.Anzeige
        ' The part after the colon becomes the schema. For example, "5:3" gives InStr 2, Mid from
        ' 3 gives "3", and Val gives 3.
        myResult = Val(Mid(strEntry, InStr(strEntry, ":") + 1))
      End If
    Else
      ' When no schema has been loaded and the flag is off, the method turns the flag on and warns
      ' once. Later calls return -1 without a message.
      If Not mbMitDruckSchema Then
        mbMitDruckSchema = True
        ' Dieser Fall tritt nur ein, wenn der Programmierer dies ausgelassen hat
        MsgBox("Der Wert zum Lesen ist vom Programmierer nicht gesetzt worden!", MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "SELVOLIO Datenschnittstelle - clsBKsWW")

      End If
    End If
    GibDruckschemaVoreinstellungNext = myResult
  End Function
  Public Function GibDruckschemaVoreinstellungNextVBNet(vlBkNr As Integer) As String
    Dim myResult As String = String.Empty
    Dim myEntry As ComboFeldEintrag

    If mlSchemasZugeordnetAnz Then
      myEntry = GetSchemaEntryVBNet(vlBkNr)
      If myEntry IsNot Nothing Then
        Dim strEntry As String = myEntry.Anzeige
        ' Returns the raw text after the colon, for example "5:Entwurf" gives "Entwurf". It
        ' returns an empty string when there is no entry.
        myResult = Mid(strEntry, InStr(strEntry, ":") + 1)
      End If
    Else
      If Not mbMitDruckSchema Then
        mbMitDruckSchema = True
        ' Dieser Fall tritt nur ein, wenn der Programmierer dies ausgelassen hat
        MsgBox("Der Wert zum Lesen ist vom Programmierer nicht gesetzt worden!", MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "SELVOLIO Datenschnittstelle - clsBKsWW")

      End If
    End If
    GibDruckschemaVoreinstellungNextVBNet = myResult
  End Function

  ''' <summary>
  ''' Reads the INI value directly instead of the loaded list, so it works without LeseEin. A
  ''' missing key gives "-1", which holds no "|n:" and so returns -1.
  ''' </summary>
  Public Function GibDruckschemaVoreinstellungSingle(vlBkNr As Integer) As Int32
    Dim iResult As Int32 = -1

    Try
      Dim sValue As String
      Dim sSuchString As String
      Dim iPosition As Int32
      sValue = LiesDruckschemaVoreinstellungWert()
      If Len(sValue) Then
        ' suche nach der Position des Suchstrings
        sSuchString = "|" & CStr(vlBkNr) & ":"
        iPosition = InStr(sValue, sSuchString)
        If iPosition Then
          ' Val stops at the next "|", so "5|7:1" still yields 5.
          iResult = CInt(Val(Mid(sValue, iPosition + Len(sSuchString))))
        End If
      End If
    Catch ex As Exception
      If oXPTrace.RADebugFlag(galvolin.common.contracts.XPtraceSysDebug.rllMonitorError) Then
        oXPTrace.Monitor("GibDrckschemaPreSingle", "Fehler", ex.Message)
      End If
    End Try
    GibDruckschemaVoreinstellungSingle = iResult
  End Function
  ' nachterraeglich eingefügte Methoden
  Public Sub VerbindeHelpProvider(ByRef myHelpProvider As Windows.Forms.HelpProvider)
    ' The help namespace is the runtime help directory plus a fixed .chm file name.
    myHelpProvider.HelpNamespace = galvolin.common.ramain.RARuntime.Instance.RAAddBackSlash(galvolin.common.ramain.RARuntime.Instance.RAPlatz.sHelpPath) & "hd-wnprn.chm"
  End Sub

  ''' <summary>
  ''' Lists the files matching the wildcard in strPfad and keeps their upper-cased names when the
  ''' part between the first two characters and ".RTF" is a whole number from 1 to 999. For example,
  ''' "bk12.rtf" becomes "BK12.RTF", and 12 is accepted. Names are added without duplicates.
  ''' </summary>
  Private Sub _LoadBriefkopfnummer(strPfad As String, ByRef myListe As List(Of String))
    Dim myInfo As DirectoryInfo
    Dim strCurrent As String
    Dim strNum As String
    Dim iWert As Integer
    Dim bIstGueltig As Boolean = False

    If oXPTrace.RADebugFlag Then
      oXPTrace.Monitor("_LoadBriefkopfnummer", "Pfad", strPfad)
    End If
    ' Splits the pattern "folder\BK*.RTF" into the folder to open and the mask to match.
    myInfo = New DirectoryInfo(Path.GetDirectoryName(strPfad))
    If myInfo IsNot Nothing Then
      For Each SingleFile In myInfo.GetFiles(Path.GetFileName(strPfad))
        strCurrent = SingleFile.Name.ToUpper
        ' BerNr starten (bk) = 2
        strNum = strCurrent.Substring(2)
        If strNum.EndsWith(".RTF") Then
          strNum = strNum.Substring(0, strNum.Length - 4)
          ' IsNumeric would also accept decimals, exponents and group separators such as "1E3" or
          ' "1,5", so those characters are rejected first.
          If Not (strNum.Contains(".") Or strNum.Contains("E") Or strNum.Contains(",")) Then
            If IsNumeric(strNum) Then
              iWert = CInt(strNum)
              bIstGueltig = (iWert > 0) And (iWert < 1000)
            End If
          End If
        End If
        If bIstGueltig Then
          If Not myListe.Contains(strCurrent) Then
            myListe.Add(strCurrent)
          End If
          ' Reset after each accepted file. A rejected name never sets the flag, so the value
          ' never carries over to the next file.
          bIstGueltig = False
        Else
          If oXPTrace.RADebugFlag Then
            oXPTrace.Monitor("_LoadBriefkopfnummer", "kein gültiger BK:", strCurrent)
          End If
        End If

      Next SingleFile
    End If
  End Sub

  ''' <summary>
  ''' Reads the whole description file, splits it at CR, and adds each line of the form
  ''' "number|text" that has exactly one pipe. The first line for a number wins. A line with a
  ''' non-numeric number shows a message box, and the rest are skipped silently.
  ''' </summary>
  Private Sub _LoadBeschreibungen(strDescription As String, ByRef myDesc As Dictionary(Of Integer, String))
    Dim strBeschreibung As String = String.Empty
    Dim myFileStream As FileStream = Nothing
    Dim myStreamReader As StreamReader = Nothing

    If System.IO.File.Exists(strDescription) Then
      Try
        myFileStream = New FileStream(strDescription, FileMode.Open, FileAccess.Read)
        ' GetStreamReader picks the text encoding, and the Finally block closes the reader and the
        ' stream.
        myStreamReader = GetStreamReader(myFileStream)
        strBeschreibung = myStreamReader.ReadToEnd()
      Catch ex As Exception
        If oXPTrace.RADebugFlag(galvolin.common.contracts.XPtraceSysDebug.rllMonitorError) Then
          oXPTrace.Monitor("_LoadBeschreibungen", "GetStreamReader", ex.Message)
        End If
      Finally
        If myStreamReader IsNot Nothing Then
          myStreamReader.Close()
          myStreamReader.Dispose()
        End If
        If myFileStream IsNot Nothing Then
          myFileStream.Dispose()
        End If
      End Try


      ' kein Ergebnis?
      Try
        Dim StringArray() As String
        Dim TrennerArray() As String

        ' Projektentwicklung 2022_00267 Prüfung des Zugriffs auf WWBK.DSC
500:
510:    If oXPTrace.RADebugFlag Then
          ' Err.Erl in the Catch below reports the last numeric label passed, which shows the
          ' trace which step failed.
          oXPTrace.Monitor("LoadBriefkopfNummer", "Beschreibungen", strBeschreibung)
        End If
520:    StringArray = Split(strBeschreibung, vbCr)
530:    If oXPTrace.RADebugFlag Then
          oXPTrace.Monitor("LoadBriefkopfNummer", "Anzahl Einträge: " & StringArray.Length.ToString)
        End If
540:    For Each singeString As String In StringArray
550:      TrennerArray = Split(singeString, "|")
560:      If TrennerArray.Length = 2 Then
570:        If IsNumeric(TrennerArray(0)) Then
              ' Duplicate numbers keep the first description read. The second call from
              ' LoadBriefkopfNummer therefore cannot override pool descriptions.
              If Not myDesc.ContainsKey(TrennerArray(0)) Then
580:            myDesc.Add(CInt(TrennerArray(0)), TrennerArray(1))
              End If
590:
            Else
600:
610:          Helper.ZeigeRAMsgBox("EnumBriefkoepfe: Fehler beim Lesen der Datei <" & strDescription & ">: nicht numerischer Eintrag vorhanden <" & singeString & ">", True, "Schnittstelle MS Word")
620:
            End If
630:
          End If
640:
        Next singeString
      Catch ex As Exception
        If oXPTrace.RADebugFlag(galvolin.common.contracts.XPtraceSysDebug.rllMonitorError) Then
          oXPTrace.Monitor("LoadBriefkopfNummer", "Zeile " & Err.Erl.ToString, ex.Message)
        End If
      End Try
    Else
      If oXPTrace.RADebugFlag Then
        oXPTrace.Monitor("_LoadBeschreibungen", "Datei nicht gefunden:", strDescription)
      End If
    End If

  End Sub

  ''' <summary>
  ''' Removes descriptions whose number has no file named exactly "BK&lt;n&gt;.RTF" in myListe. The
  ''' loop runs backwards because entries are removed during the loop. For example, key 7 survives
  ''' only if "BK7.RTF" was listed, so "BK007.RTF" does not keep it.
  ''' </summary>
  Private Sub _CheckBeschreibungen(myListe As List(Of String), ByRef myDesc As Dictionary(Of Integer, String))
    Dim myKVP As KeyValuePair(Of Integer, String)

    For iZaehler As Integer = myDesc.Count - 1 To 0 Step -1
      myKVP = myDesc.ElementAt(iZaehler)
      ' Falls die Beschreibung keiner Datei zugeordnet ist, einfach rausschmeissen
      If Not myListe.Contains("BK" & myKVP.Key.ToString & ".RTF") Then
        myDesc.Remove(myKVP.Key)
      End If
    Next iZaehler
  End Sub

  ''' <summary>
  ''' Numbers the Textbk.*.htm? files in the DAT STANDARD folder 1, 2, 3 in the order they are
  ''' found. The numbers do not come from the file names.
  ''' </summary>
  Public Function LoadBriefkopfNummerHTML() As List(Of ComboFeldEintrag)
    Dim resultList As New List(Of ComboFeldEintrag)
    Dim iCount As Integer = 0
    Dim newEntry As ComboFeldEintrag

    ' Hole alle BK-Dateien aus STANDARD
    For Each sDatei As String In Directory.GetFiles(Helper.GetDatPathReadOnly("Standard"), "Textbk.*.htm?")
      iCount += 1
      newEntry = New ComboFeldEintrag(Path.GetFileName(sDatei), iCount)
      resultList.Add(newEntry)
    Next
    Return resultList
  End Function


  ''' <summary>
  ''' Collects valid BK files from the pool STANDARD folder, or from the DAT STANDARD folder when
  ''' the pool has none. It loads the matching WWBK.DSC descriptions and returns one sorted display
  ''' entry per file number. The result also replaces colBKsSchema.
  ''' </summary>
  Public Function LoadBriefkopfNummer() As List(Of ComboFeldEintrag)
    Dim myListDateien As New List(Of String)
    Dim myListNr As New List(Of Integer)
    Dim slTemp As New List(Of ComboFeldEintrag)
    Dim strEintrag As String = Nothing
    Dim strBKPath As String, strDescription As String
    Dim strPfad As String
    Dim dictBemerkungen As New Dictionary(Of Integer, String)

    If oXPTrace.RADebugFlag(galvolin.common.contracts.XPtraceSysDebug.rllMonitorMethod) Then
      oXPTrace.Monitor("LoadBriefkopfNummer")
    End If
    ' Lese Briefköpfe aus üblicherweise aus dem Standard
    strPfad = Helper.GetPoolPathReadOnly("STANDARD")
    strBKPath = strPfad & "\BK*.RTF"
    _LoadBriefkopfnummer(strBKPath, myListDateien)

    strDescription = Path.Combine(Helper.GetPoolPathReadOnly("Benutzer"), "WWBK.DSC")
    _LoadBeschreibungen(strDescription, dictBemerkungen)
    ' Only the pool descriptions are filtered against the files. Descriptions added from the DAT
    ' fallback are kept as read.
    _CheckBeschreibungen(myListDateien, dictBemerkungen)
    ' Set to the pool folder even when that folder has no files; the fallback below changes it
    ' only if DAT has some.
    msStandardPfad = strPfad

    'Wenn keine Briefköpfe vorhanden sind, gucke im Dat-Verzeichnis
    If myListDateien.Count = 0 Then
      ' Lese Briefköpfe aus üblicherweise aus dem Standard
      strPfad = Helper.GetDatPathReadOnly("standard")
      strBKPath = strPfad & "\BK*.RTF"
      _LoadBriefkopfnummer(strBKPath, myListDateien)
      ' wenn es nun in System/DAT was gegeben hat, ist der Standard-Pfad dieses Verzeichnis
      If myListDateien.Count > 0 Then
        msStandardPfad = strPfad
      End If
      strDescription = Path.Combine(Helper.GetDatPathReadOnly("benutzer"), "WWBK.DSC")
      _LoadBeschreibungen(strDescription, dictBemerkungen)
    End If


    If oXPTrace.RADebugFlag Then
      oXPTrace.Monitor("LoadBriefkopfNummer", "Listenanzahl: " & myListDateien.Count.ToString)
    End If

    For Each singleFile As String In myListDateien
      ' Each stored name such as "BK12.RTF" yields 12.
      myListNr.Add(ExtractNumberFromFileName(singleFile))
    Next singleFile

    If oXPTrace.RADebugFlag Then
      oXPTrace.Monitor("LoadBriefkopfNummer", "vor Sort")
    End If
    ' Sorting the numbers, not the names, puts BK2 before BK10.
    myListNr.Sort()
    If oXPTrace.RADebugFlag Then
      oXPTrace.Monitor("LoadBriefkopfNummer", "nach Sort")
    End If
    Dim iZaehler As Integer
    If oXPTrace.RADebugFlag Then
      oXPTrace.Monitor("LoadBriefkopfNummer", "myListNr-Anzahl: " & myListNr.Count.ToString)
    End If
    If oXPTrace.RADebugFlag Then
      oXPTrace.Monitor("LoadBriefkopfNummer", "sModus: " & sModus.ToString)
    End If
    Dim newEntry As ComboFeldEintrag
    Try
10:   For iZaehler = 0 To myListNr.Count - 1
20:
30:
40:     Try
          If oXPTrace.RADebugFlag Then
            oXPTrace.Monitor("LoadBriefkopfNummer", "myListenNummern(iZähler): " & myListNr(iZaehler).ToString)
          End If
          ' angepasst am 14.11.2022 für WWBK.DSC
50:       If dictBemerkungen.ContainsKey(myListNr(iZaehler)) Then
60:         If sModus = e_Modus.e_Modus_combo Then
              ' In combo mode the number is padded to 14 characters before the description, for
              ' example "12" plus 12 spaces and then the text.
              If oXPTrace.RADebugFlag Then
                oXPTrace.Monitor("LoadBriefkopfnummer", "Eintrag")
              End If
70:           strEintrag = myListNr(iZaehler).ToString & Space(14 - myListNr(iZaehler).ToString.Length) & dictBemerkungen(myListNr(iZaehler))
80:
            Else
90:           strEintrag = dictBemerkungen(myListNr(iZaehler))
100:
            End If
110:
          Else
120:        If myListNr(iZaehler) = 1 Then
130:          If sModus = e_Modus.e_Modus_combo Then
                ' Number 1 without a description gets the default "BKKanzlei". Other numbers
                ' without a description show only the number in combo mode, or an empty text
                ' otherwise.
                If oXPTrace.RADebugFlag Then
                  oXPTrace.Monitor("LoadBriefkopfNummer", "strEintrag1 = " & CStr(myListNr(iZaehler)))
                End If
140:            strEintrag = CStr(myListNr(iZaehler)) & Space(9) & "BKKanzlei"
150:
              Else
160:            strEintrag = "BKKanzlei"
170:
              End If
180:
            Else
190:          If sModus = e_Modus.e_Modus_combo Then
                If oXPTrace.RADebugFlag Then
                  oXPTrace.Monitor("LoadBriefkopfNummer", "strEintrag2 = " & CStr(myListNr(iZaehler)))
                End If
200:            strEintrag = CStr(myListNr(iZaehler))
210:
              Else
220:            strEintrag = String.Empty
230:
              End If
240:
            End If
250:
          End If
          If oXPTrace.RADebugFlag Then
            oXPTrace.Monitor("LoadBriefkopfNummer", "neuer ComboFeldEintrag")
          End If
260:      newEntry = New ComboFeldEintrag(strEintrag, CInt(Val(myListNr(iZaehler))))
          If oXPTrace.RADebugFlag Then
            oXPTrace.Monitor("LoadBriefkopfNummer", "Zufügen Collection")
          End If
270:      slTemp.Add(newEntry)
          If oXPTrace.RADebugFlag Then
            oXPTrace.Monitor("LoadBriefkopfNummer", "nach Zufügen Collection")
          End If
        Catch ex As Exception
          ' The inner Try skips only the entry that failed, and the loop goes on with the next
          ' number.
          If oXPTrace.RADebugFlag(galvolin.common.contracts.XPtraceSysDebug.rllMonitorError) Then
            oXPTrace.Monitor("LoadBriefkopfNummer", "Zeile " & Err.Erl.ToString, ex.Message)
          End If
        End Try

      Next iZaehler

    Catch ex As Exception
      If oXPTrace.RADebugFlag(galvolin.common.contracts.XPtraceSysDebug.rllMonitorError) Then
        oXPTrace.Monitor("LoadBriefkopfNummer", "Fehler", ex.Message)
      End If
    End Try

    ' Rückgabewert füllen
    colBKsSchema = slTemp
    ' colBKsSchema now holds display entries rather than "bk:schema" texts, and the schema methods
    ' search this same list.
    If oXPTrace.RADebugFlag(galvolin.common.contracts.XPtraceSysDebug.rllMonitorRetVal) Then
      oXPTrace.Monitor("LoadBriefkopfNummer")
    End If
    Return slTemp
  End Function
  Public Function CBKNrToFileName(iBKNummer As Integer) As String
    ' Builds "BK<n>.RTF" and lets modMain resolve it to a file in the standard folders.
    Return modMain.iGetStandardDateiWithoutMSG("BK" & iBKNummer.ToString & ".RTF")
  End Function


  ' Siehe Projekt Text-Serie mitDruckSchema = 1
  '   Argumente  : ComboDruckSchema
  Public Sub HasDruckSchema(ComboDruckSchema As Windows.Forms.ComboBox.ObjectCollection)
    'Prüfe auf Collection
    If ComboDruckSchema.Count > 0 Then
      ' Speichern, das ein Dschema übergeben wurde und den Index-wert
      colDruckSchema = ComboDruckSchema
      ' Only a reference is kept. LeseDruckschemaVoreinstellung later indexes it, so this call
      ' must come before LeseEin. An empty collection clears the flag but leaves any earlier
      ' reference in place.
      bHasDruckSchema = True
    Else
      bHasDruckSchema = False
    End If
  End Sub

  ''' <summary>
  ''' Returns the first BKTEMP&lt;n&gt;.RTF name, counting from 1, that does not yet exist in the
  ''' temp folder. For example, if BKTEMP1.RTF exists, it returns BKTEMP2.RTF. The file itself is
  ''' not created.
  ''' </summary>
  Public Function GetBKTempFile() As String
    Dim strResult As String
    Dim iZaehler As Integer = 0

    Do
      iZaehler += 1
      strResult = galvolin.common.ramain.RARuntime.Instance.RAAddBackSlash(galvolin.common.ramain.RARuntime.Instance.RATempPath) & "BKTEMP" & iZaehler.ToString & ".RTF"
    Loop While System.IO.File.Exists(strResult)

    Return strResult
  End Function

  ''' <summary>
  ''' sOwnClass is the last dot-separated part of Me.ToString, which is the type's full name, and it
  ''' labels all trace output.
  ''' </summary>
  Public Sub New(Optional sAufrufer As String = Nothing)
    Dim sParts() As String
    If sAufrufer IsNot Nothing Then
      sAufrufInstanz = sAufrufer
    End If

    sParts = Split(Me.ToString, ".")
    sOwnClass = sParts(UBound(sParts))

    oXPTrace = New galvolin.common.xptrace.XPTrace(sOwnClass, galvolin.common.contracts.XPtraceAssemblyDebug.rllTextverarbeitung)
    If oXPTrace IsNot Nothing Then
      If oXPTrace.RADebugFlag(galvolin.common.contracts.XPtraceSysDebug.rllMonitorMethod) Then
        oXPTrace.Monitor(sOwnClass & ".New", sAufrufInstanz)
      End If
    End If
    mbMitDruckSchema = False
    msStandardPfad = Nothing
  End Sub

  ''' <summary>
  ''' Replaces the classic preset for vlBkNr. A schema of -1 only removes it, and (5, 3) stores
  ''' "5:3". The save flag is set on every call, and the result is always True.
  ''' </summary>
  Public Function AktualisiereDruckSchPre(vlBkNr As Integer, vlSchema As Integer) As Boolean
    Dim strBkNr As String = vlBkNr
    Dim newEntry As ComboFeldEintrag

    If mlSchemasZugeordnetAnz Then
      newEntry = GetSchemaEntry(vlBkNr)
      If newEntry IsNot Nothing Then
        colBKsSchema.Remove(newEntry)
        mlSchemasZugeordnetAnz -= 1
      End If
    Else
      ' When the count is zero, no old entry is searched, so an entry left in the list is not
      ' removed before the add.
      If colBKsSchema Is Nothing Then
        colBKsSchema = New List(Of ComboFeldEintrag)
      End If
    End If
    If vlSchema > -1 Then
      newEntry = New ComboFeldEintrag(strBkNr & ":" & vlSchema, vlBkNr)
      colBKsSchema.Add(newEntry)
      mlSchemasZugeordnetAnz += 1
    End If
    ' jede Nutzerinteraktion fordert das speichern
    mbSpeichernNoetigDrSch = True
    AktualisiereDruckSchPre = True
  End Function
  ''' <summary>
  ''' Name-based counterpart: any text containing "&lt;kein&gt;" only deletes. The result is True
  ''' only when an entry was added, and the save flag is not touched.
  ''' </summary>
  Public Function AktualisiereDruckSchPreVBNet(vlBkNr As Integer, vlSchema As String) As Boolean
    Dim myResult As Boolean = False
    Dim strBkNr As String
    Dim newEntry As ComboFeldEintrag
    Dim iCount As Integer = 0

    If colBKsSchemaMitString IsNot Nothing Then
      iCount = colBKsSchemaMitString.Count
    End If
    If iCount Then
      newEntry = GetSchemaEntryVBNet(vlBkNr)
      If newEntry IsNot Nothing Then
        colBKsSchemaMitString.Remove(newEntry)
      End If
    Else
      If colBKsSchemaMitString Is Nothing Then
        colBKsSchemaMitString = New List(Of ComboFeldEintrag)
      End If
    End If
    If Not vlSchema.Contains("<kein>") Then
      strBkNr = vlBkNr
      newEntry = New ComboFeldEintrag(strBkNr & ":" & Trim(vlSchema), vlBkNr)
      colBKsSchemaMitString.Add(newEntry)
      myResult = True
    End If
    Return myResult
  End Function
  ''' <summary>
  ''' Acts only when classic presets are counted. It removes the entry for the number from both
  ''' lists but leaves mlSchemasZugeordnetAnz unchanged, and returns False when nothing was counted.
  ''' </summary>
  Public Function LoeschDruckSchPre(vlBkNr As Integer) As Boolean
    Dim myResult As Boolean = False
    Dim newEntry As ComboFeldEintrag

    If mlSchemasZugeordnetAnz Then
      newEntry = GetSchemaEntry(vlBkNr)
      If newEntry IsNot Nothing Then
        colBKsSchema.Remove(newEntry)
      End If
      If colBKsSchemaMitString IsNot Nothing Then
        If colBKsSchemaMitString.Count Then
          newEntry = GetSchemaEntryVBNet(vlBkNr)
          If newEntry IsNot Nothing Then
            colBKsSchemaMitString.Remove(newEntry)
          End If
        End If
      End If
      ' jede Nutzerinteraktion fordert das speichern
      mbSpeichernNoetigDrSch = True
      myResult = True
    End If
    Return myResult
  End Function

  '' Die Property BeschreibungBK wird aktualisiert
  Public Function AktualisiereBeschreibung(ByVal vlBkNr As Integer, ByVal vsBeschreibung As String) As Boolean
    ' Needs colBKsWW from LeseEin; when it is Nothing the exception goes to GenerateError and
    ' False is returned. The new value uses the same "n<Tab><Tab>text" form that
    ' SchreibeBeschreibungen expects.
    Dim vsBKStr As String

    Dim bIsUpdated As Boolean = False
    Dim sAlt As String
    Try

      vsBKStr = CStr(vlBkNr)
      If colBKsWW.ContainsKey(vsBKStr) Then
        sAlt = colBKsWW(vsBKStr)
      Else
        sAlt = String.Empty
      End If
      If sAlt.IndexOf(vbTab) >= 0 Then
        sAlt = sAlt.Substring(sAlt.IndexOf(vbTab) + 1)
      End If


      If sAlt <> vsBeschreibung Then
        colBKsWW.Remove(vsBKStr)
        colBKsWW.Add(vsBKStr, CStr(vlBkNr) & vbTab & vbTab & vsBeschreibung)
        ' ab hier dauerhafte Änderung
        mbSpeichernNoetig = True
        bIsUpdated = True
      End If
    Catch ex As Exception

      GenerateError("AktualisiereBeschreibung")
    End Try

    AktualisiereBeschreibung = bIsUpdated
  End Function

  ''' <summary>
  ''' Linear search that returns the first entry with the number, or Nothing when the list is
  ''' missing or has no match.
  ''' </summary>
  Private Function GetSchemaEntry(iBKNr As Integer) As ComboFeldEintrag
    Dim resultEntry As ComboFeldEintrag = Nothing

    If colBKsSchema IsNot Nothing Then
      For Each singleEntry As ComboFeldEintrag In colBKsSchema
        If singleEntry.BKNr = iBKNr Then
          resultEntry = singleEntry
          Exit For
        End If
      Next singleEntry
    End If
    Return resultEntry
  End Function
  Private Function GetSchemaEntryVBNet(iBKNr As Integer) As ComboFeldEintrag
    Dim resultEntry As ComboFeldEintrag = Nothing

    If colBKsSchemaMitString IsNot Nothing Then
      For Each singleEntry As ComboFeldEintrag In colBKsSchemaMitString
        If singleEntry.BKNr = iBKNr Then
          resultEntry = singleEntry
          Exit For
        End If
      Next singleEntry
    End If
    Return resultEntry
  End Function

  ''' <summary>
  ''' Turns each colBKsWW value "5&lt;Tab&gt;&lt;Tab&gt;Text" into "5|Text" and joins the lines with
  ''' CR, the separator the readers split on. Entries with nothing after the last tab, meaning an
  ''' empty description, are left out. FileMode.Create replaces the whole file.
  ''' </summary>
  Private Function SchreibeBeschreibungen() As Boolean
    Dim sValue As String
    Dim bResult As Boolean = False
    Dim sFileName As String
    Dim sInhalt As String
    Dim myFileStream As FileStream = Nothing
    Dim myStreamWriter As StreamWriter = Nothing

    sInhalt = String.Empty
    Try
      For lIndex As Integer = 0 To colBKsWW.Count - 1
        sValue = colBKsWW.ElementAt(lIndex).Value
        ' True only if at least one character follows the last tab.
        If Len(sValue) > InStrRev(sValue, vbTab) Then
          sValue = Replace(sValue, vbTab & vbTab, "|")
          sInhalt = sInhalt & sValue & vbCr
        End If
      Next lIndex
      sFileName = galvolin.common.ramain.RARuntime.Instance.RAAddBackSlash(galvolin.common.ramain.RARuntime.Instance.RAPlatz.sPoolPath) & "BENUTZER\WWBK.DSC"

      myFileStream = New FileStream(sFileName, FileMode.Create, FileAccess.Write)
      ' Written with the fixed code page 28591, the same one GetStreamReader falls back to when
      ' reading.
      myStreamWriter = New StreamWriter(myFileStream, Text.Encoding.GetEncoding(28591))
      myStreamWriter.WriteLine(sInhalt)
      bResult = True
    Catch ex As Exception

      If oXPTrace.RADebugFlag(galvolin.common.contracts.XPtraceSysDebug.rllMonitorError) Then
        oXPTrace.Monitor("clsBKsWW.SchreibBeschreib", "FileAccess", ex.Message)
      End If
    End Try
    ' Disposal happens after the Try, so the file is released on both success and failure.
    If myStreamWriter IsNot Nothing Then
      myStreamWriter.Close()
      myStreamWriter.Dispose()
    End If
    If myFileStream IsNot Nothing Then
      myFileStream.Close()
      myFileStream.Dispose()
    End If
    SchreibeBeschreibungen = bResult
  End Function

  ''' <summary>
  ''' Joins the classic presets as "|5:3|7:1". An empty list writes "|1:-1", so the key is never
  ''' blank, and the reader skips "-1" schemas. msIniPath is filled by the INI readers, which
  ''' LeseEin reaches through LeseDruckschemaVoreinstellung.
  ''' </summary>
  Private Sub SchreibeDruckSchPre()
    Dim sDruckSchemata As String = String.Empty

    Try
      If colBKsSchema.Count > 0 Then
        For Each category As ComboFeldEintrag In colBKsSchema
          sDruckSchemata = sDruckSchemata & "|" & category.Anzeige
        Next
      Else
        ' werd brauchen einen Wert
        sDruckSchemata = "|1:-1"
      End If


      Helper.SetIniEntryFromFile("Abschrift", "DruckschemaBKs", sDruckSchemata, msIniPath)
    Catch ex As Exception
      Call GenerateError("SchreibeDruckSchPre")
    End Try
  End Sub


  ''' <summary>
  ''' Fills the shared state from the pool folders and falls back to DAT when the pool holds no BK
  ''' files. It returns the number of colBKsWW entries, and 0 when no file was found.
  ''' </summary>
  Public Function LeseEin(Optional bMitAufräumen As Boolean = True) As Integer
    Dim iAnzahl As Integer
    Dim iAnzBeschr As Integer
    Dim iStandard As Integer

    ' Starts over with only the placeholder slot, so repeated calls do not pile up numbers.
    ReDim DateiArray(0)
    'LADE ERST DIE BESCHREIBUNGEN
    iStandard = LeseBeschreibungen(Path.Combine(Helper.GetPoolPathReadOnly("BENUTZER"), "WWBK.DSC"))
    ' und dann den ganzen Rest
    ' zunächst der Pool-Eintrag
    iAnzahl = LoadBriefKopfNr(Path.Combine(Helper.GetPoolPathReadOnly("STANDARD"), "BK*.RTF"))
    msStandardPfad = Helper.GetPoolPathReadOnly("standard")

    ' Drops pool descriptions whose number is not among the pool files in DateiArray.
    Call CheckBeschreibungen()

    ' nur wenn im Pool keine gefunden werden, dann suche System/DAT
    If iAnzahl = 0 Then
      ' LeseBeschreibungen returns the number of characters read, not lines, so these sums are
      ' zero only when no description text was read at all. In the fallback, new descriptions are
      ' merged into the existing dictionary.
      iAnzBeschr = LeseBeschreibungen(Path.Combine(Helper.GetDatPathReadOnly("BENUTZER"), "WWBK.DSC"), False)
      iAnzahl = LoadBriefKopfNr(Path.Combine(Helper.GetDatPathReadOnly("STANDARD"), "BK*.RTF"), False)
      If iAnzahl > 0 Then
        msStandardPfad = Helper.GetDatPathReadOnly("standard")
      End If
      ' Bemerkungen considern
      iAnzBeschr = iAnzBeschr + iStandard
    Else
      iAnzBeschr = iStandard
    End If
    ' gar keine Bemerkungen vorhanden!
    If iAnzBeschr = 0 Then
      ' zähle 1-> Kanzlei
      colBeschreibung.Add("1", "BKKanzlei")
    End If

    ' The default True clears the descriptions after colBKsWW is built. Later
    ' GibEinzelneBeschreibung calls then return only the number-1 default.
    If bMitAufräumen Then
      If colBeschreibung IsNot Nothing Then
        colBeschreibung.Clear()
      End If
    End If

    ' Presets are read only when files exist and MitDruckschema was set beforehand.
    If ((iAnzahl > 0) And mbMitDruckSchema) Then
      mlSchemasZugeordnetAnz = LeseDruckschemaVoreinstellung()
    End If
    LeseEin = iAnzahl
  End Function

  ' Hilfsroutine
  ' sucht eine Value in DateiArray
  Private iMatchValue As Integer
  ''' <summary>
  ''' Removes every description whose number is not in DateiArray. It walks backwards and sets the
  ''' shared iMatchValue before each FindIndex, because MatchMe compares against that field.
  ''' </summary>
  Public Sub CheckBeschreibungen()
    Dim strKey As String
    For iZaehler As Integer = colBeschreibung.Count - 1 To 0 Step -1
      ' hole den Schlüssel
      strKey = colBeschreibung.Keys.ElementAtOrDefault(iZaehler)
      ' iMatchValue wird von MatchMe gesetzt
      iMatchValue = CInt(Val(strKey))
      ' prüfe auf Existenz der Schlüssel in DateiArray
      If Array.FindIndex(DateiArray, AddressOf MatchMe) < 0 Then
        ' nicht gefunden -> Kill
        colBeschreibung.Remove(strKey)
      End If
    Next iZaehler
  End Sub

  ' füllt den Wert msIniPath, falls noch nicht gesetzt
  Private Function GetRawordIni() As String
    ' Cached after the first call. The path includes the current user's number, so each user has a
    ' separate RAWORD.INI.
    If Len(msIniPath) = 0 Then
      msIniPath = galvolin.common.ramain.RARuntime.Instance.RAAddBackSlash(galvolin.common.ramain.RARuntime.Instance.RAPlatz.sPoolPath) & "BENUTZER\" & galvolin.common.ramain.RARuntime.Instance.RABenutzer.lNummer & "\RAWORD.INI"
    End If
    Return msIniPath
  End Function
  Private Function LiesDruckschemaVoreinstellungWert() As String
    ' A missing key gives "-1".
    Return galvolin.common.ramain.RARuntime.Instance.RAGetProfile("Abschrift", "DruckschemaBKs", "-1", GetRawordIni())
  End Function
  Private Function LiesDruckschemaVoreinstellungWertVBNet() As String
    ' Builds the same path as GetRawordIni. A missing key gives an empty string, which
    ' LeseDruckschemaVoreinstellung treats as no name-based presets.
    If Len(msIniPath) = 0 Then
      msIniPath = galvolin.common.ramain.RARuntime.Instance.RAAddBackSlash(galvolin.common.ramain.RARuntime.Instance.RAPlatz.sPoolPath) & "BENUTZER\" & galvolin.common.ramain.RARuntime.Instance.RABenutzer.lNummer & "\RAWORD.INI"
    End If
    Return galvolin.common.ramain.RARuntime.Instance.RAGetProfile("Abschrift", DRUCKSCHEMA_PROPERTY_NAME_VBNET, "", msIniPath)
  End Function

  ' Neue Funktion um aus dem Dateinamen eine Variable zu machen
  ' die Function kann in der Zukunft noch optimiert werden so das auch nicht Numerische Zeichen
  ' vor dem Eigentlichen Dateinamen stehen können.
  Public Function ExtractNumberFromFileName(strFileName As String) As Integer
    ' Strips non-digit characters from both ends, then converts the rest. "BK12.RTF" becomes
    ' "12.RTF", then "12", then 12. "BK1A2.RTF" leaves "1A2", which is not numeric, so the method
    ' shows a message and returns 0.
    Dim myResult As Integer = 0
    Dim strToParse As String = strFileName
    Try
      If oXPTrace.RADebugFlag(galvolin.common.contracts.XPtraceSysDebug.rllMonitorMethod) Then
        oXPTrace.Monitor("ExtractNrFromFileName", strFileName)
      End If

      ' cut leading chars
      While (strToParse.Length > 0) AndAlso Not IsNumeric(strToParse.Substring(0, 1))
        strToParse = strToParse.Substring(1, strToParse.Length - 1)
      End While

      If strToParse.Length > 0 Then
        While (strToParse.Length > 0) AndAlso (Not IsNumeric(strToParse.Substring(strToParse.Length - 1, 1)))
          strToParse = strToParse.Substring(0, strToParse.Length - 1)
        End While
      End If

      If IsNumeric(strToParse) Then
        myResult = CInt(strToParse)
      Else
        Helper.ZeigeRAMsgBox("ExtractNumberFromFile: Dateiname <" & strFileName & "> konnte keine Briefkopfnummer entnommen werden!", True, "Schnittstelle MS Word")
      End If
    Catch ex As Exception
      If oXPTrace.RADebugFlag(galvolin.common.contracts.XPtraceSysDebug.rllMonitorError) Then
        oXPTrace.Monitor("ExtractNrFromFilename", "Fehler", ex.Message, ex.StackTrace)
      End If
    End Try
    If oXPTrace.RADebugFlag(galvolin.common.contracts.XPtraceSysDebug.rllMonitorRetVal) Then

      oXPTrace.Monitor("ExtractNrFromFilename", "Ergebnis: " + myResult.ToString)
    End If
    Return myResult
  End Function

  ' der Stream muss _explizit_ geschlossen und disposed werden
  ' da er nur einen Pointer auf die Datei beinhaltet
  Private Function GetStreamReader(oFS As FileStream) As StreamReader
    ' Reads the stream once with byte-order-mark detection. If the text holds no German umlaut or
    ' ß, it reads again with code page 28591 and rewinds to 0 before returning. The first reader
    ' is left undisposed because disposing a StreamReader also closes oFS.
    Dim myStreamRead As StreamReader = Nothing


    Try
      Dim myTempStream As New StreamReader(oFS, True)

      oFS.Position = 0
      Dim strTest As String = myTempStream.ReadToEnd
      If Not (strTest.Contains("ä") Or strTest.Contains("ö") Or strTest.Contains("ü") _
          Or strTest.Contains("Ä") Or strTest.Contains("Ö") Or strTest.Contains("Ü") Or strTest.Contains("ß")) Then
        ' falls dem nicht so ist und kein Osterweiterungszeichen
        ' gefunden wurde, so ist UTF8 uninteressant
        myTempStream = New StreamReader(oFS, Text.Encoding.GetEncoding(28591))
      End If
      myTempStream.BaseStream.Position = 0
      myStreamRead = myTempStream
    Catch ex As Exception
      If oXPTrace.RADebugFlag(galvolin.common.contracts.XPtraceSysDebug.rllMonitorError) Then
        oXPTrace.Monitor("GetStreamReader", "Fehler", ex.Message)
      End If
    End Try
    Return myStreamRead
  End Function

  ''' <summary>
  ''' Loads lines of the form "n|text" with n below 1000 into colBeschreibung. The key is the number
  ''' text, and the value keeps the whole "n|text". The loop skips the last piece after the final
  ''' CR, which is the trailing line end in files written by SchreibeBeschreibungen. The result is
  ''' the character count read, or 0.
  ''' </summary>
  Private Function LeseBeschreibungen(sPath As String, Optional bInitDictionary As Boolean = True) As Integer
    ' declare vars
    Dim strIndex As String
    Dim lIndex As Integer
    Dim iPos As Integer
    Dim vsTemp() As String
    Dim vsInhalt As String
    Dim myFileStream As FileStream = Nothing
    Dim myStreamReader As StreamReader = Nothing
    Dim iReturn As Integer = 0

    ' read vars
    Try
      ' clear old dictionary
      If bInitDictionary Then
        colBeschreibung = New Dictionary(Of String, String)
      End If

      If galvolin.common.ramain.RARuntime.Instance.RAFileExist(sPath) Then
        myFileStream = New FileStream(sPath, FileMode.Open, FileAccess.Read)
        myStreamReader = GetStreamReader(myFileStream)
        ' read content of file
        vsInhalt = myStreamReader.ReadToEnd
        Dim iLeseVolumen As Integer = vsInhalt.Length
        myStreamReader.Close()
        myFileStream.Close()
        ' create split column
        vsTemp = Split(vsInhalt, vbCr)
        ' go
        For lIndex = 0 To UBound(vsTemp) - 1
          iPos = InStr(vsTemp(lIndex), "|")
          If iPos Then
            strIndex = Left(vsTemp(lIndex), iPos - 1)
            If IsNumeric(strIndex) Then
              ' The first line for a number wins. Keys are the number text as it stands in the
              ' file, so "05" and "5" are kept apart.
              If (Val(strIndex) < 1000) AndAlso (Not colBeschreibung.ContainsKey(Format(strIndex))) Then
                ' Beschreibung einlesen
                colBeschreibung.Add(Format(strIndex), strIndex & "|" & Mid(vsTemp(lIndex), iPos + 1))
              End If
            End If
          End If
        Next
        iReturn = iLeseVolumen
      End If
    Catch ex As Exception
      If oXPTrace.RADebugFlag(galvolin.common.contracts.XPtraceSysDebug.rllMonitorError) Then
        oXPTrace.Monitor("LeseBeschreibungen", "Fehler", ex.Message)
      End If
    End Try
    If myStreamReader IsNot Nothing Then
      myStreamReader.Dispose()
    End If
    If myFileStream IsNot Nothing Then
      myFileStream.Dispose()
    End If

    LeseBeschreibungen = iReturn
  End Function

  ''' <summary>
  ''' Walks Dir results for the pattern and appends each valid number to iArray. It returns the new
  ''' upper bound, which equals the count of numbers when the array held only slot 0. For
  ''' "BK12.RTF", the dot is at 5 and Mid(3, 2) gives "12". "BK012.RTF" fails because CStr(12) is
  ''' not "012". Dir() continues the enumeration begun by Dir(sPfad), so no other Dir call may run
  ''' in between.
  ''' </summary>
  Private Function ReadBKFiles(sPfad As String, ByRef iArray As Integer(), Optional bCheck As Boolean = False) As Integer
    Dim sFile As String
    Dim sNumber As String
    Dim iPoint As Integer
    Dim iBKNum As Integer
    Dim bIncOk As Boolean = False
    Dim iSAufstImp As Integer
    Dim uBoundArray As Integer

    iSAufstImp = 3
    uBoundArray = iArray.Length - 1
    If oXPTrace.RADebugFlag Then
      oXPTrace.Monitor("ReadBKFiles", "sPfad", sPfad)
    End If
    ' go
    sFile = UCase(Dir(sPfad))
    Do While Len(sFile)
      If Len(sFile) > 6 Then
        iPoint = InStrRev(sFile, ".")
        ' The dot must come after the first number position, so at least one character lies
        ' between it and the two-character prefix.
        If iPoint > iSAufstImp Then
          sNumber = Mid(sFile, iSAufstImp, iPoint - iSAufstImp)
          If IsNumeric(sNumber) Then
            iBKNum = CInt(Val(sNumber))
            ' prüfe auf minimale Größe und maximale Größe der Briefkopfnummern
            If (iBKNum > 0) And (iBKNum < 1000) Then
              ' die Zahl muss genau der Zeichenfolge im Dateinamen entsprechen
              If CStr(iBKNum) = sNumber Then
                ' die Dateiendung muss drei Zeichen lang sein
                If Len(sFile) - iPoint = 3 Then
                  If bCheck Then
                    iMatchValue = iBKNum
                    ' With bCheck, a number already in the array is skipped, through the shared
                    ' iMatchValue and MatchMe.
                    bIncOk = Array.FindIndex(iArray, AddressOf MatchMe) < 0
                  Else
                    bIncOk = True
                  End If
                  ' nur aufnehmen, wenn noch nicht im DateiArray enthalten
                  If bIncOk Then
                    uBoundArray += 1
                    ReDim Preserve iArray(uBoundArray)
                    iArray(uBoundArray) = iBKNum
                  End If
                End If
              End If
            End If
          End If
        End If
      End If
      sFile = UCase(Dir())
    Loop
    ReadBKFiles = uBoundArray
  End Function

  ' kann mit der Anonymous-Methods erschlagen werden
  Private Function MatchMe(iValue As Integer) As Boolean
    ' Compares against iMatchValue, which each caller must set just before Array.FindIndex.
    MatchMe = iValue = iMatchValue
  End Function

  ''' <summary>
  ''' Reads the file numbers into DateiArray, sorts slots 1 to myl, and builds a new colBKsWW with
  ''' their descriptions. It returns the entry count. When no file is found it returns 0 and leaves
  ''' colBKsWW as it was.
  ''' </summary>
  Private Function LoadBriefKopfNr(sPfad As String, Optional bCheck As Boolean = True) As Integer
    Dim myl As Integer
    Dim iZaehler As Integer = 0
    Dim iInnerZaehler As Integer
    Dim iTempVariable As Integer
    Dim strBeschreib As String
    Try
      myl = ReadBKFiles(sPfad, DateiArray, bCheck)

      ' Sortierung
      For iZaehler = 1 To myl - 1
        For iInnerZaehler = 1 To myl - iZaehler
          ' Each pass moves the smallest remaining value into slot iZaehler. With slots 1 to 3
          ' holding 7, 3, 5, the first pass gives 3, 7, 5 and the second gives 3, 5, 7.
          If DateiArray(iZaehler) > DateiArray(iInnerZaehler + iZaehler) Then
            iTempVariable = DateiArray(iZaehler)
            DateiArray(iZaehler) = DateiArray(iInnerZaehler + iZaehler)
            DateiArray(iInnerZaehler + iZaehler) = iTempVariable
          End If
        Next iInnerZaehler
      Next iZaehler

      If myl <> 0 Then
        colBKsWW = New Dictionary(Of String, String)
        For iZaehler = 1 To myl
          strBeschreib = GibEinzelneBeschreibung(DateiArray(iZaehler))
          Try
            ' oberer Wert muss String sein !!!!!
            If Not colBKsWW.ContainsKey(Format(DateiArray(iZaehler))) Then
              colBKsWW.Add(CStr(DateiArray(iZaehler)), CStr(DateiArray(iZaehler)) & vbTab & vbTab & strBeschreib)
            Else
              ' Only pool reads (bCheck True) warn about a duplicate number, and the fallback read
              ' adds duplicates silently.
              If bCheck Then
                MsgBox("Ein Briefkopf BK" & CStr(DateiArray(iZaehler)) & " ist mehrfach vorhanden!" & vbCr & "Bitte prüfen Sie das Verzeichnis STANDARD.", MsgBoxStyle.OkOnly, "Briefköpfe einlesen")
              End If
            End If
          Catch ex As Exception
            If oXPTrace.RADebugFlag(galvolin.common.contracts.XPtraceSysDebug.rllMonitorError) Then
              oXPTrace.Monitor("clsBKsWW.LoadBkNr", "Fehler", ex.Message)
            End If
          End Try
        Next iZaehler
        LoadBriefKopfNr = colBKsWW.Count
      End If

    Catch ex As Exception
      If oXPTrace.RADebugFlag(galvolin.common.contracts.XPtraceSysDebug.rllMonitorError) Then
        oXPTrace.Monitor("clsBKsWW.LoadBkNr", "Fehler", ex.Message)
      End If
      GenerateError("LoadBKNr")
    End Try
  End Function

  ''' <summary>
  ''' Returns the text after the first "|" of the stored "n|text". If the key is missing or the
  ''' dictionary is Nothing, it returns "BKKanzlei" for number 1 and an empty string otherwise. On
  ''' Error Resume Next turns a missing key into the Err check below.
  ''' </summary>
  Public Function GibEinzelneBeschreibung(ByVal vlIndex As Integer) As String
    Dim vsTemp As String

    GibEinzelneBeschreibung = String.Empty
    On Error Resume Next
    If colBeschreibung IsNot Nothing Then
      vsTemp = colBeschreibung(Format(vlIndex))
      If Err.Number Then
        Err.Clear()
        ' oberer Wert muss String sein 
        ' hier zählt die Kanzlei als Nr 1
        If vlIndex = 1 Then
          GibEinzelneBeschreibung = "BKKanzlei"
        End If
      Else
        vsTemp = Mid(vsTemp, InStr(vsTemp, "|") + 1)
        GibEinzelneBeschreibung = vsTemp
      End If
    Else
      ' hier zählt die Kanzlei als Nr 1
      If vlIndex = 1 Then
        GibEinzelneBeschreibung = "BKKanzlei"
      End If
    End If
  End Function


  ' liest aus RAWORD.INI die Werte aus
  Private Function LeseDruckschemaVoreinstellung() As Integer
    ' Reads both INI keys. Name-based entries "5:Name" go to colBKsSchemaMitString unless the name
    ' is "<kein>". Classic entries "5:3" go to colBKsSchema unless the schema is "-1". When the
    ' name key is empty and HasDruckSchema supplied a combo, each classic index is also turned
    ' into a name entry such as "5:" plus the combo item at index 3. The result is the classic
    ' entry count.
    Dim lStringCount As Integer = 0
    Dim sTemp As String
    Dim sSchemaGesamt As String
    Dim sAktDSchema() As String
    Dim sAktBKDSchemaString() As String
    Dim iStelle As Integer
    Dim lStop As Integer
    Dim iLfd As Integer
    Dim lWert As Integer
    Dim bParaOk As Boolean


    Try

      sSchemaGesamt = LiesDruckschemaVoreinstellungWertVBNet()
      colBKsSchemaMitString = New List(Of ComboFeldEintrag)
      ' erst
      If Len(sSchemaGesamt) Then
        'String zerlegen
        ' 12345:12|23456:14
        ' for 1st check VBNet Version, then the Classical one
        sAktBKDSchemaString = Split(sSchemaGesamt, "|")
        ' Split of "|5:A" yields an empty first piece, which has no colon and is skipped.
        For iLfd = 0 To UBound(sAktBKDSchemaString)
          ' Gefunden wenn iStelle > 0
          iStelle = InStr(sAktBKDSchemaString(iLfd), ":")
          If iStelle Then
            ' schneide nach links soviel ab wie der Doppelpunkt positioniert ist
            ' und den Doppelpunkt filtern wir vorm Cast-Versuch
            If Not Mid(sAktBKDSchemaString(iLfd), iStelle + 1).Equals("<kein>") Then
              ' The number part is converted with CInt. A non-numeric number ends the whole read
              ' through GenerateError, and the method returns 0.
              colBKsSchemaMitString.Add(New ComboFeldEintrag(sAktBKDSchemaString(iLfd), CInt(Left(sAktBKDSchemaString(iLfd), iStelle - 1))))
            End If
          End If
        Next iLfd

        bParaOk = False
      Else
        bParaOk = True
      End If

      sTemp = LiesDruckschemaVoreinstellungWert()
      colBKsSchema = New List(Of ComboFeldEintrag)

      ' dann Classic
      If Len(sTemp) Then
        'String zerlegen
        ' 12345:12|23456:14
        sAktDSchema = Split(sTemp, "|")
        lStop = UBound(sAktDSchema)
        For iLfd = 0 To lStop
          ' Gefunden wenn iStelle > 0
          iStelle = InStr(sAktDSchema(iLfd), ":")
          If iStelle Then
            ' schneide nach links soviel ab wie der Doppelpunkt positioniert ist
            ' und den Doppelpunkt filtern wir vorm Cast-Versuch
            If Not Mid(sAktDSchema(iLfd), iStelle + 1).Equals("-1") Then
              colBKsSchema.Add(New ComboFeldEintrag(sAktDSchema(iLfd), CInt(Left(sAktDSchema(iLfd), iStelle - 1))))
              ' wenn bParaOk gesetzt ist, die String-VBNet Version greift nur
              ' noch die BK-Nummer auf
              If bParaOk And bHasDruckSchema Then
                lWert = CInt(Mid(sAktDSchema(iLfd), iStelle + 1))
                Dim sTemp2 As String
                ' The classic schema number is used directly as an index into the combo items, so
                ' it must be below their count.
                sTemp2 = Left$(sAktDSchema(iLfd), iStelle - 1) & ":" & colDruckSchema(lWert).ToString
                colBKsSchemaMitString.Add(New ComboFeldEintrag(sTemp2, CInt(Left(sAktDSchema(iLfd), iStelle - 1))))

              End If
            End If
          End If
        Next iLfd
        lStringCount = colBKsSchema.Count
      End If

    Catch ex As Exception

      GenerateError("LeseDruckschemaVoreinstellung")
    End Try
    LeseDruckschemaVoreinstellung = lStringCount
  End Function

  ''' <summary>
  ''' Saves descriptions and classic presets if they changed, then clears all collections and
  ''' releases the trace. Name-based presets in colBKsSchemaMitString are cleared without being
  ''' written.
  ''' </summary>
  Protected Overridable Sub Dispose(disposing As Boolean)
    If Not disposedValue Then
      If mbSpeichernNoetig Then
        SchreibeBeschreibungen()
      End If
      If mbSpeichernNoetigDrSch Then
        SchreibeDruckSchPre()
      End If

      ReDim DateiArray(0)
      If colBeschreibung IsNot Nothing Then
        colBeschreibung.Clear()
      End If
      If colBKsSchema IsNot Nothing Then
        colBKsSchema.Clear()
      End If
      If colBKsSchemaMitString IsNot Nothing Then
        colBKsSchemaMitString.Clear()
      End If
      If colBKsWW IsNot Nothing Then
        colBKsWW.Clear()
      End If
      If oXPTrace IsNot Nothing Then
        If oXPTrace.RADebugFlag((galvolin.common.contracts.XPtraceSysDebug.rllMonitorRetVal)) Then
          oXPTrace.Monitor(sOwnClass & IIf(disposing, ".Dispose", ".Finalize").ToString, sAufrufInstanz)
        End If
        oXPTrace.Dispose()
        oXPTrace = Nothing
      End If
    End If
    disposedValue = True
  End Sub


  ''' <summary>
  ''' Callers must call Dispose, since that is the only place edits are written back to WWBK.DSC and
  ''' RAWORD.INI.
  ''' </summary>
  Public Sub Dispose() Implements IDisposable.Dispose
    ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub
End Class
