' Shared helpers that file documents into the DMS e-file of a ZV case, copy invoice PDFs into a
' year-based invoice folder alongside an encoded .ptp record, reserve print-file names for the
' letter store, and read folder trees and document lists back out. Both save paths end in
' SaveDmsDocumentIntern. SaveDocumentInEAkte first does the invoice-folder copy and then checks
' the DMS mode flags. SaveDocumentInBriefdateiverwaltung first moves an .rtf temp file to a
' reserved print-file path and rewrites dp.Dateiname before saving. DMS mode checks and storage
' paths come from the shared runtime held in _raMain, and Option Compare Text makes this file's VB
' string operators compare case-insensitively.
Option Compare Text

Imports System.IO
Imports System.Text
Imports System.Windows.Forms
Imports log4net
Imports Selvolio.Office.Druckdateien
Imports Selvolio.ZV.Akten
Imports galvolin.bu.dms
Imports galvolin.bu.dms.Data
Imports galvolin.bu.dms.View
Imports galvolin.common.ramain


Namespace EAkte
    ''' <summary>
    ''' Holds no per-instance state, so every member is Shared; only the letter-store save changes
    ''' the DocumentProperties passed in, rewriting its source and file name in place.
    ''' </summary>
    Public Class EAktenUtils

        'Variablen Deklaration
        '=====================
        Private Shared _raMain As RARuntime = RARuntime.Instance
        Private Shared ReadOnly _logger As ILog = LibFactory.GetLogger()

        ''' <summary>
        ''' Chooses what DmsFieldsToString emits: Full gives date, remark (or print name) and
        ''' direction plus sender/recipient; DatumBemerkung drops the sender part; Bemerkung gives
        ''' only the remark or print name.
        ''' </summary>
        Public Enum Auswahldetails
            Full
            Bemerkung
            DatumBemerkung
        End Enum

        ''' <summary>
        ''' Overload for an internal ZV document stamped with the current time; its result codes are
        ''' those of the DocumentProperties overload below.
        ''' </summary>
        Public Shared Function SaveDocumentInEAkte(file As String, description As String, zvAktennummer As Akten.ZvAktennummer, ByRef errorText As String) As Integer
            Dim dp = New DocumentProperties With {
                .Bemerkung = description,
                .EingangsAusgangsmodus = DocumentProperties.Enum_EingangsAusgangsmodus.Intern,
                .Dateiname = file,
                .Datum = Date.Now,
                .SourceModule = DocumentProperties.Enum_SourceModule.ZV,
                .ZvAktennummer = zvAktennummer
                }

            ' Only a .pdf extension in any letter case also fills PdfDateiname, e.g. "brief.PDF"
            ' qualifies while "brief.rtf" leaves it unset.
            If String.Equals(IO.Path.GetExtension(file), ".pdf", StringComparison.OrdinalIgnoreCase) Then
                dp.PdfDateiname = file
            End If

            Return SaveDocumentInEAkte(dp, errorText)
        End Function

        ''' <summary>
        ''' Speichert ein Dokument in einem E-Akten Ordner und bei Bedarf in der Briefdateiverwaltung des ZV
        ''' </summary>
        ''' <param name="dp"></param>
        ''' <param name="errorText"></param>
        ''' <returns></returns>
        Public Shared Function SaveDocumentInEAkte(dp As DocumentProperties, ByRef errorText As String) As Integer
            _logger.DebugFormat("SaveDocumentInEAkte: {0}", dp)

            ' Result codes: 0 for invalid input or a failed DMS save, Integer.MinValue when the
            ' e-file is switched off, otherwise the value from SaveDmsDocumentIntern. Invalid data
            ' stops before anything is copied or saved.
            If Not dp.IsValid() Then
                errorText = "Es wurden ungültige Daten übergeben."
                _logger.Warn(errorText)
                Return 0
            End If

            ' The invoice-folder copy runs before the e-file check, so invoice PDFs are still
            ' copied when the DMS is off; its failure is only logged and does not block the DMS
            ' save.
            If Not SaveDocumentInRechnungsordner(dp, errorText) Then
                _logger.Error(errorText)
            End If

            If Not IsEAkteEnabled() Then
                _logger.Warn("E-Akte ist ausgeschaltet")
                ' Integer.MinValue keeps "switched off" distinct from the 0 failure code and from
                ' positive record IDs.
                Return Integer.MinValue
            End If

            Dim result = SaveDmsDocumentIntern(dp, errorText)
            _logger.DebugFormat("SaveDocumentInEAkte..{0}", result)
            Return result
        End Function

        ''' <summary>
        ''' Copies a PDF into the invoice folder once per invoice number and writes a matching .ptp
        ''' record beside it. Returns True when there is nothing to do (no invoice number, or the
        ''' file does not end in .pdf). Returns False on invalid data or on the first exception,
        ''' whose message goes into errorText; numbers processed before the failing one stay
        ''' written.
        ''' </summary>
        Public Shared Function SaveDocumentInRechnungsordner(dp As DocumentProperties, ByRef errorText As String) As Boolean
            ' hat Sinn, fals mehrere Dokumente in einem Rechnungsordner abgelegt werden sollen.
            If String.IsNullOrEmpty(dp.Rechnungsnummer) Then Return True

            _logger.DebugFormat("SaveDocumentInRechnungsordner: {0}", dp)

            If Not dp.IsValid() Then
                errorText = "Es wurden ungültige Daten übergeben."
                _logger.Warn(errorText)
                Return False
            End If

            ' wenn es keine Rechnungsdatei ist, ist die Funktion fehlgeschlagen, weil sie es gar nicht versucht hat.
            If Not IsValidRechnungsdatei(dp.Dateiname) Then Return True


            ' für jede Rechnungsnummer ein Buchungsbeleg anlegen
            ' damit der Content dafür erzeugt wird Kopie der PDF nach ..\RG\JJ\nnnnnn.pdf
            For Each s As String In dp.Rechnungsnummer.Split(", ".ToCharArray())
                ' Rechnungsnummer is split on both commas and spaces, so "1001, 1002" is handled
                ' as separate numbers; each piece is trimmed and mapped to <invoice
                ' folder>\<number>.pdf.
                Dim sFilename = GetDateinameRechnungsordner(s.Trim(), ".pdf")

                Try
                    'erst löschen, da stellenweise das Copy nicht überschreibt
                    If File.Exists(sFilename) Then File.Delete(sFilename)
                    File.Copy(dp.Dateiname, sFilename)

                    ' Buchungsbeleg mit dem Beschreibungsnamen und Empfänger generieren
                    Dim sBezeichnung = String.Format("{0} {1}", dp.Bemerkung, dp.ZvAktennummer.AsAnzeige)
                    ' The recipient text is the formatted name, a comma and the town. dp.Adresse
                    ' must be set, since reading its Ort otherwise throws and the method returns
                    ' False.
                    Dim sEmpfaenger = String.Format("{0}, {1}", Adressen.AdressenUtils.GetVorNachnameInklusiveAdelUndTitel(dp.Adresse), dp.Adresse.Ort)

                    ' The version stamp is the current time formatted dd.MM.yy hh:mm; the same
                    ' trimmed number names both the .pdf copy and the .ptp record.
                    WriteBuchungsbelegFile(rechnungsnummer:=s.Trim(), sVersion:=Now.ToString("dd.MM.yy hh:mm"), sEmpfaenger:=sEmpfaenger, sKommentar:=sBezeichnung)
                Catch ex As Exception
                    errorText = ex.Message
                    _logger.Error(ex.Message, ex)
                    Return False
                End Try
            Next

            _logger.DebugFormat("SaveDocumentInRechnungsordner..{0}", True)
            Return True
        End Function


        ''' <summary>
        ''' Speichert ein Dokument in der Briefdateiverwaltung des ZV
        ''' </summary>
        ''' <param name="dp"></param>
        ''' <param name="errorText"></param>
        ''' <param name="destPath">Pfad unter der das temporäre und das finale Dokument abgelegt werden sollen.
        ''' Wird kein Pfad angegeben, so wird ein neuer automatisch generiert.
        ''' Hierbei ist jedoch zu beachten, dass die Logik des Reservierens einer Nummer für das Kopieren des temporären Dokuments verantwortlich ist,
        ''' Somit sollte hier der Pfad gegeben sein, sofern er durch andere Logik bestimmt wurde</param>
        ''' <returns>Pfad des hinzugefügten Dokuments. String.Empty im Fehlerfall.</returns>
        Public Shared Function SaveDocumentInBriefdateiverwaltung(dp As DocumentProperties, ByRef errorText As String, Optional destPath As String = "") As String
            ' Returns the final document path when the DMS save gives a nonzero result, otherwise
            ' an empty string with errorText set. An IOException while copying the temp file is
            ' rethrown instead of being turned into an empty result.
            Dim documentFullName As String = String.Empty
            _logger.DebugFormat("SaveDocumentInBriefdateiverwaltung: {0}", dp)

            If Not IsBriefdateiEnabled() Then
                errorText = "Briefdateiverwaltung ist nicht aktiv."
                _logger.Warn(errorText)
                Return documentFullName
            End If

            ' Set before validation, so both IsValid and the later DMS save see the letter-store
            ' source.
            dp.Dokumentenquelle = DocumentProperties.Enum_Dokumentenquelle.Briefdatei

            If Not dp.IsValid() Then
                errorText = "Es wurden ungültige Daten an die Briefdateiverwaltung übergeben."
                _logger.Warn(errorText)
                _logger.Debug(dp.ToString())
                Return documentFullName
            End If

            ' wenn es einen Rechnughnummer gibt die Datei zusätzlich in den Rechnungsordner kopieren.
            If Not String.IsNullOrEmpty(dp.Dateiname) AndAlso IsValidDruckdatei(dp.Dateiname) Then
                If String.IsNullOrEmpty(destPath) Then
                    ' A new print-file number is reserved only when the caller passed no path; if
                    ' reservation fails, GetNeueDruckdatei has already filled errorText and
                    ' nothing is saved.
                    destPath = GetNeueDruckdatei(errorText)

                    If String.IsNullOrEmpty(destPath) Then
                        Return documentFullName
                    End If
                End If

                'Nur, wenn destPath temporäres Dokument ist, muss kopiert werden, da das Dokument aus dem Buchungsjournal eventuell bereits im Dms abgelegt wurde
                'Fehlerquelle war ZV-1409
                If Not destPath.Equals(dp.Dateiname, StringComparison.InvariantCultureIgnoreCase) Then
                    ' Delete-then-copy overwrites an existing target; a copy failure aborts the
                    ' whole save by rethrowing, and the temp file is removed only after the copy
                    ' has succeeded.
                    Try
                        'erst löschen, da stellenweise das Copy nicht überschreibt
                        If File.Exists(destPath) Then File.Delete(destPath)
                        File.Copy(dp.Dateiname, destPath)
                    Catch ex As IOException
                        _logger.Warn(String.Format("Fehler beim Kopieren der temporären Datei ({0}).", dp.Dateiname))
                        _logger.Error(ex.Message, ex)
                        Throw
                    End Try

                    ' A failure to delete the temp file is only logged as a warning, leaves the
                    ' temp file on disk, and does not change the result.
                    Try
                        'Danach erst wiederlöschen:
                        File.Delete(dp.Dateiname)
                    Catch ex As IOException
                        _logger.Warn(String.Format("Fehler beim Löschen der temporären Datei ({0}).", dp.Dateiname))
                        _logger.Warn(ex.Message, ex)
                    End Try

                End If

                ' From here on dp refers to the final path, so the invoice copy, the DMS record
                ' and the returned path all use it.
                dp.Dateiname = destPath

                If Not SaveDocumentInRechnungsordner(dp, errorText) Then
                    'Diese Fehlermeldung nur ins LOG
                    _logger.Error(errorText)
                End If
            End If

            ' Only 0 counts as failure here; SaveDmsDocumentIntern returns 0 after catching an
            ' exception and has then appended the message to errorText.
            If SaveDmsDocumentIntern(dp, errorText) = 0 Then
                'Fehlertext müßte in SaveDmsDocumentIntern erzeugt worden sein
                _logger.ErrorFormat("SaveDocumentInBriefdateiverwaltung..{0}", errorText)
            Else
                documentFullName = dp.Dateiname
                _logger.DebugFormat("SaveDocumentInBriefdateiverwaltung..{0}", documentFullName)
            End If

            Return documentFullName
        End Function

        Public Shared Function GetBenutzerAkte() As Akten.ZvAktennummer
            Return New Akten.ZvAktennummer(_raMain.RABenutzer.lNummer, 1950, 0, Nothing)
        End Function

        Private Shared Function GetActiveDmsModes() As galvolin.bu.dms.DMSModes
            Return _raMain.RAGetActiveDMSModes()
        End Function

        Public Shared Function IsEAkteEnabled() As Boolean
            ' dmsActive is tested as one bit of the mode flags, so a combination such as dmsActive
            ' Or dmsBriefDirect still passes. With a pool active, the workstation's
            ' IsEWorkflowUseable flag has the final say.
            Dim isEnabled = (GetActiveDmsModes() And DMSModes.dmsActive) = DMSModes.dmsActive

            If isEnabled AndAlso Core.ZvUtils.IsPoolActive() Then
                isEnabled = _raMain.RAPlatz.IsEWorkflowUseable
            End If

            _logger.Debug(String.Format("Prüfung, ob EAkte aktiv ist, Ergebnis = {0}", isEnabled.ToString()))

            Return isEnabled
        End Function

        Public Shared Function IsBriefdateiEnabled() As Boolean
            ' Independent of dmsActive: the letter store can be on while the e-file is off, and
            ' SaveDocumentInBriefdateiverwaltung checks only this flag.
            Return (GetActiveDmsModes() And DMSModes.dmsBriefDirect) = DMSModes.dmsBriefDirect
        End Function

        Public Shared Function ZvAktennummerToDmsAktennummer(zvAkte As Akten.ZvAktennummer) As galvolin.bu.dms.Data.Aktennummer
            ' CShort and CByte throw OverflowException for out-of-range values, e.g. an
            ' Unteraktennummer above 255 or below 0.
            Return New galvolin.bu.dms.Data.Aktennummer(zvAkte.LaufendeNummer, CShort(zvAkte.Jahrgang), CByte(zvAkte.Unteraktennummer))
        End Function

        Public Shared Function GetAllDmsFolders(zvakte As Akten.ZvAktennummer) As galvolin.bu.dms.Data.DMSDocumentFolderCollection
            ' Performs the same conversion as ZvAktennummerToDmsAktennummer inline, with the same
            ' overflow behaviour.
            Dim dmsAknummer = New galvolin.bu.dms.Data.Aktennummer(zvakte.LaufendeNummer, CShort(zvakte.Jahrgang), CByte(zvakte.Unteraktennummer))
            _logger.Debug(String.Format("Ermittle E-Akten-Ordner für Akte {0}", dmsAknummer.Akte()))
            Return GetAllDmsFolders(dmsAknummer)
        End Function

        Public Shared Function GetDmsRootFolders(zvakte As Akten.ZvAktennummer) As galvolin.bu.dms.Data.DMSDocumentFolder
            Dim dmsAknummer = New galvolin.bu.dms.Data.Aktennummer(zvakte.LaufendeNummer, CShort(zvakte.Jahrgang), CByte(zvakte.Unteraktennummer))
            _logger.Debug(String.Format("Ermittle E-Akten-Hauptordner für Akte {0}", dmsAknummer.Akte()))
            ' Returns the root folder of the file number rather than a list, after asking it for
            ' its documents once.
            Dim dmsFolder = GetDmsDocumentFolder(dmsAknummer)
            dmsFolder.GetDocuments() 'Documents fetchen
            Return dmsFolder
        End Function

        ''' <summary>
        ''' Gibt eine Auflistung aller Unterordner im DMS (inklusive der Unterunterordner) zurück
        ''' </summary>
        ''' <param name="aktennummer">Erweitert um eine Unteraktennummer (also XXXXXX.XXX{1-15}), sodass die
        ''' korrekten Unterordner zur Unteraktennummer geladen werden</param>
        ''' <returns></returns>
        Public Shared Function GetAllDmsSubFolderInfos(aktennummer As Selvolio.ZV.Akten.Aktennummer) As IEnumerable(Of DmsFolderInfo)
            ' Rebuilds the DMS file number from the ZV number's string form, then flattens the
            ' subfolder tree below the root in depth-first order and returns it as an array.
            Return GetAllDmsSubFoldersInfos(New DMSDocumentFolder(New galvolin.bu.dms.Data.Aktennummer(aktennummer.ToString()))).ToArray()
        End Function

        Public Shared Function GetFilteredDmsSubFolderInfos(aktennummer As Selvolio.ZV.Akten.Aktennummer, foldersToIgnore As IEnumerable(Of String)) As IEnumerable(Of DmsFolderInfo)
            ' A Nothing or empty ignore list takes the unfiltered path; Count on a plain
            ' IEnumerable enumerates it once for this check.
            If IsNothing(foldersToIgnore) OrElse foldersToIgnore.Count = 0 Then
                Return GetAllDmsSubFolderInfos(aktennummer)
            Else
                Return GetFilteredDmsSubFolderInfos(New DMSDocumentFolder(New galvolin.bu.dms.Data.Aktennummer(aktennummer.ToString())), foldersToIgnore)
            End If
        End Function

        Public Shared Function GetSubFolderInfoTrees(aktennummer As Selvolio.ZV.Akten.Aktennummer) As IEnumerable(Of DmsFolderInfoTree)
            ' An empty ignore list means every subfolder appears in the trees.
            Return GetSubFolderInfoTrees(aktennummer, Enumerable.Empty(Of String))
        End Function

        Public Shared Function GetSubFolderInfoTrees(aktennummer As Selvolio.ZV.Akten.Aktennummer, foldersToIgnore As IEnumerable(Of String)) As IEnumerable(Of DmsFolderInfoTree)
            Return GetSubFolderInfoTrees(New DMSDocumentFolder(New galvolin.bu.dms.Data.Aktennummer(aktennummer.ToString())), foldersToIgnore)
        End Function

        ''' <summary>
        ''' Builds one DmsFolderInfoTree per visible child and recurses first, so each node carries
        ''' its finished subtree. A name in foldersToIgnore, compared case-insensitively, removes
        ''' that folder together with everything below it. A Nothing child list counts as a leaf.
        ''' </summary>
        Private Shared Function GetSubFolderInfoTrees(root As DMSDocumentFolder, foldersToIgnore As IEnumerable(Of String)) As IEnumerable(Of DmsFolderInfoTree)
            Dim dir As New List(Of DmsFolderInfoTree)
            With root
                Dim children As IEnumerable(Of DMSDocumentFolder) = .GetChildren()
                If children Is Nothing Then
                    children = Enumerable.Empty(Of DMSDocumentFolder)()
                End If

                For Each subfolder In From f In children
                                      Where Not foldersToIgnore.Contains(f.Name, StringComparer.InvariantCultureIgnoreCase)
                    Dim subchildren As IEnumerable(Of DmsFolderInfoTree) = GetSubFolderInfoTrees(subfolder, foldersToIgnore)
                    dir.Add(New DmsFolderInfoTree(subfolder.Name, subfolder.ID, subchildren))
                Next
            End With

            Return dir
        End Function

        ''' <summary>
        ''' Flattens in depth-first pre-order, so each folder is followed directly by its
        ''' descendants, e.g. A, A/1, A/2, B. An ignored name, matched with text comparison, drops
        ''' the folder and its whole subtree.
        ''' </summary>
        Private Shared Function GetFilteredDmsSubFolderInfos(rootFolder As DMSDocumentFolder, foldersToIgnore As IEnumerable(Of String)) As IEnumerable(Of DmsFolderInfo)

            Dim dir As New List(Of DmsFolderInfo)
            Dim children As IEnumerable(Of DMSDocumentFolder) = rootFolder.GetChildren()
            If children Is Nothing Then
                children = Enumerable.Empty(Of DMSDocumentFolder)()
            End If

            For Each subfolder As DMSDocumentFolder In children
                Dim folderExists = From y In foldersToIgnore
                                   Where StrComp(y, subfolder.Name, vbTextCompare) = 0
                                   Select y

                If String.IsNullOrWhiteSpace(folderExists.FirstOrDefault()) Then
                    dir.Add(New DmsFolderInfo(subfolder.Name, subfolder.ID))
                    dir.AddRange(GetFilteredDmsSubFolderInfos(subfolder, foldersToIgnore))
                End If

            Next


            Return dir
        End Function

        ''' <summary>
        ''' Must override, da wenn man einfach über alle Ordner iteriert, bekommt man falsche ElementIDs zurück
        ''' </summary>
        ''' <param name="folder"></param>
        ''' <returns></returns>
        Private Shared Function GetAllDmsSubFoldersInfos(folder As DMSDocumentFolder) As IEnumerable(Of DmsFolderInfo)
            ' Unfiltered counterpart of GetFilteredDmsSubFolderInfos with the same pre-order; each
            ' level reads children from the folder object just visited, and Nothing from
            ' GetChildren means no children.
            Dim dir As New List(Of DmsFolderInfo)
            Dim children As IEnumerable(Of DMSDocumentFolder) = folder.GetChildren()
            If children Is Nothing Then
                children = Enumerable.Empty(Of DMSDocumentFolder)()
            End If

            For Each subfolder As DMSDocumentFolder In children
                dir.Add(New DmsFolderInfo(subfolder.Name, subfolder.ID))
                dir.AddRange(GetAllDmsSubFoldersInfos(subfolder))
            Next

            Return dir
        End Function

        ''' <summary>
        ''' Puts the root folder first, then every folder GetFolders reports for this file number,
        ''' so the result is never Nothing. Lookup errors are logged and swallowed, which can leave
        ''' a collection holding only the root.
        ''' </summary>
        Public Shared Function GetAllDmsFolders(aktennr As galvolin.bu.dms.Data.Aktennummer) As galvolin.bu.dms.Data.DMSDocumentFolderCollection
            Dim col As New galvolin.bu.dms.Data.DMSDocumentFolderCollection
            Dim actDmsFolder As galvolin.bu.dms.Data.DMSDocumentFolder = GetDmsDocumentFolder(aktennr)
            If Not actDmsFolder Is Nothing Then
                col.Add(actDmsFolder)
            End If

            Try
                _logger.Debug(String.Format("Ermittle alle E-Akten-Ordner für Akte {0}", aktennr.Akte))
                Dim eakteFolder = galvolin.bu.dms.Data.DMSDocumentFolder.GetFolders(aktennr) 'Aktennummer der Unteraktenummer mitgeben oder Unteraktenummer fix auf 0
                If eakteFolder Is Nothing Then
                    _logger.Debug("Es wurden keine unterordner gefunden")

                    Return col
                End If

                _logger.Debug("Es wurden folgende Unterordner gefunden:")
                For Each folder In eakteFolder
                    _logger.Debug(String.Format("Unterordner {0}", folder.Name))
                    col.Add(folder)
                Next
            Catch ex As Exception
                _logger.Error(String.Format("Fehler {0}", ex.Message), ex)
            End Try

            Return col
        End Function

        ''' <summary>
        ''' Wandelt ein Dms-Dokumenten record in string
        ''' </summary>
        ''' <param name="dmsfields"></param>
        ''' <returns></returns>
        Public Shared Function DmsFieldsToString(dmsfields As galvolin.bu.dms.Data.DMSDocumentFields) As String
            Return DmsFieldsToString(dmsfields, Auswahldetails.Full)
        End Function

        ''' <summary>
        ''' Wandelt ein DMS-Dokumenten record in string
        ''' </summary>
        ''' <param name="dmsfields">records to convert</param>
        ''' <param name="details">Angabe, was angezeigt werden soll</param>
        ''' <returns></returns>
        Public Shared Function DmsFieldsToString(dmsfields As galvolin.bu.dms.Data.DMSDocumentFields, details As Auswahldetails) As String
            ' Nothing yields an empty string rather than an exception. With Full the text is
            ' "<dd.MM.yy> <remark or print name> [an |von ]<party>"; the final Trim removes the
            ' leading space when the date is left out in Bemerkung mode.
            If dmsfields Is Nothing Then
                Return String.Empty
            End If

            Dim sb As New StringBuilder()

            If details = Auswahldetails.DatumBemerkung OrElse details = Auswahldetails.Full Then
                sb.AppendFormat("{0:dd.MM.yy}", dmsfields.Dokumentdatum)
            End If

            'wenn Bemerung eingegeben dann must sie auch in liste erscheinen
            If Not String.IsNullOrWhiteSpace(dmsfields.Bemerkung) Then ' anzeigen
                sb.AppendFormat(" {0}", dmsfields.Bemerkung)
            Else
                sb.AppendFormat(" {0}", dmsfields.DateinameDruck)
            End If

            ' The sender/recipient part appears only in Full mode and only for a non-empty party.
            ' The direction word comes from the first letter of the display value, so any other
            ' first letter gives no prefix.
            If details = Auswahldetails.Full AndAlso Not String.IsNullOrEmpty(dmsfields.AbsenderEmpfaenger) Then
                Dim richtung = String.Empty
                If dmsfields.DKSVonAnObject IsNot Nothing Then
                    Dim richtungsPrefix = dmsfields.DKSVonAnObject.TheDisplayValue.Trim()
                    If Not String.IsNullOrEmpty(richtungsPrefix) Then
                        If richtungsPrefix.StartsWith("a", StringComparison.InvariantCultureIgnoreCase) Then
                            richtung = "an "
                        ElseIf richtungsPrefix.StartsWith("v", StringComparison.InvariantCultureIgnoreCase) Then
                            richtung = "von "
                        End If
                    End If
                End If

                sb.AppendFormat(" {0}{1}", richtung, dmsfields.AbsenderEmpfaenger.Trim())
            End If

            Return sb.ToString().Trim()
        End Function

        ''' <summary>
        ''' Ermittelt einen Dateinamen aus der Dokumentenbemerkung
        ''' </summary>
        ''' <param name="dmsfields"></param>
        ''' <param name="extension"></param>
        ''' <returns></returns>
        Private Shared Function GetFilenameFromDescriptionAndDocumentDate(dmsfields As galvolin.bu.dms.Data.DMSDocumentFields, extension As String) As String
            ' Prefers Dateiname and falls back to DateinameDruck; a non-blank remark that survives
            ' cleaning replaces both.
            Dim result As String = dmsfields.Dateiname

            If String.IsNullOrWhiteSpace(result) Then
                result = dmsfields.DateinameDruck
            End If

            If Not String.IsNullOrWhiteSpace(dmsfields.Bemerkung) Then

                ' Spaces become underscores before the search, so a cleaned remark containing
                ' "_eingefügt_am" is cut just before it; a match at index 2 or lower is left in
                ' place.
                Dim cleaned As String = Core.Utils.CleanFilename(dmsfields.Bemerkung, String.Empty).Replace(" ", "_")
                If Not String.IsNullOrWhiteSpace(cleaned) Then
                    Dim idx = cleaned.IndexOf("_eingefügt_am")
                    If idx > 2 Then
                        cleaned = cleaned.Substring(0, idx)
                    End If

                    result = cleaned
                End If

                ' Extensions and dots are stripped only when a remark is present; a name taken
                ' from Dateiname keeps its dots at this step.
                result = RemoveUnwantedExtensions(result)
            End If

            result = ErsetzeUmlauteUndEuroSymbol(result)
            result = Core.Utils.RemoveUnwantedCharacters(result)

            'forcing dateiname iso compatible to allow old school programms to find it
            Dim datepart = dmsfields.Dokumentdatum.ToString("_yyMMdd_HHmmss")
            ' The base name plus the fixed 14-character date suffix is capped at 90 characters,
            ' e.g. a 100-character base is cut to 76 and then "_yyMMdd_HHmmss" is appended.
            If result.Length > (90 - datepart.Length) Then
                result = result.Substring(0, 90 - datepart.Length)
            End If
            result += datepart

            ' ChangeExtension replaces any trailing dot segment; with an empty extension, as
            ' CreatePdfCopy passes, none is added.
            If Not String.IsNullOrEmpty(extension) Then
                result = Path.ChangeExtension(result, extension)
            End If

            Return result
        End Function

        ''' <summary>
        '''     Einige Extensions sollen beim generieren eines Dateinamens nicht verwendet werden.
        ''' </summary>
        ''' <param name="result"></param>
        ''' <returns></returns>
        Private Shared Function RemoveUnwantedExtensions(result As String) As String
            ' Each listed extension found in the name is replaced out, then every remaining dot is
            ' removed, e.g. "scan.pdf.v2" becomes "scan.v2" and then "scanv2".
            Dim list = New List(Of String) From {".bmp", ".pdf", ".png", ".tif", ".tiff", ".jpg", ".jpeg"}
            For Each s In list
                If result.IndexOf(s, StringComparison.CurrentCultureIgnoreCase) > -1 Then
                    result = result.Replace(s, String.Empty)
                End If
            Next

            Return result.Replace(".", String.Empty)
        End Function

        ''' <summary>
        '''     Ersetzt Umlaute und Sonderzeichen in DMS Dateinamen für Unix/Linux kompatibilität
        ''' </summary>
        ''' <param name="result"></param>
        ''' <returns></returns>
        Private Shared Function ErsetzeUmlauteUndEuroSymbol(result As String) As String
            Return result.Lautumschrift()
        End Function

        ''' <summary>
        ''' Erzeugt für ein DMS Dokument (dessen dmsfields übergeben werden) eine Pdf Kopie
        ''' </summary>
        ''' <param name="dmsfields"></param>
        ''' <returns></returns>
        Public Shared Function CreatePdfCopy(dmsfields As galvolin.bu.dms.Data.DMSDocumentFields, destfolder As String) As String
            Return CreatePdfCopy(dmsfields, destfolder, String.Empty)
        End Function

        Public Shared Function CreatePdfCopy(dmsfields As galvolin.bu.dms.Data.DMSDocumentFields, destfolder As String, prefix As String) As String
            ' A whitespace-only prefix is dropped. The file name comes from the remark and
            ' document date without an extension, and GetDMSFile's return value is passed back
            ' unchanged.
            If String.IsNullOrWhiteSpace(prefix) Then
                prefix = String.Empty
            End If

            Dim pdfFilename As String = prefix & GetFilenameFromDescriptionAndDocumentDate(dmsfields, String.Empty)
            Dim pdfFilenameFull As String = Path.Combine(destfolder, pdfFilename)

            Dim dd As New galvolin.bu.dms.Data.DMSDocument(dmsfields)
            Dim result As String = dd.GetDMSFile(galvolin.bu.dms.Data.DMSDocument.FileCopyType.Pdf, pdfFilenameFull)
            _logger.Debug(String.Format("PDF-Kopie erzeugt, Dateiname = {0}", result))
            dd.Dispose()

            Return result
        End Function

        Public Shared Function GetDmsDocuments(folder As galvolin.bu.dms.Data.DMSDocumentFolder) As IEnumerable(Of galvolin.bu.dms.Data.DMSDocumentFields)
            ' folder must not be Nothing, because its name is read for the log entry before the
            ' documents are fetched.
            _logger.Debug(String.Format("Lese Dokumente für E-Akten-Ordner {0}", folder.Name))
            Return folder.GetDocuments()
        End Function

        ''' <summary>
        '''     Speichert ein Dokument in ein DMS
        ''' </summary>
        ''' <param name="dp"></param>
        ''' <returns></returns>
        Private Shared Function SaveDmsDocumentIntern(dp As DocumentProperties, ByRef errorText As String) As Integer
            ' Maps DocumentProperties onto a new DMS record and saves it, either directly or
            ' through the save dialog. Results: Save()'s value; the record ID after dialog OK; -1
            ' on Cancel; 0 for other dialog results, since Nothing converts to 0 for Integer; and
            ' 0 after any exception. The Using block disposes the record on every return path.
            Try
                Using dmsDoc As New galvolin.bu.dms.Data.DMSDocument

                    dmsDoc.Akte = New galvolin.bu.dms.Data.Aktennummer(dp.ZvAktennummer.AsAktennummer())
                    dmsDoc.AbsenderEmpfaenger = dp.AbsenderEmpfänger
                    dmsDoc.Dateiname = dp.Dateiname
                    ' The print name is copied from the Dateiname just set, so both fields hold
                    ' the same value.
                    dmsDoc.DateinameDruck = dmsDoc.Dateiname
                    dmsDoc.Diktatzeichen = dp.Diktatzeichen
                    dmsDoc.Dokumentdatum = dp.Datum
                    dmsDoc.EingangAusgangModus = dp.GetDmsEingangsAusgangsmodus()
                    dmsDoc.EmpfaengerArt = dp.GetDmsEmpfängerart
                    ' DKSVonAn is cleared; for internal documents the direction is set through
                    ' DKSVonAnObject further down.
                    dmsDoc.DKSVonAn = ""
                    dmsDoc.Bemerkung = dp.Bemerkung
                    dmsDoc.Rubrik = dp.Rubrik

                    ' A negative BenutzerPostfach leaves the mailbox unset; 0 also assigns the
                    ' clerk, while higher values set only the mailbox.
                    If dp.BenutzerPostfach >= 0 Then
                        dmsDoc.BenPostfach = dp.BenutzerPostfach

                        If dp.BenutzerPostfach = 0 Then
                            ' nur beim eigenen Postfach zuweisen
                            dmsDoc.Sachbearbeiter = dp.Sachbearbeiter
                        End If
                    End If

                    ' The root folder is never written as OrdnerID, so documents meant for the
                    ' root keep the record's default folder value.
                    If dp.DocumentFolder IsNot Nothing AndAlso Not galvolin.bu.dms.Data.DMSDocumentFolder.IsRootFolder(dp.DocumentFolder.ID) Then
                        dmsDoc.OrdnerID = dp.DocumentFolder.ID
                    End If


                    dmsDoc.PoolPath = dp.PoolPath

                    dmsDoc.SourceModule = dp.GetDmsSourceModule()
                    dmsDoc.Quelle = dp.GetDmsQuelle()

                    If dp.EingangsAusgangsmodus = DocumentProperties.Enum_EingangsAusgangsmodus.Intern Then
                        dmsDoc.DKSVonAnObject.TheRichtung.TheValue = EingangAusgangModi.Intern
                    End If

                    ' With SaveViaDialog the record is handed to DMSDocumentSaveDialog and the
                    ' direct Save() below is not reached.
                    If dp.SaveViaDialog Then
                        Select Case (New galvolin.bu.dms.View.DMSDocumentSaveDialog()).ShowDialog(dmsDoc)
                            Case DialogResult.OK
                                _logger.Debug(String.Format("{0} erfolgreich für {1} gespeichert.", dp.Dateiname, dp.ZvAktennummer.AsAktennummer()))
                                Return dmsDoc.RecordID
                            Case DialogResult.Cancel
                                Return -1
                            Case Else
                                Return Nothing
                        End Select
                    End If

                    Dim saveResult As Integer = dmsDoc.Save()
                    _logger.Debug(String.Format("{0} erfolgreich für {1} gespeichert.", dp.Dateiname, dp.ZvAktennummer.AsAktennummer()))
                    Return saveResult
                End Using
            Catch ex As Exception
                ' Existing errorText is kept and the exception message is appended on a new line,
                ' e.g. "A" plus a failure "B" gives "A", CRLF, "B".
                errorText = If(String.IsNullOrEmpty(errorText), String.Empty, errorText & vbCrLf) & ex.Message

                _logger.Error(ex.Message, ex)
                Return 0
            End Try
        End Function

        Public Shared Function GetDmsDocumentFolder(zvakte As Akten.ZvAktennummer) As galvolin.bu.dms.Data.DMSDocumentFolder
            Return GetDmsDocumentFolder(ZvAktennummerToDmsAktennummer(zvakte))
        End Function

        Public Shared Function GetDmsDocumentFolder(dmsAktenummer As galvolin.bu.dms.Data.Aktennummer) As galvolin.bu.dms.Data.DMSDocumentFolder
            Return New galvolin.bu.dms.Data.DMSDocumentFolder(dmsAktenummer)
        End Function

        Public Shared Function GetDmsDocumentSubFolder(zvakte As Akten.ZvAktennummer, unterordner As String) As galvolin.bu.dms.Data.DMSDocumentFolder
            Return GetDmsDocumentSubFolder(ZvAktennummerToDmsAktennummer(zvakte), unterordner)
        End Function

        ''' <summary>
        ''' Searches the root and its listed folders for a name matching unterordner with text
        ''' comparison, and the first match wins. When nothing matches, a folder of that name is
        ''' created under the root.
        ''' </summary>
        Public Shared Function GetDmsDocumentSubFolder(dmsAktenummer As galvolin.bu.dms.Data.Aktennummer, unterordner As String) As galvolin.bu.dms.Data.DMSDocumentFolder
            Dim dmsFolder As galvolin.bu.dms.Data.DMSDocumentFolder = Nothing
            Dim folderList As galvolin.bu.dms.Data.DMSDocumentFolderCollection = GetAllDmsFolders(dmsAktenummer)

            If folderList Is Nothing Then
                dmsFolder = GetDmsDocumentFolder(dmsAktenummer)
                _logger.Debug(String.Format("Erzeuge Unterordner {0}", unterordner))
                dmsFolder = galvolin.bu.dms.Data.DMSDocumentFolder.CreateFolder(dmsFolder, unterordner)
            Else
                _logger.Debug(String.Format("Suche Unterordner {0}", unterordner))
                For Each folder In folderList
                    If StrComp(folder.Name(), unterordner, vbTextCompare) = 0 Then
                        _logger.Debug("gefunden...")
                        dmsFolder = folder
                        Exit For
                    End If
                Next
                If dmsFolder Is Nothing Then
                    dmsFolder = GetDmsDocumentFolder(dmsAktenummer)
                    _logger.Debug(String.Format("nicht gefunden, erzeuge Unterordner {0}", unterordner))
                    dmsFolder = galvolin.bu.dms.Data.DMSDocumentFolder.CreateFolder(dmsFolder, unterordner)
                End If
            End If

            Return dmsFolder
        End Function

        ''' <summary>
        ''' Print files are recognised only by a case-insensitive .rtf ending.
        ''' </summary>
        Private Shared Function IsValidDruckdatei(file As String) As Boolean
            Return file.EndsWith(".rtf", StringComparison.InvariantCultureIgnoreCase)
        End Function

        Private Shared Function IsValidRechnungsdatei(file As String) As Boolean
            Return file.EndsWith(".pdf", StringComparison.InvariantCultureIgnoreCase)
        End Function

        ''' <summary>
        ''' Liefert den Dateinamen (inklusive Pfad) einer neuen Druckdatei oder leeren String sollte ein Fehler passieren
        ''' </summary>
        ''' <param name="errorText"></param>
        ''' <returns></returns>
        Public Shared Function GetNeueDruckdatei(ByRef errorText As String) As String
            ' Resets errorText first. A reported error returns an empty string with a message. If
            ' the number service throws, the exception is logged and the name gathered so far,
            ' possibly empty, is returned with errorText still empty.
            errorText = ""
            Dim Druckdateiname As String = String.Empty
            Dim Verzeichnis As String = Nothing
            Dim Fehler As Integer = 0
            Dim Frist As Integer = 0
            Dim klientenname As String = Nothing

            _logger.Debug("Ermittle neue Druckdateinummer")

            'Übergabe der nächsten, noch nicht vergebenen Nummer
            '----------------------------------------------------
            Try
                Dim druckdatei As New DruckdateiNummer
                druckdatei.DDNummer_DocType = DruckdateiNummer.eDDNummerType.eDDNumType_Druckdatei

                ' A fresh cache is requested before the next number is fetched; Verzeichnis, Frist
                ' and klientenname are filled by the call but not used here.
                druckdatei.DDNummer_Cache(DruckdateiNummer.eDDNummerCache.eDDCache_NewCache)
                druckdatei.DDNummer_GetNextDD(Druckdateiname, Verzeichnis, Fehler, Frist, klientenname)

                ' Fehler is an Integer, so any nonzero value counts as an error.
                If Fehler Then
                    errorText = "Fehler bei der Ermittlung der Druckdateinummer aufgetreten!"
                    _logger.Error(errorText)

                    Return String.Empty
                End If
            Catch ex As Exception
                _logger.Error(ex.Message, ex)
            End Try

            Return Druckdateiname
        End Function


        ''' <summary>
        '''     Liefert den Ablagepfad im E-Akten-Bereich
        ''' </summary>
        ''' <returns></returns>
        Public Shared Function GetEAktenRootPath() As String
            ' Starts from the workstation data path. When the value read from RADat(264) is
            ' exactly two characters, ends in ":" and does not start with "?", its letter replaces
            ' the path's first character, e.g. "X:" turns "C:\dat" into "X:\dat".
            Dim sPath As String = _raMain.RAPlatz.sDatPath 'Ablagepfad
            Dim sDrive As String = _raMain.RADat(264)
            If sDrive Is Nothing Then sDrive = String.Empty

            'Im Netzwerk kann der Laufwerksbuchstabe variieren, deshalb bestimmen
            If sDrive.Length <> 2 Then Return sPath
            If sDrive.Length = 2 AndAlso Not sDrive.StartsWith("?") AndAlso
               sDrive.EndsWith(":") Then sPath = sDrive.Substring(0, 1) & sPath.Substring(1)

            ' The directory is created only when missing and only on this path; the early return
            ' for other lengths skips the check.
            If Not Directory.Exists(sPath) Then _raMain.RACreatePath(sPath)

            Return sPath
        End Function


        ''' <summary>
        ''' RA Kernel 13.08.2009
        ''' </summary>
        ''' <returns></returns>
        Public Shared Function GetRechnungsordner() As String
            ' Builds <root>\AR\RG[\<pool id>]\<two-digit year>. For example, data path D:\dat with
            ' pool path D:\dat\P1\ gives pool id "P1" and, in a year ending in 5,
            ' D:\dat\AR\RG\P1\05. The folder is created if missing.
            Const sBasispfad As String = "AR\RG"
            Dim sLW As String = Path.Combine(GetEAktenRootPath(), sBasispfad)
            Dim sPoolkenner As String = Replace(_raMain.RAPlatz.sPoolPath, _raMain.RAPlatz.sDatPath, "").Trim()

            'ggf. aktuellstes Jahr (nein!)
            Dim sJahr As String = (Date.Today.Year Mod 100).ToString("00")

            If String.IsNullOrEmpty(sPoolkenner) = False Then
                'Es wird kein Poolordner für die Rechnungsordner angelegt.
                Dim pack = sPoolkenner.Replace("\", String.Empty)
                sLW = Path.Combine(sLW, pack) ' \Pool löschen
            End If

            Dim result As String = Path.Combine(sLW, sJahr)

            If Not Directory.Exists(result) Then _raMain.RACreatePath(result)

            Return result
        End Function

        ''' <summary>
        ''' RA Kernel  28.10.2005, letzte Änderung 10.02.2009
        ''' </summary>
        ''' <param name="sRechnungsnummer"></param>
        ''' <param name="extension"></param>
        ''' <returns></returns>
        Public Shared Function GetDateinameRechnungsordner(sRechnungsnummer As String, extension As String) As String
            ' Val reads the leading number, so an empty or non-numeric value returns an empty
            ' path, while "00123" gives <invoice folder>\00123 plus the extension.
            Dim sLW As String = "" 'Dateinamen (Path und Extension) erzeugen
            'Rechnungsnummer wird nicht geprüft, v2 von ARPrint landet ohne weiteres hier!
            If Val(sRechnungsnummer) = 0 Then Return sLW

            Dim arpath = GetRechnungsordner() 'Pfad: Short-Datum, z.B. 0212
            Dim fileName = sRechnungsnummer & extension 'Dateiname: Rechnugsnummer, z.B. 000000212
            If Not Directory.Exists(arpath) Then _raMain.RACreatePath(arpath)

            sLW = Path.Combine(arpath, fileName)

            Return sLW
        End Function

        Private Shared Sub WriteBuchungsbelegFile(rechnungsnummer As String, sVersion As String, sEmpfaenger As String,
                                                  sKommentar As String)
            Dim TempSring As String
            If rechnungsnummer.Length > 7 Then
                TempSring = rechnungsnummer.Substring(2, 2)
            Else
                TempSring = rechnungsnummer.Substring(0, 2)
            End If

            ' A trailing " V" is dropped, so e.g. "4711 V" writes 4711.ptp next to the PDF.
            If rechnungsnummer.EndsWith(" V") Then _
                rechnungsnummer = rechnungsnummer.Substring(0, rechnungsnummer.Length - 2)
            Dim sFilename As String = GetDateinameRechnungsordner(rechnungsnummer, ".ptp")
            ' The loop runs to the length of the longest of the three texts; shorter texts are
            ' padded with fixed three-digit groups.
            Dim zaehler = sVersion.Length
            If sEmpfaenger.Length > zaehler Then zaehler = sEmpfaenger.Length
            If sKommentar.Length > zaehler Then zaehler = sKommentar.Length
            Dim temp As String = ""

            ' Each index emits three 3-digit groups in the order version, recipient, comment: the
            ' character code plus 147, plus 53 and plus 261. For example, "0" (48) in the version
            ' gives "195" and "A" (65) in the recipient gives "118".
            For i = 0 To zaehler - 1
                If sVersion.Length - 1 < i Then
                    temp &= Convert.ToString("179")
                Else
                    temp &= (Asc(sVersion(i)) + &H93).ToString("000") '147
                End If
                If sEmpfaenger.Length - 1 < i Then
                    temp &= Convert.ToString("085")
                Else
                    temp &= (Asc(sEmpfaenger(i)) + 53).ToString("000")
                End If

                If sKommentar.Length - 1 < i Then
                    temp &= Convert.ToString("293")
                Else
                    temp &= (Asc(sKommentar(i)) + &H105).ToString("000") '261
                End If
            Next

            _logger.Debug($"Schreibe Rechnungsbeleg für Rechnungsnummer {rechnungsnummer} mit Empfänger {sEmpfaenger} in Datei {sFilename}")
            ' Encoding.Default writes with the system ANSI code page, and an existing .ptp file is
            ' overwritten.
            File.WriteAllText(sFilename, temp, Encoding.Default)
        End Sub

        Public Shared Sub StarteEAktenFenster(akte As String)
            _logger.DebugFormat("Starte E-Akten Fenster für Akte: {0}", akte)

            ' The arguments are the user number, a Chr(27) separator, then /ME, /X: with this
            ' process's name and /Akte:. Only a start failure is caught and logged; the launched
            ' process is not awaited.
            Dim currentProcessName As String = Process.GetCurrentProcess().ProcessName
            Dim parameters As String = String.Format("{0}{1}/ME /X:{2} /Akte:{3}", _raMain.RABenutzer.lNummer, Chr(27), currentProcessName, akte)
            Dim fileName As String = RARuntime.Instance.RAPlatz.sExePath
            fileName = Path.Combine(fileName, "32eawin.exe")
            Try
                Process.Start(fileName, parameters)
            Catch ex As Exception
                _logger.Error(ex.Message, ex)
            End Try
        End Sub

        ''' <summary>
        ''' Prüft ob der angemeldete RA für alle übergebenen Document-IDs in einer Vertrauensstellung steht
        ''' </summary>
        ''' <param name="aktennummer">Aktennummer</param>
        ''' <param name="dmsRecordIDs">Alle Dokumenten-IDs, für die überprüft werden soll, inwiefern sich der angemeldete RA in einer entsprechenden Kommunikation befindet</param>
        ''' <returns></returns>
        Public Shared Function AreAllDocumentsInVertrauensstellung(aktennummer As Selvolio.ZV.Akten.Aktennummer, dmsRecordIDs As IEnumerable(Of Integer)) As Boolean
            ' Collects documents from the root folder and all subfolders. IDs not found there are
            ' skipped, so an empty or entirely unknown ID list yields True. RecordIDs must be
            ' unique across the tree, since ToDictionary throws on a duplicate key.
            Dim documents = GetAllDocuments(aktennummer).ToDictionary(Function(d) d.RecordID)
            Return dmsRecordIDs.Where(Function(id) documents.ContainsKey(id)).All(Function(id) documents(id).IsCurrentUserInVertrauensStellung)
        End Function

        Private Shared Function GetAllDocuments(aktennummer As Selvolio.ZV.Akten.Aktennummer) As IEnumerable(Of DMSDocumentFields)
            Return GetAllDocuments(GetDmsRootFolders(New ZvAktennummer(aktennummer)))
        End Function

        ''' <summary>
        ''' Depth-first collection in which Nothing from GetDocuments or GetChildren is treated as
        ''' empty.
        ''' </summary>
        Private Shared Function GetAllDocuments(folder As DMSDocumentFolder) As IEnumerable(Of DMSDocumentFields)
            Dim result As New List(Of DMSDocumentFields)
            result.AddRange(If(folder.GetDocuments(), Enumerable.Empty(Of DMSDocumentFields)))

            For Each childFolder In If(folder.GetChildren(), Enumerable.Empty(Of DMSDocumentFolder))
                result.AddRange(GetAllDocuments(childFolder))
            Next

            Return result
        End Function
    End Class

End Namespace
