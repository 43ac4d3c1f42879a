' Gathers shared helpers around case files: history entries, case notes, number allocation, status
' and existence checks, loading and saving, participant subject lines, status text lookup and
' cached default lists. Nearly every method creates its own galvolin.stm.clsAktenroutinen, so no
' state is shared between calls except the lazily computed SQL flag and the cached default
' collections at the end of the class. SaveAkte ties several helpers together. It decides whether
' the file is new through ExistsAkte, draws a number through GetNextAktennummer when none is set,
' stores the file, and writes the index entries only after a successful store. Overloads taking
' ZvAktennummer or Aktennummer all end in the variant that takes the string form of an
' Aktennummer.
Imports System.Linq
Imports talrevik.central.generic.output
Imports galvolin.common.contracts
Imports Selvolio.ZV.Exceptions
Imports Selvolio.ZV.Historie

Namespace Akten
Public Class AktenUtils
    ''' <summary>
    ''' Upper bound for the end of the selection range when files are stored in SQL.
    ''' GetSelektionsbereichFürAkten clamps the last running number of the end year to this value.
    ''' </summary>
    Private Const MAX_AKTENNUMMER_SQL As Integer = 99999
    ''' <summary>
    ''' Upper bound used by GetSelektionsbereichFürAkten when the SQL conversion flag is not set. It
    ''' has the same value as the SQL bound, so both branches cap at 99999.
    ''' </summary>
    Private Const MAX_AKTENNUMMER_PR As Integer = 99999

    ''' <summary>
    ''' Result of GetAktenstatusIntern. The state is derived only from whether the file number is
    ''' set and whether the creation and archive dates differ from nullDate.
    ''' </summary>
    Public Enum Aktenstatus
        Unbekannt
        Abgelegt
        Gelöscht
        Laufend
        NichtAngelegt
    End Enum

    ''' <summary>
    ''' History entry codes passed to the history routine. All values lie between 31 and 98, so the
    ''' CByte conversion in AddHistorienEintragIntern cannot overflow. A new member must stay at or
    ''' below 255.
    ''' </summary>
    Public Enum History_Enum
        Kurzbrief1 = 31
        Kurzbrief2 = 32
        Kurzbrief3 = 33
        Kurzbrief4 = 34
        Kurzbrief5 = 35
        Kurzbrief6 = 36
        Kurzbrief7 = 37
        Kurzbrief8 = 38
        Kurzbrief9 = 39
        Kurzbrief10 = 40
        Kurzbrief11 = 41
        Kurzbrief12 = 42
        Kurzbrief13 = 43
        Kurzbrief14 = 44
        Kurzbrief15 = 45
        Kurzbrief16 = 46
        Kurzbrief17 = 47
        Kurzbrief18 = 48
        Kurzbrief19 = 49
        Kostenrechnung = 50
        KFBAntrag = 51
        KFBAntrag19 = 52
        PKHKostenberechnung = 53
        Wiedervorlage_gelöscht = 54
        Info_55 = 55
        Mahnlaufrückgängig = 56
        Mahnung_1 = 57
        Mahnung_2 = 58
        Mahnung_3 = 59
        Saldenübernahme = 60
        BuchunginAktenkonto = 61
        AbrechnungAktenkonto = 62
        Buchung_in_Aktkto_und_Fordkto = 63
        ZahlungMandant = 64
        ZahlungDritterAktkto = 65
        Zahlung_Dritter_Aktkto_und_Fordkto = 66
        Fremdgeldauszahlung = 67
        Gebührensollstellung_Akto = 68
        Vorschussforderung = 69
        Schriftsatz = 70
        SchriftsatzanAuftraggeber = 71
        SchriftsatzanDritten = 72
        SchriftsatzanGegner = 73
        SchriftsatzanRS = 74
        Aktenkontolöschen = 75
        Telefonnotiz = 76
        Akteabgelegt = 77
        Aktereaktiviert = 78
        AntragFestsetzungKindesunterhalt = 79
        Vollstreckungsauftrag = 80
        Pfändungsbeschluss = 81
        EidesstattlicheVersicherung = 82
        Mahnschreiben = 83
        KontoanDritten = 84
        Buchung_in_FordKonto = 85
        Tilgungsplan = 86
        Teilzahlungsvereinbarung = 87
        Vollstreckungsandrohung = 88
        SonstigeVollstreckungsmaßnahme = 89
        MBAntrag = 90
        Wiedervorlage_Bearbeitet = 91
        VBAntrag = 92
        Zustellung_EDA = 93
        Nichtzustellung_EDA = 94
        Widerspruch_EDA = 95
        AntragaufNeuzustellung_EDA = 96
        AbgabeanProzessgericht_EDA = 97
        Rücknahme_Erledigterklärung_MB_EDA = 98
    End Enum

    ''' <summary>
    ''' Date built from zero ticks, which equals Date.MinValue. The file routines use this value for
    ''' creation and archive dates that were never set, and GetAktenstatusIntern compares against
    ''' it.
    ''' </summary>
    Private Shared nullDate As Date = New Date(0)
    ''' <summary>
    ''' Shortcut that writes the entry with today's date, because passing Nothing leaves the
    ''' nullable date without a value.
    ''' </summary>
    Public Shared Sub AddHistorienEintrag(ByVal zvAkte As ZvAktennummer, ByVal nr As AktenUtils.History_Enum)
        AktenUtils.AddHistorienEintrag(zvAkte, nr, Nothing)
    End Sub
    ''' <summary>
    ''' Does nothing when the number is Nothing or marks a sub-account. History entries are written
    ''' only for regular file numbers, and the call is keyed by the inner Aktennummer.
    ''' </summary>
    Public Shared Sub AddHistorienEintrag(ByVal zvAkte As ZvAktennummer, ByVal nr As AktenUtils.History_Enum, historyDate As Date?)
        If (Not IsNothing(zvAkte) AndAlso Not (zvAkte.IsUnterkonto)) Then
            AddHistorienEintragIntern(zvAkte.Aktennummer, nr, historyDate)
        End If
    End Sub
    Private Shared Sub AddHistorienEintragIntern(ByVal aktennummer As Aktennummer, ByVal nr As AktenUtils.History_Enum, historyDate As Date?)
        ' Narrowing to Byte is required by the history routine's parameter. It is always in range
        ' for the enum values defined above.
        Dim helpernr As Byte = CByte(nr)

        ' A missing date falls back to today. The routine receives the date as text in
        ' two-digit-year form, so 5 March of the year 1999 becomes "05.03.99".
        If (Not historyDate.HasValue) Then
            historyDate = Date.Today
        End If

        Dim AktenRout As New galvolin.stm.clsAktenroutinen()
        AktenRout.SetInfo(aktennummer.ToString(), 0, 0, helpernr, historyDate.Value.ToString("dd.MM.yy"))
    End Sub
    ''' <summary>
    ''' Reads the note through a fresh routines instance by delegating to the Aktennummer overload.
    ''' </summary>
    Public Shared Function GetAktennotiz(ByVal zvaktennummer As ZvAktennummer) As String
        Return AktenUtils.GetAktennotiz(zvaktennummer.Aktennummer)
    End Function
    ''' <summary>
    ''' Uses a caller-supplied routines instance and trims surrounding whitespace from the stored
    ''' note.
    ''' </summary>
    Public Shared Function GetAktennotiz(ByVal zvaktennummer As ZvAktennummer, ByVal aktenroutinen As galvolin.stm.clsAktenroutinen) As String
        Return aktenroutinen.AktenMemo(zvaktennummer.AsAktennummer).Trim
    End Function
    Public Shared Function GetAktennotiz(ByVal aktennummer As Aktennummer) As String
        Dim aktenroutinen As New galvolin.stm.clsAktenroutinen()
        Return AktenUtils.GetAktennotiz(aktennummer, aktenroutinen)
    End Function
    ''' <summary>
    ''' The note is looked up by the string form of the number. The result is trimmed, so a note of
    ''' only blanks comes back as an empty string.
    ''' </summary>
    Public Shared Function GetAktennotiz(ByVal aktennummer As Aktennummer, ByVal aktenroutinen As galvolin.stm.clsAktenroutinen) As String
        Return aktenroutinen.AktenMemo(aktennummer.ToString()).Trim()
    End Function

    ''' <summary>
    ''' Creates its own routines instance. The Boolean result is whatever the memo write routine
    ''' reports.
    ''' </summary>
    Public Shared Function SaveAktennotiz(aktennummer As Aktennummer, notiztext As String) As Boolean
        Dim aktenroutinen As New galvolin.stm.clsAktenroutinen()
        Return AktenUtils.SaveAktennotiz(aktennummer, notiztext, aktenroutinen)
    End Function

    ''' <summary>
    ''' Overwrites the whole note. Callers that want to keep the existing text must go through
    ''' AppendAktennotiz.
    ''' </summary>
    Public Shared Function SaveAktennotiz(aktennummer As Aktennummer, notiztext As String, aktenroutinen As galvolin.stm.clsAktenroutinen) As Boolean
        Return aktenroutinen.AktenMemoSchreiben(aktennummer.ToString, notiztext)
    End Function

    ''' <summary>
    ''' Fügt der Aktennotiz eine neue Information hinzu
    ''' </summary>
    ''' <param name="zvAktennummer">Aktennummer</param>
    ''' <param name="notiztext">Text, der hinzugefügt wird</param>
    Public Shared Function AppendAktennotiz(zvAktennummer As ZvAktennummer, notiztext As String) As Boolean
        ' Appends using the inner Aktennummer of the ZV number.
        Return AktenUtils.AppendAktennotiz(zvAktennummer.Aktennummer, notiztext)
    End Function

    ''' <summary>
    ''' Fügt der Aktennotiz eine neue Information hinzu
    ''' </summary>
    ''' <param name="aktennummer">Aktennummer</param>
    ''' <param name="notiztext">Text, der hinzugefügt wird</param>
    Public Shared Function AppendAktennotiz(aktennummer As Aktennummer, notiztext As String) As Boolean
        ' One routines instance serves both the read and the final write, so the note is read and
        ' replaced through the same object.
        Dim aktenroutinen As New galvolin.stm.clsAktenroutinen()
        Dim noti As String = GetAktennotiz(aktennummer, aktenroutinen)

        ' An empty or whitespace-only note is replaced by the new text alone, without a leading
        ' line break.
        If String.IsNullOrWhiteSpace(value:=noti) Then
            Return SaveAktennotiz(aktennummer, notiztext)
        End If

        ' Existing notes beginning with the standard RTF header are edited through a RichTextBox.
        ' This appends the text as a new paragraph and keeps the formatting in the serialised RTF;
        ' plain string concatenation would place text after the closing brace of the RTF document.
        If noti.StartsWith("{\rtf1\ansi", StringComparison.CurrentCultureIgnoreCase) Then
            ' The control is disposed by the Using block. Only its regenerated Rtf string is kept,
            ' and this requires the Windows Forms assembly at runtime.
            Using RichEditControl As New System.Windows.Forms.RichTextBox()
                RichEditControl.Rtf = noti 'assign "document definition"
                RichEditControl.AppendText(vbCrLf & notiztext)
                noti = RichEditControl.Rtf
            End Using
        Else
            ' Plain-text notes simply get a CR/LF and the new text appended.
            noti &= vbCrLf & notiztext
        End If

        Return SaveAktennotiz(aktennummer, noti, aktenroutinen)
    End Function

    ''' <summary>
    ''' Liefert die nächste Aktennummer
    ''' </summary>
    ''' <returns>Aktennummer als String</returns>
    Public Shared Function GetNextAktennummer(jahrgang As Integer, aktensachbearbeiter As String) As String
        ' Public entry point that supplies a new routines instance to the Friend overload, which
        ' performs the allocation and formatting.
        Return GetNextAktennummer(New galvolin.stm.clsAktenroutinen, jahrgang, aktensachbearbeiter)
    End Function

    ''' <summary>
    ''' Liefert die nächste Aktennummer
    ''' </summary>
    ''' <returns>Aktennummer als String</returns>
    ''' <exception cref="AktennummerEmptyException">wenn keine Aktennummer ermittelt werden kann</exception>
    Friend Shared Function GetNextAktennummer(aktenroutinen As galvolin.stm.clsAktenroutinen, jahrgang As Integer, aktensachbearbeiter As String) As String
        ' Filled by the ByRef argument of the allocation routine. It stays empty only if that
        ' routine does not assign it.
        Dim aktennummer = String.Empty
        ' The clerk is assigned on the routines object before the lookup runs, so the allocation
        ' can take the clerk into account. SaveAkte repeats this assignment before storing.
        aktenroutinen.SetzeSB_Anlagenummernkreis = aktensachbearbeiter
        Dim success = aktenroutinen.AktenDLL_AktenNrErmittelnUndPrüfen(aktennummer, jahrgang)

        ' A False result from the allocation routine is turned into AktennummerEmptyException
        ' instead of returning an empty number.
        If Not success Then
            Throw New AktennummerEmptyException(message:="Es konnte keine freie Aktennummer ermittelt werden.")
        End If

        ' The raw number is parsed back into the routine's own number type so its year can be
        ' inspected.
        Dim stmAktenNr = New galvolin.stm.clsAktennummer(aktennummer, True)

        ' A four-digit year is shortened to two digits. For example, running number 17 with year
        ' 1999 gives 1999 Mod 100 = 99 and the text "17/99". Years of 100 or less keep the text
        ' exactly as the routine returned it.
        If (stmAktenNr.Jahrgang > 100) Then
            aktennummer = $"{stmAktenNr.LaufendeNummer}/{ stmAktenNr.Jahrgang Mod 100:00}"
        End If

        Return aktennummer
    End Function

    ''' <summary>
    ''' Liefert den Aktenstatus für einen zu prüfenden Akteninhalt
    ''' </summary>
    Private Shared Function GetAktenstatusIntern(ByVal Akte As galvolin.stm.clsAkte) As Aktenstatus
        ' Unbekannt remains the result when a number is present but no creation date is set.
        Dim status = Aktenstatus.Unbekannt

        ' Without a file number, the dates decide between "never created" and "deleted". If either
        ' date is set, the record is treated as deleted.
        If String.IsNullOrWhiteSpace(value:=Akte.sAktennummer) Then
            If Akte.dtAnlagedatum = nullDate AndAlso Akte.dtAblagedatum = nullDate Then
                status = Aktenstatus.NichtAngelegt
            Else
                status = Aktenstatus.Gelöscht
            End If
        Else
            ' With a number and a creation date, a set archive date means archived and an unset
            ' one means running.
            If Akte.dtAnlagedatum > nullDate Then
                If Akte.dtAblagedatum > nullDate Then
                    status = Aktenstatus.Abgelegt
                Else
                    status = Aktenstatus.Laufend
                End If
            End If
        End If

        Return status
    End Function


    ''' <summary>
    ''' The True argument makes every use of this overload a compile-time error. It remains only to
    ''' show the replacement overloads.
    ''' </summary>
    <Obsolete("Use overload with Aktennummer or ZvAktennummer", True)>
    Public Shared Function GetAktenstatus(ByVal aktennummerstring As String) As Aktenstatus
        Dim ZvAkte As ZvAktennummer = Nothing
        ' An unparsable string yields Unbekannt instead of an exception.
        If Not ZvAktennummer.TryParse(aktennummerstring, ZvAkte) Then
            Return Aktenstatus.Unbekannt
        End If
        Return AktenUtils.GetAktenstatus(ZvAkte)
    End Function

    ''' <summary>
    ''' Liefert den Aktenstatus einer ZvAktennummer
    ''' </summary>
    Public Shared Function GetAktenstatus(zvAkte As ZvAktennummer) As Aktenstatus
        ' Delegates using the inner Aktennummer of the ZV number.
        Return AktenUtils.GetAktenstatus(zvAkte.Aktennummer)
    End Function

    ''' <summary>
    ''' Liefert den Aktenstatus als Enum für einen vorgegebenen Aktenstring (Überladung für alte Aktennummernstruktur)
    ''' </summary>
    Public Shared Function GetAktenstatus(aktennummer As Aktennummer) As Aktenstatus
        ' Loads read-only, so status checks do not lock or change the file. A number with no
        ' stored file comes back as an object with an empty number, which the status logic reports
        ' as NichtAngelegt or Gelöscht.
        Dim stmakte As galvolin.stm.clsAkte = AktenUtils.LoadAkte(aktennummer, galvolin.stm.clsAktenroutinen.raEnumlleseart.nur_lesen)
        Return GetAktenstatusIntern(stmakte)
    End Function

    ''' <summary>
    ''' Liefert den Aktenstatus als Enum für eine vorgegebene Akteninstanz
    ''' </summary>
    Public Shared Function GetAktenstatus(akte As galvolin.stm.clsAkte) As Aktenstatus
        ' Evaluates an already loaded file without reloading it.
        Return GetAktenstatusIntern(akte)
    End Function

    ''' <summary>
    ''' Liest die Akteninstanz nur lesend ein
    ''' </summary>
    ''' <param name="aktenNr">Aktennummer</param>
    ''' <param name="leseart">Leseart</param>
    <Obsolete("Überladung mit Classe Aktennummer verwenden")>
    Public Shared Function LoadAkte(aktenNr As String, leseart As galvolin.stm.clsAktenroutinen.raEnumlleseart) _
        As galvolin.stm.clsAkte
        ' The string overload is marked obsolete only as a warning. Both overloads pass False as
        ' the last argument to getakte_net.
        Dim aktenroutinen As New galvolin.stm.clsAktenroutinen
        Return aktenroutinen.getakte_net(aktenNr, leseart, False)
    End Function

    ''' <summary>
    ''' Unlike the string overload, the default reading mode here loads all data. Status and
    ''' existence checks pass nur_lesen explicitly.
    ''' </summary>
    Public Shared Function LoadAkte(aktenNr As Aktennummer, Optional leseart As galvolin.stm.clsAktenroutinen.raEnumlleseart = galvolin.stm.clsAktenroutinen.raEnumlleseart.RaAlleDatenLesen) _
        As galvolin.stm.clsAkte
        Dim aktenroutinen As New galvolin.stm.clsAktenroutinen
        Return aktenroutinen.getakte_net(aktenNr.ToString, leseart, False)
    End Function

    ''' <summary>
    ''' The conversion flag is computed once on first access and then reused for the process
    ''' lifetime. Lazy(Of T) in its default mode also ensures that concurrent first accesses run the
    ''' query only once.
    ''' </summary>
    Private Shared ReadOnly _aktenAufSql As New Lazy(Of Boolean)(
                                     Function()
                                         Return galvolin.common.ramain.RARuntime.Instance.RAbWelcherKonvertierungsStand(galvolin.common.contracts.Konvertierungsstand.AktenAufSql)
                                     End Function)
    Private Shared ReadOnly Property AktenAufSql() As Boolean
        Get
            Return _aktenAufSql.Value
        End Get
    End Property

    ''' <summary>
    ''' ByRef and mutating: the method may assign a new number and always sets the year field, and
    ''' for sub-files also the main-file and sub-file fields. The caller sees these changes on its
    ''' object.
    ''' </summary>
    Public Shared Function SaveAkte(ByRef akte As galvolin.stm.clsAkte) As Integer
        Dim aktenroutinen As New galvolin.stm.clsAktenroutinen()
        ' A file counts as new if no number can be derived from it or if ExistsAkte finds no
        ' stored file under that number. This flag controls both the put mode and the index update
        ' later.
        Dim isNewAkte = (AktenExtensions.Aktennummer(akte) Is Nothing OrElse Not ExistsAkte(AktenExtensions.Aktennummer(akte)))

        ' Only new files without any number get one drawn from the current year's range for the
        ' file's clerk. A new file that already carries a number keeps it.
        If isNewAkte AndAlso String.IsNullOrEmpty(akte.sAktennummer) Then
            'Anlage ohne Nummer
            akte.sAktennummer = GetNextAktennummer(aktenroutinen, DateTime.Today.Year, akte.sAktensachbearbeiter)
        End If

        ' These three settings are placed on the routines object before PutAkte, so they configure
        ' the store call that follows.
        aktenroutinen.SetzeSB_Anlagenummernkreis = akte.sAktensachbearbeiter
        aktenroutinen.AktenDLL_PutAkteZulassen = True
        aktenroutinen.AktenDLL_PutAkteNeueAkte = isNewAkte

        ' Read again after the possible number assignment above, so the year and sub-file data
        ' come from the final number.
        Dim akt_Nr = AktenExtensions.Aktennummer(akte)
        Dim akt_Jahr = akt_Nr.Jahrgang
        akte.lAktenJahrgang = akt_Jahr

        ' For sub-files, the main-file number and sub-file number are copied into their own fields
        ' of the file object before storing.
        If (akt_Nr.IsUnterakte) Then
            akte.sHauptAkteZurUnterakte = AktenExtensions.Aktennummer(akte).Hauptakte.ToString()
            akte.sUnterakte = akt_Nr.Unteraktennummer.ToString()
        End If

        Dim errorCode As Integer

        ' Put-Aufruf durchführen
        If akt_Nr.IsUnterakte AndAlso isNewAkte AndAlso Not AktenAufSql Then
            Dim nextUnterAktennummer As String
            Dim neueAktennummer As String

            neueAktennummer = akt_Nr.ToString()

            ' Nummer holen und gleich prüfen
            nextUnterAktennummer = aktenroutinen.AktenNrErmittelnUndPruefenUA(neueAktennummer)
            errorCode = aktenroutinen.PutAkte(nextUnterAktennummer, akte)

            ' The main file's sub-file subject is only written once the sub-file itself was stored
            ' successfully.
            If (errorCode = 0) Then
                aktenroutinen.PutUnterAktenBetreff(akt_Nr.Hauptakte.ToString, nextUnterAktennummer)
            End If
        Else
            errorCode = aktenroutinen.PutAkte(akte.sAktennummer, akte)
        End If


        ' Zero is the success code. Only in that case are index data written, and only for new
        ' files.
        If errorCode = 0 Then
            ' Put erfolgreich abgeschlossen, bei neuen Akten die Indexdateien aktualisieren
            If isNewAkte Then
                SaveFileIndexData(aktenroutinen, akte)
            End If
        Else
            ' On failure, the first error with a non-empty description is raised as
            ' AktennummerEmptyException. If no error has a description, the non-zero code is
            ' returned to the caller instead.
            For Each myError As galvolin.stm.clsError In akte.colError
                If Not String.IsNullOrEmpty(myError.Description) Then
                    Throw New AktennummerEmptyException(message:=myError.Description)
                End If
            Next
        End If


        Return errorCode
    End Function

    ''' <summary>
    ''' Called only after a successful put of a new file. It writes the file into the index files
    ''' and records the address-to-file relations, and always reports True.
    ''' </summary>
    Private Shared Function SaveFileIndexData(aktenroutinen As galvolin.stm.clsAktenroutinen, akte As galvolin.stm.clsAkte) As Boolean
        Const isSuccess = True
        ' Eintragung nur bei Neuanlagen von Akten vornehmen
        aktenroutinen.AkteInIndexdateienSchreiben(akte.sAktennummer, akte)

        ' The relation helper is disposable and is released right after inserting the relations
        ' for this file's participants.
        Using clsAdrInAkte As New galvolin.stm.AdrInAkte()
            clsAdrInAkte.Insert_Relation_AkteAdr(akte)
        End Using

        Return isSuccess
    End Function

    ''' <summary>
    ''' Gibt alle Akten zurück, bei denen eine bestimmte Adresse als Beteiligter auftritt.
    ''' </summary>
    ''' <param name="adrNr">Adressnummer</param>
    ''' <param name="beteiligtenart">Beteiligtenart</param>
    ''' <param name="aktenstatus">Aktenstatus: Default = 2 = alle</param>
    ''' <returns>Collection mit adrAkte-Instanzen</returns>
    Public Shared Function GetAktenFürAdressnummer(adrNr As Integer,
                                                   Optional beteiligtenart As galvolin.stm.AdrInAkte.Beteiligtenposition = galvolin.stm.AdrInAkte.Beteiligtenposition.eBeteiligungEgal,
                                                   Optional aktenstatus As galvolin.stm.AdrInAkte.eAktenstatus = galvolin.stm.AdrInAkte.eAktenstatus.aktenstatus_alle) _
        As Collections.Generic.IList(Of galvolin.stm.adrAkte)
        ' The helper fills its colAkten collection from the query, and that collection is what is
        ' returned. The defaults search across all participant positions and all file states.
        Using ra_adrakte As New galvolin.stm.AdrInAkte
            ra_adrakte.Get_Akten(adrNr, beteiligtenart, aktenstatus)
            Return ra_adrakte.colAkten
        End Using
    End Function

    ''' <summary>
    ''' Prüft, ob es Akten auf Basis der Aktennummer gibt. Überladung verwenden und Prüfung auf SQL umstellen
    ''' </summary>
    ''' <param name="zvAktennummer"></param>
    <Obsolete("Überladung mit Aktennummer oder ZvAktennummer verwenden")>
    Public Shared Function ExistsAkte(zvAktennummer As String) As Boolean
        ' Invalid text raises AktennummerFormatException instead of returning False, so callers
        ' must pass a parsable number.
        Dim zvAkte As ZvAktennummer = Nothing
        If Not Selvolio.ZV.Akten.ZvAktennummer.TryParse(zvAktennummer, zvAkte) Then
            Throw New AktennummerFormatException($"Cannot parse {zvAktennummer}")
        End If

        Return ExistsAkte(zvAkte)
    End Function

    Public Shared Function ExistsAkte(aktennummer As Aktennummer) As Boolean
        ' Nothing is rejected explicitly before any file access.
        If aktennummer Is Nothing Then Throw New ArgumentNullException(NameOf(aktennummer))

        ' Existence is judged by reading the file and comparing the number it reports with the
        ' requested one. A missing file yields an empty or absent number that does not match, and
        ' a record returned under a different number also counts as missing.
        Dim clsAkte As galvolin.stm.clsAkte = New galvolin.stm.clsAktenroutinen().getakte_net(aktennummer.ToString(), galvolin.stm.clsAktenroutinen.raEnumlleseart.nur_lesen, False)
        Return Aktennummer.ParseSave(clsAkte?.sAktennummer) = aktennummer
    End Function

    Public Shared Function ExistsAkte(zvAktennummer As ZvAktennummer) As Boolean
        ' Guards against Nothing, then checks by the inner Aktennummer.
        If zvAktennummer Is Nothing Then Throw New ArgumentNullException(NameOf(zvAktennummer))
        Return ExistsAkte(zvAktennummer.Aktennummer)
    End Function

    ''' <summary>
    ''' Compile-time error on use, like the obsolete GetAktenstatus overload. Existence here is
    ''' judged only by a non-empty number on the loaded file.
    ''' </summary>
    <Obsolete("Use overload without aktenroutinen", True)>
    Public Shared Function ExistsAkte(aktenUtils As galvolin.stm.clsAktenroutinen, zvAktennummer As String) As Boolean
        Dim zvAkte As ZvAktennummer = Nothing
        If Not Selvolio.ZV.Akten.ZvAktennummer.TryParse(zvAktennummer, zvAkte) Then
            Throw New AktennummerFormatException($"Cannot parse {zvAktennummer}")
        End If

        Return Not String.IsNullOrEmpty(aktenUtils.getakte_net(zvAkte.AsAktennummer, galvolin.stm.clsAktenroutinen.raEnumlleseart.nur_lesen, False).sAktennummer)
    End Function

    ''' <summary>
    ''' Returns 0 in three cases: when the file has no number, when the clerk list cannot be read,
    ''' or when the file's clerk is not in that list. Otherwise it returns the clerk's user number
    ''' converted to Short.
    ''' </summary>
    Public Shared Function GetPostkorbnummerFürAktensachbearbeiter(aktennummer As Aktennummer) As Short
        Dim clsAkte As galvolin.stm.clsAkte = LoadAkte(aktennummer, galvolin.stm.clsAktenroutinen.raEnumlleseart.nur_lesen)
        Dim postkorb = CShort(0)
        If String.IsNullOrEmpty(clsAkte.sAktennummer) Then
            Return postkorb
        End If
        Dim sachbearbeiter = New galvolin.stm.Sachbearbeiter.colSachbearbeiter()
        If Not sachbearbeiter.ReadSB() Then
            Return postkorb
        End If

        Dim sb = sachbearbeiter.Item(clsAkte.sAktensachbearbeiter)
        If (sb Is Nothing) Then Return postkorb
        Return CShort(sb.iBenutzerNr)
    End Function

    ''' <summary>
    ''' Returns an empty string when the year has no files. Otherwise the last number is formatted
    ''' without a sub-file, so 42 in year 1999 gives "42/99".
    ''' </summary>
    Public Shared Function GetLetzteAkteAusJahr(jahr As Integer) As String
        Dim letzteAktennummer = GetLetzteLaufendeNummerAusJahr(jahr)
        If letzteAktennummer < 1 Then Return String.Empty
        Return FormatAktennummer(letzteAktennummer, jahr, 0)
    End Function

    ''' <summary>
    ''' Asks the file routines directly for the highest running number of the given year. The value
    ''' is not checked here.
    ''' </summary>
    Public Shared Function GetLetzteLaufendeNummerAusJahr(jahr As Integer) As Integer
        Dim aktenroutinen As New galvolin.stm.clsAktenroutinen()
        Return aktenroutinen.AktenDLL_LieferLetzteAktenNr(jahr)
    End Function

    ''' <summary>
    ''' Uses the computed start of the range and ignores the stored parameter.
    ''' </summary>
    Public Shared Sub GetSelektionsbereichFürAkten(ByRef vonAktennummer As String, ByRef bisAktennummer As String)
        GetSelektionsbereichFürAkten(vonAktennummer, bisAktennummer, False)
    End Sub
    ''' <summary>
    ''' The year is reduced to two digits with a leading zero, and a sub-file suffix is added only
    ''' for values above zero. For example, (5, 1970, 0) gives "5/70", and (5, 1970, 3) gives
    ''' "5/70-3".
    ''' </summary>
    Public Shared Function FormatAktennummer(laufendeNummer As Integer, jahr As Integer, unterakte As Integer) As String
        Return $"{laufendeNummer}/{jahr Mod 100:00}{If(unterakte > 0, $"-{unterakte}", "")}"
    End Function

    ''' <summary>
    ''' Aktenbereich ermitteln
    ''' </summary>
    ''' <param name="ersteAkteAusParameter">Soll, wenn möglich, die Aktennummer aus den Parametern genommen werden?</param>
    Public Shared Sub GetSelektionsbereichFürAkten(ByRef vonAktennummer As String, ByRef bisAktennummer As String, ersteAkteAusParameter As Boolean)
        ' Both outputs are cleared first, so they are always assigned even if everything below
        ' falls back to defaults.
        Dim aktenroutinen As New galvolin.stm.clsAktenroutinen()
        Dim anfangsjahrgang As Integer = 0
        Dim endjahrgang As Integer = 0
        Dim runtime = galvolin.common.ramain.RARuntime.Instance
        Dim maxAktennr = If(runtime.RAbWelcherKonvertierungsStand(galvolin.common.contracts.Konvertierungsstand.AktenAufSql), MAX_AKTENNUMMER_SQL, MAX_AKTENNUMMER_PR)
        vonAktennummer = String.Empty
        bisAktennummer = String.Empty

        Try
            ' If the years cannot be determined, or the routine throws, the range falls back to
            ' 1970 through the current year. This means a range is always produced.
            If Not aktenroutinen.AktenDLL_AktenJahrgängeErmitteln(anfangsjahrgang, endjahrgang) Then
                anfangsjahrgang = 1970
                endjahrgang = Date.Today.Year
            End If
        Catch ex As Exception
            'Fehler in Routinen kann auftreten, wenn defekte Akten vorhanden sind RAREL-332
            LibFactory.GetLogger().Error(ex.Message, ex)
            anfangsjahrgang = 1970
            endjahrgang = Date.Today.Year
        End Try

        ' If the lookup below throws, the end number stays at the maximum. Otherwise it is the
        ' last number of the end year, clamped to the maximum.
        Dim endaktennummernr As Integer = maxAktennr
        Try
            endaktennummernr = Math.Min(aktenroutinen.AktenDLL_LieferLetzteAktenNr(endjahrgang), maxAktennr)
        Catch ex As Exception
            'Fehler in Routinen kann auftreten, wenn defekte Akten vorhanden sind RAREL-332
            LibFactory.GetLogger().Error(ex.Message, ex)
        End Try

        ' When requested, the start comes from a stored runtime value if that value is a valid ZV
        ' number. Otherwise the start is number 1 of the first year, for example "1/70".
        If ersteAkteAusParameter Then
            'RAREL-263
            Dim vonAkte As String = runtime.RADat(109).Trim()
            If ZvAktennummer.CheckZvAktennummer(vonAkte) Then
                vonAktennummer = vonAkte
            Else
                vonAktennummer = FormatAktennummer(1, anfangsjahrgang, 0)
            End If
        Else
            vonAktennummer = FormatAktennummer(1, anfangsjahrgang, 0)
        End If
        ' A year with no files, giving a last number of 0, makes the range a single point, with
        ' the end equal to the start.
        If endaktennummernr > 0 Then
            bisAktennummer = FormatAktennummer(endaktennummernr, endjahrgang, 0)
        Else
            bisAktennummer = vonAktennummer
        End If
    End Sub

    ''' <summary>
    ''' Converts each address-file entry to a ZV number in the input order. The list is as long as
    ''' the input, and an empty input gives an empty list.
    ''' </summary>
    Public Shared Function GetZvAktennummernFromAdrAkt(fokoliste As Collections.Generic.IList(Of galvolin.stm.adrAkte)) As Collections.Generic.IList(Of ZvAktennummer)
        Dim clskoliste As Collections.Generic.IList(Of ZvAktennummer) = New Collections.Generic.List(Of Selvolio.ZV.Akten.ZvAktennummer)()
        For Each akt In fokoliste
            Dim zvakt As ZvAktennummer = ZvAktennummer.GetFromAktennummer(akt.Akte)
            clskoliste.Add(zvakt)
        Next

        Return clskoliste
    End Function

    ''' <summary>
    ''' Number 1 of a year steps back to the last number of the previous year. Any other number
    ''' steps back by one within its own year. The sub-file is always reset to 0.
    ''' </summary>
    Private Shared Function GetPredecessor(akte As ZvAktennummer) As ZvAktennummer
        Dim aktenroutinen As New galvolin.stm.clsAktenroutinen()
        Dim anfang As Integer = 0
        Dim ende As Integer = 0
        If akte.LaufendeNummer = 1 Then
            anfang = akte.Jahrgang - 1
            ende = aktenroutinen.AktenDLL_LieferLetzteAktenNr(anfang)
        Else
            anfang = akte.Jahrgang
            ende = akte.LaufendeNummer - 1
        End If

        Return New ZvAktennummer(ende, anfang, 0, "")
    End Function

    ''' <summary>
    ''' The last number of the year steps forward to number 1 of the next year. Any other number
    ''' steps forward by one, and the sub-file is reset to 0.
    ''' </summary>
    Private Shared Function GetSuccessor(akte As ZvAktennummer) As ZvAktennummer
        Dim aktenroutinen As New galvolin.stm.clsAktenroutinen()
        Dim ende As Integer = aktenroutinen.AktenDLL_LieferLetzteAktenNr(akte.Jahrgang)
        Dim anfang As Integer = 0
        Dim nr As Integer = 0
        If akte.LaufendeNummer = ende Then
            anfang = akte.Jahrgang + 1
            nr = 1
        Else
            anfang = akte.Jahrgang
            nr = akte.LaufendeNummer + 1
        End If

        Return New ZvAktennummer(nr, anfang, 0, "")
    End Function

    ''' <summary>
    ''' Gibt Beteiligtendaten als clsAktenbeteiligter-Objekt zurück.
    ''' </summary>
    ''' <param name="Akte">Aktendaten</param>
    ''' <returns>Beteiligtendaten</returns>
    ''' <remarks>Ein eventuell vorhandener Gegnervertreter wird nicht berücksichtigt. Hierfür GetGegnerBevollmächtigtenAusAkte aufrufen!</remarks>
    Public Shared Function GetBeteiligterAusAkte(ByVal Akte As galvolin.stm.clsAkte, beteiligterAdr As Integer) As galvolin.stm.clsAktenbeteiligter
        ' Returns the first active participant with the given address, or Nothing. Deactivated
        ' entries are skipped even when the address matches.
        Dim aktenbeteiligter As galvolin.stm.clsAktenbeteiligter = Nothing
        For Each oBet As galvolin.stm.clsAktenbeteiligter In Akte.colAktenbeteiligte
            If (oBet.bDeaktiviert OrElse beteiligterAdr <> oBet.lAdressnummer) Then Continue For
            aktenbeteiligter = oBet
            Exit For
        Next
        Return aktenbeteiligter
    End Function

    ''' <summary>
    ''' Gibt Gegnervertreterdaten als clsAktenbeteiligten-Objekte zurück.
    ''' </summary>
    ''' <param name="Akte">Aktendaten</param>
    ''' <returns>Gegnervertreterdaten</returns>
    Public Shared Function GetGegnerBevollmächtigtenAusAkte(ByVal Akte As galvolin.stm.clsAkte, beteiligterAdr As Integer) As galvolin.stm.clsAktenbeteiligter
        Dim oGegnervertreter As galvolin.stm.clsAktenbeteiligter = Nothing
        ' Only an active participant found by address can have a representative. If none is found,
        ' the result is Nothing.
        Dim beteiligter = GetBeteiligterAusAkte(Akte, beteiligterAdr)
        If (beteiligter Is Nothing) Then Return oGegnervertreter

        ' A representative is looked up only when that participant is an opponent. It is the first
        ' authorised representative whose sub-participant value equals the opponent's rank.
        If (beteiligter.lBeteiligtenArt = galvolin.stm.RABeteiligtenArt.eGegner) Then
            oGegnervertreter = Akte.colAktenbeteiligte.Where(
                Function(a As galvolin.stm.clsAktenbeteiligter)
                    Return a.lBeteiligtenArt =
                           galvolin.stm.RABeteiligtenArt.eBevollmächtigter AndAlso
                           a.lUnterbeteiligte = beteiligter.lRangfolge
                End Function).Select(Of galvolin.stm.clsAktenbeteiligter)(
                Function(a As galvolin.stm.clsAktenbeteiligter)
                    Return a
                End Function).FirstOrDefault()
        End If

        Return oGegnervertreter
    End Function

    ''' <summary>
    ''' Both ExistBetreffMandant overloads pass Nothing for the list, so the shared routine only
    ''' checks existence and fills nothing. An address of 0 means any client.
    ''' </summary>
    Public Shared Function ExistBetreffMandant(ByVal aktendaten As galvolin.stm.clsAkte) As Boolean
        Return AktenUtils.GetBetreffMandantIntern(aktendaten, 0, Nothing)
    End Function

    Public Shared Function ExistBetreffMandant(ByVal aktendaten As galvolin.stm.clsAkte, adressnummer As Integer) As Boolean
        Return AktenUtils.GetBetreffMandantIntern(aktendaten, adressnummer, Nothing)
    End Function

    ''' <summary>
    ''' Gibt Betreffdaten des Mandanten zurück.
    ''' </summary>
    ''' <param name="aktendaten">Aktendaten</param>
    ''' <returns>Betreffzeilen des Mandanten</returns>
    Public Shared Function GetBetreffMandant(ByVal aktendaten As galvolin.stm.clsAkte) As Collections.Generic.IList(Of String)
        ' The list is created here and filled in place by the shared routine. It is empty when no
        ' matching client, or no subject, exists.
        Dim betreffzeilen As Collections.Generic.IList(Of String) = New Collections.Generic.List(Of String)
        AktenUtils.GetBetreffMandantIntern(aktendaten, 0, betreffzeilen)
        Return betreffzeilen
    End Function

    ''' <summary>
    ''' Gibt Betreffdaten des Mandanten zurück.
    ''' </summary>
    ''' <param name="aktendaten">Aktendaten</param>
    ''' <param name="adressnummer">Adressnummer</param>
    ''' <returns>Betreffzeilen des Mandanten</returns>
    Public Shared Function GetBetreffMandant(ByVal aktendaten As galvolin.stm.clsAkte, adressnummer As Integer) As Collections.Generic.IList(Of String)
        Dim betreffzeilen As Collections.Generic.IList(Of String) = New Collections.Generic.List(Of String)
        AktenUtils.GetBetreffMandantIntern(aktendaten, adressnummer, betreffzeilen)
        Return betreffzeilen
    End Function

    ''' <summary>
    ''' Prüft ob Betreffdaten vorhanden sind
    ''' </summary>
    ''' <param name="aktendaten">Aktendaten</param>
    ''' <param name="adressnummer">Adressnummer</param>
    ''' <param name="betreffzeilen">Die Liste zur externen Weiterverarbeitung übergeben</param>
    ''' <returns>True, wenn Betreffdaten vorhanden sind, sonst false</returns>
    Private Shared Function GetBetreffMandantIntern(ByVal aktendaten As galvolin.stm.clsAkte, adressnummer As Integer, ByRef betreffzeilen As Collections.Generic.IList(Of String)) As Boolean
        ' A supplied list is cleared first, so results from earlier calls never remain in it.
        If betreffzeilen IsNot Nothing Then
            betreffzeilen.Clear()
        End If

        Dim exists As Boolean = False
        Dim mandant As New galvolin.stm.clsAktenbeteiligter

        Dim instance = galvolin.common.ramain.RARuntime.Instance
        ' The participant layout depends on a runtime conversion flag, and the two layouts use
        ' different lookup rules below.
        Dim useNewStruct = instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.BeteiligtenstrukturGeaendert)

        If useNewStruct Then
            ' New layout: the loop stops at the first active client that matches the address, or
            ' at the first active client if the address is 0 or less. That client counts only if
            ' at least one subject line is non-empty, and later clients are not considered even if
            ' the first one has empty lines.
            For Each beteiligter As galvolin.stm.clsAktenbeteiligter In aktendaten.colAktenbeteiligte
                mandant = beteiligter
                If beteiligter.lBeteiligtenArt = galvolin.stm.RABeteiligtenArt.eMandant AndAlso beteiligter.bDeaktiviert = False Then
                    If adressnummer <= 0 OrElse beteiligter.lAdressnummer = adressnummer Then
                        exists = Not BetreffIsEmpty(mandant)
                        Exit For
                    End If
                End If
            Next
        Else
            ' Old layout: the client at rank 1 is taken regardless of address, and its existence
            ' alone counts, even when all subject lines are empty.
            mandant = aktendaten.colAktenbeteiligte.LiefereBeteiligten(galvolin.stm.RABeteiligtenArt.eMandant, 1)
            exists = (mandant IsNot Nothing)
        End If

        ' When found, exactly three entries are added in line order. Empty lines are kept as they
        ' are.
        If exists AndAlso betreffzeilen IsNot Nothing Then
            betreffzeilen.Add(mandant.sBetreffzeile1)
            betreffzeilen.Add(mandant.sBetreffzeile2)
            betreffzeilen.Add(mandant.sBetreffzeile3)
        End If

        Return exists
    End Function

    ''' <summary>
    ''' Both ExistBetreffGegner overloads check existence only. They mirror the client variants but
    ''' look for opponents.
    ''' </summary>
    Public Shared Function ExistBetreffGegner(ByVal aktendaten As galvolin.stm.clsAkte) As Boolean
        Return AktenUtils.GetBetreffGegnerIntern(aktendaten, 0, Nothing)
    End Function

    Public Shared Function ExistBetreffGegner(ByVal aktendaten As galvolin.stm.clsAkte, adressnummer As Integer) As Boolean
        Return AktenUtils.GetBetreffGegnerIntern(aktendaten, adressnummer, Nothing)
    End Function
    ''' <summary>
    ''' Gibt die Betreffdaten des Gegners in der Akte zurück.
    ''' </summary>
    ''' <param name="aktendaten">Aktendaten</param>
    ''' <returns>Betreffzeilen im Array</returns>
    Public Shared Function GetBetreffGegner(ByVal aktendaten As galvolin.stm.clsAkte) As Collections.Generic.IList(Of String)
        ' Filled in place by GetBetreffGegnerIntern. The list holds three lines when an opponent
        ' with a subject is found.
        Dim betreffzeilen As Collections.Generic.IList(Of String) = New Collections.Generic.List(Of String)
        AktenUtils.GetBetreffGegnerIntern(aktendaten, 0, betreffzeilen)
        Return betreffzeilen
    End Function

    ''' <summary>
    ''' Gibt die Betreffdaten des Gegners in der Akte zurück.
    ''' </summary>
    ''' <param name="aktendaten">Aktendaten</param>
    ''' <param name="adressnummer">Adressnummer</param>
    ''' <returns>Betreffzeilen im Array</returns>
    Public Shared Function GetBetreffGegner(aktendaten As galvolin.stm.clsAkte, adressnummer As Integer) As Collections.Generic.IList(Of String)
        Dim betreffzeilen As Collections.Generic.IList(Of String) = New Collections.Generic.List(Of String)
        AktenUtils.GetBetreffGegnerIntern(aktendaten, adressnummer, betreffzeilen)
        Return betreffzeilen
    End Function

    ''' <summary>
    ''' Prüft ob Betreffdaten vorhanden sind, wird als Function oder Private Sub aufgerufen
    ''' </summary>
    ''' <param name="aktendaten">Aktendaten</param>
    ''' <param name="adressnummer">Adressnummer</param>
    ''' <param name="betreffzeilen">die Liste zur externen Weiterverarbeitung übergeben</param>
    ''' <returns>True, wenn Betreffdaten vorhanden sind, sonst false</returns>
    Private Shared Function GetBetreffGegnerIntern(aktendaten As galvolin.stm.clsAkte, adressnummer As Integer, ByRef betreffzeilen As Collections.Generic.IList(Of String)) As Boolean
        ' Same rules as GetBetreffMandantIntern, applied to participants of opponent type.
        If (betreffzeilen IsNot Nothing) Then
            betreffzeilen.Clear()
        End If

        Dim exists As Boolean = False
        Dim gegner As New galvolin.stm.clsAktenbeteiligter
        Dim instance = galvolin.common.ramain.RARuntime.Instance
        Dim useNewStruct = instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.BeteiligtenstrukturGeaendert)

        ' New layout: the first active opponent that matches the address, or any active opponent
        ' when the address is 0 or less, decides the result through its subject lines.
        If useNewStruct Then
            For Each beteiligter As galvolin.stm.clsAktenbeteiligter In aktendaten.colAktenbeteiligte
                gegner = beteiligter
                If beteiligter.lBeteiligtenArt = galvolin.stm.RABeteiligtenArt.eGegner AndAlso beteiligter.bDeaktiviert = False Then
                    If adressnummer <= 0 OrElse beteiligter.lAdressnummer = adressnummer Then
                        exists = Not BetreffIsEmpty(gegner)
                        Exit For
                    End If
                End If
            Next
        Else
            ' Old layout: the opponent at rank 1 counts whenever it exists, and the address is
            ' ignored.
            gegner = aktendaten.colAktenbeteiligte.LiefereBeteiligten(galvolin.stm.RABeteiligtenArt.eGegner, 1)
            exists = (gegner IsNot Nothing)
        End If

        If exists AndAlso betreffzeilen IsNot Nothing Then
            betreffzeilen.Add(gegner.sBetreffzeile1)
            betreffzeilen.Add(gegner.sBetreffzeile2)
            betreffzeilen.Add(gegner.sBetreffzeile3)
        End If

        Return exists
    End Function

    ''' <summary>
    ''' True only when all three subject lines are Nothing or empty. A line holding only blanks
    ''' counts as content.
    ''' </summary>
    Public Shared Function BetreffIsEmpty(ByVal beteiligter As galvolin.stm.clsAktenbeteiligter) As Boolean
        If Not String.IsNullOrEmpty(beteiligter.sBetreffzeile1) Then
            Return False
        End If

        If Not String.IsNullOrEmpty(beteiligter.sBetreffzeile2) Then
            Return False
        End If

        If Not String.IsNullOrEmpty(beteiligter.sBetreffzeile3) Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Gibt den Aktensachstand für eine stm-Akte aus
    ''' </summary>
    ''' <param name="akte">stm-Akte</param>
    ''' <returns>Sachstand, wenn verfügbar</returns>
    Public Shared Function GetSachstand(akte As galvolin.stm.clsAkte) As String
        ' A remark without text gives an empty status.
        If (String.IsNullOrEmpty(akte.clsInfoDatei.sBemerkung)) Then
            Return ""
        End If
        ' A tab after the first character splits the remark into key and text, and the text after
        ' the first tab is returned directly. For example, "K<Tab>in Bearbeitung" gives "in
        ' Bearbeitung". A tab at position 0 does not split and falls through to the lookup.
        Dim idx = akte.clsInfoDatei.sBemerkung.IndexOf(vbTab)
        If idx > 0 AndAlso akte.clsInfoDatei.sBemerkung.Length > idx Then
            Return akte.clsInfoDatei.sBemerkung.Substring(idx + 1)
        End If
        Dim sachstand = ""
        ' Without a usable tab, the whole remark is treated as a key into the status list. An
        ' unknown key leaves Nothing, which is returned as an empty string.
        TryGetAktensachstand(akte.clsInfoDatei.sBemerkung, sachstand)
        Return If(sachstand, "")
    End Function
    ''' <summary>
    ''' An empty key returns an empty string without reading the status list.
    ''' </summary>
    Public Shared Function GetSachstand(sachstandKey As String) As String
        Dim result = ""

        If String.IsNullOrEmpty(sachstandKey) Then Return result

        TryGetAktensachstand(sachstandKey, result)
        Return result
    End Function

    Private Shared Function TryGetAktensachstand(key As String, ByRef sachstand As String) As Boolean
        ' The status list is loaded from the "AktStand" mask source on every call, and there is no
        ' caching.
        Dim loader = New Selvolio.Common.Settings.IO.MaskLoader(Of Tuple(Of String, String))("AktStand")
        ' Only rows with exactly two fields become key/text pairs. All other rows become Nothing
        ' and are skipped by the null-safe comparison below.
        loader.MakeUsefulObject = Function(array As String())
                                      If (array.Length <> 2) Then Return Nothing
                                      Return Tuple.Create(array(0), array(1))
                                  End Function
        ' The key comparison is exact and case-sensitive, and the first matching row wins.
        Dim sstand = loader.Load().FirstOrDefault(Function(t) String.Equals(t?.Item1, key))
        sachstand = sstand?.Item2
        Return Not (sstand Is Nothing)
    End Function

    ''' <summary>
    ''' These cached default lists are filled on first use and then kept for the process lifetime.
    ''' Their filling is not synchronised between threads.
    ''' </summary>
    Private Shared _defaultInfotexte As Collections.Generic.IEnumerable(Of galvolin.stm.clsinfotext)
    Private Shared _defaultAktenkennzeichen As Collections.Generic.IEnumerable(Of galvolin.stm.Akten.ClsAktenkennzeichen)
    Private Shared _defaultAktenarten As Collections.Generic.IEnumerable(Of galvolin.stm.clsAkte.EnumAktentyp)
    Private Shared _defaultSachbearbeiter As Collections.Generic.IEnumerable(Of galvolin.stm.Sachbearbeiter.clsSachbearbeiter)
    Private Shared _defaultReferate As Collections.Generic.IEnumerable(Of galvolin.stm.Referate)
    Private Shared _defaultRaBenutzer As Collections.Generic.IEnumerable(Of galvolin.common.ramain.IRABenutzer)

    Public Shared Function GetDefaultInfotexte() As Collections.Generic.IEnumerable(Of galvolin.stm.clsinfotext)
        ' The info text collection is created once and reused by every later call.
        If _defaultInfotexte Is Nothing Then
            _defaultInfotexte = New galvolin.stm.colinfotexte()
        End If

        Return AktenUtils.GetIterator(_defaultInfotexte)
    End Function
    Public Shared Function GetDefaultAktenkennzeichen() As Collections.Generic.IEnumerable(Of galvolin.stm.Akten.ClsAktenkennzeichen)
        If _defaultAktenkennzeichen Is Nothing Then
            ' ToList materialises the list, so the adjustment below changes the cached items
            ' themselves and is made only once.
            _defaultAktenkennzeichen = New galvolin.stm.Akten.ColAktenkennzeichen(True).OfType(Of galvolin.stm.Akten.ClsAktenkennzeichen).ToList()

            'Workaround 106459
            'Das Kennzeichen "ohne" wird als " " übergeben statt als "".
            Dim item = _defaultAktenkennzeichen.FirstOrDefault(Function(x) x.Bezeichnung = "ohne" AndAlso x.Kennzeichen = "")
            If item IsNot Nothing Then
                item.Kennzeichen = " "
            End If
        End If

        Return AktenUtils.GetIterator(_defaultAktenkennzeichen)
    End Function

    Public Shared Function GetDefaultAktenarten() As Collections.Generic.IEnumerable(Of galvolin.stm.clsAkte.EnumAktentyp)
        If _defaultAktenarten Is Nothing Then
            ' A fixed list of three file types, always in the same order.
            _defaultAktenarten = New List(Of galvolin.stm.clsAkte.EnumAktentyp) From
                {
                    galvolin.stm.clsAkte.EnumAktentyp.enumAktentypBeratungskosten,
                    galvolin.stm.clsAkte.EnumAktentyp.enumAktentypPZU,
                    galvolin.stm.clsAkte.EnumAktentyp.enumAktentypZuZahlen
                }
        End If

        Return AktenUtils.GetIterator(_defaultAktenarten)
    End Function

    Public Shared Function GetDefaultSachbearbeiter() As Collections.Generic.IEnumerable(Of galvolin.stm.Sachbearbeiter.clsSachbearbeiter)
        If _defaultSachbearbeiter Is Nothing Then
            ' Stored as a deferred OfType query over a clerk collection created once. Each
            ' enumeration therefore walks that collection again.
            _defaultSachbearbeiter = New galvolin.stm.Sachbearbeiter.colSachbearbeiter(True).OfType(Of galvolin.stm.Sachbearbeiter.clsSachbearbeiter)()
        End If

        Return AktenUtils.GetIterator(_defaultSachbearbeiter)
    End Function

    Public Shared Function GetDefaultReferate() As Collections.Generic.IEnumerable(Of galvolin.stm.Referate)
        If _defaultReferate Is Nothing Then
            ' Stored as a deferred filter, so each enumeration re-reads the department collection
            ' and skips entries whose account label is empty or blank.
            _defaultReferate = New galvolin.stm.colReferate().Where(Function(x) (Not String.IsNullOrWhiteSpace(x.Kontobezeichnung)))
        End If
        Return AktenUtils.GetIterator(_defaultReferate)
    End Function

    ''' <summary>
    ''' Wraps the cached collection in a fresh iterator for each caller. Callers cannot cast the
    ''' result back to the cached List and add or remove items, although the items themselves are
    ''' the cached ones.
    ''' </summary>
    Private Shared Iterator Function GetIterator(Of T)(original As Collections.Generic.IEnumerable(Of T)) As Collections.Generic.IEnumerable(Of T)
        ' make a new iterator to allow returning but no modifying original collection
        For Each currentelement In original
            Yield currentelement
        Next
    End Function

End Class
End Namespace
