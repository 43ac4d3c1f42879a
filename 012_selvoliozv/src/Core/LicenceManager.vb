' Reads the workstation's licence state once, when the shared instance is built, through the
' runtime object, and caches the results as module flags and a limit on Forderungskonten. Most
' licence checks branch on whether RAlLizenz2001 is positive: if so, they ask
' RAb_ModulIstLizenziert for a module number, otherwise they fall back to a fixed answer. The
' Forderungskonten counter lives in data record 524, whose first six characters hold the count
' between brackets. Get, Inc and Dec all point the pool path at the data path while they use that
' record, and restore it afterwards.
Imports Selvolio.ZV.Definitions
Imports galvolin.common
Imports galvolin.common.contracts
Imports galvolin.common.ramain

Namespace Core
''' <summary>Verwaltung der Lizenzen</summary>
Public Class LicenceManager
    ''' <summary>
    ''' Limit used only when RADat(23) contains "Ra-Demonstration"; otherwise the limit is
    ''' Int32.MaxValue.
    ''' </summary>
    Private Const MaxDemoForderungskonten As Int32 = 100

    ''' <summary>
    ''' Created during type initialisation; the explicit shared constructor means the .NET runtime
    ''' does this on first use of a shared member, not earlier.
    ''' </summary>
    Private Shared ReadOnly _Instance As New LicenceManager
    ''' <summary>
    ''' Set once by Init; IncDecAnzahlForderungskonten compares counts against it, so it must be set
    ''' before that method runs.
    ''' </summary>
    Private _MaxForderungskonten As Int32 = 0
    Private _FibuLizenziert As Boolean = False
    Private _OpListeLizenziert As Boolean = False
    Private _ZahlungsverkehrLizenziert As Boolean = False
    Private _EdaErweitertLizenziert As Boolean = False
    Private _AktenkontoLizenziert As Boolean = False
    Private _AktenkontoBuchungErlaubt As Boolean = False
    Private _BilanzbuchhaltungAktiv As Boolean = False
    Private _IstNurIntegrierteBuchungErlaubt As Boolean = False
    Private _Lizenz_in_Abwicklung As Boolean = False
    Private _Lizenz_gekündigt As Boolean = False

    Private ReadOnly _logger As log4net.ILog
    Private ReadOnly _raMain As RARuntime

#Region "Constructors"
    Shared Sub New()
    End Sub

    Private Sub New()
        _raMain = galvolin.common.ramain.RARuntime.Instance
        _logger = LibFactory.GetLogger
        ' Init needs _raMain, so the runtime must be assigned before this call.
        Init()
    End Sub
#End Region

    Public Shared ReadOnly Property Instance() As LicenceManager
        Get
            Return _Instance
        End Get
    End Property

    ''' <summary>
    ''' Order matters: the user INI and module start come before any licence query.
    ''' _BilanzbuchhaltungAktiv is computed before the three checks that take it as an argument.
    ''' </summary>
    Private Sub Init()
        _raMain.RAReadPlatz_Benutzerini()
        _raMain.RAbStartModul(0, 0)
        ' Set before RAFibu_Zwei_aktiv is queried below.
        _raMain.RAbFibu_Zwei_ohne_Meldung = 1
        Dim nStatus As Int32 = _raMain.RALizenz.lStatus
        ' Bit 0 of the status gives the gekündigt flag and bit 1 the Abwicklung flag; both can be
        ' set at once.
        _Lizenz_gekündigt = _raMain.RAIsBitSet(0, nStatus)
        _Lizenz_in_Abwicklung = _raMain.RAIsBitSet(1, nStatus)
        _FibuLizenziert = IsFibuLizenziert()
        _BilanzbuchhaltungAktiv = _raMain.RAFibu_Zwei_aktiv(False)
        _AktenkontoLizenziert = IsAktenkontoLizenziert(_BilanzbuchhaltungAktiv)
        _AktenkontoBuchungErlaubt = IsAktenkontoBuchungErlaubt(_BilanzbuchhaltungAktiv)
        _EdaErweitertLizenziert = IsEdaErweitertLizenziert()
        _IstNurIntegrierteBuchungErlaubt = GetNurIntegrierteBuchungErlaubt()
        _MaxForderungskonten = GetMaxForderungskonten()
        _OpListeLizenziert = IsOpListeLizenziert(_BilanzbuchhaltungAktiv)
        _ZahlungsverkehrLizenziert = IsZahlungsverkehrLizenziert()
    End Sub

    Public ReadOnly Property Lizenz_gekündigt As Boolean
        Get
            Return _Lizenz_gekündigt
        End Get
    End Property

    Public ReadOnly Property Lizenz_in_Abwicklung As Boolean
        Get
            Return _Lizenz_in_Abwicklung
        End Get
    End Property

    ''' <summary>
    ''' Starts at True, so without a positive RAlLizenz2001 it is licensed. With one, it is always
    ''' licensed while Bilanzbuchhaltung is active, and otherwise depends on module 40.
    ''' </summary>
    Private Function IsAktenkontoLizenziert(bilanzbuchhaltungAktiv As Boolean) As Boolean
        Dim result As Boolean = True

        If _raMain.RAlLizenz2001 > 0 Then
            If bilanzbuchhaltungAktiv Then
                result = True

            Else
                result = _raMain.RAb_ModulIstLizenziert(40)
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Returns the negation of NichtIntegrierteBuchungErlaubt: True when the INI value is False,
    ''' and False otherwise, since the local variable is never changed.
    ''' </summary>
    Private Function GetNurIntegrierteBuchungErlaubt() As Boolean
        Dim result As Boolean
        Dim istNichtIntegrierteBuchungErlaubt As Boolean = False

        If NichtIntegrierteBuchungErlaubt() = False Then
            result = True

        Else
            result = istNichtIntegrierteBuchungErlaubt
        End If

        Return result
    End Function

    ''' <summary>
    ''' Not cached: each call reads JOURNALBUCHEN from the section named after the current user
    ''' number in RAAKBUCH.INI, with False as the default.
    ''' </summary>
    Public Function NichtIntegrierteBuchungErlaubt() As Boolean
        Return _raMain.RAGetProfileBoolean(_raMain.RABenutzer.lNummer.ToString, "JOURNALBUCHEN", False, "RAAKBUCH.INI")
    End Function

    ''' <summary>
    ''' Three gates in order: the Aktenkonto licence (recomputed, not taken from the cached field),
    ''' right 1024, then bit 0 of the rights value from the module INI. For example, a value of 3
    ''' gives 3 And 1 = 1, so True; a value of 2 gives False.
    ''' </summary>
    Private Function IsAktenkontoBuchungErlaubt(bilanzbuchhaltungAktiv As Boolean) As Boolean
        Dim result As Boolean

        If IsAktenkontoLizenziert(bilanzbuchhaltungAktiv) = False Then
            result = False

        ElseIf _raMain.RAIsRecht(CType(1024, Rechtvariable)) = False Then
            result = False

        Else
            Dim Sperre As Int32 =
                _raMain.RAReadRechteModulIni(1024,
                                             _raMain.RAPlatz.sPoolPath,
                                             _raMain.RABenutzer.lNummer)

            result = ((Sperre And 1) = 1)
        End If

        Return result
    End Function

    ''' <summary>
    ''' Without a positive RAlLizenz2001, the licence depends on whether RADat(106) contains a "D"
    ''' anywhere.
    ''' </summary>
    Private Function IsEdaErweitertLizenziert() As Boolean
        Dim result As Boolean

        If _raMain.RAlLizenz2001 > 0 Then
            result = _raMain.RAb_ModulIstLizenziert(61)

        Else
            result = InStr(_raMain.RADat(106), "D") > 0
        End If

        Return result
    End Function

    ''' <summary>
    ''' Either of modules 41 or 42 is enough; without a positive RAlLizenz2001, the Fibu is treated
    ''' as licensed.
    ''' </summary>
    Private Function IsFibuLizenziert() As Boolean
        Dim result As Boolean

        If _raMain.RAlLizenz2001 > 0 Then
            result = _raMain.RAb_ModulIstLizenziert(41) OrElse _raMain.RAb_ModulIstLizenziert(42)

        Else
            result = True
        End If

        Return result
    End Function

    ''' <summary>
    ''' Same pattern as the Aktenkonto check, but using module 6, and True in the fallback branch.
    ''' </summary>
    Private Function IsOpListeLizenziert(bilanzbuchhaltungAktiv As Boolean) As Boolean
        Dim result As Boolean

        If _raMain.RAlLizenz2001 > 0 Then
            If bilanzbuchhaltungAktiv Then
                result = True

            Else
                result = _raMain.RAb_ModulIstLizenziert(6)
            End If

        Else
            result = True
        End If

        Return result
    End Function

    Private Function IsZahlungsverkehrLizenziert() As Boolean
        Dim result As Boolean

        If _raMain.RAlLizenz2001 > 0 Then
            result = _raMain.RAb_ModulIstLizenziert(15)

        Else
            result = True
        End If

        Return result
    End Function

    Public Function CheckRight(ByVal func As ZvFunction) As Boolean
        galvolin.common.ramain.RARuntime.Instance.GetLizenz2()
        Return True
    End Function

    ''' <summary>
    ''' Case 1 uses the singular noun and Case 2 To 10 the plural with the count. Every other value,
    ''' including 0 and negatives, gives the "no more accounts" text. For example, with a limit of
    ''' 100 and 95 accounts, the value 5 gives the plural message.
    ''' </summary>
    Private Function GetMaxForderungskontenWarnungsText(ByVal anzahlVerbleibendeForderungskonten As Int32) As String
        Dim result As String = String.Empty

        Select Case anzahlVerbleibendeForderungskonten
            Case 1
                result = _
                    String.Format("ACHTUNG:" & vbCr & "Mit dieser Demonstrationsversion können Sie nur noch {0} {1} anlegen. Um mehr als {2} Forderungskonten anlegen zu können, setzen Sie sich bitte dringend mit Ihrem SELVOLIO Partner in Verbindung, der Ihnen diese Version übergeben hat." & vbCr & vbCr & "Ohne Lizenzierung kann SELVOLIO nur noch eingeschränkt eingesetzt werden!", 1, "Forderungskonto", _MaxForderungskonten)

            Case 2 To 10
                result = _
                    String.Format("ACHTUNG:" & vbCr & "Mit dieser Demonstrationsversion können Sie nur noch {0} {1} anlegen. Um mehr als {2} Forderungskonten anlegen zu können, setzen Sie sich bitte dringend mit Ihrem SELVOLIO Partner in Verbindung, der Ihnen diese Version übergeben hat." & vbCr & vbCr & "Ohne Lizenzierung kann SELVOLIO nur noch eingeschränkt eingesetzt werden!", anzahlVerbleibendeForderungskonten, "Forderungskonten", _MaxForderungskonten)

            Case Else
                result = _
                    "ACHTUNG:" & vbCr _
                    & "Mit dieser Demonstrationsversion können jetzt keine Forderungskonten mehr angelegt werden. Bitte wenden Sie sich so schnell wie möglich an Ihren SELVOLIO Partner, der Ihnen diese Version übergeben hat." & vbCr _
                    & vbCr _
                    & "Ohne Lizenzierung kann SELVOLIO nur noch eingeschränkt eingesetzt werden!"
        End Select

        Return result
    End Function

    Private Function GetMaxForderungskonten() As Int32
        Dim result As Int32 = Int32.MaxValue

        ' Reads through RARuntime.Instance directly rather than _raMain; the limit is fixed for
        ' the life of the instance.
        If InStr(RARuntime.Instance.RADat(23), "Ra-Demonstration") > 0 Then
            result = MaxDemoForderungskonten
        End If

        Return result
    End Function

    ''' <summary>
    ''' Returns 0 when the read fails or the record lacks the "[" at position 1 and "]" at position
    ''' 6. Negative parsed values are clamped to 0. It never writes the record.
    ''' </summary>
    Public Function GetAnzahlForderungskonten() As Int32
        Dim result As Int32 = 0
        Dim PoolPath As String = _raMain.RAPlatz.sPoolPath

        Try
            ' The pool path is redirected only for the record access; Finally restores the saved
            ' value even if the read throws.
            _raMain.RAPlatz.sPoolPath = _raMain.RAPlatz.sDatPath
            Dim DatBuffer As String = String.Empty
            If _raMain.RADatDollarEx(524, DatBuffer) = 0 _
                    AndAlso Trim(DatBuffer).Length >= 6 _
                    AndAlso Mid(DatBuffer, 1, 1) = "[" And Mid(DatBuffer, 6, 1) = "]" Then
                result = _raMain.RAMakeLongFromString(Mid(DatBuffer, 2, 4))
                result = Math.Max(0, result)
            End If

        Finally
            _raMain.RAPlatz.sPoolPath = PoolPath
        End Try

        Return result
    End Function

    Public Function IncAnzahlForderungskonten(ByRef errorText As String) As Boolean
        Return IncDecAnzahlForderungskonten(True, errorText)
    End Function

    Public Function DecAnzahlForderungskonten(ByRef errorText As String) As Boolean
        Return IncDecAnzahlForderungskonten(False, errorText)
    End Function

    ''' <summary>
    ''' Reads the counter, adjusts it by ±1, clamps at 0, and writes it back only if it stays within
    ''' _MaxForderungskonten. If the read returns nonzero, nothing is written and the result is
    ''' still True. errorText can be non-empty even when the result is True, because it then carries
    ''' the warning about remaining accounts.
    ''' </summary>
    Private Function IncDecAnzahlForderungskonten(inc As Boolean, ByRef errorText As String) As Boolean
        errorText = String.Empty
        Dim result As Boolean
        Dim isError As Boolean = False

        ' Property changes are suppressed during the update. Finally sets them to AllChanges, not
        ' to whatever value they had before.
        _raMain.RAChangeProperties = RAChangeProperties.NotChange
        Dim PoolPath As String = _raMain.RAPlatz.sPoolPath

        Try
            _raMain.RAPlatz.sPoolPath = _raMain.RAPlatz.sDatPath
            Dim DatBuffer As String = String.Empty

            If _raMain.RADatDollarEx(524, DatBuffer) = 0 Then
                If Trim(DatBuffer).Length < 6 Then
                    isError = True

                ElseIf Mid(DatBuffer, 1, 1) <> "[" Or Mid(DatBuffer, 6, 1) <> "]" Then
                    isError = True
                End If

                If isError Then
                    ' A malformed record is rebuilt as a 20-character template: brackets at
                    ' positions 1 and 6, with null characters elsewhere.
                    DatBuffer = "[" & New String(vbNullChar, 4) & "]" & New String(vbNullChar, 14)
                End If

                Dim count As Int32 = _raMain.RAMakeLongFromString(Mid(DatBuffer, 2, 4))
                count += If(inc, 1, -1)

                If count < 0 Then
                    count = 0
                End If

                ' Example with the demo limit of 100: incrementing from 100 gives 101, which
                ' exceeds the limit. The record is left unchanged, the "no more" text is set, and
                ' the jump to Ende runs the Finally block and returns False.
                If count > _MaxForderungskonten Then
                    errorText = GetMaxForderungskontenWarnungsText(0)
                    result = False
                    GoTo Ende
                End If

                ' The Mid statement overwrites in place and never changes the buffer's length, so
                ' the rest of the record is preserved.
                Mid(DatBuffer, 1, 6) = "[" & _raMain.RAMakeStringFromLong(count) & "]"
                _raMain.RAWriteDatDollar(524, DatBuffer)
                ' Example: with a limit of 100 and a count of 100, this is 0, which gives the "no
                ' more" warning even though the write succeeded. Without the demo limit, this
                ' value is huge, so no warning is set.
                Dim verbleibendeForderungskonten As Int32 = _MaxForderungskonten - count

                If verbleibendeForderungskonten <= 10 Then
                    errorText = GetMaxForderungskontenWarnungsText(verbleibendeForderungskonten)
                End If
            End If

        Finally
            _raMain.RAPlatz.sPoolPath = PoolPath
            _raMain.RAChangeProperties = RAChangeProperties.AllChanges
        End Try

        ' Reached after the Finally block unless the limit jump was taken, so every path except
        ' that one returns True.
        result = True

