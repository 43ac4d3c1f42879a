' Reads and writes the booking ledger of one file for a clsAktoList parent. The source is either
' per-file XML (AKTNEU mode) or a legacy text file in which each booking is three lines: a '#'
' header holding number, type and date; an amount line holding the booking key and optional a/g/f
' parts; and a line holding account, text, tax rate and marker fields. Fill clears the parent and
' parses matching triples through ParseRow_1, ParseRow_2 and ParseRow_3, which classify amounts
' via BetragsAufteilung and derive offsets via Kontenabgleich. It then reorders archive rows and
' attaches invoice numbers from the Zeit index that Save appends to. Balance-dependent keys query
' the parent's GetSalden while the list is still being filled, so results depend on what was added
' before. ReadAktoFile keeps a hash of the last content read, which SaveChanges checks before
' writing; GetBebuchteAkten, KonvertierungNachXML and CheckDataSource scan whole folders to list,
' convert or check files.
Option Explicit On

Imports galvolin.common.ramain
Imports System.Xml.Serialization
Imports System.Text.RegularExpressions

Namespace Aktenkonto

  ''' <summary>
  ''' Holds no bookings of its own: every read result goes into _parent, and ListItems, Dispose and
  ''' the serializers all work on that one parent list, so a caller sees Fill's output through the
  ''' clsAktoList it passed in.
  ''' </summary>
  Friend Class clsAktoListFile
    Implements IAktoList
    Implements IDisposable

    ''' <summary>
    ''' ReadingFile is raised once per ledger file and Ready with the final count in
    ''' GetBebuchteAkten, AddingAkte from the background workers in GetAktenFromFile, and Testing
    ''' once per file in CheckDataSource. AddingAkte therefore reaches its handlers on a worker
    ''' thread.
    ''' </summary>
    Private Event ReadingFile As IAktoList.ReadingFileEventHandler Implements IAktoList.ReadingFile
    Private Event AddingAkte As IAktoList.AddingAkteEventHandler Implements IAktoList.AddingAkte
    Private Event Ready As IAktoList.ReadyEventHandler Implements IAktoList.Ready
    Private Event Testing As IAktoList.TestingEventHandler Implements IAktoList.Testing

    Private _lstAktenClasses As List(Of stm.clsAkte) ' Lookup-List for akte-classes because this is a performance issue and the classes could access the database inefficiently

    ''' <summary>
    ''' Matched against the second dash-separated field of entries in the Zeit\Axx index. Save
    ''' writes the same two values as numeric literals, choosing the first for booking key 70, so
    ''' both places must change together.
    ''' </summary>
    Private Const AUSLAGENTYP = "262144"
    Private Const HONORARTYP = "16777216"

    ''' <summary>
    ''' True while GetBebuchteAkten scans; setting bWorking to False from a handler during its
    ''' DoEvents calls makes the legacy scan cancel its workers and leave the loop.
    ''' </summary>
    Private _bWorking As Boolean = False
    Private _bKeinAktenkontoJournal As Boolean = True
    ''' <summary>
    ''' Reset at the start of each Fill. ParseRow_1 sets it on the first booking dated after the
    ''' boundary literal and then uses it to move earlier-dated bookings parsed afterwards.
    ''' </summary>
    Private _hasEuro As Boolean = False
    ''' <summary>
    ''' Target list for every parsed item; it also supplies the filter, the view flags and the
    ''' GetSalden balances used during parsing.
    ''' </summary>
    Private _parent As clsAktoList

    ''' <summary>
    ''' One-entry cache of a legacy file's lines keyed by its path, used only by Fill's RADat(283)
    ''' branch. Content is reused for as long as the same path is requested, so changes on disk are
    ''' not seen until a different file has been read in between.
    ''' </summary>
    Private _kvpCache As KeyValuePair(Of String, String())
    ''' <summary>
    ''' Nothing until IsCalledFromGNotKG has read the entry assembly's name; it stays Nothing when
    ''' no entry assembly is available.
    ''' </summary>
    Private _isCalledFromGNotKG As Boolean? = Nothing

    ''' <summary>
    ''' Hash and length of the content last returned by ReadAktoFile, whichever file that was;
    ''' _prevContentHasChanged records whether the newest read no longer starts with that earlier
    ''' content.
    ''' </summary>
    Private _prevContentHash As Integer = 0
    Private _prevContentLength As Integer = 0
    Private _prevContentHasChanged As Boolean = False

    ''' <summary>
    ''' Collects AktenNr objects from all scans while GetBebuchteAkten runs and is Nothing
    ''' otherwise, so RunWorkerCompletedHandler may only fire during that method.
    ''' </summary>
    Private _lstAkten As List(Of AktenNr) = Nothing

#Region "Constructor"

    ''' <summary>
    ''' A Nothing parent is replaced by a fresh clsAktoList so that every later member can
    ''' dereference _parent without a check.
    ''' </summary>
    Public Sub New(parent As clsAktoList)
      If parent Is Nothing Then
        _parent = New clsAktoList
      Else
        _parent = parent
      End If

    End Sub

    Public Sub New(parent As clsAktoList, alternativerDatenPath As String)
      If parent Is Nothing Then
        _parent = New clsAktoList
      Else
        _parent = parent
      End If
      ' Consulted by sAktPath only outside AKTNEU mode; an empty string keeps the pool path.
      m_alternativerDatenPath = alternativerDatenPath

    End Sub

#End Region

#Region "Declaration"

    ''' <summary>
    ''' Shared lookup object. ParseRow_1 locks on it because that method may run on several
    ''' BackgroundWorker threads at once during GetBebuchteAkten.
    ''' </summary>
    Private _Aktenroutinen As New stm.clsAktenroutinen

    Const AKBUINI = "RAAKBUCH.INI"

    Private ReadOnly Property RAMain As RARuntime
      Get
        Return RARuntime.Instance
      End Get
    End Property

    ''' <summary>
    ''' One-entry cache that maps the last file number looked up in ParseRow_1 to its replacement,
    ''' so consecutive bookings of the same file skip getakte_net.
    ''' </summary>
    Private _pairUA As KeyValuePair(Of String, String)

    Private m_alternativerDatenPath As String = ""

#End Region

