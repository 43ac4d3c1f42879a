' Reads and writes the per-user defaults for the transmittal letter setup in an INI file, choosing
' the INI key names by mode. Each Key function maps a Mode to a key name.
' CreateUebersendungsanschreibenSetup and SaveUebersendungsanschreibenSetupToIni use the same
' functions, so a value saved for one mode is read back for that same mode. The INI path is
' resolved lazily, so the runtime's pool path and current user are read only when the first
' profile call happens. Three setup values are never stored in the INI: the output type, the OP
' flag and the transfer-slip flag.
Imports Selvolio.ZV.Settings
Imports galvolin.common.ramain

Namespace Uebersendungsanschreiben
    Public Class SetupProvider

        ''' <summary>
        ''' This section holds the three boolean flags, while the greeting and the text block are
        ''' stored in their own sections below.
        ''' </summary>
        Private Const _sectionDefaults As String = "Maßnahmen"
        Private Const _sectionGrussformel As String = "Grussformel_UESA"
        Private Const _sectionTextbaustein As String = "Textbaustein_UESA"


        ''' <summary>
        ''' These are the key names for each mode. Where Bescheide and Massnahmen use the same name,
        ''' as for GiroCode and the greeting key ZVMassnahmen, both modes read and write one shared
        ''' INI entry, so changing it in one mode also changes it in the other.
        ''' </summary>
        Private Const _keyRechnungAnMandantBescheide  As String = "MBUESAmitKoNo"
        Private Const _keyBuchungInOpListeBescheide   As String = "BuchungInOpListe"
        Private Const _keyGiroCodeBescheide           As String = "GiroCode"

        Private Const _keyTextbausteinBescheide       As String = "MB_VB"
        Private Const _keyGrussformelBescheide        As String = "ZVMassnahmen"

        Private Const _keyRechnungAnMandantMassnahmen       As String = "ÜSmitKoNo"
        Private Const _keyBuchungInOpListeMassnahmen        As String = "OPListbuchen"
        Private Const _keyGiroCodeMassnahmen                As String = "GiroCode"

        Private Const _keyTextbausteinMassnahmen            As String = "ZVMassnahmen"
        Private Const _keyGrussformelMassnahmen             As String = "ZVMassnahmen"

        Private Const _keyDefaultRechnungAnMandant        As String = "MBUESAmitKoNo"
        Private Const _keyDefaultGiroCode                 As String = "GiroCode"
        Private Const _keyDefaultBuchungInOpListe         As String = "BuchungInOpListe"

        Private Const _keyDefaultGrussformel         As String = "ZVMassnahmen"
        Private Const _keyDefaultTextbaustein        As String = "MB_VB"

        ''' <summary>
        ''' This supplies the transfer-slip choice when a setup is created, and this class never
        ''' writes it back.
        ''' </summary>
        Private ReadOnly _zvSettings As ZvSettings
        Private ReadOnly _razvIni As Lazy(Of String)


        Public Enum Mode
            None
            Bescheide
            Massnahmen
        End Enum

        ''' <summary>
        ''' Mode.Massnahmen selects the Massnahmen key, while Bescheide and None both fall through
        ''' to Case Else and get the Bescheide key. The four key functions below follow the same
        ''' pattern.
        ''' </summary>
        Private Function KeyRechnungAnMandant(mode As Mode) As String
            Select Case mode
                Case Mode.Massnahmen
                    Return _keyRechnungAnMandantMassnahmen
                Case Else
                    Return _keyRechnungAnMandantBescheide
            End Select
        End Function

        Private Function KeyBuchungInOpListe(mode As Mode) As String
            Select Case mode
                Case Mode.Massnahmen
                    Return _keyBuchungInOpListeMassnahmen
                Case Else
                    Return _keyBuchungInOpListeBescheide
            End Select
        End Function

        Private Function KeyGiroCode(mode As Mode) As String
            Select Case mode
                Case Mode.Massnahmen
                    Return _keyGiroCodeMassnahmen
                Case Else
                    Return _keyGiroCodeBescheide
            End Select
        End Function

        Private Function KeyTextbaustein(mode As Mode) As String
            Select Case mode
                Case Mode.Massnahmen
                    Return _keyTextbausteinMassnahmen
                Case Else
                    Return _keyTextbausteinBescheide
            End Select
        End Function

        Private Function KeyGrussformel(mode As Mode) As String
            Select Case mode
                Case Mode.Massnahmen
                    Return _keyGrussformelMassnahmen
                Case Else
                    Return _keyGrussformelBescheide
            End Select
        End Function

        Private ReadOnly Property RaZvIni As String
            Get
                Return Me._razvIni.Value
            End Get
        End Property

        Public Sub New(zvSettings As ZvSettings)
            ' The path is built from the pool path, then benutzer, then the numeric user number,
            ' then razv.ini, so user 12 gives sPoolPath\benutzer\12\razv.ini. Lazy builds it once
            ' on first use and keeps it for the lifetime of this instance.
            Me._razvIni = New Lazy(Of String)(Function() IO.Path.Combine(RARuntime.Instance.RAPlatz.sPoolPath, "benutzer", RARuntime.Instance.RABenutzer.lNummer.ToString, "razv.ini"))
            Me._zvSettings = zvSettings
        End Sub

        ''' <summary>
        ''' This overload is kept for older callers and behaves exactly like the overload called
        ''' with Mode.Bescheide.
        ''' </summary>
        <Obsolete("Bitte Überladung mit Mode verwenden")>
        Public Function CreateUebersendungsanschreibenSetup() As UebersendungsanschreibenSetup
            Return Me.CreateUebersendungsanschreibenSetup(Mode.Bescheide)
        End Function

        ''' <summary>
        ''' A missing INI entry yields False for a flag and an empty string for the greeting or the
        ''' text block. Ausgabeart is always Direktdruck and OpKennzeichen is always empty, whatever
        ''' was saved. DruckeUeberweisungstraeger is True only if the ZV settings list
        ''' EinzahlungAufBankkasse among the transfer-slip items.
        ''' </summary>
        Public Function CreateUebersendungsanschreibenSetup(mode As Mode) As UebersendungsanschreibenSetup
            Return New UebersendungsanschreibenSetup() With {
                .Ausgabeart = EVersand.EVersandUtils.AusgabeartEnum.Direktdruck,
                .RechnungAnMandant = RARuntime.Instance.RAGetProfileBoolean(_sectionDefaults, Me.KeyRechnungAnMandant(mode), False, Me.RaZvIni),
                .BuchenInOpListe = RARuntime.Instance.RAGetProfileBoolean(_sectionDefaults, Me.KeyBuchungInOpListe(mode), False, Me.RaZvIni),
                .MitGiroCode = RARuntime.Instance.RAGetProfileBoolean(_sectionDefaults, Me.KeyGiroCode(mode), False, Me.RaZvIni),
                .Grussformel = RARuntime.Instance.RAGetProfile(_sectionGrussformel, Me.KeyGrussformel(mode), "", Me.RaZvIni),
                .Textbaustein = RARuntime.Instance.RAGetProfile(_sectionTextbaustein, Me.KeyTextbaustein(mode), "", Me.RaZvIni),
                .OpKennzeichen = "",
                .DruckeUeberweisungstraeger = Me._zvSettings.Values.ZvUeberweisungstraeger.Contains(Core.UeberweisungstraegerPosten.EinzahlungAufBankkasse)
            }
        End Function


        <Obsolete("Bitte Überladung mit Mode verwenden")>
        Public Sub SaveUebersendungsanschreibenSetupToIni(setup As UebersendungsanschreibenSetup)
            SaveUebersendungsanschreibenSetupToIni(setup, Mode.Bescheide)
        End Sub

        ''' <summary>
        ''' This writes only the five INI-backed values, using the same sections and mode keys as
        ''' the create method, so a save followed by a create in the same mode restores them.
        ''' Ausgabeart, OpKennzeichen and DruckeUeberweisungstraeger are not persisted.
        ''' </summary>
        Public Sub SaveUebersendungsanschreibenSetupToIni(setup As UebersendungsanschreibenSetup, mode As Mode)
            RARuntime.Instance.RAPutProfileBoolean(_sectionDefaults, Me.KeyRechnungAnMandant(mode), setup.RechnungAnMandant, Me.RaZvIni)
            RARuntime.Instance.RAPutProfileBoolean(_sectionDefaults, Me.KeyBuchungInOpListe(mode), setup.BuchenInOpListe, Me.RaZvIni)
            RARuntime.Instance.RAPutProfileBoolean(_sectionDefaults, Me.KeyGiroCode(mode), setup.MitGiroCode, Me.RaZvIni)
            RARuntime.Instance.RAPutProfile(_sectionGrussformel, Me.KeyGrussformel(mode), setup.Grussformel, Me.RaZvIni)
            RARuntime.Instance.RAPutProfile(_sectionTextbaustein, Me.KeyTextbaustein(mode), setup.Textbaustein, Me.RaZvIni)
        End Sub

    End Class
End Namespace
