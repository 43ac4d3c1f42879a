' Loads cost entries that are stored as one XML file per entry under the pool's ZeitXML year
' folders, filters them, and writes changed entries back. Fill asks GetFileNames for candidate
' files by year folder and file-name pattern. ReadFile deserializes each file into a flat line
' array, and FastPreFilter may trim it. The *OK checks then map fixed line offsets onto a new item
' and throw to reject lines, before a typed item is appended to the parent clsKostenDaten list.
' Save walks that same parent list, serializes each changed entry to its existing or a newly named
' file, deletes flagged ones, and records every write in a monthly log per Akte through
' savexmlLog. ArchiviereKosten and ReakiviereKosten move entry files into and out of an archiv
' subfolder.
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading
Imports System.Management
Imports System.Xml
Imports System.Xml.Serialization
Imports galvolin.common.ramain
Imports galvolin.dat
Imports galvolin.rec
Imports galvolin.fib.Rechnungen
Imports galvolin.zwv

Namespace Kosten
   ''' <summary>
   ''' Implements IKostenDaten on top of the parent clsKostenDaten. The parent owns the item list;
   ''' this class supplies file reading, parsing and writing, and forwards sorting and ListItems to
   ''' the parent.
   ''' </summary>
   <Serializable>
   Friend Class clsCloud
      Implements IKostenDaten

      ' Die Angaben der aktuell geladenen Filterdaten
      Private m_CFilter As clsKostenFilter

      ' Raised to indicate the progress and status of a long-running operation (Fill).
      Public Event Progress As IKostenDaten.ProgressEventHandler Implements IKostenDaten.Progress
      Public Event Status As IKostenDaten.StatusEventHandler Implements IKostenDaten.Status

      ' Eine Liste mit den eingepflegten Kostenarten
      Private m_lstKostenarten As List(Of clsKostenArt)

      ' Eine Liste mit den eingepflegten Stundenhonoraren
      Private m_lstZeithonorare As System.Collections.Generic.List(Of strucStundensatz)

      ' Die Liste der Kosten der richtigen Implementierung
      Private m_Parent As clsKostenDaten

      ' Flag soll die Möglichkeit zur Änderung setzen oder löschen
      Private m_bReadOnly As Boolean

      ' Flag soll ein Archivieren der Kosten unterstützen
      Private m_barchiviert As Boolean

      ' Flag gibt an, dass die geparsten Kosten in ZHII gespeichert werden sollen
      Private m_Konvertierung As Boolean

      ''' <summary>
      ''' Creates an item bound to this data source and appends it to the parent list. If Add
      ''' throws, CancelNew removes it again by its index, yet the new item is still returned to the
      ''' caller.
      ''' </summary>
      Protected Function AddNewCore() As Object Implements IKostenDaten.AddNewCore
         ' Neue Liste Kosten erstellen
         Dim tmp = New clsKostenItem(Me)
         Try

            ' In die Liste der Kosten ans Ende einfügen
            m_Parent.Add(tmp)
         Catch ex As Exception
            m_Parent.CancelNew(m_Parent.IndexOf(tmp))
         End Try
         Return tmp
      End Function

      ' Der Konstruktor
      Public Sub New(ByRef Parent As clsKostenDaten)
         ' Fill and AddNewCore append into this parent and Save iterates it, so loading and saving
         ' share one list.
         m_Parent = Parent
      End Sub

      Private Property bReadOnly() As Boolean Implements IKostenDaten.bReadOnly
         Get
            Return m_bReadOnly
         End Get
         Set(ByVal Value As Boolean)
            m_bReadOnly = Value
         End Set
      End Property

      ''' <summary>
      ''' Each source file yields a string array in which one entry occupies ten consecutive lines:
      ''' +0 Akte, +1 date with an optional "|invoice number", +2 type key, +3 remark, +4 rate key
      ''' or VAT/kilometre rate, +5 SB|DZ, +6 and +7 type-specific values, +8 amount, +9 copy group.
      ''' Fill returns 0 after all files are read.
      ''' </summary>
      Private Function Fill(ByRef CFilter As clsKostenFilter) As Integer Implements IKostenDaten.Fill
         Dim sLines As String()
         Dim Item As IKostenItem
         Dim Zeit As Zeithonorar
         Dim Reise As Reisekosten
         Dim Kopie As Kopien
         Dim Hebe As Hebegebuehr

         ' The filter is kept so that isLocked can test it later.
         m_CFilter = CFilter

         ' Die in Frage kommenden Dateien auslesen
         For Each sDatei As String In GetFileNames(CFilter)

            ' An empty array makes the inner loop skip the file. This happens for an unreadable
            ' file or, with a single-day filter, when no matching date line exists.
            sLines = FastPreFilter(ReadFile(sDatei), CFilter)
            RaiseEvent Status(sDatei & " wird gelesen ...")
            ' Progress restarts for each file, so the percentage reported below is relative to the
            ' current file only.
            RaiseEvent Progress(0)

            ' das Array mit den Zeilenwerten (Kostenwerten) durchlaufen
            For iCost As Integer = 0 To sLines.Length - 1
               ' The checks below throw ArgumentOutOfRangeException to drop an entry that fails
               ' the filter. They throw the message "MatchFailed" when the first line is not an
               ' Akte line. The Catch blocks decide how far iCost moves in each case.
               Try
                  ' zuerst die sichtbaren Spalten
                  Item = New clsKostenItem(Me)
                  ' The file path becomes the ID, which Save reuses as the target path for entries
                  ' that carry keStateSaved.
                  Item.ID = sDatei
                  ' keStateSaved marks entries that came from disk, so Save rewrites their own
                  ' file instead of naming a new one.
                  Item.State = eKostenState.keStateSaved

                  ' Die Akte prüfen
                  AkteOK(sLines(iCost + 0), Item, CFilter)

                  ' Datum prüfen
                  DatumOK(sLines(iCost + 1), Item, CFilter)

                  ' Kostenarten kontrollieren
                  KostenartOK(sLines(iCost + 2), Item, CFilter)

                  ' Bemerkung kontrollieren
                  BemerkungOK(sLines(iCost + 3), Item, CFilter)

                  ' SBDZ  kontrollieren
                  SbDzOK(sLines(iCost + 5), Item, CFilter)

                  ' Betrag anpassen und prüfen
                  BetragOK(sLines(iCost + 8), Item, Nothing)

                  ' AktenDetails prüfen
                  AktenDetailsOK(Item, CFilter)

                  ' State anpassen und prüfen
                  StateOK(Item, CFilter)

                  ' Item in die Liste einfügen
                  ' Hier greift der Löschen Prozess nach Anlage einer Kostenart bei Rechnung
                  Item.State = Item.State And Not eKostenState.keStateDeleted

                  ' Item.Type is read after KostenartOK has assigned TypeKey. Each handled type is
                  ' rebuilt as its subclass, and only that object, not Item, is added to the
                  ' parent.
                  Select Case Item.Type
                     Case eKostenArt.dtZeithonorar
                        ' Stundensatz prüfen, bzw. Bearbeitung anstoßen
                        StundensatzOK(sLines(iCost + 4), Item, CFilter)

                        Zeit = New Zeithonorar(Me)
                        Item.CopyTo(Zeit)
                        ' The rate key from line +4 is stored and resolved to its amount through
                        ' the cached rate list.
                        Zeit.HonorarSchluessel = sLines(iCost + 4)
                        Zeit.HonorarBetrag = GetHonorarBetrag(Zeit.HonorarSchluessel)
                        ' Minuten setzen
                        Zeit.Minuten = Zeit.Parse(sLines(iCost + 6), sLines(iCost + 7))
                        ' Rundungsminuten?
                        If CFilter.iRundungsMinuten > 0 Then
                           ' Minutes are rounded up to the next multiple of iRundungsMinuten. With
                           ' 15, for example, 47 Mod 15 = 2, so 47 + 13 = 60. Exact multiples and
                           ' a setting of 0 leave the minutes as parsed.
                           If Zeit.Minuten Mod CFilter.iRundungsMinuten > 0 Then
                              Zeit.Minuten += CFilter.iRundungsMinuten - (Zeit.Minuten Mod CFilter.iRundungsMinuten)
                           End If
                        End If

                        ' ABRECHENBAR SICHERHEITSHALBER SETZEN
                        Zeit.Abrechenbar = ((Item.State And eKostenState.keStateBillable) = eKostenState.keStateBillable)

                        m_Parent.Add(Zeit)

                     Case eKostenArt.dtReise
                        ' kostenart Besonderheit
                        Reise = New Reisekosten(Me)
                        ' The item is copied once so that SubType is known. For Porto, the VAT
                        ' rate from line +4 is set on Item and the second CopyTo carries it into
                        ' Reise. Otherwise line +4 is the kilometre rate.
                        Item.CopyTo(Reise)
                        If Reise.SubType = eKostenUnterart.dtsPorto Then
                           ' Prefixing "0" lets an empty line parse as 0 and keeps "19" as 019 =
                           ' 19. The dot-to-comma replacement expects the current culture to use a
                           ' comma as decimal separator; for example "0.30" becomes "00,30" = 0.3.
                           Item.MwStSatz = Single.Parse("0" & (sLines(iCost + 4)).Replace(".", ","))
                        End If
                        Item.CopyTo(Reise)
                        If Reise.SubType <> eKostenUnterart.dtsPorto Then
                           Reise.KMSatz = Decimal.Parse("0" & (sLines(iCost + 4)).Replace(".", ","))
                        End If
                        ' Line +6 holds the kilometres and line +7 the share text, both taken as
                        ' they stand.
                        Reise.Kilometer = Single.Parse("0" & sLines(iCost + 6))
                        Reise.Anteil = sLines(iCost + 7)

                        m_Parent.Add(Reise)

                     Case eKostenArt.dtKopie
                        ' kostenart Besonderheit
                        Kopie = New Kopien(Me)
                        Item.CopyTo(Kopie)
                        ' A dot on the amount line marks a money value, which is copied from the
                        ' already parsed Betrag. Otherwise the line is a whole page count.
                        If sLines(iCost + 8).Contains(".") Then
                           ' Der Kopiebetrag ist keine Anzahl
                           Kopie.KopieBetrag = Item.Betrag
                        Else
                           Kopie.Anzahl = Integer.Parse(sLines(iCost + 8))
                           If sLines(iCost + 7).Contains("|") Then
                              ' A line +7 of the form "x|n" supplies n as the colour page count;
                              ' for example "0|4" gives 4.
                              Kopie.AnzahlFarbe = Integer.Parse(sLines(iCost + 7).Split(New Char() {"|"c})(1))
                           End If
                        End If
                        ' Kopienart ablegen 'KopienGruppe
                        Kopie.GroupName = sLines(iCost + 9)

                        m_Parent.Add(Kopie)

                     Case eKostenArt.dtHebegebuehr
                        Hebe = New Hebegebuehr(Me)
                        ' The VAT rate is set on Item before CopyTo so that Hebe receives it.
                        Item.MwStSatz = Single.Parse("0" & sLines(iCost + 4).Replace(".", ","))
                        Item.CopyTo(Hebe)
                        ' kostenart Besonderheit
                        Hebe.Geschaeftswert = Decimal.Parse(sLines(iCost + 3))
                        Hebe.Notariat = sLines(iCost + 8)
                        m_Parent.Add(Hebe)
                     Case eKostenArt.dtHonorarauslagen
                        ' No subclass exists for this type, so the rate is written straight onto
                        ' the item that is added.
                        Item.MwStSatz = Single.Parse("0" & sLines(iCost + 4).Replace(".", ","))
                        m_Parent.Add(Item)
                     Case Else
                        ' Any other type is added as the plain parsed item.
                        m_Parent.Add(Item)
                  End Select

                  ' Achtung: Bei der Konvertierung von XML zu ZEITXML werden alle Werte ohne Mwst berechnet, der Betrag ist jedoch brutto.
                  ' Dadurch wird automatisch ein neuer Mwst Betrag berechnet!
                  ' Da die Mwstanteile in der Zeitxml auf Brutto basieren, müssen diese rückwirkend gerechnet werden
                  Dim Item2 = m_Parent(m_Parent.Count - 1)
                  ' The VAT amount is computed on the element just appended, which is the last one
                  ' in the parent list, not Item itself.
                  Dim MwStSatz As Double
                  ' A stored rate of 0 falls back to the rate valid on the entry date. A
                  ' percentage above 1 is turned into a fraction. Any other rate leaves MwStSatz
                  ' at its default 0, so no VAT results.
                  If Item2.MwStSatz = 0 Then
                     MwStSatz = modCommon.MwST_fuer_Datum(Item.Datum) / 100.0F
                  ElseIf Item2.MwStSatz > 1 Then
                     MwStSatz = Item2.MwStSatz / 100.0F
                  End If
                  Item2 = Nothing

                  Dim itmp As clsKostenItem = m_Parent(m_Parent.Count - 1)
                  ' For example, Betrag 100.00 at 19 gives 0.19 and MwStBetrag 19.00. Half-cent
                  ' results round to even, so 0.125 becomes 0.12. The full Betrag is then taken as
                  ' the gross amount.
                  itmp.MwStBetrag = Math.Round(itmp.Betrag * MwStSatz, 2, System.MidpointRounding.ToEven)
                  itmp.BruttoBetrag = itmp.Betrag

                  If (Item.Type = eKostenArt.dtTelefon And Not modCommon.RAMain.RADat(141).Contains("L")) Then
                  End If

                  ' Together with the For step of 1, this advances iCost by ten, to the first line
                  ' of the next entry.
                  iCost += 9

               Catch ex As ArgumentOutOfRangeException
                  ' A filter rejection skips the whole ten-line entry.
                  iCost += 9

               Catch ex As Exception
                  ' "MatchFailed" adds nothing here, so the loop moves on by a single line and
                  ' tries the next line as a possible Akte line.
                  If ex.Message.Equals("MatchFailed") Then
                     ' do nothing ' Kostenzeile verwerfen
                  Else
                     ' Any other failure, such as a bad date or number, is shown to the user and
                     ' the entry is skipped.
                     MessageBox.Show(ex.Message, "Fill", MessageBoxButtons.OK, MessageBoxIcon.Error)
                     iCost += 9
                  End If
               End Try
               ' For example, with a 20-line array iCost is 9 after the first entry, which is
               ' reported as 45.
               RaiseEvent Progress(CInt(iCost * 100 / sLines.Length))
            Next
            RaiseEvent Status(sDatei & " wird gelesen ... - OK")
         Next

         ' Sort(0) orders the complete parent list once after all files are read.
         Sort(0)
         RaiseEvent Progress(0)
         RaiseEvent Status("Daten wurden erfolgreich gelesen.")
         Return 0
      End Function

      ''' <summary>
      ''' Moves all archived files of one Akte back. The filter pins the Akte range to sAktennummer,
      ''' so GetFileNames searches only that Akte's year folder under ZeitXML\archiv\ and matches
      ''' its formatted file-name prefix.
      ''' </summary>
      Public Function ReakiviereKosten(ByVal sAktennummer As String) As Boolean
         Dim bAusgabe As Boolean
         Dim CFilter = New clsKostenFilter
         Dim lstDateien As List(Of String)

         CFilter.sAkteNr.von = sAktennummer
         CFilter.sAkteNr.bis = sAktennummer
         CFilter.bAbgelegteAkten = True

         lstDateien = GetFileNames(CFilter, "archiv\")

         For Each dat As String In lstDateien
            Try
               ' Removing "archiv\" from the path yields the matching live folder. A failed move,
               ' for example when a file already exists at the target, is ignored.
               File.Move(dat, dat.Replace("archiv\", ""))
            Catch ex As Exception

            End Try
         Next

         Return bAusgabe
      End Function

      ''' <summary>
      ''' Moves each given file from a ZeitXML folder into the matching archiv folder; for example,
      ''' ...\ZeitXML\2017\a.xml goes to ...\zeitxml\archiv\2017\a.xml.
      ''' </summary>
      Public Function ArchiviereKosten(ByVal lstDateien As List(Of String)) As Boolean
         Dim bAusgabe As Boolean
         Dim sPfad As String

         For iDat As Integer = 0 To lstDateien.Count - 1
            ' The replacement works on the lowercased path, so the target path is in lower case.
            ' The folder is created first because File.Move does not create directories.
            sPfad = lstDateien(iDat).Substring(0, lstDateien(iDat).LastIndexOf("\")).ToLower.Replace("zeitxml", "zeitxml\archiv")
            If Not Directory.Exists(sPfad) Then Directory.CreateDirectory((sPfad))
            Try
               ' Move errors are swallowed, so a file that cannot be moved stays where it is.
               File.Move(lstDateien(iDat), lstDateien(iDat).ToLower.Replace("zeitxml", "zeitxml\archiv"))
            Catch ex As Exception

            End Try
         Next

         Return bAusgabe
      End Function

      Public WriteOnly Property archiviert As Boolean Implements IKostenDaten.archiviert
         Set(ByVal value As Boolean)
            ' When set, Save writes entries below an Archiv subfolder of the year folder.
            m_barchiviert = value
         End Set
      End Property

      Public WriteOnly Property konvertierung As Boolean Implements IKostenDaten.konvertierung
         Set(ByVal value As Boolean)
            m_Konvertierung = value
         End Set
      End Property

      ''' <summary>
      ''' Schreibt Manipulierrte Kosten zurück in die entsprechenden ZEITXMLs
      ''' </summary>
      Private Function Save() As Integer Implements IKostenDaten.Save
         ' The value returned is the number of XML files written plus what SaveToZHII reports.
         ' Deletions are not counted.
         Dim Index As Integer
         Dim sPfad(9) As String
         Dim sKosten(9) As String
         Dim sNewFilename As String = String.Empty
         Dim ColKosten As System.Collections.Generic.IEnumerator(Of IKostenItem)
         Dim sPoolAkte As String = String.Empty

         Dim iRes As Integer = 0

         ' iterieren übers parent
         ColKosten = m_Parent.GetEnumerator
         While ColKosten.MoveNext
            Index += 1
            ' Every 32nd entry updates the status text and lets the UI process pending messages.
            If Index Mod 32 = 0 Then
               RaiseEvent Status(Index & " Datensätze von " & m_Parent.Count & " geschrieben.")
               Application.DoEvents()
            End If
            ' ist das Kostenitem verändert/schreibenswert?
            If (ColKosten.Current.State And eKostenState.keStateChanged) = eKostenState.keStateChanged Then
               ' When bLizenzZHII is set, time entries are handed to SaveToZHII instead of being
               ' written as XML here.
               If bLizenzZHII AndAlso TypeOf (ColKosten.Current) Is Zeithonorar Then
                  iRes += SaveToZHII(ColKosten.Current)
               Else
                  Array.Clear(sPfad, 0, 9)
                  Array.Clear(sKosten, 0, 9)

                  Dim sArchiv As String = String.Empty
                  If m_barchiviert Then
                     sArchiv = "Archiv\"
                  End If

                  ' Poolname is read through a cast to clsKostenItem, so each changed item must
                  ' derive from it.
                  Dim sPoolname As String = CType(ColKosten.Current, clsKostenItem).Poolname

                  ' Gibt es einen weiteren Pool auf dem die Akte liegt
                  If Not String.IsNullOrEmpty(sPoolname) Then
                     ' Z:\DATEN\Pool (Test)
                     sPoolAkte = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sDatPath)
                     ' "hauptpool" in any letter case maps to DatPath\ZeitXML, and any other pool
                     ' name maps to DatPath\<pool>\ZeitXML. Each path is followed by the optional
                     ' Archiv\ and the Akte year.
                     If sPoolname.ToLower.Equals("hauptpool") Then
                        sPoolAkte += Path.Combine("ZeitXML", sArchiv + FormatAkte(ColKosten.Current.Akte, "yyyy"))
                     Else
                        ' Z:\DATEN\Pool (Test)\ZeitXML\2017
                        sPoolAkte += Path.Combine(sPoolname + "\ZeitXML", sArchiv + FormatAkte(ColKosten.Current.Akte, "yyyy"))
                     End If
                  Else
                     ' wenn nicht --> auf Hauptpool destillieren
                     sPoolAkte = Path.Combine(RARuntime.Instance.RAPlatz.sPoolPath, "ZeitXML" & "\" & sArchiv & FormatAkte(ColKosten.Current.Akte, "yyyy"))
                  End If


                  ' Und abspeichern, falls lt Liste jetzt auch vorhanden.
                  ' ggf. Pfad erzeugen, falls noch nicht vorhanden:
                  If Not Directory.Exists(sPoolAkte) Then
                     Directory.CreateDirectory(sPoolAkte)
                  End If

                  ' Ist schon bekannt, soll aussortiert werden, oder ist neu?
                  If (ColKosten.Current.State And eKostenState.keStateSaved) = eKostenState.keStateSaved Then
                     ' An entry read from disk keeps its original file path, so it is overwritten
                     ' or deleted in place, whatever pool path was computed above.
                     sPoolAkte = ColKosten.Current.ID
                  Else
                     ' Delay, da sonst die msec Identisch sind. 
                     Thread.Sleep(5)
                     ' Dateinamen gemäß gewünschtem Schema:
                     sPoolAkte = sPoolAkte & "\" & FormatAkte(ColKosten.Current.Akte, "yyyy nnnnnn uu") &
                                "-" & DateTime.Now.ToString("yyyyMMdd HHmmssfff") &
                                "-" & RARuntime.Instance.RABenutzer.lNummer.ToString("000") &
                                "-" & ColKosten.Current.Datum.ToString("yyyyMMdd") &
                                ".xml"
                  End If

                  ' New names look like "2017 000123 01-<timestamp to milliseconds>-007-<entry
                  ' date>.xml" for Akte year 2017, number 123, sub-Akte 1 and user 7. The trailing
                  ' entry date is what GetFileNameDatum matches. The 5 ms pause stops two new
                  ' entries from receiving the same timestamp. A name equal to the previous one
                  ' stops in the debugger.
                  If sPoolAkte.Equals(sNewFilename) Then
                     Debugger.Break()
                  End If
                  sNewFilename = sPoolAkte

                  ' The log is written before File.Delete because savexmlLog reads the entry's XML
                  ' from this very file.
                  If (ColKosten.Current.State And eKostenState.keStateDeleted) = eKostenState.keStateDeleted Then
                     savexmlLog(sPoolAkte, (ColKosten.Current.State And eKostenState.keStateDeleted) = eKostenState.keStateDeleted)
                     File.Delete(sPoolAkte)
                  Else
                     ' FileMode.Create truncates an existing file, so a saved entry is fully
                     ' replaced.
                     Using fsStream As Stream = New FileStream(sPoolAkte, FileMode.Create, FileAccess.Write)
                        Dim writer As XmlWriter = New XmlTextWriter(fsStream, Encoding.Unicode)
                        Try
                           Dim Serializer As XmlSerializer
                           ' The serializer is built for the runtime type, so subclass fields such
                           ' as minutes or kilometres are written too, and ReadFile can later
                           ' match that type.
                           Serializer = New XmlSerializer(ColKosten.Current.GetType())
                           Serializer.Serialize(writer, ColKosten.Current)
                           iRes += 1
                        Catch ex As Exception
                           ' A serialization error is reported and not counted as written, but the
                           ' log call below still runs.
                           MessageBox.Show(ex.Message, "Save", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Finally
                           writer.Close()
                        End Try
                     End Using
                     savexmlLog(sPoolAkte, (ColKosten.Current.State And eKostenState.keStateDeleted) = eKostenState.keStateDeleted)
                  End If

               End If
            End If
         End While
         Return iRes
      End Function

      ''' <summary>
      ''' Adds one "Akten" element per save or delete to a log document in LogfilePath, named after
      ''' the Akte and the current year and month. On any failure it shows the error and returns
      ''' False.
      ''' </summary>
      Private Function savexmlLog(ByVal sFile As String, ByVal isDelete As Boolean) As Boolean
         Dim _XZ As XmlElement
         Dim myAkte As String
         Dim newRoot As XmlElement
         Dim newAkten As XmlElement
         Dim sValue As String
         Dim mydoc As Xml.XmlDocument
         Dim myNewDoc As Xml.XmlDocument

         Try
            mydoc = New Xml.XmlDocument
            myAkte = 1
            myNewDoc = New Xml.XmlDocument
            mydoc.Load(sFile)
            _XZ = mydoc.DocumentElement

            newRoot = myNewDoc.CreateElement(_XZ.Name)
            newAkten = myNewDoc.CreateElement("Akten")
            ' The log root copies the name and attributes of the entry's own root element, but it
            ' is only used when the log file is new.
            For Each _X In _XZ.Attributes
               newRoot.SetAttribute(_X.Name, _X.Value)
            Next

            ' The Akten element gets the file name plus one attribute per child element of the
            ' entry. Each attribute carries that child's text, or an empty value when the entry is
            ' being deleted.
            newAkten.SetAttribute("Filename", IO.Path.GetFileName(sFile))
            For Each X In _XZ.ChildNodes
               newAkten.SetAttribute(X.Name, IIf(X.InnerText <> "", X.InnerText, ""))
               If isDelete Then
                  newAkten.SetAttribute(X.Name, "")
               End If
               ' The child named "Akte" selects the log file. Without such a child, the log name
               ' starts with "1".
               If X.name.Equals("Akte") Then myAkte = X.innertext
            Next

            ' For example, Akte "123/17" gives "12317.<year>.<month>.xml", with the month not
            ' zero-padded.
            myAkte = RARuntime.Instance.RAPlatz.LogfilePath + "\" + myAkte.Replace("/", "") & "." & Today.Year & "." & Today.Month & ".xml"
            If Not File.Exists(myAkte) Then
               newRoot.AppendChild(newAkten)
               myNewDoc.AppendChild(newRoot)
            Else
               myNewDoc.Load(myAkte)
               myNewDoc.DocumentElement.AppendChild(newAkten)
            End If

            ' Only the root element's outer XML is written, raw and in UTF-16, replacing the
            ' previous content of the log file.
            sValue = myNewDoc.DocumentElement.OuterXml
            Dim xw As New XmlTextWriter(myAkte, System.Text.Encoding.Unicode)
            xw.WriteRaw(sValue)
            xw.Close()

            Return True

         Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
         End Try
      End Function

      ''' <summary>
      ''' Splits an Akte reference with AktenNr. The pattern "yyyy" returns the year group alone.
      ''' The pattern "yyyy nnnnnn uu" returns year, six-digit number and two-digit sub-Akte
      ''' separated by spaces; for example 2017, 123 and 1 give "2017 000123 01". Any other pattern
      ''' returns an empty string.
      ''' </summary>
      Private Function FormatAkte(ByVal akte As String, ByVal pattern As String) As String
         Dim Akte_New As String = String.Empty
         Dim Akte_Parsed As AktenNr

         Akte_Parsed = New AktenNr(akte)

         If pattern.Equals("yyyy") Then
            Akte_New = Akte_Parsed.iJahrgang.ToString
         ElseIf pattern.Equals("yyyy nnnnnn uu") Then
            Akte_New = Akte_Parsed.iJahrgang.ToString & " " & Akte_Parsed.iNummer.ToString("000000") & " " & Akte_Parsed.iUnterakte.ToString("00")
         End If

         Return Akte_New
      End Function

      ''' <summary>
      ''' Die welchen XML Dateien gelten ermitteln (nach Akte oder Datum)
      ''' </summary>
      Private Function GetFileNameDatum(ByVal CFilter As clsKostenFilter, sPath As String) As List(Of String)
         ' The entry date sits at the end of each file name, so only the from-date is used in the
         ' pattern. Equal dates match one day, the same year and month match "yyyyMM??", and the
         ' same year matches "yyyy????". Ranges across years return the empty list.
         Dim _lstDatei As New List(Of String)

         ' EINE Akte von bis Datum
         If CFilter.dtDatum.von.CompareTo(CFilter.dtDatum.bis) = 0 Then
            Return Directory.GetFiles(sPath, "*-" & CFilter.dtDatum.von.ToString("yyyyMMdd") & ".xml").ToList
            ' Alle Akten eines Tages
         ElseIf CFilter.dtDatum.von.Year = CFilter.dtDatum.bis.Year Then
            ' Alle Akten eines Monats
            If CFilter.dtDatum.von.Month = CFilter.dtDatum.bis.Month Then
               Return Directory.GetFiles(sPath, "*-" & CFilter.dtDatum.von.ToString("yyyyMM??") & ".xml").ToList
               ' Alle Akten eines Jahres
            Else
               Return Directory.GetFiles(sPath, "*-" & CFilter.dtDatum.von.ToString("yyyy????") & ".xml").ToList
            End If
         Else
            Return _lstDatei
         End If
      End Function

      ''' <summary>
      ''' Die welchen XML Dateien gelten ermitteln (nach Akte oder Datum)
      ''' </summary>
      Private Function GetFileNames(ByRef CFilter As clsKostenFilter, Optional ByVal sArchiv As String = "") As List(Of String)
         ' Walks the year folders from the first to the last year of the Akte range. This relies
         ' on each folder name being the Akte year that Save uses.
         Dim lstDateien As New List(Of String)
         Dim iVon As Integer = FormatAkte(CFilter.sAkteNr.von, "yyyy")
         Dim iBis As Integer = FormatAkte(CFilter.sAkteNr.bis, "yyyy")
         Dim sPoolAkte As String


         ' A year of 0 at either end is widened to 1970 or to the current year.
         If iVon = 0 Then iVon = 1970
         If iBis = 0 Then iBis = DateTime.Today.Year

         For i As Integer = iVon To iBis
            sPoolAkte = Path.Combine(RARuntime.Instance.RAPlatz.sPoolPath, "ZeitXML" & "\" & sArchiv & i.ToString)

            If Directory.Exists(sPoolAkte) Then
               ' A single Akte replaces the list with its own files, found by name prefix. Both
               ' ends share one year, so only one folder is searched.
               If CFilter.sAkteNr.von.Length > 0 AndAlso CFilter.sAkteNr.von.Equals(CFilter.sAkteNr.bis) Then
                  lstDateien = Directory.GetFiles(sPoolAkte, FormatAkte(CFilter.sAkteNr.von, "yyyy nnnnnn uu") & "-*.xml").ToList
               Else
                  ' Otherwise a date filter later than 1969 narrows the files by date suffix.
                  ' Without one, every file in the folder that starts with the year is taken.
                  If CFilter.dtDatum.von.Year > 1969 Then
                     lstDateien.AddRange(GetFileNameDatum(CFilter, sPoolAkte))
                  Else
                     lstDateien.AddRange(Directory.GetFiles(sPoolAkte, i.ToString & "*.xml").ToList)
                  End If
               End If
            End If
         Next

         Return lstDateien
      End Function

      ''' <summary>
      ''' For example, Akte "123/17" gives "T" &amp; (123 Mod 100) = "T23". An empty Akte returns
      ''' "T100" when RADat(52) contains "M". Any Akte without "/" makes Substring throw.
      ''' </summary>
      Private Function getFilenameFromAkte(ByVal Akte As String) As String
         Dim sStr As String

         If (Akte.Length = 0 And RARuntime.Instance.RADat(52).Contains("M")) Then
            Return "T100"
         Else
            sStr = Akte.Substring(0, Akte.IndexOf("/"))

            Return "T" & Format(Int32.Parse(sStr) Mod 100, "00")
         End If
      End Function


      ''' <summary>
      ''' For a one-day filter, finds the first line equal to the date as "dd.MM.yy" and returns
      ''' everything from the line before it, which is the Akte line, so parsing starts on an entry
      ''' boundary. For example, a date at index 1 returns the whole array. Without such a line the
      ''' result is empty. Other filters pass the lines through unchanged.
      ''' </summary>
      Private Function FastPreFilter(ByVal sLines As String(), ByVal Filter As clsKostenFilter) As String()
         If Filter.dtDatum.von.Equals(Filter.dtDatum.bis) Then
            Dim _AllPoss As String() = {}
            ' Only an exact match counts, so a date line carrying "|" and an invoice number is not
            ' found.
            Dim Indx As Integer = Array.IndexOf(sLines, Filter.dtDatum.von.ToString("dd.MM.yy"))
            If Indx > -1 Then
               Indx = Indx - 1
               Array.Resize(_AllPoss, sLines.Count - Indx)
               For i As Integer = Indx To sLines.Count - 1
                  _AllPoss(i - Indx) = sLines(i)
               Next
            End If
            Return _AllPoss
         Else
            Return sLines
         End If
      End Function

      ''' <summary>
      ''' Tries XmlSerializer for the base item and then for each subclass in order, rewinding the
      ''' stream before each attempt. The first type that deserializes wins, and its ToArray
      ''' provides the line layout Fill expects. If none succeeds, an empty array is returned.
      ''' </summary>
      Private Function ReadFile(ByVal sFile As String) As String()
         Dim sLines(-1) As String
         Dim myFoo As IKostenItem = Nothing
         Dim myTypes As Type() = {GetType(clsKostenItem), GetType(Zeithonorar), GetType(Reisekosten), GetType(Kopien), GetType(Hebegebuehr)}
         Using fs = New FileStream(sFile, FileMode.Open)
            For Each foo As Type In myTypes
               Try
                  fs.Seek(0, SeekOrigin.Begin)
                  myFoo = New XmlSerializer(foo).Deserialize(fs)
                  Exit For
               Catch ex As Exception
                  ' versuche mehrfach zu serialisieren
               End Try
            Next

            If Not myFoo Is Nothing Then
               Array.Resize(sLines, 10)
               sLines = myFoo.ToArray
            End If
         End Using
         Return sLines
      End Function

      ''' <summary>
      ''' Appends each string as one line in code page 850, creating the file if needed.
      ''' </summary>
      Private Function WriteFile(ByVal sFile As String, ByVal sKostensatz As String()) As Boolean
         Dim fsDatei As FileStream = New FileStream(sFile, FileMode.Append, FileAccess.Write)
         Using sw = New StreamWriter(fsDatei, System.Text.Encoding.GetEncoding(850))
            For Each _X As String In sKostensatz
               sw.WriteLine(_X)
            Next
         End Using
         fsDatei.Close()
         Return True
      End Function

      ''' <summary>
      ''' Line +0 must be "[number/yy]" (billable) or "[(number/yy)]" (not billable), each
      ''' optionally followed by "-" and one digit. The brackets are stripped, so "[123/17]" gives
      ''' "123/17". "[]" is accepted as an entry without Akte only when bNichtAktenBezogene is set,
      ''' and then returns at once. Anything else throws "MatchFailed".
      ''' </summary>
      Private Function AkteOK(ByVal sLine As String, ByRef Item As IKostenItem, ByRef Filter As clsKostenFilter) As Boolean
         ' Normale Kostenbuchung bzw. falls KostenNr 99 vorhanden ist und nicht ausgemacht wurde diese auszulassen
         If Regex.IsMatch(sLine, "^\[[0-9]+/[0-9]{2}(\-[0-99])?\]") Then
            Item.Akte = sLine.Substring(1, sLine.Length - 2)
            Item.State = Item.State Or eKostenState.keStateBillable
         ElseIf Regex.IsMatch(sLine, "^\[\([0-9]+/[0-9]{2}(\-[0-99])?\)\]") Then
            Item.Akte = sLine.Substring(2, sLine.Length - 4)
            Item.State = Item.State And Not eKostenState.keStateBillable
         Else
            ' OK: AktenKosten mit Akte "0" prüfen
            If Filter.bNichtAktenBezogene And Regex.IsMatch(sLine, "^\[\]") Then
               Item.Akte = String.Empty
               Item.State = Item.State Or eKostenState.keStateBillable
               Return True
            Else
               Throw New Exception("MatchFailed")
            End If
         End If

         ' An Akte passes when no lower bound is set or when its AktenValue lies within
         ' iAktenValue. Otherwise the entry is rejected as out of range.
         If Item.Akte.Length > 0 Then
            If Filter.sAkteNr.von.Length = 0 Then
               ' Aktenlose Kosten anzeigen
               Return True
            ElseIf Not (Item.AktenValue < Filter.iAktenValue.von Or Item.AktenValue > Filter.iAktenValue.bis) Then
               Return True
            End If
         End If

         Throw New ArgumentOutOfRangeException("Akte")
      End Function

      ''' <summary>
      ''' Line +1 is either a date or "date|invoice number". A non-blank invoice number sets RgNr
      ''' and marks the entry as billed. An unparsable date throws a plain exception, which Fill
      ''' reports to the user.
      ''' </summary>
      Private Function DatumOK(ByVal sLine As String, ByRef Item As IKostenItem, ByRef Filter As clsKostenFilter) As Boolean
         Dim chDate As Char
         Dim Part As String()

         chDate = Chr(124)
         Try
            If sLine.Contains(CStr(chDate)) Then
               Part = sLine.Split(chDate)
               Item.Datum = Date.Parse(Part(0))
               If Part(1).Trim.Length > 0 Then Item.RgNr = Part(1) : Item.State = Item.State Or eKostenState.keStateBilled
            Else
               Item.Datum = Date.Parse(sLine)
            End If
         Catch ex As Exception
            Throw New Exception("Datum fehlerhaft" & Environment.NewLine & ex.Message & Environment.NewLine & "geprüfter Wert: " & sLine)
         End Try

         ' Returns True only for dates inside the filter range that also meet eAbgerechnete.
         ' Checked requires an invoice number, Unchecked forbids one, and Indeterminate takes
         ' both.
         If Item.Datum >= Filter.dtDatum.von And Item.Datum <= Filter.dtDatum.bis Then
            Select Case Filter.eAbgerechnete
               Case CheckState.Checked
                  If String.IsNullOrEmpty(Item.RgNr) = False Then Return True
               Case CheckState.Indeterminate
                  Return True
               Case CheckState.Unchecked
                  If String.IsNullOrEmpty(Item.RgNr) Then Return True
            End Select
         End If
         ' False oder Default
         Return False
      End Function

      ''' <summary>
      ''' Type is read after TypeKey has been assigned. A type of 0, or one outside the filter's bit
      ''' mask, throws.
      ''' </summary>
      Private Function KostenartOK(ByVal sLine As String, ByRef Item As IKostenItem, ByRef Filter As clsKostenFilter) As Boolean
         ' Der jeweilige Kurz-/Schlüssel TypeKey (falls nicht vorhanden) wird aufgefüllt
         ' Anderenfalls ablegen
         Item.TypeKey = sLine

         If Item.Type > 0 Then
            ' Gewählte Kostenart ist erfaßt/muß nach gewählter Option ausgegeben werden 
            If Filter.eKostenart = eKostenArt.dtAlle Then
               ' dtAlle accepts every type.
               Return True
            ElseIf (Filter.eKostenart And Item.Type) = Item.Type Then
               ' Unter(Art) muß angegeben sein
               If Filter.eKostenUnterart = 0 OrElse Item.SubType = 0 Then
                  ' The type passes when its bit is in the filter. The subtype passes when either
                  ' side is 0, or when its bits are contained in eKostenUnterart; for example,
                  ' filter 6 accepts subtype 2 but not 1.
                  Return True
               ElseIf Filter.eKostenUnterart > 0 AndAlso (Filter.eKostenUnterart And Item.SubType) = Item.SubType Then
                  Return True
               End If
            End If
         End If

         Throw New ArgumentOutOfRangeException("Kostenart")
      End Function

      Private Function BemerkungOK(ByVal sLine As String, ByRef Item As IKostenItem, ByRef Filter As clsKostenFilter) As Boolean
         ' Pipes in the remark become line breaks, and the filter list must contain this converted
         ' text exactly. A Nothing list accepts every remark.
         Item.Text = sLine.Replace("|", Environment.NewLine)
         Dim sStr As String = Item.Text

         If Filter.lstBemerkung Is Nothing OrElse Filter.lstBemerkung.Exists(Function(x) x = sStr) Then
            Return True
         End If

         Throw New ArgumentOutOfRangeException("Bemerkung")
      End Function

      ''' <summary>
      ''' Line +5 is "SB|DZ" or SB alone. The SB code is matched against
      ''' modCommon.colSachbearbeiter, and the first matching Key is stored as SachbearbeiterName.
      ''' The code must then be in lstSB, unless that list is Nothing.
      ''' </summary>
      Private Function SbDzOK(ByVal sLine As String, ByRef Item As IKostenItem, ByRef Filter As clsKostenFilter) As Boolean
         Dim chDate As Char
         Dim Part As String()
         chDate = Chr(124)
         If sLine.Contains(CStr(chDate)) Then
            Part = sLine.Split(chDate)
            Item.SB = Part(0)
            Item.DZ = Part(1)
         Else
            Item.SB = sLine
         End If

         For Each Sachbearbeiter As galvolin.stm.Sachbearbeiter.clsSachbearbeiter In modCommon.colSachbearbeiter
            If Sachbearbeiter.AktenSachbearbeiter = Item.SB Then
               CType(Item, clsKostenItem).SachbearbeiterName = Sachbearbeiter.Key
               Exit For
            End If
         Next

         Dim sStr As String = Item.SB
         If Filter.lstSB Is Nothing OrElse Filter.lstSB.Exists(Function(x) x = sStr) Then
            Return True
         End If

         Throw New ArgumentOutOfRangeException("SBDZ")
      End Function

      ''' <summary>
      ''' An empty amount line leaves Betrag unchanged and still passes.
      ''' </summary>
      Private Function BetragOK(ByVal sLine As String, ByRef Item As IKostenItem, ByRef Filter As clsKostenFilter) As Boolean
         Dim chBetrag As Char

         chBetrag = Chr(238)
         If sLine.Length > 0 Then
            ' The last character is compared after ConvertTo850. If it equals chBetrag, it is cut
            ' off and the currency is set to EUR.
            If ConvertTo850(sLine).EndsWith(chBetrag.ToString) Then
               sLine = sLine.Substring(0, sLine.Length - 1)
               Item.Waehrung = eWaehrung.wgEUR
            End If
            Dim myCulture As IFormatProvider = Globalization.CultureInfo.CreateSpecificCulture("de-DE")
            ' Dots become commas, and de-DE reads the comma as decimal separator, so "12.50" gives
            ' 12.50.
            Item.Betrag = [Decimal].Parse(sLine.Replace(".", ","), myCulture)
         End If
         Return True
      End Function

      Private Function StateOK(ByRef Item As IKostenItem, ByRef Filter As clsKostenFilter) As Boolean
         If Item.Type = eKostenArt.dtZeithonorar Then
            If ((Item.State And eKostenState.keStateBillable) = 0) And Filter.eAbrechenbare = CheckState.Checked Then

            ElseIf ((Item.State And eKostenState.keStateBillable) = eKostenState.keStateBillable) And Filter.eAbrechenbare = CheckState.Unchecked Then
               ' do nothing
            End If
         End If

         Return True
      End Function

      Private Function AktenDetailsOK(ByVal Item As IKostenItem, ByVal Filter As clsKostenFilter) As Boolean
         ' Delegates the Akte detail check to the parent and rejects the entry when it fails.
         If m_Parent.AktenDetailsOK(Item, Filter) Then Return True

         Throw New ArgumentOutOfRangeException("AktenDetails")
      End Function

      Private Function StundensatzOK(ByVal sLine As String, ByRef Item As IKostenItem, ByRef Filter As clsKostenFilter) As Boolean
         Dim sStr As String = sLine
         ' Line +4 of a time entry must be in lstStdSatz, unless that list is Nothing.
         If Filter.lstStdSatz Is Nothing OrElse Filter.lstStdSatz.Exists(Function(x) x = sStr) Then Return True

         Throw New ArgumentOutOfRangeException("Stundensatz")
      End Function

      Private Function GetHonorarBetrag(ByVal sKey As String) As Double
         ' The rate list is read from file on first use and cached in m_lstZeithonorare for the
         ' rest of this object's life.
         If m_lstZeithonorare Is Nothing Then m_lstZeithonorare = ListOfStundensaetze()

         Dim sStr As String = sKey
         ' Takes the first entry whose sSchluessel equals the key.
         Return m_lstZeithonorare.Find(Function(x As strucStundensatz) x.sSchluessel = sStr).dBetrag
      End Function

      Private Function ConvertTo850(ByVal Value As String) As String
         ' Encodes the text with code page 850 and decodes the bytes with the system default
         ' encoding. The result shows how the 850 bytes read in the default code page.
         Dim tmpStr = System.Text.Encoding.GetEncoding(850).GetBytes(Value)
         Return System.Text.Encoding.Default.GetString(tmpStr)
      End Function

      ''' <summary>
      ''' When RADat(696) contains "R", honorarschluessel.msk is read as tab-separated lines;
      ''' otherwise ZHonorar.txt is read as "key=value" lines. The first part becomes the key and
      ''' the last part the value, so "A=150" gives key "A" and 150. Lines with fewer than two parts
      ''' are skipped.
      ''' </summary>
      Private Function ListOfStundensaetze() As List(Of strucStundensatz) Implements IKostenDaten.ListOfStundensaetze
         Dim Zeile As String()
         Dim lstErgebnis = New List(Of strucStundensatz)
         Try
            Dim Honorare As System.IO.StreamReader
            If RAMain.RADat(696).Contains("R") Then
               Honorare = New System.IO.StreamReader(RARuntime.Instance.RAGetPoolOrDatFileName("honorarschluessel.msk", "Mas").ToString)
            Else
               Honorare = New System.IO.StreamReader(RARuntime.Instance.RAGetPoolOrDatFileName("ZHonorar.txt", "STANDARD").ToString)
            End If

            Zeile = Split(Honorare.ReadToEnd, vbNewLine)
            Honorare.Close()
         Catch ex As Exception
            ' If the file cannot be read, the user is told and an empty list results.
            MessageBox.Show("Honorarschlüssel können nicht gelesen werden.", Process.GetCurrentProcess().MainWindowTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
         End Try
         If Zeile IsNot Nothing Then
            For iTmp As Integer = 0 To Zeile.Length - 1
               Dim parts As String()
               If RAMain.RADat(696).Contains("R") Then
                  parts = Split(Zeile(iTmp), Chr(9))
               Else
                  parts = Split(Zeile(iTmp), "=")
               End If

               If parts.Length > 1 Then lstErgebnis.Add(New strucStundensatz(parts(0), parts(parts.Length - 1)))
            Next
         End If
         Return lstErgebnis
      End Function

      Private Function ListOfKostenarten() As System.Collections.Generic.List(Of clsKostenArt) Implements IKostenDaten.ListOfKostenarten
         Return clsKostenArten.SingletonInstance
      End Function

      Private Sub Sort(ByVal SortType As Integer) Implements IKostenDaten.Sort
         m_Parent.Sort(SortType)
      End Sub

      Private ReadOnly Property ListItems As System.Collections.Generic.IList(Of IKostenItem) Implements IKostenDaten.ListItems
         Get
            ' ListItems comes from the parent's own IKostenDaten implementation.
            Return DirectCast(m_Parent, IKostenDaten).ListItems
         End Get
      End Property

      Public Sub Sort(ByVal Name As String, ByVal Direction As System.ComponentModel.ListSortDirection) Implements IKostenDaten.Sort
         m_Parent.Sort(Name, Direction)
      End Sub

      Public ReadOnly Property isLocked As Boolean Implements IKostenDaten.isLocked
         Get
            ' Returns False when no filter has been loaded, when the filter is read-only, or when
            ' LockWrite on the filter's first Akte returns True. Only otherwise does it return
            ' True.
            If m_CFilter Is Nothing OrElse m_CFilter.bReadOnly = True OrElse LockWrite(m_CFilter.sAkteNr.von, False, False) Then
               Return False
            Else
               Return True
            End If
         End Get
      End Property


      Public Function FastReader(Of foo)(ByVal searchproperty As String, ByVal returnproperty As String) As foo() Implements IKostenDaten.FastReader
         Return Nothing
      End Function
   End Class

End Namespace
