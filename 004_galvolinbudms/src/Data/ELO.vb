' Hands documents over to a transfer folder. For each entry in Files, Save copies the file into
' DatPath\ELO_UEBERGABE\<Windows user name> and writes a matching XML file. That XML holds the
' file data, keywords taken from the Aktennummer and a list of its participants. Files are handled
' in order and the first failure stops the loop, so the returned count is the number of leading
' files that succeeded. When both SaveToWebAkte and the WebAkte setting are on, the Files list is
' then also sent to the WebAkte through the COM wrapper.
Imports System.IO
Imports System.Xml

Namespace Data
    Public Class ELO
        Public Property Aktennummer As Aktennummer
        Public Property Bemerkung As String
        Public Property Files As String()
        Public Property AbsenderEmpfaenger As String
        Public Property Diktatzeichen As String
        Public Property Schlagwort As String
        Public Property Rubrik As String
        Public Property [Date] As DateTime
        Public Property EmpfaengerAdresse As Integer

        Public Property ShortPoolName As String
        Public Property Source As SourceModule

        Public Property SaveToWebAkte As Boolean

        Public Function Save() As Integer
            Dim sCreated As Integer = 0
            Dim sObjectFolder = CombinePath(CombinePath(RARuntime.Instance.RAPlatz.sDatPath, "ELO_UEBERGABE"), Environment.UserName)

            If Not Directory.Exists(sObjectFolder) Then RARuntime.Instance.RACreatePath(sObjectFolder)

            For Each File In Me.Files
                ' Exit For on the first False leaves the remaining files unprocessed;
                ' SaveSingleFile has already reported the error.
                If Me.SaveSingleFile(sObjectFolder, File) = False Then Exit For
                sCreated += 1
            Next

            ' Runs even after a failed file and sends every entry of Files, using the original
            ' paths rather than the copies.
            If Me.SaveToWebAkte AndAlso Main.Settings.WebAkte Then
                Me.SaveFilesToWebAkte()
            End If

            Return sCreated
        End Function

        ''' <summary>
        ''' Builds XML of a fixed shape: EXPORT holds DOKUMENT at index 0, VERSCHLAGWORTUNG at 1 and
        ''' BETEILIGTEN_LISTE at 2. Each field is filled through its ChildNodes position right after
        ''' it is appended. Inserting or reordering any element shifts these positions and the
        ''' hard-coded ones in Beteiligten_hinzufügen.
        ''' </summary>
        Private Function SaveSingleFile(elopath As String, file As String) As Boolean
            Try
                ' A millisecond timestamp plus the user number names the XML file of each
                ' document.
                Dim sSuffix = Date.Now.ToString("yyyyMMddHHmmssfff")
                Dim sTextFile = CombinePath(elopath, String.Format("ELO{0}{1}.xml", Main.Settings.sRABenutzer, sSuffix))

                ' From here on, file is the copy in the transfer folder, whose name may carry a
                ' "(n)" suffix from CopyFile.
                file = CopyFile(file, elopath)

                Dim constrXML As String = "<?xml version=" & Chr(34) & "1.0" & Chr(34) & " encoding=" & Chr(34) & "iso-8859-1" & Chr(34) & " ?>" & "<EXPORT></EXPORT>"

                Dim xmldoc As New XmlDocument
                xmldoc.LoadXml(constrXML)
                xmldoc.DocumentElement.AppendChild(xmldoc.CreateElement("DOKUMENT"))

                Dim node As XmlNode = xmldoc.DocumentElement.ChildNodes.Item(0)

                'Dokument-Info

                'Dateiname
                node.AppendChild(xmldoc.CreateElement("DATEINAME"))
                ' DATEINAME and DATEIPFAD together point at the copy, not at the source file.
                node.ChildNodes.Item(0).InnerText = Path.GetFileName(file)
                'Dateinpfad
                node.AppendChild(xmldoc.CreateElement("DATEIPFAD"))
                node.ChildNodes.Item(1).InnerText = elopath

                'Datum
                node.AppendChild(xmldoc.CreateElement("DATUM"))
                ' Uses the Date property, not the current time, in day.month.year form.
                node.ChildNodes.Item(2).InnerText = Me.Date.ToString("dd.MM.yyyy")

                xmldoc.DocumentElement.AppendChild(xmldoc.CreateElement("VERSCHLAGWORTUNG"))
                Dim attribut As XmlNode = xmldoc.DocumentElement.ChildNodes.Item(1)

                'Verschlagwortung.

                Dim iCounter As Integer

                attribut.AppendChild(xmldoc.CreateElement("AKTENART"))
                attribut.ChildNodes.Item(0).InnerText = Me.Aktennummer.AktenTyp.ToString
                attribut.AppendChild(xmldoc.CreateElement("AKTENNUMMER"))
                attribut.ChildNodes.Item(1).InnerText = Me.Aktennummer.Akte
                attribut.AppendChild(xmldoc.CreateElement("DATENPOOL"))

                ' Computed once and stored in the property, so later files of the same Save reuse
                ' it. It is the last element of the pool path, or "Hauptpool" when the pool path
                ' equals the data path.
                If String.IsNullOrEmpty(ShortPoolName) Then
                    If Not RARuntime.Instance.RAPlatz.sPoolPath.Equals(RARuntime.Instance.RAPlatz.sDatPath) Then
                        ShortPoolName = RARuntime.Instance.RAGetLastPathElement(RARuntime.Instance.RAPlatz.sPoolPath)
                    Else
                        ShortPoolName = "Hauptpool"
                    End If
                End If

                attribut.ChildNodes.Item(2).InnerText = ShortPoolName

                attribut.AppendChild(xmldoc.CreateElement("AKTENSACHBEARBEITER"))
                attribut.ChildNodes.Item(3).InnerText = Me.Aktennummer.AktenSachbearbeiter
                attribut.AppendChild(xmldoc.CreateElement("AKTENSACHBEARBEITER_LANG"))
                attribut.ChildNodes.Item(4).InnerText = Me.Aktennummer.AktenSachbearbeiterBezeichnung

                'Ursprung
                attribut.AppendChild(xmldoc.CreateElement("URSPRUNG"))
                attribut.ChildNodes.Item(5).InnerText = Ursprung_Ermitteln()

                'Rubrik
                attribut.AppendChild(xmldoc.CreateElement("RUBRIK"))
                attribut.ChildNodes.Item(6).InnerText = Rubrik

                'Schlagwort
                attribut.AppendChild(xmldoc.CreateElement("SCHLAGWORT"))
                attribut.ChildNodes.Item(7).InnerText = Schlagwort

                'Absender_Empfänger
                attribut.AppendChild(xmldoc.CreateElement("ABSENDER_EMPFAENGER"))
                attribut.ChildNodes.Item(8).InnerText = AbsenderEmpfaenger

                'Bemerkung
                attribut.AppendChild(xmldoc.CreateElement("BEMERKUNG"))
                attribut.ChildNodes.Item(9).InnerText = Bemerkung

                'Diktatzeichen
                attribut.AppendChild(xmldoc.CreateElement("DIKTATZEICHEN"))
                attribut.ChildNodes.Item(10).InnerText = Diktatzeichen

                'Übergebene Aktennummer.
                attribut.AppendChild(xmldoc.CreateElement("AKTENKURZBEZEICHNUNG"))
                attribut.ChildNodes.Item(11).InnerText = Me.Aktennummer.AktenBezeichnungKurz
                attribut.AppendChild(xmldoc.CreateElement("AKTENBEZEICHNUNG"))
                attribut.ChildNodes.Item(12).InnerText = Me.Aktennummer.AktenBezeichnungLang
                attribut.AppendChild(xmldoc.CreateElement("AKTENKENNZEICHEN"))
                attribut.ChildNodes.Item(13).InnerText = Me.Aktennummer.Aktenkennzeichen

                'Referat
                attribut.AppendChild(xmldoc.CreateElement("REFERAT_KURZ"))
                attribut.ChildNodes.Item(14).InnerText = Me.Aktennummer.Referat.ToString
                attribut.AppendChild(xmldoc.CreateElement("REFERAT_LANG"))
                attribut.ChildNodes.Item(15).InnerText = Me.Aktennummer.Referatbezeichnung

                'Gegenstandswert
                attribut.AppendChild(xmldoc.CreateElement("GEGENSTANDSWERT"))
                attribut.ChildNodes.Item(16).InnerText = Me.Aktennummer.Gegenstandswert.ToString

                'Der gewählte Empfänger ist ein Aktenbeteiligter.
                attribut.AppendChild(xmldoc.CreateElement("EMPFAENGER_IST_AKTENBETEILIGTER"))

                'Falls ein Empfänger angegeben ist, den entsprechenden Beteiligten heraussuchen, damit die Sachgebietsbasierten Verschlagwortungen
                'des Empfängers vorgenommen werden.
                If EmpfaengerAdresse > 0 Then
                    ' iCount tracks the recipient's position in Beteiligte, and
                    ' Beteiligten_hinzufügen uses it to read the rank. The recipient's fields go
                    ' into EMPFAENGER_IST_AKTENBETEILIGTER, which is child 17 of VERSCHLAGWORTUNG.
                    ' Only the first participant with a matching address number is written; with
                    ' no match, or with EmpfaengerAdresse at 0 or below, that element stays empty.
                    Dim iCount = 0

                    If Not Me.Aktennummer.Beteiligte Is Nothing AndAlso Me.Aktennummer.Beteiligte.Count > 0 Then
                        For Each Beteiligter In Me.Aktennummer.Beteiligte
                            If Beteiligter.lAdressnummer = EmpfaengerAdresse Then
                                Beteiligten_hinzufügen(xmldoc, Beteiligter.lBeteiligtenArt, iCount, False, EmpfaengerAdresse)
                                Exit For
                            End If
                            iCount += 1
                        Next
                    End If
                End If

                'Beteiligtenliste aufbauen.
                xmldoc.DocumentElement.AppendChild(xmldoc.CreateElement("BETEILIGTEN_LISTE"))
                If Not Me.Aktennummer.Beteiligte Is Nothing AndAlso Me.Aktennummer.Beteiligte.Count > 0 Then
                    iCounter = 0
                    For Each Beteiligter In Me.Aktennummer.Beteiligte
                        ' The BETEILIGTER node has to exist before the call, which fills the child
                        ' at position iCounter of BETEILIGTEN_LISTE.
                        xmldoc.DocumentElement.ChildNodes.Item(2).AppendChild(xmldoc.CreateElement("BETEILIGTER"))
                        Beteiligten_hinzufügen(xmldoc, Beteiligter.lBeteiligtenArt, iCounter, True, 0)
                        iCounter += 1
                    Next
                End If

                'XML-Datei schreiben.
                xmldoc.Save(sTextFile)

                Return True
            Catch ex As Exception
                ' Any failure, whether in the copy, the address lookup or the save, is reported
                ' and turned into False, which ends the loop in Save.
                Tools.ErrorMessage(ex, True)

                Return False
            End Try
        End Function

        ''' <summary>
        ''' Appends ART, RANGFOLGE, ADR_NR, VORNAME and NACHNAME, in that order, to one existing
        ''' node. In list mode that node is the lLaufindex-th BETEILIGTER; otherwise it is child 17
        ''' of VERSCHLAGWORTUNG. lLaufindex must be a valid index into Beteiligte in both modes,
        ''' because the rank is always read from there.
        ''' </summary>
        Private Sub Beteiligten_hinzufügen(xmldoc As XmlDocument, Beteiligtenart As Global.galvolin.stm.RABeteiligtenArt,
                                           lLaufindex As Integer, bBeteiligtenliste As Boolean, adresse As Integer)
            Dim iAdrNr As Integer
            Dim iLevel1 As Integer

            If bBeteiligtenliste = True Then
                'Node allokatieren.
                iLevel1 = 2
                iAdrNr = lLaufindex
            Else
                'Node allokatieren.
                iLevel1 = 1
                iAdrNr = 17
            End If

            With xmldoc.DocumentElement.ChildNodes.Item(iLevel1).ChildNodes.Item(iAdrNr)
                .AppendChild(xmldoc.CreateElement("ART"))

                Select Case Beteiligtenart
                    Case Global.galvolin.stm.RABeteiligtenArt.Mandant_1
                        .ChildNodes.Item(0).InnerText = "Mandant"
                    Case Global.galvolin.stm.RABeteiligtenArt.Gegner_2
                        .ChildNodes.Item(0).InnerText = "Gegner"
                    Case Global.galvolin.stm.RABeteiligtenArt.Rechtsschutz_3
                        .ChildNodes.Item(0).InnerText = "Rechtsschutz"
                    ' Gegner_Anwalt_32 is exported with the same label as Korrespondenzadres_4;
                    ' every type not listed falls to "Weiterer Beteiligter".
                    Case Global.galvolin.stm.RABeteiligtenArt.Korrespondenzadres_4, Global.galvolin.stm.RABeteiligtenArt.Gegner_Anwalt_32
                        .ChildNodes.Item(0).InnerText = "Korrespondenzadresse"
                    Case Global.galvolin.stm.RABeteiligtenArt.Gericht_6, Global.galvolin.stm.RABeteiligtenArt.Gericht_der_1_Instanz_15, Global.galvolin.stm.RABeteiligtenArt.Gericht_der_2_Instanz_16,
                         Global.galvolin.stm.RABeteiligtenArt.Gericht_der_3_Instanz_17
                        .ChildNodes.Item(0).InnerText = "Gericht"
                    Case Global.galvolin.stm.RABeteiligtenArt.Gegner_bevollmächtigter_9
                        .ChildNodes.Item(0).InnerText = "Gegner/Bevollmächtigter"
                    Case Else
                        .ChildNodes.Item(0).InnerText = "Weiterer Beteiligter"
                End Select

                'Rangfolge
                .AppendChild(xmldoc.CreateElement("RANGFOLGE"))
                .ChildNodes.Item(1).InnerText = Aktennummer.Beteiligte.Item(lLaufindex).lRangfolge.ToString

                'Adressnummer.
                .AppendChild(xmldoc.CreateElement("ADR_NR"))

                Dim cAdre As New Global.galvolin.stm.Adresse
                Dim lAdrNr As Integer

                ' In list mode the address number is looked up by type and rank through
                ' LiefereBeteiligten; for the recipient, the number passed by the caller is used
                ' directly.
                If bBeteiligtenliste = True Then
                    lAdrNr = Me.Aktennummer.Beteiligte.LiefereBeteiligten(Beteiligtenart, Aktennummer.Beteiligte.Item(lLaufindex).lRangfolge).lAdressnummer
                Else
                    lAdrNr = adresse
                End If

                .ChildNodes.Item(2).InnerText = lAdrNr.ToString

                ' The address is loaded with separate name output, so the Vor and Nam fields of
                ' cAdre can fill VORNAME and NACHNAME.
                Dim con As New Global.galvolin.stm.AdressenClass() With {.GetrennteAusgabedesNamens = True, .AdressDLL_KeinAustausch = True}
                con.GetAdresse(lAdrNr.ToString, cAdre, "", "", True, True)

                'Adresse Vorname und Nachname.
                .AppendChild(xmldoc.CreateElement("VORNAME"))
                .ChildNodes.Item(3).InnerText = cAdre.Vor

                .AppendChild(xmldoc.CreateElement("NACHNAME"))
                .ChildNodes.Item(4).InnerText = cAdre.Nam

            End With
        End Sub

        ''' <summary>
        ''' Each file is wrapped once and kept both in the COM collection and in DMSDocs. This lets
        ''' every wrapper be disposed explicitly after sending, before the collection itself is
        ''' disposed. Bemerkung becomes the WebAkte caption.
        ''' </summary>
        Private Sub SaveFilesToWebAkte()
            Dim DMSDocs As New List(Of COMWrapper.clsFile)

            Using files As New COMWrapper.clsFiles()
                For Each file In Me.Files
                    Dim DMSDoc = New COMWrapper.clsFile() With {.Name = file}

                    files.Add(DMSDoc)
                    DMSDocs.Add(DMSDoc)
                Next

                Using WebAkte As New COMWrapper.clsWebAkteOhneEAkteCOMWrapper()
                    WebAkte.sWebCaption = Me.Bemerkung

                    WebAkte.SendDocumentsEx(files)
                End Using

                For Each DMSDoc In DMSDocs
                    DMSDoc.Dispose()
                Next
            End Using
        End Sub

        ''' <summary>
        ''' Returns Nothing when the source file does not exist. Otherwise it tries name, name(1),
        ''' name(2) and so on until a free name turns up; for example, with brief.pdf already
        ''' present the copy becomes brief(1).pdf. The returned path is whatever
        ''' RAFileHelper.CopyFile reports.
        ''' </summary>
        Private Function CopyFile(sourceFile As String, destDirectory As String) As String
            Dim destFile As String = Nothing

            If IO.File.Exists(sourceFile) Then
                Dim sNameWithoutExt = Path.GetFileNameWithoutExtension(sourceFile)
                Dim sExt = Path.GetExtension(sourceFile)
                Dim i As Integer = 0

                Dim sCountSuffix As String

                If Not Directory.Exists(destDirectory) Then RARuntime.Instance.RACreatePath(destDirectory)

                Do
                    sCountSuffix = ""
                    If i > 0 Then sCountSuffix = String.Format("({0})", i)

                    destFile = CombinePath(destDirectory, String.Format("{0}{1}{2}", sNameWithoutExt, sCountSuffix, sExt))

                    If Not IO.File.Exists(destFile) Then
                        destFile = RAFileHelper.CopyFile(sourceFile, destFile)
                        Exit Do
                    End If

                    i += 1
                Loop While True
            End If

            Return destFile
        End Function

        ''' <summary>
        ''' For Main, the result is the module name of the running process. Otherwise it is the enum
        ''' name cut at the first underscore, with a space before every capital letter, prefixed by
        ''' "SELVOLIO".
        ''' </summary>
        Private Function Ursprung_Ermitteln() As String
            Select Case Source
                Case SourceModule.Main
                    ' Main reports the executable's module name instead of a formatted enum name.
                    Return Process.GetCurrentProcess.MainModule.ModuleName
                Case Else
                    Dim sSource = Source.ToString

                    Dim iM = sSource.IndexOf("_"c)
                    If iM >= 0 Then sSource = sSource.RALeft(iM - 1)

                    Dim ipos As Integer = 0
                    ' Each pass finds the next capital from ipos, with Ä, Ü and Ö included,
                    ' inserts a space before it and then skips past both. A leading capital also
                    ' gets a space. For example, a name WebAkte becomes " Web Akte", and the
                    ' result is "SELVOLIO  Web Akte" with two spaces.
                    Do While ipos < sSource.Length
                        'Position der nächsten Großbuchstaben aus Liste (AOU) ermitteln.
                        ipos = sSource.IndexOfAny("ABCDEFGHIJKLMNOPQRSTUVWXYZÄÜÖ".ToCharArray(), ipos)

                        If ipos < 0 Then Exit Do

                        sSource = sSource.Insert(ipos, " ")
                        ipos += 2
                    Loop

                    Return "SELVOLIO " & sSource
            End Select
        End Function

        ''' <summary>
        ''' Diktatzeichen defaults to the current user's value and Aktennummer to an empty one.
        ''' Files has no default and must be set before Save.
        ''' </summary>
        Public Sub New()
            Me.Diktatzeichen = RARuntime.Instance.RABenutzer.sDiktatzeichen
            Me.Aktennummer = New Aktennummer()
        End Sub

    End Class
End Namespace