#Region "Methods"

    ''' <summary>
    ''' Rebuilds the parent list for the single file named in Filter.sAktenNr.von. Settings choose
    ''' the read mode: AKTNEU reads the XML file, a RADat(283) token selects the cached search
    ''' through FindMatches, and otherwise the legacy file is scanned line by line. After parsing,
    ''' archive rows are moved, invoice numbers are attached from the Zeit index, and correction
    ''' info may be added. A parse error in one booking is offered as an Abort/Retry/Ignore dialog.
    ''' </summary>
    Private Sub Fill() Implements IAktoList.Fill

      _parent.Clear()
      _hasEuro = False

      ' Read once per Fill; its Sign_ForValuechange string is passed to the constructor of each
      ' parsed item.
      Dim st As New clsAktoSettings
      st.Read_AktoSetting_Display()


      If RARuntime.Instance.RADat(260).Contains("AKTNEU") Then

        Dim sAkt As String = AktenkontoDateinameNeu(_parent.Filter.sAktenNr.von)
        If FileIO.FileSystem.FileExists(sAkt) Then

          ' The XML holds a whole serialized clsAktoList. Its items are reparented to this reader
          ' via Cparent and appended in stored order, with no row parsing or balance calculation.
          Using sm As IO.Stream = New IO.FileStream(sAkt, IO.FileMode.Open)
            Dim xser As New XmlSerializer(_parent.GetType)
            Try
              Dim objNew As clsAktoList = xser.Deserialize(sm)
              For Each item As clsAktoListItem In objNew
                item.Cparent = Me
                _parent.Add(item)
              Next
            Catch ex As Exception
              MsgBox(ex.Message)
            End Try
          End Using

        End If

      Else
        ' Altes Format
        If RARuntime.Instance.RADat(283).Contains("22826") Then
          'Aktenkontobuchungen sind im o.a. RADat gesperrt!(Erst testen, dann live stellen!)
          'Aktenkonten werden Aktenweise aus einer Datei eingelesen.Dai gibt es einen Kachemechanismus f. eingelesene Dateien

          Dim AktenKontoFileName As String

          AktenKontoFileName = AktenkontoDateiName(_parent.Filter.sAktenNr.von)
          Dim akto As String()


          ' A cache hit returns the stored lines without calling ReadAktoFile, so the
          ' change-detection fields keep describing the previous disk read.
          If AktenKontoFileName = _kvpCache.Key Then
            ' file is already in cache
            akto = _kvpCache.Value
          Else
            ' read from disk to cache
            akto = ReadAktoFile(AktenKontoFileName)
            _kvpCache = New KeyValuePair(Of String, String())(AktenKontoFileName, akto)
          End If

          Dim hasEinnahmeNACHSaldendatum As Boolean = False
          Dim sAkte As String = "0/00"
          Dim bNotKost As Boolean = IsCalledFromGNotKG()

          ' Only the indexes of lines with the exact header shape for this file are visited,
          ' rather than every line of the file.
          Dim iMatchedRows = FindMatches(akto, _parent.Filter.sAktenNr.von)

          For Each i As Integer In iMatchedRows

            ' Each matched index is a header line. The amount line and the text line are assumed
            ' to follow at i+1 and i+2, and the leading '#' is removed before parsing.
            Dim row1 As String = akto(i + 0).Trim.Substring(1) ' Without #
            Dim row2 As String = akto(i + 1).Trim
            Dim row3 As String = akto(i + 2).Trim

            Try
              ' Also computes sAkte from the header and the file name; bookings of other files
              ' that share the same ledger file are skipped here.
              If CheckAktenFilter(row1, AktenKontoFileName, sAkte) Then

                Dim Item As New clsAktoListItem(Me, st.Sign_ForValuechange.Trim())
                Item.UseOriginalInvoiceNumber = bNotKost
                Item.sSource = AktenKontoFileName

                ParseRow_1(row1, Item)
                ParseRow_2(row2, Item)
                ParseRow_3(row3, Item)

                ' ####################################################################################################
                '* Wenn es Einnahmen NACH dem letzten Saldendatum gibt, dann Saldo erzeugen und zunächst einmal vorher
                '* geordnet alle Ausgaben auflisten. Später, wenn die Einnahme gefunden wird, stellt sich dann die
                '* ordnungsgemäße Reihenfolge ein!

                If _parent.Filter.dtDatum.von > Date.MinValue And Not hasEinnahmeNACHSaldendatum Then
                  ' With a from-date set, bookings before it are kept but hidden until the first
                  ' booking on or after it. That booking triggers a Saldo item dated the day
                  ' before, and the flag then lets all later bookings through unchanged.
                  If Item.dtDatum < _parent.Filter.dtDatum.von Then
                    Item.bHidden = True
                  Else
                    ' The Saldo item is inserted only when something has already been added, that
                    ' is, when at least one earlier booking was hidden; a list that starts on or
                    ' after the from-date gets none.
                    If _parent.Count > 0 Then _parent.Add(_parent.CreateSaldenItem(_parent.Filter.dtDatum.von.AddDays(-1), "Endsalden Vorjahre", Nothing))
                    hasEinnahmeNACHSaldendatum = True
                  End If
                End If
                ' ####################################################################################################

                Item.Position = i
                ' Position records the header's line index in the file; SaveChanges uses it to
                ' address this booking's three lines when writing edits back.
                _parent.Add(Item)

                ' eType is a flag set, so the test masks out the Kontenabgleich bit rather than
                ' comparing for equality.
                If (Item.eType And clsAktoListItem.eAktoItemType.Kontenabgleich) = clsAktoListItem.eAktoItemType.Kontenabgleich Then
                  'Kontenabgleich gefunden 
                  If RARuntime.Instance.RADat(283).Contains("K") Then

                    ' The booking key is removed from the amount line first so that its letters
                    ' are not taken for a/g/f part markers.
                    SplitValueParts(row2.Replace(Item.sBuchArt, String.Empty), Item) ' Buchungszeile 2 splitten

                    'Auflösung Kontenabgleich in drei Buchungszeilen, falls gewünscht, wird hier nur die Anzeige betroffen
                    If (_parent.View And clsAktoList.eView.aktKtoAbgl) = clsAktoList.eView.aktKtoAbgl And Not Item.sBuchArt.Equals("xx") Then
                      ' With the split view on, each nonzero part becomes its own display clone,
                      ' and only the fee part keeps the tax rate. The item's own columns are then
                      ' reduced to its Betrag in the column that matches its type, so the parts
                      ' are not counted twice.
                      If Item.dAuslagen <> 0 Then Item.AppendKtoAbgl(Item.Clone(), Item.dAuslagen, 0, 0, 0)
                      If Item.dGebuehren <> 0 Then Item.AppendKtoAbgl(Item.Clone(), 0, Item.dGebuehren, 0, Item.fMwSt)
                      If Item.dFremdgeld <> 0 Then Item.AppendKtoAbgl(Item.Clone(), 0, 0, Item.dFremdgeld, 0)

                      Item.dAuslagen = If((Item.eType And clsAktoListItem.eAktoItemType.Auslage) = clsAktoListItem.eAktoItemType.Auslage, Item.dBetrag, 0D)
                      Item.dGebuehren = If((Item.eType And clsAktoListItem.eAktoItemType.Gebuehr) = clsAktoListItem.eAktoItemType.Gebuehr, Item.dBetrag, 0D)
                      Item.dFremdgeld = If((Item.eType And clsAktoListItem.eAktoItemType.Fremdgeld) = clsAktoListItem.eAktoItemType.Fremdgeld, Item.dBetrag, 0D)

                    End If

                  Else

                    ' Without part markers, the parts are derived from the balances at the booking
                    ' date.
                    Kontenabgleich(Item)

                  End If

                End If

              End If

            Catch ex As Exception
              Dim result As DialogResult = MessageBox.Show(ex.Message, _
                                                           "Funktion: Fill", _
                                                           MessageBoxButtons.AbortRetryIgnore, _
                                                           MessageBoxIcon.Stop _
                                                          )
              Select Case result
                Case Windows.Forms.DialogResult.Abort
                  i = akto.Length 'ref _AktoSave(:WEND:)
                Case Windows.Forms.DialogResult.Retry
                  i -= 1
              End Select
            End Try
          Next

        Else
          ' aktenkontobuchungen sind im o.a RADat nicht gesperrt (live)
          ' --->  Aktenkontostand wird aus einer Datei eingelesen, die die gesamten Buchungen aller akten enthält. 
          ' Buchungstypen mit vorangestelltem "Storno" stehen hingegen nicht in der Einleseroutine und müssen bebucht werden, falls die Buchung existiert?
          ' Das Einlesen der gleichen Datei geschieht für jede Akte - kontrolliertes Abbrechen nach erfolgtem Akteneinlesen?

          Dim sAktenNrMitVerzeichnis = AktenkontoDateiName(_parent.Filter.sAktenNr.von)

          Dim akto As String() = Nothing

          ' In this mode the whole legacy file is read on every Fill, with no caching.
          akto = ReadAktoFile(sAktenNrMitVerzeichnis)

          Dim hasEinnahmeNACHSaldendatum As Boolean = False
          Dim sAkte As String = "0/00"
          Dim bNotKost As Boolean = False

          Try
            ' Same entry-assembly test as IsCalledFromGNotKG, but evaluated fresh each time; any
            ' failure leaves bNotKost False.
            If Not (Reflection.Assembly.GetEntryAssembly() Is Nothing) Then
              ' This call does not work, if you call the dll from within a vba-macro
              bNotKost = (IO.Path.GetFileNameWithoutExtension(Reflection.Assembly.GetEntryAssembly().Location).ToLower.Equals("notkost"))
            End If
          Catch
          End Try

          ' A For loop over indexes, so the body can move i: by +2 after a booking and by -1 on
          ' Retry.
          For i As Integer = 0 To akto.Length - 1

            Dim sDummy As String = akto(i).TrimStart

            ' Only header lines start a booking; lines in between that do not begin with '#' are
            ' passed over one at a time.
            If sDummy.StartsWith("#") Then

              ' Buchungszeilen im Akteneinzelkonto sind immer zu dritt gruppiert
              ' Die nachfolgende Zeilen können entfallen, wenn es die letzten beiden Buchungszeilen des Akteneinzelkontos betrifft!
              ' In diesem Fall werden die beiden ersten Buchungszeilen vom nachfolgenden akteneinzelkonto geholt.
              ' Wenn es um ein akteneinzelkonto geht für das aktuell gebucht wird(Anlegen des Akteneinzelkontos durch eine 
              ' Buchung fehlen alle nachfolgende Zeilen der ersten Buchung und müssen später noch nachgetragen werden

              Dim row1 As String = akto(i + 0).Trim.Substring(1) ' Without #
              Dim row2 As String = akto(i + 1).Trim
              Dim row3 As String = akto(i + 2).Trim

              Try
                ' A header that belongs to another file still advances i by two further down, so
                ' its three lines are skipped as a unit.
                If CheckAktenFilter(row1, sAktenNrMitVerzeichnis, sAkte) Then

                  Dim Item As New clsAktoListItem(Me, st.Sign_ForValuechange.Trim())
                  Item.UseOriginalInvoiceNumber = bNotKost
                  Item.sSource = sAktenNrMitVerzeichnis

                  ParseRow_1(row1, Item)
                  ParseRow_2(row2, Item)
                  ParseRow_3(row3, Item)

                  ' ####################################################################################################
                  '* Wenn es Einnahmen NACH dem letzten Saldendatum gibt, dann Saldo erzeugen und zunächst einmal vorher
                  '* geordnet alle Ausgaben auflisten. Später, wenn die Einnahme gefunden wird, stellt sich dann die
                  '* ordnungsgemäße Reihenfolge ein!

                  If _parent.Filter.dtDatum.von > Date.MinValue And Not hasEinnahmeNACHSaldendatum Then
                    If Item.dtDatum < _parent.Filter.dtDatum.von Then
                      Item.bHidden = True
                    Else
                      If _parent.Count > 0 Then _parent.Add(_parent.CreateSaldenItem(_parent.Filter.dtDatum.von.AddDays(-1), "Endsalden Vorjahre", Nothing))
                      hasEinnahmeNACHSaldendatum = True
                    End If
                  End If
                  ' ####################################################################################################

                  If Not (row2 = "080" And Item.Betrag = "") Then
                    ' An amount line that is exactly 080 with an empty Betrag is not listed, but
                    ' the Kontenabgleich check below still runs for it.
                    Item.Position = i
                    _parent.Add(Item)
                  End If

                  If (Item.eType And clsAktoListItem.eAktoItemType.Kontenabgleich) = clsAktoListItem.eAktoItemType.Kontenabgleich Then
                    'Kontenabgleich gefunden
                    If row2.Contains("a") OrElse row2.Contains("g") OrElse row2.Contains("f") Then

                      ' Any of the letters a, g or f means the amount line carries explicit parts,
                      ' and those are used instead of values derived from balances.
                      SplitValueParts(row2.Replace(Item.sBuchArt, String.Empty), Item) ' Buchungszeile 2 splitten
                      Dim kontoabgleich8bereinstimmend As Boolean = False

                      'Auflösung Kontenabgleich in drei Buchungszeilen, falls gewünscht, wird hier nur die Anzeige betroffen
                      If (_parent.View And clsAktoList.eView.aktKtoAbgl) = clsAktoList.eView.aktKtoAbgl And Not Item.sBuchArt.Equals("xx") Then
                        If Item.dAuslagen <> 0 Then Item.AppendKtoAbgl(Item.Clone(), Item.dAuslagen, 0, 0, 0)
                        If Item.dGebuehren <> 0 Then Item.AppendKtoAbgl(Item.Clone(), 0, Item.dGebuehren, 0, Item.fMwSt)
                        ' For key 8m, a minus fee line and a plus fee line of the full Betrag are
                        ' appended, so the displayed fee parts net to zero. The flag then keeps
                        ' dHiddenGebuehren from being set below.
                        If Item.sBuchArt = "8m" Then ' Zeile mit der Minusbuchung der Gebühr einfügen
                          Item.AppendKtoAbgl(Item.Clone(), 0, -Item.dBetrag, 0, Item.fMwSt)
                          Item.AppendKtoAbgl(Item.Clone(), 0, Item.dBetrag, 0, Item.fMwSt)
                          kontoabgleich8bereinstimmend = True
                        End If

                        If Item.dFremdgeld <> 0 Then Item.AppendKtoAbgl(Item.Clone(), 0, 0, Item.dFremdgeld, 0)

                        ' After the split, the main row carries no parts and the split rows carry
                        ' no Betrag, so sums over parts and sums over amounts each count the
                        ' booking once.
                        Item.dAuslagen = 0
                        Item.dGebuehren = 0
                        Item.dFremdgeld = 0
                        For j As Integer = 0 To Item.arrKtoAbgl.Length - 1 ' Die aufgeteilten Zeilen sind korrekt, nur der Kontenabgleich entfällt
                          Item.arrKtoAbgl(j).dBetrag = 0
                        Next
                      End If

                      ' When the 8m split lines were not added, keys 8m and Hm keep the negated
                      ' Betrag as a hidden fee amount instead.
                      If Item.sBuchArt = "8m" OrElse Item.sBuchArt = "Hm" Then
                        If Not kontoabgleich8bereinstimmend Then
                          Item.dHiddenGebuehren = -Item.dBetrag
                        End If
                      End If

                      Item.sText &= " (Kontoabgleich)"

                    Else

                      Kontenabgleich(Item)

                    End If

                  End If

                End If
                ' Together with the loop's own increment, this advances three lines to the next
                ' header. An exception skips this line, so Retry's -1 plus the increment re-reads
                ' the same header.
                i += 2

              Catch ex As Exception
                Dim result As DialogResult = MessageBox.Show(ex.Message, _
                                                             "Funktion: Fill", _
                                                             MessageBoxButtons.AbortRetryIgnore, _
                                                             MessageBoxIcon.Stop _
                                                            )
                Select Case result
                  Case Windows.Forms.DialogResult.Abort
                    ' Setting i past the last index ends the loop at Next.
                    i = akto.Length 'ref _AktoSave(:WEND:)
                  Case Windows.Forms.DialogResult.Retry
                    i -= 1
                End Select
              End Try
            End If

          Next

        End If

        Try
          ' Runs only when the first listed row is a Text row beginning with Archiviert. All such
          ' rows are then collected, and only the one with the latest date is kept, moved to the
          ' end of the list.
          If _parent.ListItems.Count > 0 Then
            If _parent.ListItems.Item(0).eType.Equals(clsAktoListItem.eAktoItemType.Text) AndAlso _parent.ListItems.Item(0).sText.StartsWith("Archiviert") Then ' ----- status: Akte ist abgelegt/archiviert AND die Einstellung "Archivierte Akten bearbeiten" ist inaktiv
              ' 17.11.2011: TFS16502X: die archivierte Zeile wird an das Ende gesetzt und der Text ist NACHHER (d.h. hier) (also die dtDatum) in String. Hier im Code ist dtdatum MinVal!
              ' Darum geht er auch nicht in diesen Block (if _parent.ListItems.Item(0).dtDatum > _parent.Filter.dtDatum.von then) um ihn zu überspringen.
              ' Da dtdatum NACHHER in String ist und wir jetzt hier im Code die dtDatum brauchen für den Vergleich, holen wir sie hier aus dem String.
              ' Es ist quasi derselbe Code wie bereits im Funktionsteil AKBU2FB.
              ' 21.11.2011: Die Lösung passt noch nicht ganz, daher wird hier gleichgezogen mit AKBU2FB.

              Dim lstArchiviert As List(Of clsAktoListItem) = _parent.ListItems.FindAll(Function(c) c.sText.StartsWith("Archiviert"))
              Dim lstRemove As New List(Of clsAktoListItem)
              Dim itemMinDate As New clsAktoListItem
              Dim SearchMinDate As DateTime = Nothing

              For Each searchItem As clsAktoListItem In lstArchiviert
                ' The pattern takes digits, any character, digits, any character and four digits,
                ' so a d.m.yyyy date inside the text is extracted. If TryParse fails, dtDatum gets
                ' DateTime's default value.
                Dim strDate As String = Regex.Match(searchItem.sText, "[0-9]*.[0-9]*.[0-9]{4}").ToString
                lstRemove.Add(searchItem)

                DateTime.TryParse(strDate, searchItem.dtDatum)

                ' SearchMinDate ends up holding the latest parsed date: it takes the first value,
                ' and any later date replaces it.
                If SearchMinDate = Nothing Then
                  SearchMinDate = searchItem.dtDatum
                ElseIf SearchMinDate < searchItem.dtDatum Then
                  SearchMinDate = searchItem.dtDatum
                End If
              Next


              ' Jetzt wissen wir, welche Zeile die ist mit dem aktuellsten Datum.
              ' Nun durchlaufen wir die Liste ein zweites Mal und wedrn die entsprechende Zeile gegen sich selbst vergleichen.
              ' Sobald wir eine passende Zeile gefunden haben, merken wir uns diese im ItemMinDate und brechen die Schleife ab.
              itemMinDate = lstArchiviert.FirstOrDefault(Function(c As clsAktoListItem) c.sText.Contains(SearchMinDate))

              ' All archive rows are removed first, and only the chosen one is re-added, which
              ' places it after all bookings.
              For Each searchItem In lstRemove
                _parent.Remove(searchItem)
              Next

              If itemMinDate IsNot Nothing Then
                _parent.Add(itemMinDate)
              End If

            End If
          End If

        Catch ex As Exception
          ' If the reordering throws, only the first row is moved to the end, and only when a date
          ' can be parsed from its text.
          If _parent.ListItems.Count > 0 Then
            If _parent.ListItems.Item(0).eType.Equals(clsAktoListItem.eAktoItemType.Text) AndAlso _parent.ListItems.Item(0).sText.StartsWith("Archiviert") Then ' ----- status: Akte ist abgelegt/archiviert AND die Einstellung "Archivierte Akten bearbeiten" ist inaktiv

              Dim strDate As String = Regex.Match(_parent.ListItems.Item(0).sText, "[0-9]*.[0-9]*.[0-9]{4}").ToString
              If DateTime.TryParse(strDate, _parent.ListItems.Item(0).dtDatum) Then
                _parent.Add(_parent.ListItems.Item(0))
                _parent.ListItems.RemoveAt(0)
              End If

            End If
          End If
        End Try
      End If

      Try


        ' The Zeit index is split into files by the last two digits of the file number: file 1234
        ' reads Zeit\A34, the same file that Save appends to.
        Dim iAkt As Integer = New AktenNr(_parent.Filter.sAktenNr.von).iNummer Mod 100
        Dim sPath As String = RAMain.RAAddBackSlash(RAMain.RAPlatz.sPoolPath) & "Zeit\A" & iAkt.ToString("00")

        If _parent.Filter.sAktenNr.von.Length > 0 And IO.File.Exists(sPath) Then

          ' Entries are split at CR only, so each one after the first may begin with an LF; the
          ' Trim in the next filter removes it.
          Dim All = IO.File.ReadAllText(sPath).Split(Chr(13))
          ' Only entries whose header starts with this file number followed by a dash are
          ' considered.
          Dim Offen = (From x As String In All Where x.Trim.StartsWith(_parent.Filter.sAktenNr.von & "-")).ToArray
          ' Candidates for invoice numbers are expenses, fee expenses, and payments with a
          ' positive expense part.
          Dim List = ListItems.Where(Function(x) x.eType.Equals(clsAktoListItem.eAktoItemType.Auslage) _
                          Or x.eType.Equals(clsAktoListItem.eAktoItemType.Honorarauslage) _
                          Or (x.eType.Equals(clsAktoListItem.eAktoItemType.Zahlung) And x.dAuslagen > 0))

          ' Nothing is done unless the index has entries for this file and the list has
          ' candidates.
          If Offen.Length > 0 AndAlso List.Count > 0 Then

            ' Each candidate's checksum is computed once and paired with the item, so the lookup
            ' below compares strings instead of recomputing checksums.
            Dim ListCheckSums = (From x As clsAktoListItem In List Select New Object() {x, x.GetCheckSum()}).ToList
            For Each line As String In Offen

              ' An entry is a header followed by semicolon-separated checksums, as Save writes it;
              ' an entry without checksums is ignored.
              Dim saZ = line.Split(";"c)

              If saZ.Length > 1 Then

                Dim a = saZ(0).Split("-"c)

                ' The header must have at least three dash parts, with one of the two type codes
                ' in the second; its last part is the invoice number with an RG prefix.
                If a.Length > 2 AndAlso (a(1).Equals(AUSLAGENTYP) OrElse a(1).Equals(HONORARTYP)) Then

                  ' A candidate matches when its checksum equals one of the entry's fields.
                  Dim liZ = (From i As Object() In ListCheckSums _
                             Where saZ.Contains(i(1).ToString()) _
                             Select DirectCast(i(0), clsAktoListItem)).GetEnumerator()

                  While liZ.MoveNext()

                    Dim Itm As clsAktoListItem = liZ.Current

                    If Not Itm Is Nothing Then
                      ' After each match, the first occurrence of the checksum is removed from the
                      ' line. If two items share a checksum that the entry lists once, only the
                      ' first of them gets the number.
                      If line.Contains(Itm.GetCheckSum()) Then
                        Dim TrimChars As Char() = "RG".ToCharArray()
                        ' TrimStart removes all leading R and G characters, so RG17 becomes 17.
                        Dim rgnr As String = a(a.Length - 1).TrimStart(TrimChars)
                        Itm.sRechnungsNr = rgnr

                        line = (New Regex(Itm.GetCheckSum())).Replace(line, String.Empty, 1)

                        Dim list2 As IEnumerator(Of clsAktoListItem)
                        ' Rows whose text mentions the invoice number receive it as well.
                        list2 = List.Where(Function(y) y.sText.Contains(rgnr)).GetEnumerator
                        While list2.MoveNext
                          list2.Current.sRechnungsNr = rgnr
                        End While
                      End If
                    End If
                  End While
                End If
              End If

            Next

          End If
        End If

        ' Correction info is added only when both the RADat(283) token and the view flag are set.
        ' Errors here and in the index scan are swallowed, so Fill still returns its bookings.
        If RAMain.RADat(283).Contains("37395") AndAlso (_parent.View And clsAktoList.eView.aktKorrInfo1916) = clsAktoList.eView.aktKorrInfo1916 Then
          clsKorrekturInfo1916.KorrekturInfo1916(_parent.Filter.sAktenNr.von, _parent)
        End If

      Catch ex As Exception
      End Try


    End Sub

    ''' <summary>
    ''' Caches whether the entry executable is named notkost. When there is no entry assembly, the
    ''' cache stays empty, the check is repeated on the next call, and False is returned.
    ''' </summary>
    Private Function IsCalledFromGNotKG() As Boolean
      If _isCalledFromGNotKG Is Nothing Then
        Try
          If Not (Reflection.Assembly.GetEntryAssembly() Is Nothing) Then
            ' This call does not work, if you call the dll from within a vba-macro, keep declaration within try...catch-Block
            _isCalledFromGNotKG = IO.Path.GetFileNameWithoutExtension(Reflection.Assembly.GetEntryAssembly().Location).ToLower.Equals("notkost")
          End If
        Catch
        End Try
      End If
      Return _isCalledFromGNotKG.GetValueOrDefault()
    End Function

    ''' <summary>
    ''' Builds the header prefix from the file number: all but the last two digits of the part
    ''' before the slash, plus the first two characters after it. For 1234/08 the prefix is #1208,
    ''' and a matching line is exactly eleven characters long (prefix plus six date digits); for
    ''' 5/08 the prefix is #08 and the length is nine. A number without a slash throws.
    ''' </summary>
    Private Function FindMatches(rows As String(), aktennr As String) As Integer()

      Dim saTeile As String() = aktennr.Split("/"c)
      aktennr = "#" & If(saTeile(0).Length > 2, saTeile(0).Substring(0, saTeile(0).Length - 2), String.Empty) _
                    & saTeile(1).Substring(0, 2)

      Return rows.Select(Function(value As String, index As Integer) New With {Key .value = value, .index = index}) _
                 .Where(Function(x) x.value.StartsWith(aktennr) AndAlso x.value.Length = aktennr.Length + 6) _
                 .Select(Function(x) x.index).ToArray
    End Function

    ''' <summary>
    ''' Writes every booked file to its XML path. If Spezial.iFlag was not already 1, the loop runs
    ''' twice: first for active files, then with iFlag 1 and archived files enabled. In the second
    ''' pass GetBebuchteAkten scans the del folder and AktenkontoDateinameNeu writes under del. If
    ''' iFlag was already 1, only that second kind of pass runs.
    ''' </summary>
    Friend Function KonvertierungNachXML() As Boolean
      Dim result As Boolean

      Do
        'Aktenkontobuchungen werden nur Aktenweise aus der vorhandenen Buchungsdatei eingelesen. Bei der Konvertierung wird die gesamte Datei eingelesen 
        If _parent.Filter.Spezial.iFlag = 1 Then
          result = True
          _parent.Filter.Optionen.bArchivierte = True
        End If

        Dim lstBebuchteAkten = GetBebuchteAkten()

        For i As Integer = 0 To lstBebuchteAkten.Count - 1
          _parent.Filter.sAktenNr.von = lstBebuchteAkten(i)
          ' Fill reads the legacy files only while AKTNEU is not set; with AKTNEU set, it reads
          ' the XML files this method writes.
          Fill()
          If _parent IsNot Nothing AndAlso _parent.Count > 0 Then
            ' FileMode.Create overwrites an existing XML file; a file that yields no bookings is
            ' not written.
            Using sm As IO.Stream = New IO.FileStream(AktenkontoDateinameNeu(_parent.Filter.sAktenNr.von), IO.FileMode.Create)
              Dim XmlOut As System.Xml.XmlWriter = New System.Xml.XmlTextWriter(sm, System.Text.Encoding.Unicode)
              Dim x As New XmlSerializer(_parent.GetType)
              Try
                x.Serialize(XmlOut, _parent)
              Catch ex As Exception
                MsgBox(ex.Message)
              End Try
            End Using
          End If
        Next
        _parent.Filter.Spezial.iFlag = 1
      Loop Until result
    End Function

    ''' <summary>
    ''' Builds pool\aktneu\[del\]&lt;Jahrgang&gt;\&lt;Jahrgang&gt; &lt;number as six digits&gt;
    ''' &lt;sub-number as two digits&gt;.xml and creates the year folder if needed. For number 1234
    ''' and sub-number 0, the name ends in 001234 00.xml.
    ''' </summary>
    Private Function AktenkontoDateinameNeu(sAktennummer As String) As String

      Dim oAkte As New AktenNr(sAktennummer)

      ' A Jahrgang strictly between 1919 and 1970 is replaced by looking the file up through
      ' getakte_net and using the file number it returns.
      If oAkte.iJahrgang < 1970 And oAkte.iJahrgang > 1919 Then ' für Akten mit Unterakten eine 2020er Nummer ermitteln
        oAkte = New AktenNr(_Aktenroutinen.getakte_net(sAktennummer, stm.clsAktenroutinen.raEnumlleseart.nureinmal, False).sAktennummer)
      End If

      Dim sRet As String
      sRet = RARuntime.Instance.RAPlatz.sPoolPath & "\aktneu\"

      ' bArchivierte puts the file into the del subfolder, so the same number can exist once in
      ' each location.
      If _parent.Filter.Optionen.bArchivierte Then sRet &= "del\"

      sRet &= oAkte.iJahrgang.ToString

      If Not FileIO.FileSystem.DirectoryExists(sRet) Then
        FileIO.FileSystem.CreateDirectory(sRet)
      End If

      Return sRet & "\" & oAkte.iJahrgang.ToString & " " & oAkte.iNummer.ToString("000000") & " " & oAkte.iUnterakte.ToString("00") & ".xml"

    End Function

    ''' <summary>
    ''' Spreads a balancing booking over expenses, fees and client money using the balances at its
    ''' date. Key xx gets the amounts written directly into its own three columns. Every other key
    ''' gets offsetting split rows via AppendKtoAbgl; the code treats that method's return value as
    ''' the amount booked and adds it back into the balances, so each later step sees what earlier
    ''' steps used. Fee parts are spread over the VAT groups from GetGebuehrenGroupedByMwst. Any
    ''' exception is swallowed, leaving whatever had been set so far.
    ''' </summary>
    Private Function Kontenabgleich(ByRef item As clsAktoListItem) As Boolean

      Try

        ' Balances as of the booking date; each booked part below is added to this object so that
        ' the following steps see the remaining balance.
        Dim Salden As clsSalden = _parent.GetSalden(item.dtDatum)

        ' Alle Gebühren gruppiert nach Mwst-Satz
        Dim GebArr = GetGebuehrenGroupedByMwst(clsAktoListItem.eAktoItemType.Gebuehr)

        Dim lLoopBIS As Decimal = 0
        Dim lLoopVON As Decimal = 0
        Dim lBetrag As Decimal = 0
        Dim blnSaldoFrüherquerbuchungenbereinstimmend As Boolean = False


        ' 23.11.2011
        If item.sBuchArt.Equals("xx") Then
          If (Salden.dFremdgeld <> 0 Or Salden.dGebuehren > 0) And Salden.dAuslagen < 0 Then
            ' Example for xx with expenses -50, fees 30 and client money 40: the limit is 70,
            ' dAuslagen becomes 50, dGebuehren becomes max(0, min(20, -30)) = 0, and dFremdgeld
            ' becomes -50, leaving balances of 0, 30 and -10.
            lLoopBIS = Math.Max(0, Salden.dGebuehren) + Math.Max(0, Salden.dFremdgeld)
            item.dAuslagen = Math.Min(lLoopBIS, -Salden.dAuslagen)
            item.dGebuehren = Math.Max(0, Math.Min(lLoopBIS - item.dAuslagen, -Salden.dGebuehren))
            item.dFremdgeld = -(item.dAuslagen + item.dGebuehren)
            Salden.dAuslagen += item.dAuslagen
            Salden.dGebuehren += item.dGebuehren
            Salden.dFremdgeld += item.dFremdgeld
          End If
        Else
          'beginn kontenausgleich gebühren auflösen
          If (Salden.dGebuehren > 0 Or Salden.dFremdgeld <> 0) And Salden.dAuslagen < 0 Then

            ' The limit is the positive fee balance plus client money, and the expense row is
            ' capped by the open expense amount.
            lLoopBIS = Math.Max(0, Salden.dGebuehren) + Salden.dFremdgeld
            lLoopBIS = item.AppendKtoAbgl(item.Clone, Math.Min(lLoopBIS, -Salden.dAuslagen), 0, 0, 0)
            Salden.dAuslagen += lLoopBIS

            ' Client money is then reduced by at most what the expense row used, and the limit
            ' shrinks by the same returned amount.
            If Not Salden.dFremdgeld = 0 Then
              lBetrag = item.AppendKtoAbgl(item.Clone, 0, 0, -Math.Min(lLoopBIS, Salden.dFremdgeld), 0)
              Salden.dFremdgeld += lBetrag
              lLoopBIS += lBetrag
            End If

            ' 09.04.2008: Abfrage kann nach u. nach oben verschoben werden.
            ' 04.02.2010: Vorbedingung erweitert um "lLoopBis > 0"

            If Salden.dGebuehren > 0 AndAlso lLoopBIS > 0 Then
              ' Fees are released group by group until the limit is used up; each VAT group
              ' contributes at most its own absolute balance.
              For Each MwStPart In GebArr
                If lLoopBIS > 0 Then
                  lBetrag = item.AppendKtoAbgl(item.Clone, 0, -Math.Min(lLoopBIS, Math.Abs(MwStPart.dValue)), 0, Single.Parse(MwStPart.sKey))

                  Salden.dGebuehren += lBetrag

                  lLoopBIS += lBetrag

                End If
              Next

              ' reset lLoopBis if an 'Außerplanmäßige Auskehrung' with Fremdgeldabgleich is found and 'Kontenabgleich' is not switched on
            ElseIf item.eType = clsAktoListItem.eAktoItemType.Auskehrung AndAlso Salden.dGebuehren < 0 AndAlso Salden.dFremdgeld > 0 AndAlso lLoopBIS = 0 Then
              ' For an Auskehrung with negative fees, positive client money and nothing used yet,
              ' client money is set against the fee deficit. Example: client money 100 and fees
              ' -30 give a limit of 70; -30 is booked as client money, and then 30 is spread over
              ' the negative VAT groups.
              lLoopBIS = Salden.dFremdgeld + Salden.dGebuehren
              lBetrag = item.AppendKtoAbgl(item.Clone, 0, 0, -Math.Min(Salden.dFremdgeld, -Salden.dGebuehren), 0)
              Salden.dFremdgeld += lBetrag

              ' if calculation of lLoopBIS is negative add the value to Salden.dGebuehren and use it as a new Gebuehren-Item
              If lLoopBIS < 0 Then
                lBetrag = item.AppendKtoAbgl(item.Clone, 0, -Salden.dGebuehren + lLoopBIS, 0, 0)
                ' else use calculation of lLoopBIS for a new Gebuehren-Item, which contains the MwST-Info
              Else
                lLoopBIS = Math.Min(lLoopBIS, -Salden.dGebuehren)

                ' If there is still a value in Salden.dGebuehren then create new Gebuehren-Item with MwST-Info
                ' if lLoopBis greater 0
                If lLoopBIS > 0 Then
                  lBetrag = 0
                  For Each MwStPart In GebArr
                    If MwStPart.dValue < 0 Then
                      lBetrag += item.AppendKtoAbgl(item.Clone, 0, Math.Min(lLoopBIS - lBetrag, Math.Abs(MwStPart.dValue)), 0, Single.Parse(MwStPart.sKey))
                      If lBetrag >= lLoopBIS Then Exit For
                    End If
                  Next
                  Salden.dGebuehren += lBetrag
                End If

              End If

              ' The limit is zeroed so the test below can mark this Auskehrung as already balanced
              ' when a part was booked.
              lLoopBIS = 0

              ' endif Auskehrung
            End If

          End If

          'Kontenabgleich Achtung Gebühren immer vor den Fremdgeldern löschen 

          If item.eType = clsAktoListItem.eAktoItemType.Auskehrung AndAlso Not lBetrag = 0 AndAlso lLoopBIS = 0 Then
            ' Once this is set, the client-money, expense and remainder steps below are skipped.
            blnSaldoFrüherquerbuchungenbereinstimmend = True
          End If
          ' end Kontenausgleich gebühren auflösen

        End If

        'Frem-, Eigengeld abgleich wenn nich bereits über gebs erledigt.
        If blnSaldoFrüherquerbuchungenbereinstimmend = False Then


          'Kontenabgleich fremdgelder vor auslagen abgleich

          If Salden.dFremdgeld > 0 And Salden.dGebuehren < 0 Then
            ' Client money first covers a fee deficit, up to the smaller of the two amounts. Key
            ' xx books this directly; other keys spread it over the negative VAT groups and book
            ' the same total as negative client money.
            lLoopBIS = Salden.dFremdgeld
            lLoopBIS = Math.Min(lLoopBIS, -Salden.dGebuehren)

            If item.sBuchArt.Equals("xx") Then
              item.dGebuehren = lLoopBIS
              item.dFremdgeld = -lLoopBIS
              Salden.dGebuehren += item.dGebuehren
              Salden.dFremdgeld += item.dFremdgeld
            Else
              lBetrag = 0
              For Each MwStPart In GebArr
                If MwStPart.dValue < 0 Then
                  lBetrag += item.AppendKtoAbgl(item.Clone, 0, Math.Min(lLoopBIS - lBetrag, Math.Abs(MwStPart.dValue)), 0, Single.Parse(MwStPart.sKey))
                  If lBetrag >= lLoopBIS Then Exit For
                End If
              Next
              Salden.dFremdgeld += item.AppendKtoAbgl(item.Clone, 0, 0, -lBetrag, 0)
              Salden.dGebuehren += lBetrag
            End If
          End If

          'ENDE Kontenabgleich fremdgelder vor auslagen abgleich

          ' wenn auslagen saldo > 0 vorhanden und minus buchungen des fremdgeldes; die beztrage splitten.
          If Salden.dAuslagen > 0 And Salden.dFremdgeld < 0 Then

            ' Positive expenses against negative client money: the overlap is booked as one
            ' client-money row and one negative expense row.
            lLoopBIS = Salden.dAuslagen
            lLoopBIS = Math.Min(lLoopBIS, -Salden.dFremdgeld)
            '#################################################################################################

            If Salden.dAuslagen > 0 AndAlso lLoopBIS > 0 Then
              lBetrag = Math.Min(lLoopBIS, Salden.dAuslagen)

              item.AppendKtoAbgl(item.Clone, 0, 0, lBetrag, 0)
              item.AppendKtoAbgl(item.Clone, -lBetrag, 0, 0, 0)

              Salden.dAuslagen -= lBetrag
              Salden.dFremdgeld += lBetrag
            End If
          End If

          'abgleich auslagen gegen -gebühren

          If Salden.dAuslagen > 0 And Salden.dGebuehren < 0 Then


            ' Positive expenses against a fee deficit: fee rows are appended group by group until
            ' the overlap is reached, followed by one negative client-money row for the overlap.
            lLoopBIS = Salden.dAuslagen
            lLoopBIS = Math.Min(lLoopBIS, -Salden.dGebuehren)
            lLoopVON = 0

            For Each MwStPart In GebArr
              lBetrag = Math.Min(lLoopBIS - lLoopVON, -MwStPart.dValue)

              item.AppendKtoAbgl(item.Clone, 0, lBetrag, 0, Single.Parse(MwStPart.sKey))

              lLoopVON += Math.Min(lBetrag, -MwStPart.dValue)

              If lLoopVON >= lLoopBIS Then Exit For

            Next

            ' alle gebührendatensätze vom Mwstsatz kleiner 
            If Salden.dAuslagen > 0 AndAlso lLoopBIS > 0 Then

              lBetrag = Math.Min(lLoopBIS, Salden.dAuslagen)


              item.AppendKtoAbgl(item.Clone, 0, 0, -lBetrag, 0)

              'ENDE Kontenabgleich auslagen gegen gebühren minus
            End If
          End If

          ' reststück unkalkulierter abgleich 

          ' wenn auslagen noch größer 0 nun auslagen bollen egal welche buchung damit durch neue auslagen buchungen ausgeglichen wird 
          If Salden.dAuslagen > 0 Then
            ' Any expenses still positive are moved entirely into client money.
            lLoopBIS = Salden.dAuslagen
            Salden.dAuslagen += item.AppendKtoAbgl(item.Clone, -lLoopBIS, 0, 0, 0)
            Salden.dFremdgeld += item.AppendKtoAbgl(item.Clone, 0, 0, lLoopBIS, 0)
          End If

          'reststück unkalkuliert saldo gebühren vorhanden 
          If item.sBuchArt.Equals("xx") AndAlso (Salden.dAuslagen > 0 Or Salden.dGebuehren > 0) Then

            ' For xx, positive remaining expenses or fees are negated into its own columns, and
            ' client money takes the opposite of their sum, so the three parts add up to zero.
            If Salden.dAuslagen > 0 Then
              item.dAuslagen = -Math.Max(0, Salden.dAuslagen)
            End If

            If Salden.dGebuehren > 0 Then
              item.dGebuehren = -Math.Max(0, Salden.dGebuehren)
            End If

            item.dFremdgeld = -(item.dAuslagen + item.dGebuehren)
          End If

        End If
        ' Ende  unkalkuliert saldo gebühren vorhanden 

        If item.arrKtoAbgl.Length > 0 And (((_parent.View And clsAktoList.eView.aktKtoAbgl) = 0) Or (item.sBuchArt.Equals("xx"))) Then
          ' Split rows are folded back into the item when the split view is off or the key is xx,
          ' and then cleared, so the list shows a single row.
          item.dAuslagen += item.arrKtoAbgl.Sum(Function(x) x.dAuslagen)
          item.dGebuehren += item.arrKtoAbgl.Sum(Function(x) x.dGebuehren)
          item.dFremdgeld += item.arrKtoAbgl.Sum(Function(x) x.dFremdgeld)
          item.ClearKtoAbgl()
        End If

      Catch ex As Exception
      End Try

    End Function

    ''' <summary>
    ''' Appends one index entry for the current list to Zeit\A plus the last two digits of the file
    ''' number. The entry is the first item's file, a type code chosen by whether its key is 70, RG
    ''' plus its invoice number, and then a semicolon and checksum for each item. Returns 1 when an
    ''' entry was written and 0 for an empty list; Fill reads these entries back to assign invoice
    ''' numbers.
    ''' </summary>
    Private Function Save() As Int32 Implements IAktoList.Save

      Dim sAufrufItemEintr As String = String.Empty
      Dim lAkt As Int32 = 0

      For Each Item As clsAktoListItem In ListItems
        If sAufrufItemEintr.Length = 0 Then
          ' The header and the index file are taken from the first item only, so all items are
          ' expected to belong to the same file and invoice.
          sAufrufItemEintr = Item.sAkte & "-" & CStr(If(Item.sBuchArt.Equals("70"), 262144, 16777216)) & "-RG" & Item.sRechnungsNr
          lAkt = New AktenNr(Item.sAkte).iNummer Mod 100
        End If
        sAufrufItemEintr &= ";" & Item.GetCheckSum()
      Next

      If sAufrufItemEintr.Length > 0 Then
        Using fs As IO.StreamWriter = IO.File.AppendText(RAMain.RAAddBackSlash(RAMain.RAPlatz.sPoolPath) & "Zeit\A" & lAkt.ToString("00"))
          fs.WriteLine(sAufrufItemEintr)
          fs.Flush()
        End Using
        Return 1
      Else
        Return 0
      End If
    End Function

    ''' <summary>
    ''' True when any item carries more than one extended part.
    ''' </summary>
    Private Function HasExtItems() As Boolean
      Return (From p In _parent Where p.arrExtItems.Length > 1).Count > 0
    End Function

    ''' <summary>
    ''' Returns the file's lines split at CRLF after removing NUL characters; a missing or
    ''' unreadable file yields a single empty line. It also updates the change-detection fields:
    ''' after an earlier read, the new content counts as changed if it is shorter, or if its leading
    ''' part of the earlier length hashes differently. Appended bookings alone therefore do not
    ''' count as a change.
    ''' </summary>
    Private Function ReadAktoFile(sFileName As String) As String()
      Dim str As String = String.Empty

      Try
        If IO.File.Exists(sFileName) Then

          ' Encoding.Default reads in the system ANSI code page, the same encoding SaveChanges
          ' uses to write.
          Using rdr As IO.StreamReader = New IO.StreamReader(sFileName, System.Text.Encoding.Default)
            str = rdr.ReadToEnd()
            rdr.Close()
          End Using

          ' The comparison is against whatever file was read last, so it detects outside changes
          ' only if no other file was read in between.
          If _prevContentLength > 0 Then
            If str.Length >= _prevContentLength Then
              _prevContentHasChanged = Not _prevContentHash = str.Substring(0, _prevContentLength).GetHashCode
            Else
              _prevContentHasChanged = True
            End If
          End If

          _prevContentHash = str.GetHashCode
          _prevContentLength = str.Length

        End If

      Catch ex As Exception
        MessageBox.Show(ex.Message, _
                        "Funktion: ReadAktoFile", _
                        MessageBoxButtons.OK, _
                        MessageBoxIcon.Stop _
                       )
      End Try


      ' A file that ends in CRLF leaves an empty last element, which SaveChanges drops again
      ' before writing.
      Return str.Replace(Chr(0), String.Empty).Split(New String() {vbCrLf}, StringSplitOptions.None)
    End Function

    ''' <summary>
    ''' Builds sAkte from a header without its '#': everything except the last eight characters,
    ''' followed by the two-digit file name with any trailing u removed, then a slash and the two
    ''' type digits. Header 1208150320 in file 34 gives 1234/08. Returns True only when this equals
    ''' the filter; headers of eight characters or fewer are rejected.
    ''' </summary>
    Private Function CheckAktenFilter(sZeile As String, sFileName As String, ByRef sAkte As String) As Boolean

      If sZeile.Length > 7 Then
        sFileName = IO.Path.GetFileName(sFileName).TrimEnd("u"c)
        sAkte = "0/00"

        Dim iAktenNr As Int32 = 0
        If Int32.TryParse(sZeile.Substring(0, sZeile.Length - 8) & sFileName, iAktenNr) Then
          sAkte = iAktenNr.ToString & "/" & sZeile.Substring(sZeile.Length - 8, 2)
        End If

        If Not String.IsNullOrEmpty(_parent.Filter.sAktenNr.von) AndAlso (Not _parent.Filter.sAktenNr.von.Contains("-")) Then
          ' When the part after the slash has four characters, it is cut to its last two before
          ' comparing, so 1234/2008 is compared as 1234/08; filters containing a dash are compared
          ' as given.
          If _parent.Filter.sAktenNr.von.Split("/"c)(1).Length = 4 Then
            Return sAkte.Equals(_parent.Filter.sAktenNr.von.Replace(_parent.Filter.sAktenNr.von.Substring(_parent.Filter.sAktenNr.von.IndexOf("/"), 3), "/"))
          End If
        End If

        Return sAkte.Equals(_parent.Filter.sAktenNr.von)
      End If

      Return False
    End Function

    Private Function CheckDatumsFilter(sZeile As String) As Boolean
      Return True
    End Function

    ''' <summary>
    ''' Fills sAkte and dtDatum from a header without its '#', using the same number reconstruction
    ''' as CheckAktenFilter. sSource is first reduced to the bare file name because that name
    ''' supplies the last two digits. The last six characters are read as day, month and two-digit
    ''' year. Any failure shows a message and leaves the item partly filled.
    ''' </summary>
    Private Sub ParseRow_1(sZeile As String, ByRef Item As clsAktoListItem)

      Try

        Item.sSource = IO.Path.GetFileName(Item.sSource)
        Dim iAktenNr As Int32 = 0
        Dim iAktentyp As Int32 = 0

        ' first 4 characters a form laufendenummer/Aktenart
        ' which is enhanced corectly with teh position 5,6 from the filename to be returned back to aktenNummer
        ' Aktenart 70 = Kostenkonto
        If Int32.TryParse(RASubString(sZeile, 0, sZeile.Length - 8) & Item.sSource.TrimEnd("u"c),
                           iAktenNr) _
        AndAlso Int32.TryParse(RASubString(sZeile, sZeile.Length - 8, 2),
                               iAktentyp) _
        Then

          ' Type 70 joins the 31 to 69 range below and also marks the lookup key with a tilde.
          Dim bIsInvoiceKont As Boolean = (iAktentyp = 70)
          Item.sAkte = iAktenNr.ToString & "/" & iAktentyp.ToString("00")

          If Item.sAkte.Length < 4 Then
            Item.sAkte = String.Empty

          ElseIf (iAktentyp > 30 _
                  And iAktentyp < 70 + If(bIsInvoiceKont, 1, 0)) _
                  OrElse Item.sSource.EndsWith("u") Then
            ' if user wants to open Unterakten without items directly within the aktoListDll
            ' the dll is searching for the Aktenkonten hierarchically and cannot fetch them
            ' the following part of code tries to replace the Unterakte nummber with the hauptakten number 
            ' if there is a hauptakten number
            Dim strItemSachAkte = Item.sAkte

            ' For types 31 to 70 and for rows from a u file, a sub-file number is replaced by its
            ' main file number plus the part after the last dash of its short name. The result is
            ' cached in _pairUA for the next row.
            If strItemSachAkte.Equals(_pairUA.Key) Then
              Item.sAkte = _pairUA.Value
            Else
              SyncLock _Aktenroutinen

                ' The lookup goes through the shared routines under a lock, because
                ' GetBebuchteAkten calls this method from several worker threads.
                Dim objSachAkte As stm.clsAkte = _Aktenroutinen.getakte_net(Item.sAkte & If(Item.sSource.EndsWith("u") OrElse bIsInvoiceKont, "~", String.Empty), stm.clsAktenroutinen.raEnumlleseart.nureinmal, False)
                If Not String.IsNullOrEmpty(objSachAkte.sHauptAkteZurUnterakte) Then
                  If objSachAkte.sAktenkurzbezeichnung.Contains("-") Then
                    Item.sAkte = objSachAkte.sHauptAkteZurUnterakte + objSachAkte.sAktenkurzbezeichnung.Substring(objSachAkte.sAktenkurzbezeichnung.LastIndexOf("-"))

                  End If
                End If

              End SyncLock

              _pairUA = New KeyValuePair(Of String, String)(strItemSachAkte, Item.sAkte)
            End If

          End If

        End If

        ' Datum aus Zeile lesen
        Dim bDatumGelesen As Boolean = DateTime.TryParse(RASubString(sZeile, sZeile.Length - 6, 2) & "." & RASubString(sZeile, sZeile.Length - 4, 2) & "." & RASubString(sZeile, sZeile.Length - 2, 2), Item.dtDatum)

        ' The ddmmyy digits are joined as dd.mm.yy and parsed with the current culture; if parsing
        ' fails, the euro bookkeeping below is skipped.
        If bDatumGelesen Then
          ' Once any booking after the boundary literal has been seen, bookings dated before it
          ' that are parsed later are moved to one hour past the boundary, and their real date is
          ' kept as text in Datum.
          If Not _hasEuro AndAlso Item.dtDatum > #12/31/2001# Then
            _hasEuro = True
          ElseIf _hasEuro AndAlso Item.dtDatum < #1/1/2002# Then
            ' Ist wohl schon vorher schief aufgelaufen, darum mit "flick" verschoben und als Datum-Text zum umbuchen mitgegeben
            Item.Datum = modFunktionen.toStringDatum(Item.dtDatum)
            Item.dtDatum = #1/1/2002#.AddHours(1) ' auf 01.01.2002 01:00 setzen
          End If
        End If


      Catch ex As Exception
        MsgBox("Es ist ein Dateifehler beim Lesen der Aktenkonten aufgetreten. Bitte führen Sie die Programmfunktion Buchungen prüfen (C37) durch und nehmen Sie Kontakt zum SELVOLIO Programmsupport auf." & vbCr _
               & Err.Description & vbCr _
               & "Datei: " & Item.sSource _
              )
      End Try

    End Sub

    ''' <summary>
    ''' Parses the amount line. It strips an account after a marker character, a trailing key
    ''' character with code 128 or more, and anything from Chr(233) on. It then takes the last two
    ''' characters as the booking key, parses the amount, applies the key's sign and classifies the
    ''' amount via BetragsAufteilung. Example: 150.0060 gives key 60, amount 150 and sign -1, so
    ''' dBetrag and dGebuehren are -150. Errors are rethrown with the line prepended, so Fill's
    ''' dialog shows it.
    ''' </summary>
    Friend Sub ParseRow_2(sZeile As String, ByRef Item As clsAktoListItem)

      Try

        If sZeile.Length > 1 Then

          Dim sBuchArtRight As String = String.Empty

          ' A line ending in && is a text line, so marker characters inside its text are left
          ' alone.
          If Not sZeile.EndsWith("&&") Then
            If sZeile.Contains(Chr(253)) Then
              Item.sSBKonto = sZeile.Substring(sZeile.IndexOf(Chr(253)) + 1)
              sZeile = sZeile.Substring(0, sZeile.IndexOf(Chr(253)))
            ElseIf sZeile.Contains(Chr(254)) Then
              Item.sSBKonto = sZeile.Substring(sZeile.IndexOf(Chr(254)) + 1)
              sZeile = sZeile.Substring(0, sZeile.IndexOf(Chr(254)))
            End If
          End If

          ' Must run before the key is cut off, so that a high-code suffix does not become part of
          ' the two-character key; the suffix is appended back at the end.
          sBuchArtRight = ExtractRightSpecialKey(sZeile)

          If sZeile.Contains(Chr(233)) Then
            sZeile = sZeile.Substring(0, sZeile.IndexOf(Chr(233)))
          End If
          ' Stornobuchungen
          'AS Stornobuchungn bauen eine eigene Version von Betragsaufteilung, vieleicht etwas einfügen das sowohl die Aufteilsrichtung angibt, aber beides abarbeitet.
          'AS Für eine Stornobuchung wird der ursprüngliche MWSt-Satz durch die neue bei geänderten Mwst-Satz ersetzt
          Item.sBuchArt = sZeile.Substring(sZeile.Length - 2)

          ' A line that starts with & is forced to key && even if it ends differently, and keeps
          ' all its characters; otherwise the two key characters are removed, leaving the amount.
          If sZeile.Substring(0, 1) = "&" And Item.sBuchArt <> "&&" Then
            Item.sBuchArt = "&&"
          Else
            sZeile = sZeile.Substring(0, sZeile.Length - 2)
          End If

          ' Keys ending in * carry a/g/f parts in the amount text.
          If Item.sBuchArt.EndsWith("*") Then
            SplitValueParts(sZeile, Item)
          End If

          ' For text lines, the leading & and any trailing pipe are removed before the text is
          ' converted with RAToAnsi. A two-character & marker prefix is removed too and becomes
          ' the key.
          If Item.sBuchArt = "&&" Then
            If sZeile.StartsWith("&" & Convert.ToChar(253)) OrElse sZeile.StartsWith("&" & Convert.ToChar(254)) Then
              Item.sBuchArt = sZeile.Substring(0, 2)
              sZeile = sZeile.Substring(2)
            ElseIf sZeile.StartsWith("&") Then
              sZeile = sZeile.Substring(1)
              If sZeile.EndsWith("|") Then
                sZeile = sZeile.Substring(0, sZeile.Length - 1)
              End If
            End If
            Item.sText = RAMain.RAToAnsi(sZeile).Trim
          End If


          'AS Betragsproblem wenn zahlen enthalten werden wie 6.-- Was soll der Bearbeiter sich dabei denken?
          If sZeile.Contains(".--") Then
            ' An amount written like 6.-- is read as 6.00.
            sZeile = sZeile.Replace(".--", ".00")
          End If

          ' Betrag wird nur gesucht (Betrag in der Liste), wenn es sich nicht um eine Textzeile handelt
          If Item.sBuchArt <> "&&" Then
            Item.dBetrag = LNum(sZeile)

          End If

          ' Keys starting with 8 or H store magnitudes: a negative amount is made positive here,
          ' so the sign comes only from GetVorzeichen and BetragsAufteilung.
          If (Item.sBuchArt.StartsWith("8") Or Item.sBuchArt.StartsWith("H")) And Item.dBetrag < 0 Then
            Item.dBetrag = Math.Abs(Item.dBetrag)
          End If

          Item.dBetrag *= GetVorzeichen(Item.sBuchArt)

          ' Runs before the high-code suffix is reattached, so the key it tests is the plain
          ' two-character key.
          BetragsAufteilung(Item)

          Item.sBuchArt = Item.sBuchArt & sBuchArtRight


        End If


      Catch ex As Exception
        Throw New Exception(sZeile & Environment.NewLine & ex.Message)
      End Try

    End Sub

    ''' <summary>
    ''' Reads parts written as total a expenses g fees f client money, cutting from the right: f
    ''' first, then g, then a. Example: 100.00a50.00g30.00f20.00 sets client money 20, fees 30 and
    ''' expenses 50. A missing letter leaves its field unchanged, a value that does not parse sets
    ''' the field to 0, and text after a Chr(253) or Chr(254) marker is ignored.
    ''' </summary>
    Private Sub SplitValueParts(sZeile As String, ByRef Item As clsAktoListItem)
      If sZeile.Contains(Chr(253)) Then
        sZeile = sZeile.Substring(0, sZeile.IndexOf(Chr(253)))
      ElseIf sZeile.Contains(Chr(254)) Then
        sZeile = sZeile.Substring(0, sZeile.IndexOf(Chr(254)))
      End If

      If sZeile.Contains("f") Then
        Dim sValF As String = sZeile.Substring(sZeile.IndexOf("f") + 1).Replace(".", ",")
        Decimal.TryParse(sValF, Item.dFremdgeld)
        sZeile = sZeile.Substring(0, sZeile.IndexOf("f"))
      End If

      If sZeile.Contains("g") Then
        Dim sValG As String = sZeile.Substring(sZeile.IndexOf("g") + 1).Replace(".", ",")
        Decimal.TryParse(sValG, Item.dGebuehren)
        sZeile = sZeile.Substring(0, sZeile.IndexOf("g"))
      End If

      If sZeile.Contains("a") Then
        Dim sValA As String = sZeile.Substring(sZeile.IndexOf("a") + 1).Replace(".", ",")
        Decimal.TryParse(sValA, Item.dAuslagen)
        sZeile = sZeile.Substring(0, sZeile.IndexOf("a"))
      End If

    End Sub

    ''' <summary>
    ''' If the last character has a code of 128 or more, removes it together with any identical
    ''' characters before it and returns it once; lines of two characters or fewer are left
    ''' unchanged.
    ''' </summary>
    Private Function ExtractRightSpecialKey(ByRef sZeile As String) As String
      If sZeile.Length > 2 Then
        Dim sBuchArtRight = sZeile.Substring(sZeile.Length - 1, 1)
        If Asc(sBuchArtRight) >= 128 Then
          sZeile = sZeile.TrimEnd(sBuchArtRight.ToCharArray)
          Return sBuchArtRight.ToString
        End If
      End If
      Return String.Empty
    End Function

    ''' <summary>
    ''' Moves dBetrag into the column given by the plain booking key and sets eType. Keys 4v, 0v, 1v
    ''' and 10 instead split the amount against the open balances from GetSalden at the booking
    ''' date: a negative expense balance first, then negative fees, then negative client money
    ''' (except for 0v). The remainder goes to fees for 0v, to client money for 1v, and to client
    ''' money for 10 when no client money was set. Unknown keys leave every column unchanged.
    ''' </summary>
    Friend Sub BetragsAufteilung(ByRef Item As clsAktoListItem)
      Select Case Item.sBuchArt

          ' Standard Auslagenarten 
        Case "70", "7m", "0a", "1a", "4a", "1A", "aK", "ak", "a3"
          Item.dAuslagen = Item.dBetrag
          Item.eType = clsAktoListItem.eAktoItemType.Auslage

          ' Standard Honorararten
        Case "60", "6m", "80", "8m", "8Z", "1S", "0g", "1g", "4g", "gK", "gk", "g3"
          Item.dGebuehren = Item.dBetrag
          Item.eType = clsAktoListItem.eAktoItemType.Gebuehr

          ' Standard Korrekturarten, Auslagen mit VST. und VST buchungen
        Case "Ho", "Hm"
          'Hm = Minusbuchung 
          'Ho = Plusbuchungen

          Item.dGebuehren = -Item.dBetrag
          ' Ho and Hm get a positive sign from GetVorzeichen, so both the fee part and the amount
          ' end up negative.
          Item.dBetrag = -Item.dBetrag
          Item.eType = clsAktoListItem.eAktoItemType.Gebuehr

          ' Standard Fremdgeldarten
        Case "50", "5m", "0f", "1f", "4f", "fK", "fk", "f3"

          Item.dFremdgeld = Item.dBetrag
          Item.eType = clsAktoListItem.eAktoItemType.Fremdgeld

          ' Standard Löschungsbuchung der Vorschüsse
        Case "4v"
          ' hier bleibt nurnoch eine Auflösung mit evtl. Fremdgeldrückzahlung!

          Dim Salden As clsSalden = _parent.GetSalden(Item.dtDatum)
          ' Example: 4v of 100 with expenses -30 and fees -50 gives expenses 30, fees min(50, 70)
          ' = 50, and client money for the remaining 20.
          If Salden.dAuslagen < 0 And Item.dBetrag > 0 Then Item.dAuslagen = Math.Min(-Salden.dAuslagen, Item.dBetrag)

          If Salden.dGebuehren < 0 And Item.dBetrag - Item.dAuslagen > 0 _
          Then Item.dGebuehren = Math.Min(-Salden.dGebuehren, Item.dBetrag - Item.dAuslagen)

          Item.dFremdgeld = Item.dBetrag - (Item.dAuslagen + Item.dGebuehren)
          Item.eType = clsAktoListItem.eAktoItemType.Fremdgeld


          ' Standard Vorschußbuchungen
        Case "9R", "R*"
          ' Advance keys set only dVorschuss; they get no eType here.
          Item.dVorschuss = Item.dBetrag

        Case "0v", "1v", "10"

          ' Example: 1v of 100 with expenses -30, fees -20 and client money 0 gives expenses 30,
          ' fees 20, and the remaining 50 as client money.
          Dim fBetrag = Item.dBetrag
          Dim Salden As clsSalden = _parent.GetSalden(Item.dtDatum)

          ' For key 10 with no fee balance, client money is preset to the amount, or to the amount
          ' minus an expense deficit but never below zero; a nonzero preset keeps the remainder
          ' from being added again at the end.
          If Item.sBuchArt.Equals("10") AndAlso Salden.dAuslagen >= 0 AndAlso Salden.dGebuehren = 0 Then
            Item.dFremdgeld = Item.dBetrag
            Item.eType = clsAktoListItem.eAktoItemType.Fremdgeld
          ElseIf Item.sBuchArt.Equals("10") AndAlso Salden.dAuslagen < 0 AndAlso Salden.dGebuehren = 0 Then
            Item.dFremdgeld = Math.Max(0, Item.dBetrag + Salden.dAuslagen)
            Item.eType = clsAktoListItem.eAktoItemType.Fremdgeld
          End If

          If Salden.dAuslagen < 0 And fBetrag > 0 Then
            Item.dAuslagen = Math.Min(fBetrag, -Salden.dAuslagen)
            fBetrag -= Item.dAuslagen
          End If

          If Salden.dGebuehren < 0 And fBetrag > 0 Then
            Item.dGebuehren = Math.Min(fBetrag, -Salden.dGebuehren)
            fBetrag -= Item.dGebuehren
          End If

          If Not Item.sBuchArt.Equals("0v") AndAlso (Salden.dFremdgeld < 0 And fBetrag > 0) Then
            Item.dFremdgeld = Math.Min(fBetrag, -Salden.dFremdgeld)
            fBetrag -= Item.dFremdgeld
          End If

          Dim fItemValue = fBetrag

          If Item.sBuchArt = "0v" Then
            Item.dGebuehren += fItemValue
          ElseIf Item.sBuchArt = "1v" OrElse (Item.sBuchArt = "10" AndAlso Item.dFremdgeld = 0) Then
            Item.dFremdgeld += fItemValue
          End If

      End Select
    End Sub

    ''' <summary>
    ''' Loads the file via Fill, parses the three given lines into a new item, sets its file number
    ''' to the given one, appends it, and rewrites the file's XML with the whole list. Serialization
    ''' errors are only shown in a message box.
    ''' </summary>
    Friend Function SchreibeNeueBuchungXML(sAktennummer As String, Zeile1 As String, Zeile2 As String, Zeile3 As String) As Boolean

      _parent.Filter.sAktenNr.von = sAktennummer
      Fill()

      Dim Item As New clsAktoListItem(Me)

      ParseRow_1(Zeile1, Item)
      ParseRow_2(Zeile2, Item)
      ParseRow_3(Zeile3, Item)

      Item.sAkte = sAktennummer
      _parent.Add(Item)

      ' The whole parent, including the new item, is written with FileMode.Create and replaces the
      ' previous XML.
      Using sm As IO.Stream = New IO.FileStream(AktenkontoDateinameNeu(sAktennummer), IO.FileMode.Create)
        Dim xmlOut As System.Xml.XmlWriter = New System.Xml.XmlTextWriter(sm, System.Text.Encoding.Unicode)
        Dim x As New XmlSerializer(_parent.GetType)
        Try
          x.Serialize(xmlOut, _parent)
        Catch ex As Exception
          MsgBox(ex.Message)
        End Try

      End Using

      Return True

    End Function


    ''' <summary>
    ''' Peels markers off the end of the third line in a fixed order: Chr(245) pipe-separated DMS
    ''' ids, the Chr(255) Guid, the Chr(254) dictation mark, and the Chr(253) tax rate or %-split.
    ''' Each marker is searched only in what remains, so the line is expected to hold them in the
    ''' reverse order. What is left is account*text*, and the account is normalised below. Errors
    ''' are rethrown with the line prepended.
    ''' </summary>
    Private Sub ParseRow_3(sZeile As String, ByRef Item As clsAktoListItem)

      Try

        If sZeile.Contains(Chr(245)) Then
          ' Int32.Parse throws on a non-numeric id, which aborts the whole row through the handler
          ' below.
          Item.iDMSDocumentIDs = RASubString(sZeile, sZeile.IndexOf(Chr(245)) + 1).Split("|"c).Select(Function(n) Int32.Parse(n)).ToArray()
          sZeile = RASubString(sZeile, 0, sZeile.IndexOf(Chr(245)))
        End If

        If sZeile.Contains(Chr(255)) Then
          Item.Guid = RASubString(sZeile, sZeile.IndexOf(Chr(255)) + 1)
          sZeile = RASubString(sZeile, 0, sZeile.IndexOf(Chr(255)))
        End If

        Dim pos As Int32

        pos = sZeile.IndexOf(Chr(254))

        If pos > -1 Then
          Item.sDiktatzeichen = sZeile.Substring(pos + 1)
          sZeile = sZeile.Substring(0, pos)
        End If

        pos = sZeile.IndexOf(Chr(253))

        If pos > -1 Then
          ' A % right after the marker introduces a per-rate split handled by ParseMwStAufteilung;
          ' otherwise the rate is parsed after turning the dot into a comma.
          If sZeile.Substring(pos + 1).StartsWith("%") Then
            ParseMwStAufteilung(sZeile.Substring(pos + 2), Item)
          Else
            Dim sMwSt As String = sZeile.Substring(pos + 1).Replace(".", ",")
            Single.TryParse(sMwSt, Item.fMwSt)
          End If
          sZeile = sZeile.Substring(0, pos)
        End If

        ' One trailing * is dropped, so the text is whatever lies between the first * and the end.
        If sZeile.EndsWith("*") Then sZeile = sZeile.Substring(0, sZeile.Length - 1)

        ' Der Text kann nur zusammen mit dem Konto noch vor dem Compound in der selben Zeile stehen!
        pos = sZeile.IndexOf("*")
        If pos > -1 Then
          Item.sText = RAMain.RAToAnsi(sZeile.Substring(pos + 1, sZeile.Length - (pos + 1))).Trim
          Item.sText = Item.sText.Replace("|", String.Empty)
          sZeile = sZeile.Substring(0, pos)
        End If

        ' Account rules: anything containing a slash is kept as is; four or more leading digits
        ' keep the first four; 23 becomes 1023, and a three-digit value such as 123 also takes the
        ' two-digit rule and becomes 1012; 7 becomes 1007 except for keys 80 and 9y; z, MB and VB
        ' in any case are kept; any other value leaves sKonto unset.
        If sZeile.Contains("/") Then
          Item.sKonto = sZeile
        ElseIf Not sZeile.Length = 0 Then
          If sZeile Like "####*" Then
            Item.sKonto = sZeile.Substring(0, 4)
          ElseIf sZeile Like "##*" Then
            Item.sKonto = "10" & sZeile.Substring(0, 2)
          ElseIf sZeile Like "#*" And Not (Item.sBuchArt.Equals("80") Or Item.sBuchArt.Equals("9y")) Then
            Item.sKonto = "100" & sZeile.Substring(0, 1)
          ElseIf Not sZeile.StartsWith("&") AndAlso (sZeile.Equals("z", StringComparison.OrdinalIgnoreCase) Or sZeile.Equals("MB", StringComparison.OrdinalIgnoreCase) Or sZeile.Equals("VB", StringComparison.OrdinalIgnoreCase)) Then
            Item.sKonto = sZeile
          End If
        End If

      Catch ex As Exception
        Throw New Exception(sZeile & Environment.NewLine & ex.Message)
      End Try

    End Sub

    ''' <summary>
    ''' Each character whose code is below 20 or exactly 100 starts a part. Its code is used as the
    ''' rate (code 1 as 0), and the amount is the longest number LNum can read from the characters
    ''' that follow. The parts are stored in arrExtItems as fee rows. If all parts share one rate,
    ''' the array is emptied and only that rate is stored on the item.
    ''' </summary>
    Private Sub ParseMwStAufteilung(sZeile As String, ByRef Item As clsAktoListItem)

      Dim bMwStSame As Boolean = False

      Dim lAt As Int32 = 0
      For Each c As Char In sZeile
        Dim iMwSt As Int32 = Convert.ToInt32(c)
        If iMwSt = 1 Then iMwSt = 0
        If iMwSt < 20 Or iMwSt = 100 Then
          Dim iItemBer As Int32 = Item.arrExtItems.Length
          ReDim Preserve Item.arrExtItems(iItemBer)
          Item.arrExtItems(iItemBer) = New clsAktoListItem(Me) With {.dtDatum = Item.dtDatum, _
                                                                  .sBuchArt = Item.sBuchArt, _
                                                                  .fMwSt = iMwSt, _
                                                                  .dBetrag = LNum(sZeile.Substring(lAt + 1))}
          ' For key 60, a positive amount preceded by a space is negated.
          If Item.sBuchArt.Equals("60") AndAlso sZeile.Substring(lAt + 1).StartsWith(" ") AndAlso Item.arrExtItems(iItemBer).dBetrag > 0 Then
            Item.arrExtItems(iItemBer).dBetrag = -Item.arrExtItems(iItemBer).dBetrag
          End If
          Item.arrExtItems(iItemBer).dGebuehren = Item.arrExtItems(iItemBer).dBetrag

          ' The flag is set as soon as two neighbouring parts have different rates, and only then
          ' are the parts kept.
          If iItemBer > 0 AndAlso Not Item.arrExtItems(iItemBer - 1).fMwSt = iMwSt Then
            bMwStSame = True
          End If

        End If
        lAt += 1
      Next

      If Item.arrExtItems.Length > 0 And Not bMwStSame Then
        Item.fMwSt = Item.arrExtItems(0).fMwSt
        ReDim Preserve Item.arrExtItems(-1)
      End If

    End Sub

    ''' <summary>
    ''' Returns the longest prefix that parses as Decimal after dots are replaced by commas,
    ''' dropping one trailing character at a time: 12.5abc gives 12.5, and empty or fully
    ''' non-numeric text returns 0. Parsing uses the current culture, so the replacement expects a
    ''' comma decimal separator.
    ''' </summary>
    Private Function LNum(sValue As String) As Decimal
      Dim result = Decimal.TryParse(sValue.Replace(".", ","), LNum)

      While result = False
        If sValue.Length = 0 Then Exit While
        sValue = sValue.Substring(0, sValue.Length - 1)
        result = Decimal.TryParse(sValue.Replace(".", ","), LNum)
      End While

    End Function

    ''' <summary>
    ''' Keys whose first character is a digit from 5 to 8, or whose second character is R, are
    ''' negative; all others are positive. For example, 60 and 9R give -1, and 0a gives 1.
    ''' </summary>
    Private Function GetVorzeichen(sBuchArt As String) As Int16
      If sBuchArt.Length > 0 Then
        Dim sTmp As Int32 = 0
        If Int32.TryParse(sBuchArt.Substring(0, 1), sTmp) AndAlso (sTmp > 4 And sTmp < 9) Then Return -1
        If sBuchArt.Length > 1 AndAlso sBuchArt.Substring(1, 1) = "R" Then Return -1
      End If
      Return 1
    End Function

    ''' <summary>
    ''' Maps a file number to its legacy ledger file, named by the last two digits of its leading
    ''' numeric value: Val reads 1234 from 1234/08, adding 100 and taking two characters gives 34,
    ''' and 5/08 gives 05. The del subfolder is used when archived files are requested, or when the
    ''' file is archived and its status is not ignored. sAktennummer is ByRef: in the converted
    ''' numbering, a number with a dash is replaced in the caller by the internal sub-file number
    ''' and gets the suffix from UA2020FilenameExtension. Errors are shown and an empty string is
    ''' returned.
    ''' </summary>
    Private Function AktenkontoDateiName(ByRef sAktennummer As String) As String _
                            Implements IAktoList.AktenkontoDateiName

      Dim oAkt As New stm.clsAktenroutinen
      Dim sRet As String = String.Empty
      Dim mySuffix = String.Empty
      Try
        ' The filter's own file object is used when present, which avoids a lookup.
        Dim thisAkt As stm.clsAkte = _parent.Filter.Akte
        If thisAkt Is Nothing Then
          thisAkt = oAkt.getakte_net(sAktennummer, stm.clsAktenroutinen.raEnumlleseart.EinzelneAktennummerausVollsichtTabelle, False)
        End If

        If (RAMain.RAbWelcherKonvertierungsStand(common.contracts.Konvertierungsstand.Einheitswert2020)) Then
          If sAktennummer.Contains("-") Then
            mySuffix = clsFunktionen.UA2020FilenameExtension(sAktennummer)
            sAktennummer = oAkt.LiefereInterneUnterAktenNummer(sAktennummer)
          End If
        End If

        If _parent.Filter.Optionen.bArchivierte Or (thisAkt.bAkteIstAbgelegt And Not _parent.Filter.Optionen.bIgnoreAktenstatus) Then

          If Not System.IO.Directory.Exists(sAktPath & "del") Then System.IO.Directory.CreateDirectory(sAktPath & "del")
          sRet = sAktPath & "del\" & Right(Str(Val(sAktennummer) + 100), 2) & mySuffix

        Else
          sRet = sAktPath & Right(Str(Val(sAktennummer) + 100), 2) & mySuffix
        End If

        ' A RADat(283) token turns on a message box that shows the chosen path.
        If RARuntime.Instance.RADat(283).Contains("TFS21803X") Then
          MessageBox.Show("Lese Aktenkonto " & sRet, "Debugmeldung", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If


      Catch ex As Exception
        MessageBox.Show(ex.ToString & vbCrLf & "Parameter: " & sAktennummer, "Aktenkonto Dateiname", MessageBoxButtons.OK, MessageBoxIcon.Error)
      Finally
        oAkt = Nothing
      End Try
      Return sRet
    End Function

    ''' <summary>
    ''' Legacy files live in akt under the alternative data path or the pool path; in AKTNEU mode
    ''' the aktneu folder is returned, and GetBebuchteAkten and CheckDataSource then scan it.
    ''' </summary>
    Private ReadOnly Property sAktPath As String
      Get
        Dim sPath As String
        If RARuntime.Instance.RADat(260).Contains("AKTNEU") Then
          sPath = RAMain.RAAddBackSlash(RAMain.RAPlatz.sPoolPath) & "aktneu\"
        Else
          If m_alternativerDatenPath.Length > 0 Then
            sPath = RAMain.RAAddBackSlash(m_alternativerDatenPath) & "akt\"
          Else
            sPath = RAMain.RAAddBackSlash(RAMain.RAPlatz.sPoolPath) & "akt\"
          End If
        End If
        Return sPath
      End Get
    End Property

    ''' <summary>
    ''' Sums the non-Saldo fee amounts per VAT rate, in ascending rate order. When the newest item
    ''' lies after the boundary literal, amounts before it are divided by the fixed factor, rounded
    ''' with RARundeKaufm, and then added to the later amounts. A rate-100 group is moved to the
    ''' front, and groups that sum to zero are removed.
    ''' </summary>
    Public Function GetGebuehrenGroupedByMwst(eType As clsAktoListItem.eAktoItemType) As List(Of clsSaldenMwSt)
      Dim lst As New List(Of clsSaldenMwSt)

      Dim query = From p As clsAktoListItem In _parent _
                  Where p.dGebuehren <> 0 _
                  Order By p.fMwSt _
                  Group p By Key = p.fMwSt Into Group _
                  Select value = Key, item = Group

      ' Max over an empty parent throws, so the list must hold at least one item.
      Dim maxDate = (From p In _parent Select p.dtDatum).Max

      For Each g In query
        Dim sum As Double = RAMain.RARundeKaufm(Convert.ToDouble(g.item.Where(Function(p As clsAktoListItem) _
                                            p.dtDatum < #1/1/2002# And Not p.eType = clsAktoListItem.eAktoItemType.Saldo) _
                                   .Sum(Function(p As clsAktoListItem) p.dGebuehren) / If(maxDate < #1/1/2002#, 1D, 1.95583D)))

        lst.Add(New clsSaldenMwSt(g.value.ToString, CDec(sum + Convert.ToDouble(g.item.Where(Function(p As clsAktoListItem) _
                            p.dtDatum > #12/31/2001# And Not p.eType = clsAktoListItem.eAktoItemType.Saldo) _
                    .Sum(Function(p As clsAktoListItem) _
                         p.dGebuehren)))))
      Next
      '___________________________

      If lst.Count > 0 Then

        ' After the ascending sort, a rate of 100 is the last group; moving it first makes
        ' Kontenabgleich use it before the ordinary rates.
        If Single.Parse("0" & lst(lst.Count - 1).sKey) = 100 Then
          lst.Insert(0, lst(lst.Count - 1))
          lst.RemoveAt(lst.Count - 1)
        End If

        Dim i As Int32 = 0
        Do While i < lst.Count
          If lst(i).dValue = 0 Then
            lst.RemoveAt(i)
          Else
            i += 1
          End If
        Loop


      End If
      Return lst
    End Function

    ''' <summary>
    ''' Default property that returns a column total over the parent items plus all their split
    ''' rows. A date before the boundary (and not the default) returns the raw sum of earlier items.
    ''' Exactly the boundary date returns that sum divided by the fixed factor and rounded. Any
    ''' other date, including the default, returns the converted earlier sum plus the raw later sum.
    ''' Saldo items never count, the date does not otherwise limit the items, and an unknown column
    ''' name returns 0.
    ''' </summary>
    Default Public ReadOnly Property GetSaldo(sColName As String, _
                                               Optional dtDatum As DateTime = Nothing _
                                              ) As Decimal
      Get
        ' Copies the parent into an array and appends every split row, so the sums include the
        ' Kontenabgleich parts as displayed.
        Dim list() As clsAktoListItem = New clsAktoListItem(_parent.Count - 1) {}
        _parent.CopyTo(list, 0)
        For Each Arr As clsAktoListItem() In (From p In _parent Where p.arrKtoAbgl.Length > 0 Select p.arrKtoAbgl)
          Array.Resize(list, list.Length + Arr.Length)
          Arr.CopyTo(list, list.Length - Arr.Length)
        Next

        Select Case sColName
          Case "Ausl.", "A", "Auslagen"

            If dtDatum <= #12/31/2001# And dtDatum > Nothing Then
              Return (From v As clsAktoListItem In list Where v.dtDatum < #1/1/2002# And Not v.eType = clsAktoListItem.eAktoItemType.Saldo Select v.dAuslagen).Sum()
            ElseIf dtDatum = #1/1/2002# Then
              Return RAMain.RARundeKaufm(Convert.ToDouble((From v As clsAktoListItem In list Where v.dtDatum < #1/1/2002# And Not v.eType = clsAktoListItem.eAktoItemType.Saldo Select v.dAuslagen).Sum() / 1.95583D))
            Else
              Return RAMain.RARundeKaufm(Convert.ToDouble((From v As clsAktoListItem In list Where v.dtDatum < #1/1/2002# And Not v.eType = clsAktoListItem.eAktoItemType.Saldo Select v.dAuslagen).Sum() / 1.95583D)) _
                  + Convert.ToDouble((From v As clsAktoListItem In list Where v.dtDatum > #12/31/2001# And Not v.eType = clsAktoListItem.eAktoItemType.Saldo Select v.dAuslagen).Sum())
            End If

          Case "Geb.", "G", "Gebühren"

            If dtDatum <= #12/31/2001# And dtDatum > Nothing Then
              Return (From v As clsAktoListItem In list Where v.dtDatum < #1/1/2002# And Not v.eType = clsAktoListItem.eAktoItemType.Saldo Select v.dGebuehren).Sum()
            ElseIf dtDatum = #1/1/2002# Then
              Return RAMain.RARundeKaufm(Convert.ToDouble((From v As clsAktoListItem In list Where v.dtDatum < #1/1/2002# And Not v.eType = clsAktoListItem.eAktoItemType.Saldo Select v.dGebuehren).Sum() / 1.95583D))
            Else
              Return RAMain.RARundeKaufm(Convert.ToDouble((From v As clsAktoListItem In list Where v.dtDatum < #1/1/2002# And Not v.eType = clsAktoListItem.eAktoItemType.Saldo Select v.dGebuehren).Sum() / 1.95583D)) _
                  + Convert.ToDouble((From v As clsAktoListItem In list Where v.dtDatum > #12/31/2001# And Not v.eType = clsAktoListItem.eAktoItemType.Saldo Select v.dGebuehren).Sum())
            End If

          Case "Fremdg.", "F", "Fremdgeld"

            If dtDatum <= #12/31/2001# And dtDatum > Nothing Then
              Return (From v As clsAktoListItem In list Where v.dtDatum < #1/1/2002# And Not v.eType = clsAktoListItem.eAktoItemType.Saldo Select v.dFremdgeld).Sum()
            ElseIf dtDatum = #1/1/2002# Then
              Return RAMain.RARundeKaufm(Convert.ToDouble((From v As clsAktoListItem In list Where v.dtDatum < #1/1/2002# And Not v.eType = clsAktoListItem.eAktoItemType.Saldo Select v.dFremdgeld).Sum() / 1.95583D))
            Else
              Return RAMain.RARundeKaufm(Convert.ToDouble((From v As clsAktoListItem In list Where v.dtDatum < #1/1/2002# And Not v.eType = clsAktoListItem.eAktoItemType.Saldo Select v.dFremdgeld).Sum() / 1.95583D)) _
                  + Convert.ToDouble((From v As clsAktoListItem In list Where v.dtDatum > #12/31/2001# And Not v.eType = clsAktoListItem.eAktoItemType.Saldo Select v.dFremdgeld).Sum())
            End If

          Case "Vorsch.", "V", "Vorschüsse"

            If dtDatum <= #12/31/2001# And dtDatum > Nothing Then
              Return (From v As clsAktoListItem In list Where v.dtDatum < #1/1/2002# And Not v.eType = clsAktoListItem.eAktoItemType.Saldo Select v.dVorschuss).Sum()
            ElseIf dtDatum = #1/1/2002# Then
              Return RAMain.RARundeKaufm(Convert.ToDouble((From v As clsAktoListItem In list Where v.dtDatum < #1/1/2002# And Not v.eType = clsAktoListItem.eAktoItemType.Saldo Select v.dVorschuss).Sum() / 1.95583D))
            Else
              Return RAMain.RARundeKaufm(Convert.ToDouble((From v As clsAktoListItem In list Where v.dtDatum < #1/1/2002# And Not v.eType = clsAktoListItem.eAktoItemType.Saldo Select v.dVorschuss).Sum() / 1.95583D)) _
                  + Convert.ToDouble((From v As clsAktoListItem In list Where v.dtDatum > #12/31/2001# And Not v.eType = clsAktoListItem.eAktoItemType.Saldo Select v.dVorschuss).Sum())
            End If

          Case Else
            Return Nothing

        End Select
      End Get

    End Property

    Private Function FindAktenClass(sAkte As String) As stm.clsAkte Implements IAktoList.FindAktenClass
      Return _parent.FindAktenClass(sAkte)
    End Function

    Private Function GesamtsaldenAktualisieren() As Boolean

      Return True

    End Function

    ''' <summary>
    ''' Returns the sorted file numbers that have ledger files. In AKTNEU mode they come from the
    ''' XML file names; otherwise each two-digit file (or its u variant) is read on a
    ''' BackgroundWorker that parses every header with ParseRow_1. With Spezial.iFlag 1 only the del
    ''' folder is scanned; with bArchivierte the active folder is scanned first, then del.
    ''' ReadingFile, AddingAkte and Ready report progress.
    ''' </summary>
    Private Function GetBebuchteAkten() As List(Of String) Implements IAktoList.GetBebuchteAkten

      Dim sFilter As String = String.Empty

      If _parent.Filter.Spezial.iFlag = 1 Then
        sFilter = "del\"
      End If

      _lstAkten = New List(Of AktenNr)
      _bWorking = True
      Dim lstR As New List(Of String)

      Do ' alle akten aktualisieren bzw. bebuchte akten suchen
        If RARuntime.Instance.RADat(260).Contains("AKTNEU") Then
          ' Only four-character directory names made of digits are treated as year folders.
          Dim d = IO.Directory.GetDirectories(sAktPath & sFilter, "????", IO.SearchOption.AllDirectories)

          For Each v As String In d
            If RARight(v, 4) Like "####" Then
              For Each file In IO.Directory.GetFiles(v & sFilter)
                Dim oAktenNr As AktenNr
                Dim f = IO.Path.GetFileName(file)
                ' Fields are read at fixed positions of names written by AktenkontoDateinameNeu:
                ' the last two year digits, the six-digit number and the two-digit sub-number. So
                ' 2008 001234 02.xml becomes 1234/08-2, and sub-number 00 adds no suffix.
                Dim m1 As Int32 = CInt(RASubString(f, 2, 2))
                Dim m2 As Int32 = CInt(RASubString(f, 5, 6))
                Dim sM1 As String = m2.ToString
                Dim sM2 As Int32 = CInt(RASubString(f, 12, 2))
                Dim aktnr As String = sM1 & "/" & m1.ToString("00")
                If sM2 > 0 Then
                  aktnr &= "-" & sM2.ToString
                End If
                oAktenNr = New AktenNr(aktnr)
                ' Numbers already collected are skipped, since the del folder and the active
                ' folder may hold the same number.
                If _lstAkten.FirstOrDefault(Function(x) x.sAktenNr.Equals(oAktenNr.sAktenNr)) Is Nothing Then
                  _lstAkten.Add(oAktenNr)
                End If
              Next
            End If
          Next
        Else
          Dim lstWorkers As New List(Of ComponentModel.BackgroundWorker)
          ' Only the top level of the akt folder is listed; the del subfolder is handled in a
          ' second pass of the Do loop.
          Dim sFiles() As String = IO.Directory.GetFiles(sAktPath & sFilter)

          For Each Item In sFiles

            ' DoEvents keeps the UI responsive and lets completion callbacks, and a cancel through
            ' bWorking, arrive while files are being queued.
            Application.DoEvents()

            If Not _bWorking Then
              For Each bwrk As ComponentModel.BackgroundWorker In lstWorkers
                bwrk.CancelAsync()
              Next
              Exit Do
            End If

            Dim sName As String = IO.Path.GetFileName(Item)

            ' Only names of exactly two digits, optionally followed by u, are ledger files.
            If System.Text.RegularExpressions.Regex.IsMatch(sName, "^[0-9]{2}$") _
               OrElse System.Text.RegularExpressions.Regex.IsMatch(sName, "^[0-9]{2}u$") _
            Then

              RaiseEvent ReadingFile(Item)

              Dim wkr As New ComponentModel.BackgroundWorker
              lstWorkers.Add(wkr)

              ' One worker per file. Results are merged only in RunWorkerCompletedHandler, which
              ' BackgroundWorker raises on the starting thread when that thread has a Windows
              ' Forms context.
              AddHandler wkr.DoWork, AddressOf GetAktenFromFile
              AddHandler wkr.RunWorkerCompleted, AddressOf RunWorkerCompletedHandler

              wkr.RunWorkerAsync(Item)

            End If

          Next

          ' Waits for every worker while pumping messages; the completion handlers run inside
          ' these DoEvents calls.
          For Each wkr In lstWorkers
            Do While wkr.IsBusy
              Application.DoEvents()
            Loop
          Next
        End If

        ' A second pass over del runs only when archived files are requested and that pass has not
        ' run yet.
        If _parent.Filter.Optionen.bArchivierte And sFilter.Length = 0 Then
          sFilter = "del\"
        Else
          Exit Do
        End If

      Loop

      _bWorking = False
      RaiseEvent Ready(_lstAkten.Count)

      ' Sorting uses AktenNr's own comparison; afterwards the field is cleared and reset to
      ' Nothing.
      _lstAkten.Sort()
      For Each Akte As AktenNr In _lstAkten
        lstR.Add(Akte.sAktenNr)
      Next

      _lstAkten.Clear()
      _lstAkten = Nothing
      Return lstR

    End Function

    ''' <summary>
    ''' Worker body: reads one legacy file, parses each header with ParseRow_1, and returns the
    ''' distinct file numbers found as e.Result. It runs off the UI thread, so AddingAkte handlers
    ''' are called there too.
    ''' </summary>
    Private Sub GetAktenFromFile(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
      Dim lstResult As New List(Of AktenNr)

      Dim rows As String() = ReadAktoFile(e.Argument.ToString)

      For Each row As String In rows.Where(Function(x) x.TrimStart.StartsWith("#")).ToArray
        Dim newItem As New clsAktoListItem(Me) With {.sSource = e.Argument.ToString}
        ParseRow_1(row.Trim.Substring(1), newItem)

        If Not newItem.sAkte.Length = 0 AndAlso lstResult.FirstOrDefault(Function(x) x.sAktenNr.Equals(newItem.sAkte)) Is Nothing Then
          lstResult.Add(New AktenNr(newItem.sAkte))
          RaiseEvent AddingAkte(newItem.sAkte)
        End If
      Next

      e.Result = lstResult
    End Sub

    ''' <summary>
    ''' Appends one worker's results; numbers are made distinct only within each file, not across
    ''' files here.
    ''' </summary>
    Private Sub RunWorkerCompletedHandler(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs)
      _lstAkten.AddRange(CType(e.Result, List(Of AktenNr)))
    End Sub

#End Region

#Region "AKBU2FR"

    ''' <summary>
    ''' Formats an amount text with the current culture's N format: empty text and a lone % become
    ''' 0, and a leading -- or * is dropped. Any other non-numeric text makes Decimal.Parse throw.
    ''' </summary>
    Private Function ToFormatedValue(sValue As String) As String

      Dim dBValue As Decimal

      If sValue.Length = 0 Then
        dBValue = CDec(0)
        sValue = dBValue.ToString
      ElseIf sValue.StartsWith("--") Then
        sValue = sValue.Substring(2)
      ElseIf sValue.StartsWith("*") Then
        sValue = sValue.Substring(1)
      ElseIf sValue.Equals("%") Then
        dBValue = CDec(0)
        sValue = dBValue.ToString
      End If

      Return Decimal.Parse(sValue).ToString("N")

    End Function

#End Region

#Region "Properties"

    ''' <summary>
    ''' Setting this to False while GetBebuchteAkten runs stops the legacy scan at the next file.
    ''' </summary>
    Public Property bWorking As Boolean
      Get
        Return _bWorking
      End Get
      Set(value As Boolean)
        _bWorking = value
      End Set
    End Property


#End Region

    Public Function AltlDllNeu(sAktennummer As String, values() As Decimal, iInfo As Int32, iMwStAusweis As Int32, Optional sVonDatum As String = "", Optional sBisdatum As String = "") As Int32
      MessageBox.Show(New NotImplementedException().Message, "Funktion: AltlDllNeu", MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Function

    Public Function AltlDll(sAktennummer As String, oGrd As Object, values() As Decimal) As Int32
      MessageBox.Show(New NotImplementedException().Message, "Funktion: AltlDll", MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Function

    Public Sub GetUmstellungsArray(ByRef cArrayDM() As Decimal, ByRef cArrayEURO() As Decimal)
      MessageBox.Show(New NotImplementedException().Message, "Funktion: GetUmstellungsArray", MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Sub

    Public Function Aktenkontodrucken(sAktennummer As String, sAufrufer As String) As Int32
      MessageBox.Show(New NotImplementedException().Message, "Funktion: Aktenkontodrucken", MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Function

    Public Function AktenkontodruckenInBriefDatei(sAktennummer As String, sAufrufer As String) As Int32
      MessageBox.Show(New NotImplementedException().Message, "Funktion: AktenkontodruckenInBriefDatei", MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Function

#Region "IDisposable Support"

    ' To detect redundant calls
    Private disposedValue As Boolean = False

    ''' <summary>
    ''' Clears the parent list on the first call only; later calls change nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
      If Not Me.disposedValue Then
        _parent.Clear()
      End If
      Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
      ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
      Dispose(True)
      GC.SuppressFinalize(Me)
    End Sub

#End Region

    Public ReadOnly Property ListItems As List(Of clsAktoListItem) Implements IAktoList.ListItems
      Get
        Return _parent.ListItems
      End Get
    End Property

#Region "Data Check"

    ''' <summary>
    ''' Checks every two-digit legacy file in sAktPath, three lines at a time, and writes findings
    ''' into a report text. iW counts errors, iSBA counts hints, and iC counts all findings. text
    ''' and icon are set from the most severe kind. When anything was found and RADat(288) contains
    ''' H, the report is saved and opened in Write.exe.
    ''' </summary>
    Public Function CheckDataSource(ByRef text As String, ByRef icon As MessageBoxIcon) As Int32 Implements IAktoList.CheckDataSource
      Dim sAkteList As String() = IO.Directory.GetFiles(sAktPath)
      Dim iAkten As Int32 = 0
      Dim iC As Int32 = 0
      Dim iW As Int32 = 0
      Dim iSBA As Int32 = 0

      Dim sGrundBuchType As String = String.Empty

      Dim aBuchFormat() = {"0a", "0g", "0f", "1a", "1g", "1f", "0v", "0*", "1*", "4a", "4g", "4f", "4v", "4*", "50", "5a", "5f", "5g",
                           "60", "70", "80", "Ho", "9R", "90", "1A", "9y", "9Y", "xx", "H0", "1S", "80ï", "&&", "8Z",
                           "aK", "gK", "fK", "a3", "g3", "f3", "1v", "7m", "5m", "6m", "10", "h*", "2*", "Hm", "R*", "8m", "9m", "2v", "ak", "gk", "fk", "3*"}

      sGrundBuchType = "Protokoll Aktenkontobuchungen prüfen " & Date.Now.ToShortDateString & " " & Date.Now.ToShortTimeString & vbNewLine & vbNewLine

      Cursor.Current = Cursors.WaitCursor

      For Each sAkte In sAkteList

        Application.DoEvents()

        Dim sAkteb As String = IO.Path.GetFileName(sAkte)

        ' u files and other names are not checked, but they still count toward iAkten for the
        ' Testing progress.
        If sAkteb.Length = 2 AndAlso IsNumeric(sAkteb) Then

          RaiseEvent Testing(sAkte, iAkten, sAkteList.Length)

          Dim actLines = ReadAktoFile(sAkte)
          Dim incr = 3

          ' The loop stops when fewer than three lines remain, so a trailing incomplete booking is
          ' not checked.
          For i As Int32 = 0 To actLines.Length - incr Step incr

            Dim buchungszeile1 = actLines(i + 0)
            Dim buchungszeile2 = actLines(i + 1)
            Dim buchungszeile3 = actLines(i + 2)

            ''
            ' prüfung Zeile 1 
            '
            If Not buchungszeile1.Length = 0 AndAlso Not buchungszeile1.ToCharArray()(0) = "#"c Then

              ' A first line without # means the triples are out of step, so further checks of
              ' this file would be meaningless; the file is abandoned after this one error.
              sGrundBuchType &= sAkte & vbNewLine _
                                & "Ungültige Buchungzeile (Prüfung für dieses Konto abgebrochen). " & vbNewLine _
                                & "Zuviele Buchungszeilen!" & vbNewLine _
                                & "[" & buchungszeile1 & "]" & vbNewLine _
                                & "Zeile: " & (i + 1).ToString & vbNewLine & vbNewLine
              iC += 1
              iW += 1
              Exit For ' nächste akte
            End If


            If buchungszeile1.Length = 0 Or buchungszeile2.Length = 0 Or buchungszeile3.Length = 0 Then
              sGrundBuchType &= sAkte & vbNewLine _
                                & "Ungültige Buchungzeile. Leere Buchungszeile!" & vbNewLine _
                                & "[" & buchungszeile1 & "]" & vbNewLine _
                                & "Zeile: " & (i + 1).ToString & vbNewLine & vbNewLine
              iC += 1
              iW += 1
            End If

            If buchungszeile1.Length > 12 Then
              sGrundBuchType &= sAkte & vbNewLine _
                                & "Ungültige Buchungzeile. Zeile zu lang!" & vbNewLine _
                                & "[" & buchungszeile1 & "]" & vbNewLine _
                                & "[" & buchungszeile2 & "]" & vbNewLine _
                                & "[" & buchungszeile3 & "]" & vbNewLine _
                                & "Zeile: " & (i + 1).ToString & vbNewLine & vbNewLine
              iC += 1
              iW += 1
            End If

            If Not buchungszeile1.Length = 0 AndAlso Not IsNumeric(buchungszeile1.Substring(1)) Then
              sGrundBuchType &= sAkte & vbNewLine _
                                & "Ungültige Buchungzeile. Falscher Datentyp!" & vbNewLine _
                                & "[" & buchungszeile1 & "]" & vbNewLine _
                                & "[" & buchungszeile2 & "]" & vbNewLine _
                                & "[" & buchungszeile3 & "]" & vbNewLine _
                                & "Zeile: " & (i + 1).ToString & vbNewLine & vbNewLine
              iC += 1
              iW += 1
            End If

            ' A header shorter than nine characters cannot hold the number, the type and the six
            ' date digits.
            If buchungszeile1.Length < 9 Then
              sGrundBuchType &= sAkte & vbNewLine _
                                & "Ungültiges Buchungsdatum!" & vbNewLine _
                                & "[" & buchungszeile1 & "]" & vbNewLine _
                                & "Zeile: " & (i + 1).ToString & vbNewLine & vbNewLine
              iC += 1
              iW += 1
            End If

            If (buchungszeile2.EndsWith("60") Or buchungszeile2.EndsWith("50") Or buchungszeile2.EndsWith("70")) _
              AndAlso buchungszeile2.StartsWith("-") Then
              sGrundBuchType &= sAkte & vbNewLine _
                              & "Es wurde ein Betrag mit negativem Vorzeichen gebucht!" & vbNewLine _
                              & "[" & buchungszeile2 & "]" & vbNewLine _
                              & "Zeile: " & (i + 1).ToString & vbNewLine & vbNewLine
              iC += 1
              iW += 1
            End If

            If IllegalCharacter(buchungszeile1) Then
              sGrundBuchType &= sAkte & vbNewLine _
                                & "Zeile 1 enthält ungültige Daten" & vbNewLine _
                                & "[" & buchungszeile1 & "]" & vbNewLine _
                                & "Zeile: " & (i + 1).ToString & vbNewLine & vbNewLine
              iC += 1
              iW += 1
            End If

            Try
              ' Two year digits below 50 map into the 2000s, and all others into the 1900s; a
              ' resulting year after the current one is reported. Only this self-thrown exception
              ' is reported, and parse failures are ignored here.
              Dim jahr As Int32 = CInt(buchungszeile1.Substring(buchungszeile1.Length - 2))
              If jahr + If(jahr < 50, 2000, 1900) > DateTime.Now.Year Then
                Throw New System.ArgumentOutOfRangeException
              End If
            Catch ex As Exception
              If ex.GetType.Equals(GetType(System.ArgumentOutOfRangeException)) Then
                sGrundBuchType &= sAkte & vbNewLine _
                                  & "Zeile 1 enthält ungültiges Datum" & vbNewLine _
                                  & "[" & buchungszeile1 & "]" & vbNewLine _
                                  & "Zeile: " & (i + 1).ToString & vbNewLine & vbNewLine
                iC += 1
                iW += 1
              End If
            End Try

            Dim dt As DateTime = Nothing
            Try

              Dim dateStr As String = buchungszeile1.Substring(buchungszeile1.Length - 6)
              ' The last six characters are checked as dd.mm.yy with the current culture; dt keeps
              ' the parsed date for the tax-rate hint below.
              If Not DateTime.TryParse(dateStr.Substring(0, 2) & "." & dateStr.Substring(2, 2) & "." & dateStr.Substring(4, 2), dt) Then
                Throw New System.InvalidCastException
              End If
            Catch ex As Exception
              If ex.GetType.Equals(GetType(System.InvalidCastException)) Then
                sGrundBuchType &= sAkte & vbNewLine _
                                  & "Zeile 1 enthält ungültiges Datum" & vbNewLine _
                                  & "[" & buchungszeile1 & "]" & vbNewLine _
                                  & "Zeile: " & (i + 1).ToString & vbNewLine & vbNewLine
                iC += 1
                iW += 1
              End If
            End Try

            ''
            ' prüfung Zeile 2
            '
            Dim bFound = False
            Dim sLongRow2 As String = buchungszeile2.Replace("î", String.Empty)
            sLongRow2 = sLongRow2.Replace("ê", String.Empty)
            sLongRow2 = sLongRow2.Replace("ë", String.Empty)
            sLongRow2 = sLongRow2.Replace("ì", String.Empty)
            sLongRow2 = sLongRow2.Replace("ð", String.Empty)

            If sLongRow2.StartsWith("&þ") Then bFound = True
            If sLongRow2.StartsWith("&ý") Then bFound = True

            If Not bFound Then
              Dim str As String = ""

              RAMain.RASplitABC(sLongRow2, str, "þ")
            End If

            If sLongRow2.Contains("é") Then sLongRow2 = sLongRow2.Substring(0, sLongRow2.IndexOf("é"c))

            If sLongRow2.EndsWith("R*") And Not buchungszeile3.Contains("Storno VR") And Not buchungszeile3.Contains("Storno RA") Then
              ' Zur korrekten Berücksichtigung der Buchung muß eine Aufteilung vorliegen
              If Not buchungszeile2.Contains("g") Then
                ' A paid-advance key R* without g needs an a split. When one is present, the part
                ' before a must equal the part after it; otherwise only a hint is recorded.
                If Not buchungszeile2.Contains("a") Then
                  sGrundBuchType &= sAkte & vbNewLine _
                                 & "Bezahlung VR ohne Aufteilung!" & vbNewLine _
                                 & "[" & buchungszeile2 & "]" & vbNewLine _
                                 & "Zeile: " & (i + 2).ToString & vbNewLine & vbNewLine
                  iC += 1
                  iW += 1
                ElseIf buchungszeile2.Substring(0, buchungszeile2.IndexOf("a")) <> buchungszeile2.Substring(buchungszeile2.IndexOf("a") + 1, buchungszeile2.Length - buchungszeile2.IndexOf("a") - 1) Then
                  sGrundBuchType &= sAkte & vbNewLine _
                                 & "Hinweis: Prüfen, ob Bezahlung VR mit richtiger Aufteilung gebucht ist!" & vbNewLine _
                                 & "[" & buchungszeile2 & "]" & vbNewLine _
                                 & "Zeile: " & (i + 2).ToString & vbNewLine & vbNewLine
                  iC += 1
                  iSBA += 1
                End If
              End If
            End If

            ' Konventionelles ararebuchkonto  
            ' Es ist nicht zu erkennen ob ein MwSt-Satz vorhanden sein muss  
            If RAMain.RADat(23).Contains("RA Programm") Then
              ' If the last character's code is above &HEB, the last three characters are compared
              ' with the accepted keys; otherwise the last two are.
              For iLop As Integer = 0 To UBound(aBuchFormat)
                If Asc(Right(sLongRow2, 1)) > &HEB Then
                  If Right(sLongRow2, 3) = aBuchFormat(iLop) Then
                    bFound = True
                    Exit For
                  End If
                Else
                  If Right(sLongRow2, 2) = aBuchFormat(iLop) Then
                    bFound = True
                    Exit For
                  End If
                End If
              Next iLop

              If Not bFound Then
                sGrundBuchType = sGrundBuchType & sAkte & vbNewLine _
                                & "Zeile 2 mit ungültigem Buchungsschlüssel!" & vbNewLine _
                                & "[" & buchungszeile2 & "]" & vbNewLine _
                                & "Zeile: " & (i + 2).ToString & vbNewLine & vbNewLine
                iC += 1
                iW += 1
              End If
            End If
            ' A line longer than 40 characters that contains 80, has no part letters and is not a
            ' text line is reported as too long.
            If buchungszeile2.Length > 40 And InStr(buchungszeile2, "é") = 0 _
            And buchungszeile2.Contains("80") _
            And Not (buchungszeile2.Contains("a") Or buchungszeile2.Contains("f") Or buchungszeile2.Contains("g")) _
            AndAlso (Not buchungszeile2.StartsWith("&") And Not buchungszeile2.EndsWith("&")) Then
              sGrundBuchType = sGrundBuchType & sAkte & vbNewLine _
                & "Zeile 2 mit Buchungsschlüssel ist zu lang!" & vbNewLine _
                & "[" & buchungszeile2 & "]" & vbNewLine _
                & "Zeile: " & (i + 2).ToString & vbNewLine & vbNewLine
              iC += 1
              iW += 1
            End If

            If IllegalCharacter(buchungszeile2) Then
              sGrundBuchType = sGrundBuchType & sAkte & vbNewLine _
                                & "Zeile 2 enthält ungültige Daten" & vbNewLine _
                                & "[" & buchungszeile2 & "]" & vbNewLine _
                                & "Zeile: " & (i + 2).ToString & vbNewLine & vbNewLine
              iC += 1
              iW += 1
            End If

            ''
            ' prüfung zeile 3 
            '
            If buchungszeile3.EndsWith("-1") Then
              sGrundBuchType = sGrundBuchType & sAkte & vbNewLine _
                              & "Hinweis: Zeile 3 enthält ungültigen MwSt-Satz" & vbNewLine _
                              & "[" & buchungszeile3 & "]" & vbNewLine _
                              & "Zeile: " & (i + 3).ToString & vbNewLine & vbNewLine
              iC += 1
              iSBA += 1
            End If

            If IllegalCharacter(buchungszeile3) Then
              sGrundBuchType = sGrundBuchType & sAkte & vbNewLine _
                                & "Zeile 3 enthält ungültige Daten" & vbNewLine _
                                & "[" & buchungszeile3 & "]" & vbNewLine _
                                & "Zeile: " & (i + 3).ToString & vbNewLine & vbNewLine
              iC += 1
              iW += 1
            End If

            If buchungszeile3.EndsWith("ý") Then

              Dim shortRow2 As String = buchungszeile2

              For j As Integer = shortRow2.Length To 1 Step -1
                If Asc(Right(shortRow2, 1)) >= &HE8 Then shortRow2 = Left(shortRow2, Len(shortRow2) - 1)
              Next j

              ' The missing-rate hint is skipped for lines with a, f, y, Y or xx, for keys 50, 60,
              ' 70, aK, gK and fK, and for bookings dated before the DateTime literal in the
              ' condition.
              If Not buchungszeile2.Contains("a") _
              And Not buchungszeile2.Contains("f") _
              And Not buchungszeile2.Contains("y") _
              And Not buchungszeile2.Contains("Y") _
              And Not buchungszeile2.Contains("xx") _
              And Not (shortRow2.EndsWith("50") Or shortRow2.EndsWith("60") Or shortRow2.EndsWith("70") _
                       Or shortRow2.EndsWith("aK") Or shortRow2.EndsWith("gK") Or shortRow2.EndsWith("fK")) _
              AndAlso (dt = Nothing Or dt >= New DateTime(2006, 1, 1)) Then
                sGrundBuchType = sGrundBuchType & sAkte & vbNewLine _
                                  & "Hinweis: In Zeile 3 fehlt der MwSt-Satz" & vbNewLine _
                                  & "[" & buchungszeile3 & "]" & vbNewLine _
                                  & "Zeile: " & (i + 3).ToString & vbNewLine & vbNewLine
                iC += 1
                iSBA += 1
              End If
            End If


            If buchungszeile2.EndsWith("0g") And buchungszeile2.Contains("a0g") Then
              sGrundBuchType = sGrundBuchType & sAkte & vbNewLine _
                              & "In Zeile 2 falscher Buchungsaufbau" & vbNewLine _
                              & "[" & buchungszeile1 & "]" & vbNewLine _
                              & "[" & buchungszeile2 & "]" & vbNewLine _
                              & "[" & buchungszeile3 & "]" & vbNewLine _
                              & "Zeile: " & (i + 3).ToString & vbNewLine & vbNewLine
              iC += 1
              iW += 1

            End If
          Next

        End If

        iAkten += 1

      Next

      Cursor.Current = Cursors.Default

      ' Errors take precedence over hints in the message returned through text and icon.
      If iW > 0 Then
        text = "Bei der Prüfung ist ein Dateifehler in den Aktenkonten aufgetreten. Bitte nehmen Sie Kontakt mit dem SELVOLIO Programmsupport auf."
        icon = MessageBoxIcon.Exclamation
      ElseIf iSBA > 0 Then
        text = "Die Prüfung der Aktenkonten ergab keine Dateifehler. Es gibt jedoch Hinweise zu einzelnen Buchungen. Diese werden beim Lesen der Aktenkonten automatisch korrigiert."
        icon = MessageBoxIcon.Information
      Else
        text = "Bei der Prüfung der Aktenkontobuchungen wurden keine Fehler gefunden."
        icon = MessageBoxIcon.Information
      End If

      If (iC > 0 Or iW > 0 Or iSBA > 0) And RAMain.RADat(288).Contains("H") Then
        Dim path As String = datei_schreiben(sGrundBuchType)
        Process.Start("Write.exe", path)
      End If
    End Function

    Private Function IllegalCharacter(sZeile As String) As Boolean
      ' checks if the line contains CHR(0) or CHR(27)
      Return sZeile.Contains(ChrW(0)) OrElse sZeile.Contains(ChrW(27))
    End Function

    ''' <summary>
    ''' Writes the report to AKT\AKBPRO.TXT in the pool path, replacing any earlier report, and
    ''' returns the path. FileMode.Create empties the file, so the seek to the end starts at
    ''' position zero.
    ''' </summary>
    Private Function datei_schreiben(text As String) As String

      Dim file As String =
        IO.Path.Combine(RAMain.RAPlatz.sPoolPath, "AKT\AKBPRO.TXT")

      Dim fs As New System.IO.FileStream(file,
        System.IO.FileMode.Create, System.IO.FileAccess.Write)

      Using sw As New System.IO.StreamWriter(DirectCast(fs, IO.Stream), System.Text.Encoding.Default)
        sw.BaseStream.Seek(0, System.IO.SeekOrigin.End)

        ' Splitting at CR leaves each following line starting with its LF, which is removed so
        ' that every CRLF break becomes a single line.
        For Each line As String In text.Split(Chr(13))
          If line.StartsWith(vbLf) Then
            sw.WriteLine(line.Substring(1))
          Else
            sw.WriteLine(line)
          End If
        Next

        ' Flushes the buffer to the underlying stream, and also flushes the underlying stream.
        sw.Close()
      End Using

      fs.Close()

      Return file

    End Function

#End Region

    ''' <summary>
    ''' Writes text edits, deletions and new text rows for one file back to its legacy ledger file.
    ''' All items are expected to belong to the file of the first item, and the list must not be
    ''' empty; the u variant is used when that item's sSource ends in u. The file is reread first,
    ''' and if it changed since the previous read, 666 is returned and nothing is written. Otherwise
    ''' the old file is kept as .SIK, and the new lines are written and reread.
    ''' </summary>
    Public Function SaveChanges(lstChanged As List(Of clsAktoListItem)) As Integer _
    Implements IAktoList.SaveChanges


      ' Wir holen den Originaltext aus der Textdatei. Koennte durch Aktualisierungen geändert sein. 
      Dim sN As String = AktenkontoDateiName(lstChanged(0).sAkte)
      If Not String.IsNullOrEmpty(lstChanged(0).sSource) AndAlso lstChanged(0).sSource.EndsWith("u") Then
        sN = IO.Path.Combine(IO.Path.GetDirectoryName(sN), lstChanged(0).sSource)
      End If

      ' This read compares against the content of the previous ReadAktoFile call, normally the
      ' Fill that produced these items.
      Dim akto As String() = ReadAktoFile(sN)

      If Me._prevContentHasChanged Then
        ' Die Datei wurde seit dem letzten Einlesen verändert; die Änderungen werden nicht geschrieben (Fehlercode 666)
        Return 666
      End If

      Dim aNEW = New String() {}

      For Each Item As clsAktoListItem In lstChanged
        If Item.Position > -1 Then
          ' A deleted booking's three lines are overwritten with the marker text and dropped when
          ' the file is assembled below.
          If Item.Guid = "<Deleted>" Then
            For ziel As Int32 = 0 To 2
              akto(Item.Position + ziel) = Item.Guid
            Next
          ElseIf Not Item.Guid.StartsWith("<New>") Then

            Dim ziel As Int32 = Item.Position + If(Item.eType = clsAktoListItem.eAktoItemType.Text, 1, 2)

            ' The file stores text in OEM form, so both the old and the new text are converted
            ' with RAToOem before the replacement.
            If akto(ziel).Contains(RAMain.RAToOem(Item.sOriginalText)) Then
              akto(ziel) = akto(ziel).Replace(RAMain.RAToOem(Item.sOriginalText), RAMain.RAToOem(Item.sText))
              Item.ResetOriginalText()

            ElseIf akto(ziel).Contains("ý") Then
              ' When the old text is not found, the new text is inserted as *text* before the
              ' first ý character of the line.
              akto(ziel) = akto(ziel).Insert(akto(ziel).IndexOf("ý"c), "*" & RAMain.RAToOem(Item.sText) & "*")
            End If

          End If
        End If
      Next

      If lstChanged.Any(Function(x) x.Guid.StartsWith("<New>") AndAlso x.Position > -1) Then
        Dim iOffSet As Int32 = 3
        ' New rows are inserted in ascending Position, after all edits have used the original
        ' indexes. Each insertion shifts everything after it by three lines, so iOffSet grows by
        ' three per row and keeps pointing just past the anchor booking's lines.
        For Each Item In lstChanged.Where(Function(x) x.Guid.StartsWith("<New>") AndAlso x.Position > -1).OrderBy(Function(x) x.Position)
          Array.Resize(akto, akto.Length + 3)
          ' Shifts everything from the insertion point down by three. The new header line keeps a
          ' copy of the anchor booking's header, so the text row gets the same number, type and
          ' date.
          For zeile As Int32 = akto.Length - 1 To Item.Position + iOffSet Step -1
            akto(zeile) = akto(zeile - 3)
          Next
          akto(Item.Position + iOffSet + 1) = String.Format("&{0}&&", RAMain.RAToOem(Item.sText).Trim)
          akto(Item.Position + iOffSet + 2) = "&"
          If Not String.IsNullOrEmpty(Item.sDiktatzeichen) Then
            akto(Item.Position + iOffSet + 2) &= Chr(254) & Item.sDiktatzeichen
          End If
          akto(Item.Position + iOffSet + 2) &= Chr(255) & (Guid.NewGuid()).ToString()
          iOffSet += 3
        Next

      End If

      ' Lines holding the deletion marker are filtered out while the remaining lines are copied.
      For Each line In akto.Where(Function(x) Not x.Equals("<Deleted>"))
        Array.Resize(aNEW, aNEW.Length + 1)
        aNEW(aNEW.Length - 1) = line
      Next

      ' Drops the empty element left by the file's final CRLF; WriteAllLines adds the line break
      ' back, so no extra blank line is written.
      If aNEW(aNEW.Length - 1).Length = 0 Then Array.Resize(aNEW, aNEW.Length - 1)

      ' Only the latest backup is kept: an existing .SIK file is deleted before the current file
      ' is renamed to it.
      If IO.File.Exists(sN & ".SIK") Then IO.File.Delete(sN & ".SIK")
      Rename(sN, sN & ".SIK")
      ' Written in the system ANSI encoding, the same one ReadAktoFile uses. The read after it
      ' stores the new hash, so the next save does not treat this write as an outside change.
      IO.File.WriteAllLines(sN, aNEW, System.Text.Encoding.Default)

      ' #74918
      ReadAktoFile(sN)

    End Function
  End Class

End Namespace