Ende:
        Return result
    End Function

    ''' <summary>
    ''' Not cached: every access rereads the rights value for 512 and tests bit 0.
    ''' </summary>
    Public ReadOnly Property RechtOnlineAnfragen() As Boolean
        Get
            Dim result As Boolean

            result =
                (_raMain.RAReadRechteModulIni2(CType(512, RARechteII),
                                               _raMain.RAPlatz.sPoolPath,
                                               _raMain.RABenutzer.lNummer) _
                         And 1) = 1

            Return result
        End Get
    End Property
    Public ReadOnly Property AktenkontoLizenziert() As Boolean
        Get
            Return _AktenkontoLizenziert
        End Get
    End Property

    Public ReadOnly Property AktenkontoBuchungErlaubt() As Boolean
        Get
            Return _AktenkontoBuchungErlaubt
        End Get
    End Property

    ''' <summary>
    ''' Requires both the cached booking permission and the cached OP-Liste licence.
    ''' </summary>
    Public ReadOnly Property OplistenBuchungErlaubt() As Boolean
        Get
            Return _AktenkontoBuchungErlaubt AndAlso _OpListeLizenziert
        End Get
    End Property

    Public ReadOnly Property BilanzbuchhaltungAktiv() As Boolean
        Get
            Return _BilanzbuchhaltungAktiv
        End Get
    End Property

    Public ReadOnly Property EdaErweitertLizenziert() As Boolean
        Get
            Return _EdaErweitertLizenziert
        End Get
    End Property

    Public ReadOnly Property FibuLizenziert() As Boolean
        Get
            Return _FibuLizenziert
        End Get
    End Property

    Public ReadOnly Property IstNurIntegrierteBuchungErlaubt() As Boolean
        Get
            Return _IstNurIntegrierteBuchungErlaubt
        End Get
    End Property

    Public ReadOnly Property MaxForderungskonten() As Int32
        Get
            Return _MaxForderungskonten
        End Get
    End Property

    Public ReadOnly Property OpListeLizenziert() As Boolean
        Get
            Return _OpListeLizenziert
        End Get
    End Property

    Public ReadOnly Property ZahlungsverkehrLizenziert() As Boolean
        Get
            Return _ZahlungsverkehrLizenziert
        End Get
    End Property

    ''' <summary>
    ''' The record 199 value is passed to RAErzeuge_KdNr. On success, the licensee, workstation
    ''' count and Forderungskonten count filled in by that call build the LicenceInfo. On failure it
    ''' returns Nothing, which callers must handle.
    ''' </summary>
    Public Function GetLizenzInfo() As LicenceInfo
        Dim result As LicenceInfo
        Dim canrID As String = _raMain.RADatDollar(199)
        Dim kdnr As String = String.Empty
        Dim forderungskonten As Int32 = 0
        Dim Arbeitsplaetze As Int32 = 0
        Dim lizenznehmer As String = String.Empty

        If _raMain.RAErzeuge_KdNr(canrID, kdnr, lizenznehmer, Arbeitsplaetze, forderungskonten) Then
            result = New LicenceInfo(lizenznehmer, Arbeitsplaetze, forderungskonten)

        Else
            result = Nothing
        End If

        Return result
    End Function
End Class
End Namespace
