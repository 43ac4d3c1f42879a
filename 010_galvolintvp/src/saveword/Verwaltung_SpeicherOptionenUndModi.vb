' Works out, once per instance, which save targets (E-Akte, print file, text) a save dialog may
' offer and which extra modes are active. Both are kept as flag sets and queried through
' OptionMoeglich, OptionExclusiv and ModusAktiv. Init takes its values from the keys of a fixed
' test INI file when that file exists, otherwise from the DMS modes, DMS settings and Helper
' flags. Both paths set the options first because the mode rules depend on whether E-Akte is
' possible. The form caption and InitControlsDK adapt the dialog to the result.
Imports System.Windows.Forms
Imports galvolin.common.ramain

Namespace saveword
Public Class Verwaltung_SpeicherOptionenUndModi

    ''' <summary>
    ''' Bit flags, so several options combine with Or; the alias members share the values of EAkte
    ''' and Text and therefore test identically.
    ''' </summary>
    <Flags()>
    Public Enum SaveOptions
        none = 0
        EAkte = 1
        druckdatei = 2
        Text = 4
        ' The names the E-Versand window (044) asks for (druckdatei above in its spelling).
        ekakte = EAkte
        textverzeichnis = Text
    End Enum

    ''' <summary>
    ''' Bit flags for the active modes; the eAkte_ aliases equal Unterordner, Schlagwort and Rubrik.
    ''' </summary>
    <Flags()>
    Public Enum AktiveModi
        none = 0
        Unterordner = 1
        Schlagwort = 2
        Rubrik = 4
        Dokumentenkennsystem = 8
        ELOstattEAkte = 16      ' E-Akte in beA-Dateien auslagern? Dokumentensynch mit ELO?
        ELOzusaetzlich = 32     ' In ELO zusätzlich zur eigenen eAkte archivieren?
        Postkorb = 64
        WebAkteKlassisch = 128
        ' The names the E-Versand window (044) asks for.
        eAkte_Unterordner = Unterordner
        eAkte_Schlagwort = Schlagwort
        eAkte_Rubrik = Rubrik
    End Enum

    ''' <summary>
    ''' Filled only by Init and its helpers; none until then.
    ''' </summary>
    Private MoeglicheSpeicheroptionen As SaveOptions = SaveOptions.none
    Private mAktiveModi As AktiveModi = AktiveModi.none
    ''' <summary>
    ''' Nothing when the print file option is offered, otherwise the caption for key SP.
    ''' </summary>
    Private msCFormCaption As String

    Friend ReadOnly Property ControlText_FormCaption As String
        Get
            Return Me.msCFormCaption
        End Get
    End Property

    Public Function OptionMoeglich(ByVal eOption As SaveOptions) As Boolean
        ' True only when every bit of eOption is offered. Example: with EAkte Or Text (5) offered,
        ' Text gives 4 And 5 = 4, True, while EAkte Or druckdatei gives 3 And 5 = 1, False; none
        ' always yields True.
        Return (eOption And Me.MoeglicheSpeicheroptionen) = eOption
    End Function

    Friend Function OptionExclusiv(ByVal eOption As SaveOptions) As Boolean
        ' Requires the offered set to equal eOption exactly, e.g. EAkte alone but not EAkte plus
        ' Text.
        Return Me.MoeglicheSpeicheroptionen = eOption
    End Function

    Public Function ModusAktiv(eModus As AktiveModi) As Boolean
        ' Same all-bits test as OptionMoeglich, applied to the modes.
        Return (Me.mAktiveModi And eModus) = eModus
    End Function

    Public Sub New(bNurEAkteSpeichern As Boolean, bWebAkteMoeglich As Boolean, Optional bKeinText As Boolean = False)
        Me.Init(bNurEAkteSpeichern, bWebAkteMoeglich, bKeinText)
    End Sub

    Public Sub Init(bNurEAkteSpeichern As Boolean, bWebAkteMoeglich As Boolean, bKeinText As Boolean)
        Dim sIniDatein As String = "D:\RA\Benutzer\SaveTest.ini"

        ' The test file takes precedence over the DMS settings; each of its keys switches an
        ' option or mode on when it reads 1.
        If RARuntime.Instance.RAFileExist(sIniDatein) Then
            MsgBox("Die alte Direkt-Speicher-Option funktioniert immer noch so, wie initial erlernt." & Chr(13) &
                   "Wenn ein Bug in der neuen programmierten Alternative(n) längerfristig unentdeckt bleibt," & Chr(13) &
                   "ist die Löschung dieses Passus die leichteste Übung in der Geschichte von SelvoLio. (Danke.)")

            ' Under ELOstattEAkte the mode is assigned outright. The print/text branch below then
            ' adds print file and text (print file only with bKeinText) without consulting the
            ' file.
            If Helper.ELOstattEAkte Then
                If RARuntime.Instance.RAGetProfileInteger("Main", "EAkte", 1, sIniDatein) = 1 Then
                    Me.MoeglicheSpeicheroptionen = SaveOptions.EAkte
                End If
                Me.mAktiveModi = AktiveModi.ELOstattEAkte
            Else
                If RARuntime.Instance.RAGetProfileInteger("Main", "EAkte", 1, sIniDatein) = 1 Then Me.MoeglicheSpeicheroptionen = SaveOptions.EAkte
            End If
            If Not bNurEAkteSpeichern Then
                If (Me.mAktiveModi = AktiveModi.ELOstattEAkte) Then
                    If bKeinText Then
                        Me.MoeglicheSpeicheroptionen = Me.MoeglicheSpeicheroptionen Or SaveOptions.Druckdatei
                    Else
                        Me.MoeglicheSpeicheroptionen = Me.MoeglicheSpeicheroptionen Or SaveOptions.Druckdatei Or SaveOptions.Text
                    End If
                Else
                    If RARuntime.Instance.RAGetProfileInteger("Main", "DD", 1, sIniDatein) = 1 Then Me.MoeglicheSpeicheroptionen = Me.MoeglicheSpeicheroptionen Or SaveOptions.Druckdatei
                    If Not bKeinText AndAlso RARuntime.Instance.RAGetProfileInteger("Main", "Text", 1, sIniDatein) = 1 Then Me.MoeglicheSpeicheroptionen = Me.MoeglicheSpeicheroptionen Or SaveOptions.Text
                End If
            End If
            ' Plain assignment works here because no other mode has been set on this path yet;
            ' ELOzusaetzlich also needs E-Akte to be possible.
            If Me.mAktiveModi <> AktiveModi.ELOstattEAkte Then
                If Helper.ELOzusaetzlich And Me.OptionMoeglich(SaveOptions.EAkte) Then Me.mAktiveModi = AktiveModi.ELOzusaetzlich
            End If

            If Not Me.ModusAktiv(AktiveModi.ELOstattEAkte) Then
                '' Unter ELOstattEAkte gibt's keine Auswahl, auch kein Dokumentenkennsystem (DK)

                If RARuntime.Instance.RAGetProfileInteger("Zusatz", "Sub", 1, sIniDatein) = 1 Then Me.mAktiveModi = Me.mAktiveModi Or AktiveModi.Unterordner
                If RARuntime.Instance.RAGetProfileInteger("Zusatz", "SW", 1, sIniDatein) = 1 Then Me.mAktiveModi = Me.mAktiveModi Or AktiveModi.Schlagwort
                If RARuntime.Instance.RAGetProfileInteger("Zusatz", "Rub", 1, sIniDatein) = 1 Then Me.mAktiveModi = Me.mAktiveModi Or AktiveModi.Rubrik
                ' Postkorb and WebAkteKlassisch depend on the E-Akte option, so the option bits
                ' must already be final at this point.
                If Me.OptionMoeglich(SaveOptions.EAkte) Then
                    Me.mAktiveModi = Me.mAktiveModi Or AktiveModi.Postkorb
                    If RARuntime.Instance.RAGetProfileInteger("Zusatz", "Web", 1, sIniDatein) = 1 Then Me.mAktiveModi = Me.mAktiveModi Or AktiveModi.WebAkteKlassisch
                End If
            End If
            ' The DK key is read outside the ELOstattEAkte condition, so it is evaluated on both
            ' branches.
            If RARuntime.Instance.RAGetProfileInteger("Zusatz", "DK", 1, sIniDatein) = 1 Then Me.mAktiveModi = Me.mAktiveModi Or AktiveModi.Dokumentenkennsystem
        Else
            ' Order required: BestimmeAktiveModi reads the E-Akte option and the ELOstattEAkte
            ' mode set by InitMoeglicheSpeichervarianten.
            Me.InitMoeglicheSpeichervarianten(bNurEAkteSpeichern, bKeinText)
            Me.BestimmeAktiveModi(bNurEAkteSpeichern, bWebAkteMoeglich)
        End If

        ' Computed after both paths, so the caption follows the final option set.
        If Not OptionMoeglich(SaveOptions.Druckdatei) Then
            msCFormCaption = clsMenueHelper.GetCaption("SP")
        Else
            msCFormCaption = Nothing
        End If
    End Sub

    Private Sub InitMoeglicheSpeichervarianten(bNurEAkte As Boolean, bKeinText As Boolean)
        ' DMS mode bits of the runtime; each save option below requires its matching bit.
        Dim iSaveOptions As galvolin.bu.dms.DMSModes = RARuntime.Instance.RAGetActiveDMSModes()

        If Helper.ELOstattEAkte() Then
            ' eigene E-Akte-Web-Möglichkeit unterdrücken und Schalter wie bei
            ' Pool-E-Akte bereitstellen  
            Me.MoeglicheSpeicheroptionen = SaveOptions.EAkte
            Me.mAktiveModi = AktiveModi.ELOstattEAkte
        Else
            ' E-Akte is offered only when the data pool has an E-Akte and the DMSEakte bit is set;
            ' if either fails, the options stay none.
            If Not (Helper.KeineEAkteImDatenpool(False) OrElse ((iSaveOptions And galvolin.bu.dms.DMSModes.DMSEakte) <> galvolin.bu.dms.DMSModes.DMSEakte)) Then Me.MoeglicheSpeicheroptionen = SaveOptions.EAkte
        End If

        ' bNurEAkte limits the offer to E-Akte, so neither print file nor text is added.
        If Not bNurEAkte Then
            If Me.mAktiveModi = AktiveModi.ELOstattEAkte Then
                ' E-AKte stattdessen auf www.elo-online.net. Papierdruckdatei ist als Code gesetzt, darf nicht geändert werden.
                Me.MoeglicheSpeicheroptionen = Me.MoeglicheSpeicheroptionen Or SaveOptions.Druckdatei Or SaveOptions.Text
            Else
                ' Print file needs the DMSPapierformat bit and no Helper setting forbidding print
                ' file storage.
                If Not Helper.KeinDruckdateispeichern AndAlso ((iSaveOptions And galvolin.bu.dms.DMSModes.DMSPapierformat) = galvolin.bu.dms.DMSModes.DMSPapierformat) Then Me.MoeglicheSpeicheroptionen = Me.MoeglicheSpeicheroptionen Or SaveOptions.Druckdatei
                ' Text needs the DMSTextformat bit, must not be excluded by bKeinText, and is
                ' refused to a secondary user without write right.
                If Not bKeinText AndAlso Not Helper.IsNebenbenutzerOhneSchreibrecht AndAlso ((iSaveOptions And galvolin.bu.dms.DMSModes.DMSTextformat) = galvolin.bu.dms.DMSModes.DMSTextformat) Then Me.MoeglicheSpeicheroptionen = Me.MoeglicheSpeicheroptionen Or SaveOptions.Text
            End If
        End If

    End Sub

    Private Sub BestimmeAktiveModi(bNurEAkte As Boolean, bWebAkteMoeglich As Boolean)
        ' Runs after InitMoeglicheSpeichervarianten, so mAktiveModi is either ELOstattEAkte or
        ' still none here, which makes the plain assignment safe from overwriting other modes.
        If Me.mAktiveModi <> AktiveModi.ELOstattEAkte Then
            If Helper.ELOzusaetzlich() And Me.OptionMoeglich(SaveOptions.EAkte) Then Me.mAktiveModi = AktiveModi.ELOzusaetzlich
        End If

        If Not Me.ModusAktiv(AktiveModi.ELOstattEAkte) Then
            '' Unter ELOstattEAkte gibt's keine Auswahl, auch kein Dokumentenkennsystem (DK)

            If galvolin.bu.dms.DMSSettings.UseDMSSubDirs Then Me.mAktiveModi = Me.mAktiveModi Or AktiveModi.Unterordner
            If galvolin.bu.dms.DMSSettings.UseDMSSchlagwort Then Me.mAktiveModi = Me.mAktiveModi Or AktiveModi.Schlagwort
            If galvolin.bu.dms.DMSSettings.UseDMSRubrik Then Me.mAktiveModi = Me.mAktiveModi Or AktiveModi.Rubrik
            ' WebAkteKlassisch additionally needs the caller's bWebAkteMoeglich, where the INI
            ' path reads the Web key instead.
            If Me.OptionMoeglich(SaveOptions.EAkte) Then
                Me.mAktiveModi = Me.mAktiveModi Or AktiveModi.Postkorb
                If bWebAkteMoeglich Then Me.mAktiveModi = Me.mAktiveModi Or AktiveModi.WebAkteKlassisch
            End If
        End If
        ' As on the INI path, the DK mode is checked outside the ELOstattEAkte condition.
        If Helper.IsDokumentenkennsystemAktiv() Then Me.mAktiveModi = Me.mAktiveModi Or AktiveModi.Dokumentenkennsystem
    End Sub

    ''' <summary>
    ''' Hides the four DK controls and clears their values when the DK mode is off, and returns True
    ''' only when it is on, so the caller decides about showing them. Any exception is reported in a
    ''' message box and yields False.
    ''' </summary>
    Public Function InitControlsDK(ByRef DK_Label As Label, ByRef DK_VonAn As galvolin.bu.dms.ui.ctrlDKSVonAn, ByRef DK_LabelWeg As Label, ByRef DK_Weg As galvolin.bu.dms.ui.cmbDKSWeg) As Boolean
        Dim ergebnis As Boolean = False
        Try
            If Not Me.ModusAktiv(AktiveModi.Dokumentenkennsystem) Then
                DK_Label.Visible = False
                DK_VonAn.TheAbsenderEmpfaengerV2 = Nothing
                DK_VonAn.TheDKSKeyEx = String.Empty
                DK_VonAn.Visible = False
                DK_Weg.TheDKSWeg = Nothing
                DK_Weg.Visible = False
                DK_LabelWeg.Visible = False
            Else
                ergebnis = True
            End If
        Catch ex As Exception
            MsgBox(ex.Message, , "InitControlsDK")
        End Try

        Return ergebnis
    End Function

End Class
End Namespace
