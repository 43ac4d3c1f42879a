' Reads a file record (Akte) and checks confidentiality locks (Vertrauensstellung) for the current
' user, either on the record itself or on e-file documents in the DMS. The constructor fixes the
' mode: the parameterless one allows GetAkte and the Byte checks, while the one given True allows
' only the Aktennummer overload of FehlendeBerechtigungDokument2023 and reads with lesart keine. A
' call in the wrong mode sets ErrorMessageText to "falscher Aufruf" and returns Nothing, 0 or
' Pruefung_fehlerhaft. The file-name and EakteID overloads work in either mode. Results come back
' through ErrorMessageText, ErrorTextShort and BerechtigungFehlt, so a caller must read them right
' after the call that set them.
Imports galvolin.stm
Imports galvolin.bu.dms.Data

Public Class AktenLesenMitVertrauensstellung
    ''' <summary>
    ''' Read mode handed to getakte_net; it starts as RaAlleDatenLesen and becomes keine in e-file
    ''' mode.
    ''' </summary>
    Public AktenLesArt As clsAktenroutinen.raEnumlleseart
    Public MitMeldung As Boolean
    ''' <summary>
    ''' When True, a missing document right neither sets BerechtigungFehlt to 2 nor withholds the
    ''' record in GetAkte; only a missing right to Akte data does.
    ''' </summary>
    Public NurAktendatenLesen As Boolean
    Public ErrorMessageText As String
    Public ErrorTextShort As String
    Private Aktenroutinen As clsAktenroutinen = Nothing
    ''' <summary>
    ''' Result code of the last private GetAkte: 0 no lock hit, 1 no right to Akte data, 2 Akte data
    ''' allowed but documents not; reset to 0 at the start of each GetAkte.
    ''' </summary>
    Private BerechtigungFehlt As Byte
    Private SperreNurFuerEAktendokumente As Boolean = False

    Public Sub New()
        Call InitVertrauensstellung()
    End Sub

    Public Sub New(ByVal PruefungNurAufGesperrteEAktenDokumente As Boolean)

        SperreNurFuerEAktendokumente = PruefungNurAufGesperrteEAktenDokumente
        Call InitVertrauensstellung()
        ' InitVertrauensstellung sets AktenLesArt to RaAlleDatenLesen, so the switch to keine has
        ' to come after it.
        If SperreNurFuerEAktendokumente Then
            AktenLesArt = clsAktenroutinen.raEnumlleseart.keine
        End If
    End Sub

    Private Sub InitVertrauensstellung()
        ' defaults bei neuer Instanz  
        AktenLesArt = clsAktenroutinen.raEnumlleseart.RaAlleDatenLesen
        MitMeldung = False
        NurAktendatenLesen = False
        ErrorMessageText = Nothing
        ErrorTextShort = Nothing
        BerechtigungFehlt = 0
    End Sub

    ''' <summary>
    ''' Reads nothing; returns the code left by the most recent GetAkte or
    ''' FehlendeBerechtigungDokument(Aktennummer), 0 on a fresh instance.
    ''' </summary>
    Public Function FehlendeBerechtigungDokument() As Byte
        FehlendeBerechtigungDokument = BerechtigungFehlt
    End Function

    Public Function FehlendeBerechtigungDokument2023(ByVal Aktennummer As String) As Vertraulichkeitssperre
        If SperreNurFuerEAktendokumente Then
            FehlendeBerechtigungDokument2023 = GetAktenBerechtigung(Aktennummer)
        Else
            ErrorMessageText = "falscher Aufruf"
            ErrorTextShort = "AktenLesenMitVertrauensstellung"
            FehlendeBerechtigungDokument2023 = Vertraulichkeitssperre.Pruefung_fehlerhaft
        End If
    End Function

    ''' <summary>
    ''' Runs GetAkte in check-only mode, which drops the record and leaves the 0/1/2 code. In e-file
    ''' mode it also returns 0, so only ErrorMessageText tells that case apart from "no lock".
    ''' </summary>
    Public Function FehlendeBerechtigungDokument(ByVal Aktennummer As String) As Byte
        If SperreNurFuerEAktendokumente Then
            ErrorMessageText = "falscher Aufruf"
            ErrorTextShort = "AktenLesenMitVertrauensstellung"
            FehlendeBerechtigungDokument = 0
        Else
            ' prüfen
            Call GetAkte(Aktennummer, True)
            FehlendeBerechtigungDokument = BerechtigungFehlt
        End If
    End Function

    Public Function FehlendeBerechtigungDokument2023(ByVal Dateiname As String, ByRef Aktennummern As List(Of String)) As Vertraulichkeitssperre
        Dim Vertraulichkeit As Vertraulichkeitssperre
        ' An empty or Nothing file name gives Nicht_geprueft without opening a data source and
        ' without touching the error fields.
        If String.IsNullOrEmpty(Dateiname) Then
            Vertraulichkeit = Vertraulichkeitssperre.Nicht_geprueft
        Else
            ' Kept when no document matches the name or none of them carries a lock.
            Vertraulichkeit = Vertraulichkeitssperre.Nicht_eingerichtet
            Try
                Using DMSDb As DataSources.DMSDocumentDataSourceBase = DataSources.DMSDocumentDataSourceBase.CreateNewDefaultDataSource()
                    If DMSDb.SupportsVertrauensStellung Then
                        Using DMSDocumentList As New DMSDocumentList(DMSDb)
                            ' The first document that has a lock the user is not in decides the
                            ' result; locked documents the user is in set Eingerichtet_berechtigt,
                            ' and unlocked ones leave the value as it is. Example: A unlocked, B
                            ' locked with the user, C locked without the user gives
                            ' Eingerichtet_nicht_berechtigt.
                            If DMSDocumentList.QueryDocuments(Nothing, Nothing, Dateiname) > 0 Then
                                For Each DMSDocument As DMSDocumentFields In DMSDocumentList
                                    If DMSDocument.HasVertrauensStellung Then
                                        If Not DMSDocument.IsCurrentUserInVertrauensStellung Then
                                            Vertraulichkeit = Vertraulichkeitssperre.Eingerichtet_nicht_berechtigt
                                            ' Leaving here skips the add below, so the blocking
                                            ' document's Aktennummer is not collected.
                                            Exit For
                                        End If
                                        Vertraulichkeit = Vertraulichkeitssperre.Eingerichtet_berechtigt
                                    End If
                                    ' The list may be Nothing, as the EakteID overload passes;
                                    ' numbers already present are not added twice.
                                    If Aktennummern IsNot Nothing AndAlso Not Aktennummern.Contains(DMSDocument.Aktennummer) Then
                                        Aktennummern.Add(DMSDocument.Aktennummer)
                                    End If
                                Next
                            End If
                        End Using
                    Else
                        Vertraulichkeit = Vertraulichkeitssperre.Nicht_verfuegbar
                    End If
                End Using
            Catch ex As Exception
                ' -> Pruefung fehlerhaft
                ErrorMessageText = ex.Message
                ErrorTextShort = "AktenLesenMitVertrauensstellung"
                ' Partial results are discarded so the caller never sees a list alongside
                ' Pruefung_fehlerhaft.
                Aktennummern?.Clear()
                Vertraulichkeit = Vertraulichkeitssperre.Pruefung_fehlerhaft
            End Try
        End If
        ' This method does not clear the error fields at its start, so for other outcomes texts
        ' from an earlier call remain.
        If Vertraulichkeit = Vertraulichkeitssperre.Eingerichtet_nicht_berechtigt Then
            ErrorMessageText = "Dokument wurde gesperrt."
            ErrorTextShort = "Gesperrt"
        End If
        FehlendeBerechtigungDokument2023 = Vertraulichkeit
    End Function

    ''' <summary>
    ''' Only EakteID 0 is handled: it runs the file-name check without a list, and with the default
    ''' "" that yields Nicht_geprueft. Any other ID returns Pruefung_fehlerhaft.
    ''' </summary>
    Public Function FehlendeBerechtigungDokument2023(ByVal EakteID As Integer, Optional ByVal Dateiname As String = "") As Vertraulichkeitssperre
        If EakteID = 0 Then
            FehlendeBerechtigungDokument2023 = FehlendeBerechtigungDokument2023(Dateiname, Nothing)
        Else
            ErrorMessageText = "Suche nach ID nicht implementiert"
            ErrorTextShort = "AktenLesenMitVertrauensstellung"
            FehlendeBerechtigungDokument2023 = Vertraulichkeitssperre.Pruefung_fehlerhaft
        End If

    End Function

    Public Function GetAkte(ByVal Aktennummer As String) As stm.clsAkte
        If SperreNurFuerEAktendokumente Then
            ErrorMessageText = "falscher Aufruf"
            ErrorTextShort = "AktenLesenMitVertrauensstellung"
            GetAkte = Nothing
        Else
            GetAkte = GetAkte(Aktennummer, False)
        End If
    End Function

    Private Function GetAkte(ByVal Aktennummer As String, ByVal NurBerechtigungPruefen As Boolean) As stm.clsAkte
        Try
            ' The decision at the end of this method depends on ErrorMessageText being empty
            ' unless this call set it, so texts from earlier calls must be cleared first.
            ErrorMessageText = Nothing
            ErrorTextShort = Nothing
            BerechtigungFehlt = 0
            ' One clsAktenroutinen is created lazily and reused by later calls on this instance,
            ' reading without a record lock.
            If Aktenroutinen Is Nothing Then
                Aktenroutinen = New clsAktenroutinen
                Aktenroutinen.AktenDLL_KeinenDatensatzLock = True
            End If
            GetAkte = Aktenroutinen.getakte_net(Aktennummer, AktenLesArt, MitMeldung)
            If GetAkte.Vertrauensstellung.Vorhanden Then
                If Not GetAkte.Vertrauensstellung.BerechtigungenAktuellerBenutzer.Aktendaten Then
                    ErrorMessageText = GetAkte.Vertrauensstellung.BerechtigungenAktuellerBenutzer.TextVorschlagKeineBerechtigungAktendaten
                    If Not NurBerechtigungPruefen Then
                        ErrorTextShort = "Akte für Benutzer " & common.ramain.RARuntime.Instance.RABenutzer.lNummer.ToString & " gesperrt"
                    End If
                    BerechtigungFehlt = 1
                ElseIf Not (GetAkte.Vertrauensstellung.BerechtigungenAktuellerBenutzer.Dokumente Or NurAktendatenLesen) Then
                    ErrorMessageText = GetAkte.Vertrauensstellung.BerechtigungenAktuellerBenutzer.TextVorschlagKeineBerechtigungDokumente
                    If Not NurBerechtigungPruefen Then
                        ErrorTextShort = "Dokumente zur Akte für Benutzer " & common.ramain.RARuntime.Instance.RABenutzer.lNummer.ToString & " gesperrt"
                    End If
                    BerechtigungFehlt = 2
                End If
            End If
            ' In check-only mode the record is always dropped. Otherwise it is returned only when
            ' ErrorMessageText stayed empty and it has an Aktennummer, so withholding depends on
            ' the suggestion text being set, not on BerechtigungFehlt.
            If NurBerechtigungPruefen Then
                GetAkte = Nothing
            ElseIf String.IsNullOrEmpty(ErrorMessageText) Then
                If GetAkte Is Nothing OrElse String.IsNullOrEmpty(GetAkte.sAktennummer) Then
                    ' The first entry of the record's error collection is preferred over the
                    ' generic "nicht angelegt" text.
                    If GetAkte.colError IsNot Nothing AndAlso GetAkte.colError.Count > 0 Then
                        ErrorMessageText = GetAkte.colError(0).Description
                    Else
                        ErrorMessageText = "Akte " & Aktennummer & " nicht angelegt."
                    End If
                    ErrorTextShort = "Akte nicht angelegt"
                    GetAkte = Nothing
                End If
            Else
                GetAkte = Nothing
            End If
        Catch ex As Exception
            GetAkte = Nothing
            ErrorMessageText = ex.Message
            ' Err.Number is filled by the VB runtime from the caught exception.
            ErrorTextShort = "Fehler #" & Err.Number.ToString
        End Try
    End Function


    ''' <summary>
    ''' The local clsAktenroutinen hides the cached field, so this check builds a fresh reader on
    ''' each call.
    ''' </summary>
    Private Function GetAktenBerechtigung(ByVal Aktennummer As String) As Vertraulichkeitssperre
        Dim Aktenroutinen As clsAktenroutinen
        Dim Akte As clsAkte
        Dim SachbearbeiterGefunden As Sachbearbeiter.clsSachbearbeiter
        Dim colSachbearbeiter As Sachbearbeiter.colSachbearbeiter = Nothing
        Dim aktSBNR As Integer
        Dim SBKuerzel As String
        Dim Berechtigt As Boolean
        Try
            Aktenroutinen = New clsAktenroutinen
            Aktenroutinen.AktenDLL_KeinenDatensatzLock = True
            Akte = Aktenroutinen.getakte_net(Aktennummer, AktenLesArt, MitMeldung)
            If Akte IsNot Nothing AndAlso Not String.IsNullOrEmpty(Akte.sAktennummer) Then
                ' An sPasswort starting with "@" marks a lock as set up; any other record counts
                ' as Nicht_eingerichtet.
                If Akte.sPasswort.StartsWith("@") Then
                    ' eingerichtet, Berechtigung prüfen
                    Berechtigt = False
                    ' Three checks run in order until one grants access: each Sachbearbeiter on
                    ' the record, then the main Sachbearbeiter, then the number in sPasswort. A
                    ' Sachbearbeiter matches when its user number equals the current user's.
                    For Each SBakte In Akte.colSBsZurAkte
                        SBKuerzel = SBakte.sAktensachbearbeiter
                        ' The Sachbearbeiter collection is created once and reused for every
                        ' lookup below.
                        If colSachbearbeiter Is Nothing Then colSachbearbeiter = New Sachbearbeiter.colSachbearbeiter
                        SachbearbeiterGefunden = colSachbearbeiter.Exists(SBKuerzel, Sachbearbeiter.colSachbearbeiter.enumSachbearbeiterArt.AktenSachbearbeiter)
                        If SachbearbeiterGefunden IsNot Nothing AndAlso SachbearbeiterGefunden.iBenutzerNr = common.ramain.RARuntime.Instance.RABenutzer.lNummer Then
                            Berechtigt = True
                            Exit For
                        End If
                    Next
                    If Berechtigt = False Then
                        SBKuerzel = Akte.sAktensachbearbeiter
                        If colSachbearbeiter Is Nothing Then colSachbearbeiter = New Sachbearbeiter.colSachbearbeiter
                        SachbearbeiterGefunden = colSachbearbeiter.Exists(SBKuerzel, Sachbearbeiter.colSachbearbeiter.enumSachbearbeiterArt.AktenSachbearbeiter)
                        If SachbearbeiterGefunden IsNot Nothing AndAlso SachbearbeiterGefunden.iBenutzerNr = common.ramain.RARuntime.Instance.RABenutzer.lNummer Then
                            Berechtigt = True
                        End If
                    End If
                    ' Characters 2 to 4 of sPasswort are parsed as a number, e.g. "@012" gives 12
                    ' and grants access to user 12; shorter or non-numeric values skip this check.
                    If Berechtigt = False AndAlso Akte.sPasswort.Length > 3 Then
                        If Integer.TryParse(Akte.sPasswort.Substring(1, 3), aktSBNR) Then
                            Berechtigt = aktSBNR = common.ramain.RARuntime.Instance.RABenutzer.lNummer
                        End If
                    End If
                    If Not Berechtigt Then
                        ErrorMessageText = "Akte wurde gesperrt."
                        ErrorTextShort = "Gesperrt"
                        GetAktenBerechtigung = Vertraulichkeitssperre.Eingerichtet_nicht_berechtigt
                    Else
                        GetAktenBerechtigung = Vertraulichkeitssperre.Eingerichtet_berechtigt
                    End If
                Else
                    GetAktenBerechtigung = Vertraulichkeitssperre.Nicht_eingerichtet
                End If
            Else
                ' A record that is not found returns the same value as an unlocked one.
                GetAktenBerechtigung = Vertraulichkeitssperre.Nicht_eingerichtet
            End If
        Catch ex As Exception
            ' Unlike the other paths, ErrorTextShort is left unchanged here.
            GetAktenBerechtigung = Vertraulichkeitssperre.Pruefung_fehlerhaft
            ErrorMessageText = ex.Message
        End Try
    End Function

End Class
