' Deletes or archives the booking lines of a file's account, which is kept as a text file of
' three-line entries, after checking its balances and any unbilled cost entries. start walks the
' list given through AktoToDelete and calls RemoveAK for each entry. RemoveAK may check
' removability with IsAKRemoveable, reads the current balances and raises PrintAktoGrid to get
' printable text, which it writes to aktlosch.txt. It then calls Aktenkontoloeschen, which
' rewrites the account file through a temp file, keeps a .BAK copy, and logs or archives the
' removed entries through AktenkontoAblegen. Shared fields carry state between these calls:
' gbPruefenOhneMeldung silences prompts in batch runs, gcurValues passes balances from RemoveAK to
' Aktenkontoloeschen, and g_bTextZeile controls the archive header. sAufrufer must be set before
' RemoveAK runs, and AktoToDelete must be set before start runs.
Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports System.Management
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports Selvolio.ZV.Definitions
Imports galvolin.common
Imports galvolin.common.ramain
Imports galvolin.common.contracts
Imports galvolin.stm
Imports galvolin.fib.Konten
Imports galvolin.fib.Kosten
Imports galvolin.fib.Rechnungen

Namespace Aktenkonto
''' <summary>
''' Holds per-run state in public fields, so one instance should serve a single caller and deletion
''' run at a time.
''' </summary>
Public Class clsAktoDel

#Region "Members"
    'trigger events
    Public Event PrintAktoGrid(ByVal sAkte As String, ByVal sTitle As String, ByRef sClip As String)

    ''' <summary>
    ''' The runtime singleton supplies settings (RADat, RADatDollar), pool paths, licensing and the
    ''' current user to every method here.
    ''' </summary>
    Private RAMain As RARuntime = RARuntime.Instance
    Private RABenutzer As common.ramain.RAclsBenutzer = RAMain.RABenutzer

    ''' <summary>
    ''' start passes this value to RemoveAK, and the swelchebestände property exposes it.
    ''' </summary>
    Private m_sWelcheBestände As String
    ''' <summary>
    ''' When True, SaldenMsg shows nothing and IsAKRemoveable skips the question about unbilled
    ''' costs. start sets it only for the length of its loop.
    ''' </summary>
    Private gbPruefenOhneMeldung As Boolean

    ''' <summary>
    ''' start splits each entry at tab characters and uses the first field as the account number and
    ''' the second as the ablage number, so every entry needs at least one tab.
    ''' </summary>
    Public gcolKtoToDelete As List(Of String)
    ''' <summary>
    ''' RemoveAK compares this to "32aktab" without regard to case and to "32akto" with case, and
    ''' calls ToLower on it, so it must be set before RemoveAK runs.
    ''' </summary>
    Public g_saufrufer As String
    Public gbDirekt As Boolean
    Public gbBrief As Boolean
    ''' <summary>
    ''' Gates both the writing of aktlosch.txt and the actual deletion in RemoveAK; start and the
    ''' non-"32aktab" path of RemoveAK set it True.
    ''' </summary>
    Public gbAktenkontoLöschen As Boolean

    ''' <summary>
    ''' Lock-record access used by LesePLGUmsatz to read the stored fee turnover of a file.
    ''' </summary>
    Public gclsSperre As common.ramain.RAclsSperren = New common.ramain.RAclsSperren
    ''' <summary>
    ''' RemoveAK fills indices 0 to 3 with the Auslagen, Gebühren, Fremdgeld and total balances; no
    ''' other index is used in this class.
    ''' </summary>
    Dim gcurValues(30) As Decimal
    Dim CFunc As New clsAktenFunktionen
    ''' <summary>
    ''' Reset to False at the start of each deletion; AktenkontoAblegen writes the archive header
    ''' block once and then sets it True, so later entries of the same deletion are appended without
    ''' a header.
    ''' </summary>
    Public g_bTextZeile As Boolean
    ''' <summary>
    ''' Set True only while ArchiviertesAktenkontoloeschen resolves the file name and opens the
    ''' input; it is False again afterwards and at the end of Aktenkontoloeschen.
    ''' </summary>
    Public gbArchivierteAnzeigen As Boolean

#End Region

    ''' <summary>
    ''' One write-off record; gAbschreibung holds up to eleven of them (indices 0 to 10), and
    ''' giAnzahl_Abschreibungen counts how many are in use.
    ''' </summary>
    Structure abschreibtype
        Dim sAktennummer As String
        Dim causlagenabschreibung As Decimal
        Dim sauslagenkonto As String
        Dim sabschreibkonto As String
        Dim yerfolgreich As Byte
    End Structure
    Public gAbschreibung(10) As abschreibtype
    Public giAnzahl_Abschreibungen As Int32
    ''' <summary>
    ''' Shown when an entry's first line does not begin with "#"; both delete routines then stop
    ''' before replacing any file.
    ''' </summary>
    Public Const AK_DEL_MSG As String = "Achtung! Es wurde eine Buchungszeile entdeckt, die einen undefinierten Inhalt hat! " &
                                        "Der Löschvorgang wird abgebrochen, da es zu Datenverlust kommen kann! " &
                                       "Prüfen Sie Ihre Aktenkontendaten mit der Funktion 'Aktenkonten prüfen' und rufen Sie umgehend Ihren SELVOLIO Service an!"


    Public Sub drucke_buchbeleg()
        ' With no counted write-offs the method returns at once without showing anything.
        If giAnzahl_Abschreibungen = 0 Then Exit Sub

        MessageBox.Show(New NotImplementedException().Message, "Funktion: drucke_buchbeleg", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
    End Sub


    Public WriteOnly Property sAufrufer() As String
        Set(ByVal value As String)
            g_saufrufer = value
        End Set
    End Property

    Public WriteOnly Property AktoToDelete As List(Of String)
        Set(ByVal value As List(Of String))
            gcolKtoToDelete = value
        End Set
    End Property

    ''' <summary>
    ''' Returns True when FiBu II or SQL-Server bookkeeping is active (nothing is deleted then) or
    ''' when at least one RemoveAK call returned True. For example, with three entries where only
    ''' the second is removable, the result is True.
    ''' </summary>
    Public Function start(ByVal sAblageNummer As String, ByVal sDruckdateinameReturn As String, ByVal cGebuehrenumsatzGerundetReturn As Decimal) As Boolean

        Dim fruckgabe As Boolean

        'Berücksichtigung Konv.-Schalter BriefDatei
        Dim oDelSet As clsAktDelSettings = New clsAktDelSettings
        ' gbBrief becomes True when the setting equals "1" or when RADat(264) is non-empty;
        ' gbDirekt follows only its own setting.
        gbBrief = (oDelSet.GetValue(clsAktDelSettings.TypeOfSetting.AktenkontoInBriefdateiDrucken) = "1")
        If gbBrief = False And RAMain.RADat(264).Length > 0 Then gbBrief = True
        gbDirekt = (oDelSet.GetValue(clsAktDelSettings.TypeOfSetting.AktenkontoDirektDrucken_neu) = "1")


        Dim R As Integer

        gbAktenkontoLöschen = True

        ' The information message appears only when RADat(23) contains "RA Programm", but the
        ' result is True either way.
        If RAMain.RAFibu_Zwei_aktiv(True) Then
            If RAMain.RADat(23).Contains("RA Programm") Then
                MessageBox.Show("FiBu II ist aktiv. Es werden keine Aktenkonten gelöscht", "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            End If
            fruckgabe = True
        ElseIf RAMain.RAbWelcherKonvertierungsStand(Konvertierungsstand.Finanzbuchhaltung_auf_SQL_Server_) = True Then
            If RAMain.RADat(23).Contains("RA Programm") Then
                MessageBox.Show("Finanzbuchhaltung auf SQL-Server ist aktiv. Es werden keine Aktenkonten gelöscht", "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            End If
            fruckgabe = True
        Else
            ' Silences SaldenMsg and the open-cost prompt so that a batch over many accounts runs
            ' without one dialog per account.
            gbPruefenOhneMeldung = True
            For R = 0 To gcolKtoToDelete.Count - 1
                Dim zeile() As String = gcolKtoToDelete(R).Split(ControlChars.Tab)
                ' RemoveAK does not use its Grd or Status arguments, so new, unshown controls are
                ' enough. No direct print and no letter file are requested.
                If Me.RemoveAK(zeile(0), New DataGridView, New ProgressBar, -1, zeile(1), False, m_sWelcheBestände) = True Then
                    fruckgabe = True
                End If
            Next R
            gbPruefenOhneMeldung = False
        End If

        start = fruckgabe

    End Function

    'Zur Verwendung im Formular-Manager
    Public WriteOnly Property bPrüfenOhneMeldung As Boolean
        Set(value As Boolean)
            gbPruefenOhneMeldung = value
        End Set
    End Property

    ''' <summary>
    ''' Returns False when RAlLizenz2001 is positive but module 40 is not licensed. Without that
    ''' licence value, an RADat(106) without "m" means deletable at once. Otherwise the setting
    ''' MitPrüfungDerAktenkonten decides: "0" allows deletion without a check, and any other value
    ''' uses IsAKRemoveable, whose -1 converts to True and 0 to False.
    ''' </summary>
    Public Function AktenkontoLoeschbar(ByVal sAktennummer As String) As Boolean
        AktenkontoLoeschbar = False
        If RAMain.RAlLizenz2001 > 0 Then
            If RAMain.RAb_ModulIstLizenziert(40) Then

            Else
                Exit Function
            End If
        Else
            If Not RAMain.RADat(106).Contains("m") Then
                AktenkontoLoeschbar = True
                Exit Function
            End If
        End If


        If RAMain.RAFibu_Zwei_aktiv(True) Then
            MessageBox.Show(New NotImplementedException().Message, "Funktion: bAktenablagemöglich", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Else

            Dim oDelSet As clsAktDelSettings = New clsAktDelSettings
            If (oDelSet.GetValue(clsAktDelSettings.TypeOfSetting.MitPrüfungDerAktenkonten) = "0") Then
                AktenkontoLoeschbar = True
            Else
                AktenkontoLoeschbar = IsAKRemoveable(sAktennummer)
            End If
        End If
    End Function

    ''' <summary>
    ''' Reads the fee turnover from the file's lock record and rounds it to whole units with
    ''' Math.Round's default to-even rule. For example, "123.50" gives 124 and "122.5" gives 122. It
    ''' returns 0 when OpenLock gives no positive handle.
    ''' </summary>
    Private Function LesePLGUmsatz(ByVal sAkte As String) As Decimal

        LesePLGUmsatz = 0

        Dim sLockLocation As String
        Dim iLockHandle As Short
        Dim rLockFields As common.ramain.RAclsLockDat
        Dim dPLGGebUmsatz As Decimal
        'PLG-Umsatz summieren
        rLockFields = New common.ramain.RAclsLockDat
        gclsSperre.OpenLock(sAkte, iLockHandle)
        If iLockHandle > 0 Then
            gclsSperre.GetLock(sAkte, iLockHandle, rLockFields)
            dPLGGebUmsatz = CDec(Val(rLockFields.sGebuehrenumsatz))
            dPLGGebUmsatz = Math.Round(dPLGGebUmsatz, 0)
            gclsSperre.CloseLockDat(iLockHandle)
        End If
        LesePLGUmsatz = dPLGGebUmsatz

    End Function

    Public ReadOnly Property swelchebestände As String
        Get
            swelchebestände = m_sWelcheBestände
        End Get
    End Property

    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining Or System.Runtime.CompilerServices.MethodImplOptions.NoOptimization)>
    Public Function AktenKontoExist(ByVal sAktennummer As String) As Boolean
        ' With SQL-Server bookkeeping the result is False without looking for a file.
        If RAMain.RAbWelcherKonvertierungsStand(Konvertierungsstand.Finanzbuchhaltung_auf_SQL_Server_) = True Then
            AktenKontoExist = False
        Else

            Dim cAkto As clsAktoList = New clsAktoList
            ' Dir returns an empty string when no file matches, so a non-empty result means the
            ' account file exists.
            AktenKontoExist = Dir(cAkto.AktenkontoDateiName(sAktennummer)).Length > 0
        End If
    End Function

    ' Löscht ein aus- bzw. eingeblendetes Aktenkonto mit samt den Buchungszeilen
    Public Function RemoveAK(Aktennr As String, Grd As Control, Status As Control, iDirektDruck As Integer,
                             Optional ByVal sAblageNummer As String = Nothing, Optional ByVal bBriefDatei As Boolean = False,
                             Optional ByVal swelchebestände As String = "") As Boolean
        Dim bLoeschoptionMitPlg As Boolean
        Dim Title As String
        Dim hinweis As String
        Dim Txt As String
        Dim pagtxt As String
        Dim aabrech As Date
        Dim McAkte As New galvolin.stm.clsAkte
        Dim uumsatz(20) As Decimal
        Dim plgumsatz(20) As Decimal
        Dim plgnummer As String

        ' AktCheck returning 0 rejects the number before any file or balance is touched; the
        ' function then returns False.
        If CFunc.AktCheck(Aktennr) = 0 Then
            MsgBox("Ungültige Aktennummer!", MsgBoxStyle.Critical)
            Exit Function
        End If

        Dim bAktelosch As Boolean = True
        Dim bAkoLoeschen As Boolean

        If g_saufrufer.ToLower = "32aktab" Then
            ' auslagenausbuchen is True here, so IsAKRemoveable may also attempt the Auslagen
            ' write-off; only a 0 result blocks removal.
            If IsAKRemoveable(Aktennr, True, swelchebestände) = 0 Then
                bAktelosch = False
            End If
        Else
            gbAktenkontoLöschen = True
            bAkoLoeschen = True
        End If

        Dim cSalden As clsSalden
        ' Balances are taken as of today and kept in gcurValues, because Aktenkontoloeschen logs
        ' them and the ablage totals below are adjusted by them.
        cSalden = New clsAktoList(Aktennr).GetSalden(DateTime.Today)
        gcurValues(0) = cSalden.dAuslagen
        gcurValues(1) = cSalden.dGebuehren
        gcurValues(2) = cSalden.dFremdgeld
        gcurValues(3) = cSalden.dGesamt
        cSalden = Nothing

        Cursor.Current = Cursors.WaitCursor

        If bAktelosch = True Then
            Dim sAblage As String
            If (Not sAblageNummer Is Nothing) Then
                If sAblageNummer.Trim().Length = 0 Then
                    If CFunc.GetAkteEx(Aktennr, McAkte, galvolin.stm.clsAktenroutinen.raEnumlleseart.richtiggestellt) = True Then
                        If Format(McAkte.lAblagenummer, "0000") = "0000" Then
                        Else
                            'mit Ablagekorrektur
                        End If
                    End If
                End If
            Else
                If CFunc.GetAkteEx(Aktennr, McAkte, galvolin.stm.clsAktenroutinen.raEnumlleseart.richtiggestellt) = True Then
                    sAblage = Format(McAkte.lAblagenummer, "0000")
                End If
            End If
        End If

        ' Makes sure McAkte is loaded for the title, because the branches above read it only in
        ' some cases, for example not when removal is blocked or a non-blank ablage number was
        ' passed.
        If McAkte.sAktenkurzbezeichnung.Length = 0 Then
            CFunc.GetAkteEx(Aktennr, McAkte, galvolin.stm.clsAktenroutinen.raEnumlleseart.richtiggestellt)
        End If

        ' The "32akto" comparison is case-sensitive, unlike the "32aktab" test above. For other
        ' callers the ablage number appears in the title only when removal goes ahead.
        If g_saufrufer = "32akto" Then
            If Not sAblageNummer Is Nothing Then
                Title = "Löschungsausdruck " & CFunc.MkAktoTitle(Aktennr, McAkte, Trim(sAblageNummer), True)
            Else
                Title = "Löschungsausdruck " & CFunc.MkAktoTitle(Aktennr, McAkte, "", True)
            End If
            hinweis = "Löschungsausdruck Aktenkonto " & Aktennr
        Else
            If Not sAblageNummer Is Nothing And bAktelosch = True Then
                Title = "Löschungsausdruck " & CFunc.MkAktoTitle(Aktennr, McAkte, sAblageNummer, False)
            Else
                Title = "Löschungsausdruck " & CFunc.MkAktoTitle(Aktennr, McAkte, "", False)
            End If
            hinweis = "Aktenablage Aktenkonto " & Aktennr
        End If

        Dim ablageplgtitel As String
        ablageplgtitel = String.Empty
        Dim szText As String
        szText = String.Empty
        ' szText is passed by reference so the handler can return the grid text; it must be filled
        ' before the file below is written.
        RaiseEvent PrintAktoGrid(Aktennr, Title, szText)

        If gbAktenkontoLöschen Then
            Dim sAktoToDel As String = String.Empty
            sAktoToDel = hinweis & vbNewLine & vbNewLine & szText
            ' The file is overwritten on each call, not appended, and its text is converted with
            ' RAToOem before writing.
            Dim outputFile As New System.IO.StreamWriter(RAMain.RAPlatz.sPoolPath & "\text\aktlosch.txt")
            outputFile.Write(RAMain.RAToOem(sAktoToDel))
            outputFile.Close()
        End If

        Cursor.Current = Cursors.Default

        'Soll Aktenkonto gelöscht werden ?
        If bAktelosch = True Then
            If gbAktenkontoLöschen = True Then
                ' Aktenkontoloeschen returns 0 on any failure and -1 on success; a failure ends
                ' RemoveAK with False and skips the ablage totals below.
                If Aktenkontoloeschen(Aktennr, gcurValues(0), gcurValues(1), gcurValues(2), gcurValues(3), bAkoLoeschen) = 0 Then
                    Beep()
                    MsgBox("Kann Aktenkonto " & Aktennr & " nicht löschen!", MsgBoxStyle.Critical + MsgBoxStyle.SystemModal)
                    Exit Function
                Else
                    If RAMain.RADat(23).Contains("RA Programm") Then
                        If bAkoLoeschen Then
                            MsgBox("Aktenkonto " & Aktennr & " wurde gelöscht", vbInformation + vbSystemModal)
                        Else
                            MsgBox("Aktenkonto " & Aktennr & " wurde archiviert", vbInformation + vbSystemModal)
                        End If
                    End If

                End If
            End If
            'ist notwendig, damit künftige Ablagen korrekt sind
            Dim dAblagenAuslagen As Double
            Dim dAblagenGebuehren As Double
            Dim dAblagenfremdgeld As Double
            ' Keeps running ablage totals in RADatDollar 10 to 12: Auslagen and Fremdgeld drop by
            ' the absolute balance, and Gebühren rises by it. For example, stored Auslagen 100
            ' with a balance of -30 becomes 70, and stored Gebühren 50 with a balance of -20
            ' becomes 70.
            dAblagenAuslagen = Val(RAMain.RADatDollar(10))
            dAblagenGebuehren = Val(RAMain.RADatDollar(11))
            dAblagenfremdgeld = Val(RAMain.RADatDollar(12))
            dAblagenAuslagen = dAblagenAuslagen - System.Math.Abs(gcurValues(0))
            dAblagenGebuehren = dAblagenGebuehren + System.Math.Abs(gcurValues(1))
            dAblagenfremdgeld = dAblagenfremdgeld - System.Math.Abs(gcurValues(2))
            RAMain.RAWriteDatDollar(10, dAblagenAuslagen.ToString)
            RAMain.RAWriteDatDollar(11, dAblagenGebuehren.ToString)
            RAMain.RAWriteDatDollar(12, dAblagenfremdgeld.ToString)

        End If

        McAkte = Nothing

        RemoveAK = bAktelosch

    End Function

    ''' <summary>
    ''' Appends one entry (three lines) to an archive file named by the last two digits of the
    ''' account number plus 100. For example, "1234" gives 1334, so the file is "34"; "5" gives 105,
    ''' so the file is "05"; Val stops at "/", so "12/05" gives "12". Errors only show a message,
    ''' and callers in this class ignore the return value.
    ''' </summary>
    Public Function AktenkontoAblegen(ByVal sAktennummer As String, ByVal Zeile1 _
                                     As String, ByVal Zeile2 As String, ByVal Zeile3 As String) As Boolean

        On Error GoTo Err_dbmakearchiv

        Dim sAktoPoolPath As String
        sAktoPoolPath = RAMain.RAPlatz.sPoolPath & "\akt\del\" & Right(Str(Val(sAktennummer) + 100), 2)
        ' Creates the del folder on first use, because StreamWriter does not create missing
        ' folders.
        If RAMain.RADirExist(RAMain.RAPlatz.sPoolPath & "\akt\del") = 0 Then
            RAMain.RACreatePath(RAMain.RAPlatz.sPoolPath & "\akt\del")
        End If

        Dim archstream As System.IO.StreamWriter
        ' The first call of a deletion writes a header: the entry's first line, an "&"-prefixed
        ' stamp with date, time and user number, and an "&" line. After that the entry itself
        ' follows.
        If Not g_bTextZeile Then
            Dim sStamp As String
            sStamp = RAMain.RAToOem("&Archiviert am " & Format(Now, "dd.MM.yyyy")) & " um " & Format(Now, "hh:mm:ss") & " von " & RAMain.RABenutzer.lNummer
            archstream = New System.IO.StreamWriter(sAktoPoolPath, True)
            archstream.WriteLine(Zeile1)
            archstream.WriteLine(sStamp)
            archstream.WriteLine("&")
            g_bTextZeile = True
        Else
            archstream = New System.IO.StreamWriter(sAktoPoolPath, True)
        End If


        archstream.WriteLine(Zeile1)
        archstream.WriteLine(Zeile2)
        archstream.WriteLine(Zeile3)
        archstream.Close()

        Exit Function

Err_dbmakearchiv:
        MsgBox("Fehler: " & Err.Number & vbNewLine & Err.Description, MsgBoxStyle.Critical, "Aktenkonto archivieren")

    End Function

    ' LÖSCHT ALLE BUCHUNGSZEILEN eines auf- und ausgeblendeten Aktenkontos !!!
    Public Function Aktenkontoloeschen(ByVal aktnr As String, ByVal rAuslagenSaldo As Decimal, ByVal rGebührenSaldo As Decimal, ByVal rFremdgeldSaldo As Decimal, ByVal rSaldo As Decimal, ByVal lbnichtarchivieren As Boolean) As Integer

        Dim protfile_soll As Boolean


        Dim aktnr_intern As String

        Dim TmpInStream As IO.StreamReader, TmpOutStream As IO.StreamWriter
        Dim protstream As IO.StreamWriter = Nothing

        On Error GoTo Err_Ak_killbuch

1:
        Aktenkontoloeschen = 0


        aktnr_intern = aktnr

        ' With login conversion active, a sub-file number containing "-" is mapped to its internal
        ' form and rebuilt as the numeric part, "/" and the last two characters, because the file
        ' name and the entry keys use that form.
        If RAMain.RAbWelcherKonvertierungsStand(Konvertierungsstand.Login_und_Passwort_aktiv_) Then
            'Unteraktennummer ist von der Konvertierung null gesetzt worden
            If InStr(aktnr, "-") > 0 Then
                Dim oAktro As New clsAktenroutinen
                aktnr_intern = oAktro.LiefereInterneUnterAktenNummer(aktnr_intern)
                aktnr_intern = Val(aktnr_intern) & "/" & Right(aktnr_intern, 2)
                oAktro = Nothing
            End If
        End If

2:
        'Ermittlung der Ablage
5:
3:
        Dim tmpakname As String = New clsAktoList().AktenkontoDateiName(aktnr_intern)

        TmpInStream = New IO.StreamReader(tmpakname)
        ' An empty file name returns -1, the same value as success.
        If tmpakname.Length = 0 Then
            Aktenkontoloeschen = -1
            Exit Function
        End If
4:
        ' Reset here so that the first archived entry of this deletion gets the archive header.
        g_bTextZeile = False
6:
        Dim tmpoutname As String
        ' The temp file in the pool root is overwritten, not appended, and
        ' ArchiviertesAktenkontoloeschen uses the same name.
        tmpoutname = RAMain.RAPlatz.sPoolPath & "\&&.TMP"

        TmpOutStream = InitStreamWriter(tmpoutname)

        ' InitStreamWriter has already shown the error; the result stays 0 and the original file
        ' is untouched.
        If TmpOutStream Is Nothing Then
            TmpInStream.Close()
            Exit Function
        End If

7:
        ' Logging happens only when RADat(253) contains "%L". If the log cannot be opened,
        ' answering No (the default button) aborts with 0, and Yes continues without logging.
        protfile_soll = RAMain.RADat(253).Contains("%L")

        If protfile_soll Then
            protstream = InitStreamWriter(RAMain.RAPlatz.sPoolPath & "\akt\akto.log", True)
            If protstream Is Nothing Then
                If (MsgBox("Die Protokolldatei kann nicht geöffnet werden! Möchten Sie mit dem Löschen des Aktenkontos " & aktnr & " fortfahren?",
                           MsgBoxStyle.YesNo + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2) = MsgBoxResult.No) Then
                    Exit Function
                Else
                    protfile_soll = False
                End If
            End If
8:
            If protfile_soll Then
                protstream.WriteLine("---------------".PadRight(55, "-"))
                protstream.WriteLine("GELÖSCHT " & aktnr & ". Am: " & Now & ". Benutzernummer: " & RAMain.RABenutzer.lNummer & " Dateiname: " & tmpakname)
                protstream.WriteLine("---------------".PadRight(55, "-"))
            End If
        End If


        Dim checkline As String, dataline1 As String, dataline2 As String
        Dim datumaktnr As String
        Dim datumline As String
9:
        ' Reads fixed three-line entries; if the file ends inside an entry, the missing lines
        ' become empty strings.
        While Not TmpInStream.EndOfStream

            checkline = String.Empty
            dataline1 = String.Empty
            dataline2 = String.Empty

            If Not TmpInStream.EndOfStream Then checkline = TmpInStream.ReadLine()
            If Not TmpInStream.EndOfStream Then dataline1 = TmpInStream.ReadLine()
            If Not TmpInStream.EndOfStream Then dataline2 = TmpInStream.ReadLine()

10:
            checkline = Trim(checkline)

            'Alles ok, nur die Zeilen mit der Buchung löschen
            If Not Left(checkline, 1) = "#" Then
                'Schlimmster Fall eingetreten. Die Funktion verlassen
                TmpInStream.Close()
                TmpOutStream.Close()
                Beep()
                MsgBox(AK_DEL_MSG, MsgBoxStyle.SystemModal + MsgBoxStyle.Exclamation)
                Exit Function
            End If

11:
            If aktnr_intern.Length > 5 Then
                ' For "1234/05" this gives "12" + "05" + the date; for numbers of five characters
                ' or fewer, only the last two characters are kept.
                datumaktnr = Left(aktnr_intern, aktnr_intern.Length - 5) & Right(aktnr_intern, 2) & Format(Now, "dd.mm.yy")
            Else
                datumaktnr = Right(aktnr_intern, 2) & Format(Now, "dd.mm.yy")
            End If


            datumaktnr = datumaktnr.Replace(".", String.Empty)

12:
            ' Removing the dots leaves exactly six date digits, which this step cuts off again, so
            ' datumline depends only on the number. "1234/05" gives "1205".
            datumline = datumaktnr.Substring(0, (datumaktnr.Length - 6))

            ' The key is the text after "#" without its last six characters. "#1205" plus six more
            ' characters yields "1205", so that entry is removed, while keys of other accounts are
            ' copied to the temp file. A first line shorter than seven characters makes Mid throw,
            ' which ends in the error handler.
            If Left(checkline, 1) = "#" And Mid(checkline, 2, checkline.Length - 7) <> datumline Then
13:
                TmpOutStream.WriteLine(checkline)
                TmpOutStream.WriteLine(dataline1)
                TmpOutStream.WriteLine(dataline2)
14:
            Else
                If protfile_soll Then
                    protstream.WriteLine(checkline)
                    protstream.WriteLine(dataline1)
                    protstream.WriteLine(dataline2)
                End If

15:
                ' RemoveAK passes True for callers other than "32aktab", so only that caller's
                ' removed entries are archived.
                If Not lbnichtarchivieren Then
                    AktenkontoAblegen(aktnr_intern, checkline, dataline1, dataline2)
                End If
16:
            End If

        End While
        gbArchivierteAnzeigen = False

17:
        TmpInStream.Close()
        TmpOutStream.Close()

        If protfile_soll Then
            protstream.Close()
        End If

18:
        ' Deletes the old backup, renames the original to .BAK and moves the temp file into its
        ' place. The numeric labels 111 and 222 let the handler tell which of the two moves
        ' failed.
        If IO.File.Exists(tmpakname & ".BAK") Then
19:
            IO.File.Delete(tmpakname & ".BAK")
20:
        End If
        'Das ganze nochmal sichern
111:
        IO.File.Move(tmpakname, tmpakname & ".BAK")
        ' When RADat(260) contains "TEST", a message pauses the run between the two moves.
        If RAMain.RADat(260).Contains("TEST") Then
            MsgBox("stop Aktodel")
        End If

222:
        IO.File.Move(tmpoutname, tmpakname)
        ' Success is set before the empty record and the protocol are written, so an error in
        ' those last steps reports a message but still returns -1.
        Aktenkontoloeschen = -1

        'Leeren Datensatz schreiben
        Dim cAkto As New galvolin.stm.clsAktenroutinen
21:
        ' Uses the internal number, the same form that matched the entry keys.
        cAkto.AktenDLL_einfo(0, aktnr_intern & String.Empty, "0.00", String.Empty)
        cAkto = Nothing
22:
        'Protokoll
        Dim Prt As New IO.StreamWriter(RAMain.RAPlatz.sPoolPath &
                    "\AKT\AKTPROT.TXT", True)
        ' Appends to AKTPROT.TXT with the user number padded to three digits and the balances
        ' RemoveAK passed in.
        Prt.WriteLine(My.Application.Info.AssemblyName & "  Benutzer " &
             Format(RAMain.RABenutzer.lNummer, "000") &
             "  Aktenkonto " & aktnr & " gelöscht am  " & Date.Now.ToShortDateString &
             " um " & Date.Now.ToShortTimeString)
        Prt.WriteLine("Kontobestand vor dem Löschen: Auslagen: " & FormatNumber(rAuslagenSaldo, 2) &
                                                    " Gebühren: " & FormatNumber(rGebührenSaldo, 2) &
                                                    " Fremdgeld: " & FormatNumber(rFremdgeldSaldo, -1) &
                                                    " Saldo: " & FormatNumber(rSaldo, 2))

        Prt.Close()
        Exit Function

Err_Ak_killbuch:
        ' Error 58 (file already exists) on either move shows a warning and resumes at the next
        ' statement. Error 58 elsewhere resumes without a message. Any other error shows its
        ' number together with Erl, the last numeric label reached before it.
        If (Err.Number = 58) Then
            If (Erl() = 111) Then
                MsgBox("Warnung! Kann Sicherungsdatei: " & tmpakname & ".BAK nicht erstellen.")
            End If
            If (Erl() = 222) Then
                MessageBox.Show(New NotImplementedException().Message, "Funktion: Aktenkontoloeschen", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
            Resume Next

        End If
        MsgBox("Fehler:" & Err.Number & " bei Aktenkonto löschen! Zeile: " & Erl() & Environment.NewLine & Err.Description, MsgBoxStyle.Critical)

    End Function


    '#############################################################

    Public Function ArchiviertesAktenkontoloeschen(ByVal aktnr As String) As Integer

        'Löscht Archivierte Buchungszeilen eines auf- oder ausgeblendeten Aktenkontos

        Dim protfile_soll As Boolean
        Dim AktennummerIntern As String

        Dim InputStream As System.IO.StreamReader
        Dim OutputStream As System.IO.StreamWriter
        Dim protstream As IO.StreamWriter = Nothing

        On Error GoTo Err_Arch_ak_killbuch

        ArchiviertesAktenkontoloeschen = 0

        AktennummerIntern = aktnr

        If RAMain.RAbWelcherKonvertierungsStand(Konvertierungsstand.Login_und_Passwort_aktiv_) Then
            'Unteraktennummer ist von der Konvertierung null gesetzt worden
            If InStr(aktnr, "-") > 0 Then
                Dim oAktro As New clsAktenroutinen
                AktennummerIntern = oAktro.LiefereInterneUnterAktenNummer(AktennummerIntern)
                AktennummerIntern = Val(AktennummerIntern) & "/" & Right(AktennummerIntern, 2)
                oAktro = Nothing
            End If
        End If


        'Ermittlung der Ablage

        gbArchivierteAnzeigen = True

        ' gbArchivierteAnzeigen is True only while the name is resolved and the input is opened.
        Dim tmpakname As String = New clsAktoList().AktenkontoDateiName(AktennummerIntern)

        InputStream = New System.IO.StreamReader(tmpakname)
        gbArchivierteAnzeigen = False
        If tmpakname.Length = 0 Then
            ArchiviertesAktenkontoloeschen = -1
            Exit Function
        End If
        g_bTextZeile = False

        Dim tmpoutname As String
        tmpoutname = RAMain.RAPlatz.sPoolPath & "\&&.TMP"

        OutputStream = InitStreamWriter(tmpoutname)

        If OutputStream Is Nothing Then
            InputStream.Close()
            Exit Function
        End If

        protfile_soll = RAMain.RADat(253).Contains("%L")

        If protfile_soll Then
            protstream = InitStreamWriter(RAMain.RAPlatz.sPoolPath & "\akt\akto.log", True)
            If protstream Is Nothing Then
                If (MsgBox("Die Protokolldatei kann nicht geöffnet werden! Möchten Sie mit dem Löschen des Aktenkontos " & aktnr & " fortfahren?",
                           MsgBoxStyle.YesNo + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2) = MsgBoxResult.No) Then
                    Exit Function
                Else
                    protfile_soll = False
                End If
            End If
            If protfile_soll Then
                protstream.WriteLine("---------------".PadRight(55, "-"))
                protstream.WriteLine("GELÖSCHT " & aktnr & ". Am: " & Now & ". Benutzernummer: " & RAMain.RABenutzer.lNummer & " Dateiname: " & tmpakname)
                protstream.WriteLine("---------------".PadRight(55, "-"))
            End If
        End If


        Dim checkline As String, dataline1 As String, dataline2 As String
        Dim datumaktnr As String
        Dim datumline As String

        While Not InputStream.EndOfStream

            checkline = String.Empty
            dataline1 = String.Empty
            dataline2 = String.Empty

            If Not InputStream.EndOfStream Then checkline = InputStream.ReadLine()
            If Not InputStream.EndOfStream Then dataline1 = InputStream.ReadLine()
            If Not InputStream.EndOfStream Then dataline2 = InputStream.ReadLine()

            checkline = Trim(checkline)

            'Alles ok, nur die Zeilen mit der Buchung löschen
            If Not Left(checkline, 1) = "#" Then
                'Schlimmster Fall eingetreten. Die Funktion verlassen
                InputStream.Close()
                OutputStream.Close()
                Beep()
                MsgBox(AK_DEL_MSG, MsgBoxStyle.SystemModal + MsgBoxStyle.Exclamation)
                Exit Function
            End If

            If AktennummerIntern.Length > 5 Then
                datumaktnr = Left(AktennummerIntern, AktennummerIntern.Length - 5) & Right(AktennummerIntern, 2) & Format(Now, "dd.mm.yy")
            Else
                datumaktnr = Right(AktennummerIntern, 2) & Format(Now, "dd.mm.yy")
            End If


            datumaktnr = datumaktnr.Replace(".", String.Empty)

            ' Left here matches the Substring call in Aktenkontoloeschen: the six date digits are
            ' dropped and only the number-based key remains.
            datumline = Left(datumaktnr, (datumaktnr.Length - 6))

            If Left(checkline, 1) = "#" And Mid(checkline, 2, checkline.Length - 7) <> datumline Then
                OutputStream.WriteLine(checkline)
                OutputStream.WriteLine(dataline1)
                OutputStream.WriteLine(dataline2)
            Else
                If protfile_soll Then
                    protstream.WriteLine(checkline)
                    protstream.WriteLine(dataline1)
                    protstream.WriteLine(dataline2)
                End If

            End If
        End While

        InputStream.Close()
        OutputStream.Close()
        If protfile_soll Then
            protstream.Close()
        End If
        ' Old backup removed first, then the current file is copied to .BAK, and the temp file is
        ' copied over the account file; labels 111 and 222 mark these two copy steps for the
        ' handler.
        If IO.File.Exists(tmpakname & ".BAK") Then
            IO.File.Delete(tmpakname & ".BAK")
        End If
        'Das ganze nochmal sichern
111:
        IO.File.Copy(tmpakname, tmpakname & ".BAK")
        If RAMain.RADat(260).Contains("TEST") Then
            MsgBox("stop Aktodel")
        End If

222:
        IO.File.Copy(tmpoutname, tmpakname)
        ArchiviertesAktenkontoloeschen = -1

        Exit Function

Err_Arch_ak_killbuch:
        ' Without numbered labels before the loop, Erl only distinguishes the two copy steps;
        ' other errors show a message and return 0 unless -1 was already set.
        If (Err.Number = 58) Then
            If (Erl() = 111) Then
                MsgBox("Warnung! Kann Sicherungsdatei: " & tmpakname & ".BAK nich erstellen.")
            End If
            If (Erl() = 222) Then
                gbArchivierteAnzeigen = True
                MessageBox.Show(New NotImplementedException().Message, "Funktion: ArchiviertesAktenkontoloeschen", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                gbArchivierteAnzeigen = False
            End If
            Resume Next

        End If
        MsgBox("Fehler:" & Err.Number & " bei Archiviertes Aktenkonto löschen! " & vbCr & Err.Description, MsgBoxStyle.Critical)

    End Function

    '#############################################################
    Private Function InitStreamWriter(ByVal tmpname As String, Optional ByVal bAppend As Boolean = False) As IO.StreamWriter
        Dim strm As IO.StreamWriter = Nothing
        Try
            strm = New IO.StreamWriter(tmpname, bAppend)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "InitStreamWriter", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return strm
    End Function


    Private Sub auslagenabschreiben(lsAbschreibungskonto As String, curValues As Decimal, sAktennr As String,
        lsauslagenkonto As String)

    End Sub


    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining Or System.Runtime.CompilerServices.MethodImplOptions.NoOptimization)>
    Public Function IsAKRemoveable(sAktennr As String, Optional auslagenausbuchen As Boolean = False,
                                   Optional swelchebestände As String = "") As Integer
        Dim ldSumme As Double
        Dim ldsummeKostenNetto As Double
        Dim l_aktokto As clsAktoList = New clsAktoList(sAktennr)
        Dim oDelSet As clsAktDelSettings = New clsAktDelSettings

        Dim rück As Integer
        Dim buchnr As String = String.Empty, beznr As String = String.Empty
        Dim kontodata(23) As Decimal
        Dim akt As galvolin.stm.clsAkte = Nothing
        Dim cKoBlKo As clsKoBlKo

        rück = 0

        Dim saktennrerg As String = sAktennr

        ' Balances and file names use the internal number, while saktennrerg keeps the number as
        ' entered for messages and the cost lookup.
        If RAMain.RAbWelcherKonvertierungsStand(Konvertierungsstand.Login_und_Passwort_aktiv_) Then
            If InStr(sAktennr, "-") > 0 Then
                Dim oAktro As New clsAktenroutinen
                sAktennr = oAktro.LiefereInterneUnterAktenNummer(sAktennr)
                sAktennr = Val(sAktennr) & "/" & Right(sAktennr, 2)
            End If
        End If

        ' Counts unbilled cost entries for the file number as entered; the count drives the
        ' question at the end.
        Dim iNochNichtAbgerechneteKosten As Int64 = ermittlekostenerfassung(saktennrerg, ldSumme, ldsummeKostenNetto)

        Dim cAkto As clsAktoList = New clsAktoList

        If Dir(cAkto.AktenkontoDateiName(sAktennr)).Length > 0 Then
            rück = -1
        Else
            'bankkontobewegungenprüfen
            If l_aktokto.AltlDllNeu(sAktennr, kontodata, 0, 0, "", "") = 0 Then
                ' If the balances cannot be read, SaldenMsg's result decides, which here means not
                ' removable.
                rück = SaldenMsg(saktennrerg, "Keine Löschung. Aktenkonto " & saktennrerg & " konnte nicht gelesen werden", kontodata)
                swelchebestände = "Aktenkonto" & If(iNochNichtAbgerechneteKosten > 0, "/Kostenblatt", "")
                GoTo rasausder_phraseIII
            End If

            ' Rounding to cents first means a residue such as 0.004 counts as zero in the
            ' comparisons below.
            kontodata(0) = Math.Round(kontodata(0), 2)
            kontodata(1) = Math.Round(kontodata(1), 2)
            kontodata(2) = Math.Round(kontodata(2), 2)
            kontodata(3) = Math.Round(kontodata(3), 2)

            ' Any non-zero Fremdgeld balance blocks removal, whatever the other settings say.
            If kontodata(2) <> 0 Then
                rück = SaldenMsg(saktennrerg, "Keine Löschung wegen Beständen auf Fremdgeld", kontodata, iNochNichtAbgerechneteKosten, ldSumme, ldsummeKostenNetto)
                swelchebestände = "Aktenkonto" & If(iNochNichtAbgerechneteKosten > 0, "/Kostenblatt", "")
                GoTo rasausder_phraseIII
            End If

            ' Hier gibt es nur noch Auslagen und/oder Gebühren
            If oDelSet.GetValue(clsAktDelSettings.TypeOfSetting.AuslagenWertSchalterIstGesetzt) = "0" And
               oDelSet.GetValue(clsAktDelSettings.TypeOfSetting.GebührenWertSchalterIstGesetzt) = "0" And
               oDelSet.GetValue(clsAktDelSettings.TypeOfSetting.vr_WertSchalterIstGesetzt) = "0" Then
                ' With all three value switches off, no limit applies: remaining Auslagen or
                ' Gebühren balances do not block removal.
                rück = -1 'Kein Löschwert gesetzt
                'kein Löschwert eingegeben. Einstieg über Aktenkontenliste
                'aufs Gebühren- und Auslagenkonto buchen
            Else
                Dim curAuslagen As Decimal = oDelSet.GetValue(clsAktDelSettings.TypeOfSetting.AuslagenWert)
                Dim curGebühren As Decimal = oDelSet.GetValue(clsAktDelSettings.TypeOfSetting.GebührenWert)
                Dim curGebGuthaben As Decimal = oDelSet.GetValue(clsAktDelSettings.TypeOfSetting.GebührenWertGuthaben)
                Dim curvr_Auslagen As Decimal

                curvr_Auslagen = oDelSet.GetValue(clsAktDelSettings.TypeOfSetting.VR_Wert)

                ' A set Auslagen switch with limit 0 means any non-zero Auslagen balance blocks
                ' removal.
                If oDelSet.GetValue(clsAktDelSettings.TypeOfSetting.AuslagenWertSchalterIstGesetzt) = "1" And
                   curAuslagen = 0 And kontodata(0) <> 0 Then
                    rück = SaldenMsg(saktennrerg, "Keine Löschung wegen Beständen auf Auslagen", kontodata, iNochNichtAbgerechneteKosten, ldSumme, ldsummeKostenNetto)
                    swelchebestände = "Aktenkonto" & If(iNochNichtAbgerechneteKosten > 0, "/Kostenblatt", "")
                    GoTo rasausder_phraseIII
                Else
                    If auslagenausbuchen = True Then
                        If kontodata(0) < 0 Then
                            buchnr = oDelSet.GetValue(clsAktDelSettings.TypeOfSetting.AuslagenAbschreibung)
                            ' Only a booking number strictly between 4000 and 5000 is used for the
                            ' write-off; auslagenausbuchen is True only when RemoveAK runs for
                            ' "32aktab".
                            If Val(buchnr) > 4000 And Val(buchnr) < 5000 Then
                                'und jetzt die Aktenkonten abschreiben
                                Call CFunc.GetAkteEx(sAktennr, akt, galvolin.stm.clsAktenroutinen.raEnumlleseart.richtiggestellt)
                                MessageBox.Show(New NotImplementedException().Message, "Funktion: SakoERW", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                auslagenabschreiben(buchnr, kontodata(0), sAktennr, beznr)
                            End If
                        End If
                    End If
                End If

                If oDelSet.GetValue(clsAktDelSettings.TypeOfSetting.GebührenWertSchalterIstGesetzt) = "1" And
                            curGebühren = 0 And curGebGuthaben = 0 And kontodata(1) <> 0 Then
                    rück = SaldenMsg(saktennrerg, "Keine Löschung wegen Beständen auf Gebühren", kontodata, iNochNichtAbgerechneteKosten, ldSumme, ldsummeKostenNetto)
                    swelchebestände = "Aktenkonto" & If(iNochNichtAbgerechneteKosten > 0, "/Kostenblatt", "")
                    GoTo rasausder_phraseIII
                End If

                If (curAuslagen <> 0) And kontodata(0) <> 0 Then
                    ' A limit of 50 allows Auslagen balances from -50 to 0. For example, -30
                    ' passes, while -60 or +10 block removal.
                    If kontodata(0) > 0 Or kontodata(0) < -curAuslagen Then
                        rück = SaldenMsg(saktennrerg, "Keine Löschung wegen Beständen auf Auslagen", kontodata, iNochNichtAbgerechneteKosten, ldSumme, ldsummeKostenNetto)
                        swelchebestände = "Aktenkonto" & If(iNochNichtAbgerechneteKosten > 0, "/Kostenblatt", "")
                        GoTo rasausder_phraseIII
                    End If
                End If

                If (curGebühren <> 0 Or curGebGuthaben <> 0) And kontodata(1) <> 0 Then
                    ' With Gebühren 20 and Guthaben 10 the allowed range is -20 to 10, so a
                    ' balance of 15 or -25 blocks removal.
                    If kontodata(1) > curGebGuthaben Or kontodata(1) < -curGebühren Then
                        rück = SaldenMsg(saktennrerg, "Keine Löschung wegen Beständen auf Gebühren", kontodata, iNochNichtAbgerechneteKosten, ldSumme, ldsummeKostenNetto)
                        swelchebestände = "Aktenkonto" & If(iNochNichtAbgerechneteKosten > 0, "/Kostenblatt", "")
                        GoTo rasausder_phraseIII
                    End If

                End If

            End If

        End If ' Okay, also die Kostenblätter checken

        ' Unbilled costs are asked about only when prompts are allowed, so batch runs from start
        ' ignore them. A 0 answer makes the account not removable.
        If iNochNichtAbgerechneteKosten > 0 _
                    And (Not gbPruefenOhneMeldung) Then
            rück = SaldenMsg(saktennrerg, "Soll die Ablage trotz nicht abgerechneter Kosten durchgeführt werden?", kontodata, iNochNichtAbgerechneteKosten, ldSumme, ldsummeKostenNetto)
            If swelchebestände.Length > 0 Then
                swelchebestände = swelchebestände & "/"
            End If

            swelchebestände = swelchebestände & "Kostenblatt"

            If rück = 0 Then
                GoTo rasausder_phraseIII
            End If
        End If

        ' Reached only when no check branched to the exit label, so the account is removable.
        rück = -1

rasausder_phraseIII:
        IsAKRemoveable = rück

    End Function


    ''' <summary>
    ''' Shows a message only when prompts are allowed; the result is 0 in every case, which callers
    ''' read as "not removable".
    ''' </summary>
    Public Function SaldenMsg(ByVal sAkte As String, ByVal sMessage As String, ByVal rValues() As Decimal,
        Optional ByVal llanzahlKosten As Int64 = 0, Optional ByVal ldSummeKosten As Double = 0, Optional ByVal ldsummeKostenNetto As Double = 0) As Integer

        Dim rück As Integer = 0

        If Not gbPruefenOhneMeldung Then
            Dim mresult As MsgBoxResult
            Cursor.Current = Cursors.Default
            MessageBox.Show(New NotImplementedException().Message, "Funktion: SaldenMsg", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If

        SaldenMsg = rück

    End Function

    ''' <summary>
    ''' Returns the number of cost entries of kind Kostenerfassung for the file whose State lacks
    ''' the billed bit. Gross is Betrag plus tax, so 100 at 19 percent adds 119 gross and 100 net.
    ''' On an exception a message is shown and the result stays 0.
    ''' </summary>
    Public Function ermittlekostenerfassung(ByVal sAktennummer As String, ByVal ldSumme As Double, ByVal ldsummeKostenNetto As Double) As Int64

        Dim iAnzahlOffen As Int64 = 0

        Dim cKostenblatt As IKostenDaten = New clsKostenDaten
        Dim oKostenFilter As New clsKostenFilter

        ermittlekostenerfassung = 0

        ' DoEvents lets pending UI work finish before the wait cursor is shown; the Finally block
        ' restores the cursor even when Fill throws.
        Application.DoEvents()
        Cursor.Current = Cursors.WaitCursor

        Try
            oKostenFilter.sAkteNr.von = sAktennummer
            oKostenFilter.eKostenart = eKostenArt.keatKostenerfassung

            cKostenblatt.Fill(oKostenFilter)

            ldSumme = 0
            ldsummeKostenNetto = 0

            For Each cKosten As IKostenItem In cKostenblatt.ListItems
                If (cKosten.State And Kosten.eKostenState.keStateBilled) = 0 Then
                    ldSumme = ldSumme + cKosten.Betrag + cKosten.Betrag * cKosten.MwStSatz / 100
                    ldsummeKostenNetto += cKosten.Betrag
                    iAnzahlOffen += 1
                End If
            Next

            ermittlekostenerfassung = iAnzahlOffen
        Catch ex As Exception
            MsgBox(ex.Source & Environment.NewLine & ex.Message & Environment.NewLine & "Funktion: ermittlekostenerfassung")
        Finally
            cKostenblatt = Nothing
            Cursor.Current = Cursors.Default
        End Try
    End Function

End Class
End Namespace
