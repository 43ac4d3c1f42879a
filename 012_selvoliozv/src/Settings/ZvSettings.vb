' Loads the current user's ZV and dunning settings from their razv.ini and presents them to the
' configuration. LibFactory calls SettingsReader.Read, which fills a new values object by
' reflection, one property per INI key of the same name. It then hands that object to ZvSettings
' or MahnverfahrenSettings. ZvSettings builds its groups of Setting objects once, in its
' constructor. The Boolean values are copied into those Settings at that moment, so changing
' Values afterwards does not change them.
Imports galvolin.common.ramain
Imports Selvolio.Common.Settings
Imports selvolio.zv.Core

Namespace Settings
    ''' <summary>
    ''' The ZV settings of the current user: plain values (Values) and the settings that the
    ''' configuration reads as Setting objects. Read from section [ZvSettings] of the user's
    ''' razv.ini (pool\benutzer\nr\razv.ini); a missing key keeps its default.
    ''' </summary>
    Public Class ZvSettings
        ''' <summary>
        ''' The factory passes this name to SettingsReader.Read as the INI section.
        ''' </summary>
        Friend Const Section As String = "ZvSettings"

        Public ReadOnly Property Values As ZvSettingValues
        Public ReadOnly Property Allgemein As AllgemeinGroup
        Public ReadOnly Property Bescheide As BescheideGroup
        Public ReadOnly Property Foko As SettingsFoko

        ''' <summary>
        ''' All three groups are built from the same values object in the constructor. Values keeps
        ''' the object itself for callers that read plain values.
        ''' </summary>
        Public Sub New(values As ZvSettingValues)
            Me.Values = values
            Allgemein = New AllgemeinGroup(values)
            Bescheide = New BescheideGroup(values)
            Foko = New SettingsFoko(values)
        End Sub

        Public Class AllgemeinGroup
            Public ReadOnly Property Allgemein As AllgemeinSettings
            Friend Sub New(values As ZvSettingValues)
                ' Each label is the ZvSettingValues property name whose value the Setting holds.
                Allgemein = New AllgemeinSettings With {
                    .Rechtsabteilung = New ZvSetting(Of Boolean)("Rechtsabteilung", values.Rechtsabteilung),
                    .InkassoBuero = New ZvSetting(Of Boolean)("InkassoBuero", values.InkassoBuero),
                    .RegestriertesInkassounternehmen = New ZvSetting(Of Boolean)("RegestriertesInkassounternehmen", values.RegestriertesInkassounternehmen)}
            End Sub
        End Class

        Public Class AllgemeinSettings
            Public Property Rechtsabteilung As ISetting
            Public Property InkassoBuero As ISetting
            Public Property RegestriertesInkassounternehmen As ISetting
        End Class

        Public Class BescheideGroup
            Public ReadOnly Property Allgemein As BescheideAllgemein
            Friend Sub New(values As ZvSettingValues)
                ' The fee-reduction setting is nested as
                ' Bescheide.Allgemein.Anrechnung.GebuehrKuerzen.
                Allgemein = New BescheideAllgemein With {.Anrechnung = New AnrechnungSettings With {
                    .GebuehrKuerzen = New ZvSetting(Of Gebuehrenkuerzung)("GebuehrKuerzen", values.GebuehrKuerzen)}}
            End Sub
        End Class

        Public Class BescheideAllgemein
            Public Property Anrechnung As AnrechnungSettings
        End Class

        Public Class AnrechnungSettings
            Public Property GebuehrKuerzen As ISetting
        End Class

        ''' <summary>
        ''' The claim account's interest settings (read by 007's default interest).
        ''' </summary>
        Public Class SettingsFoko
            Public ReadOnly Property Zinsen As SettingsZinsen
            Friend Sub New(values As ZvSettingValues)
                ' The labels are the short names, while the values come from the properties that
                ' start with Foko (FokoZinsenBankenmethode and so on).
                Zinsen = New SettingsZinsen With {
                    .Bankenmethode = New ZvSetting(Of Boolean)("Bankenmethode", values.FokoZinsenBankenmethode),
                    .Februar30Tage = New ZvSetting(Of Boolean)("Februar30Tage", values.FokoZinsenFebruar30Tage),
                    .ZinstagZusaetzlich = New ZvSetting(Of Boolean)("ZinstagZusaetzlich", values.FokoZinstagZusaetzlich)}
            End Sub

            Public Class SettingsZinsen
                ''' <summary>
                ''' These are typed as Setting(Of Boolean) rather than ISetting, so readers get the
                ''' Boolean value directly. The ZvSetting(Of Boolean) created in the constructor
                ''' fits because it inherits Setting(Of Boolean).
                ''' </summary>
                Public Property Bankenmethode As Setting(Of Boolean)
                Public Property Februar30Tage As Setting(Of Boolean)
                Public Property ZinstagZusaetzlich As Setting(Of Boolean)
            End Class
        End Class
    End Class

    ''' <summary>
    ''' One value of the ZV settings as a Setting.
    ''' </summary>
    Public NotInheritable Class ZvSetting(Of T)
        Inherits Setting(Of T)
        Public Sub New(label As String, value As T)
            MyBase.New(label, value, "")
        End Sub
        Public Overrides Sub ApplyState(state As IState)
            ApplySettingState(state)
        End Sub
        Public Overrides Function GetState() As IState
            Return GetSettingState()
        End Function
    End Class

    Public Class Finanzkonto
        Public Property Nummer As Integer
    End Class

    ''' <summary>
    ''' These initializers are the defaults. Read keeps a default whenever its key is missing or
    ''' blank, for example 14 dunning days or "Korrentzins".
    ''' </summary>
    Public Class ZvSettingValues
        Public Property BevollmaechtigterAdressnummer As Integer
        Public Property BevollmaechtigterBezeichnung As String = ""
        Public Property FokoAusweisAktuelleBetraege As Boolean
        Public Property FokoAusweisGegenstandswerteZuRaGebuehren As Boolean
        Public Property FokoAusweisKumulierteBetraege As Boolean
        Public Property FokoAusweisSollstellungLaufenderForderungen As Boolean
        Public Property FokoAusweisTageszinsen As Boolean
        Public Property FokoAusweisUnverzinslicheKostenGesondert As Boolean
        Public Property FokoAusweisZahlungsverrechnungZeilenweise As Boolean
        Public Property FokoAusweisZinsberechnungVorGutschriften As Boolean
        Public Property FokoAusweisZinsberechnungZeilenweise As Boolean
        Public Property FokoProtokollieren As Boolean
        ''' <summary>
        ''' Without a key these stay Nothing. Read unwraps the Nullable, so a name or number in the
        ''' INI is parsed as the enum.
        ''' </summary>
        Public Property FokoRubrumDarstellungHf As Anordnung?
        Public Property FokoRubrumDarstellungZahlung As Zahlungsdarstellung?
        ''' <summary>
        ''' Read replaces this list with a new one only when the element type is an enum and the key
        ''' has a value. Otherwise the empty list stays.
        ''' </summary>
        Public Property FokoRubrumEintraege As IList(Of RubrumEintraege) = New List(Of RubrumEintraege)
        Public Property FokoZinsenBankenmethode As Boolean
        Public Property FokoZinsenFebruar30Tage As Boolean
        Public Property FokoZinsenKorrentname As String = "Korrentzins"
        Public Property FokoZinstagZusaetzlich As Boolean
        Public Property InkassoBuero As Boolean
        Public Property Rechtsabteilung As Boolean
        Public Property RegestriertesInkassounternehmen As Boolean
        Public Property GebuehrKuerzen As Gebuehrenkuerzung
        Public Property MahnschreibenMahnfristInTagen As Integer = 14
        Public Property PrintZvOptionsZvAktenGesondert As Boolean
        ''' <summary>
        ''' Read turns the key's number into a new Finanzkonto. Without a key this stays Nothing.
        ''' </summary>
        Public Property ZvFinanzkontoFuerAuslagen As Finanzkonto
        Public Property ZvUeberweisungstraeger As IList(Of UeberweisungstraegerPosten) = New List(Of UeberweisungstraegerPosten)
    End Class

    ''' <summary>
    ''' Reads the values of a settings class from a section of an INI file: Boolean, Integer,
    ''' String, enum (name or number), nullable enum and enum lists (names separated by commas).
    ''' </summary>
    Friend Module SettingsReader
        Friend Function UserIni() As String
            ' For user number 7 the path is <pool>\benutzer\7\razv.ini.
            Return System.IO.Path.Combine(RARuntime.Instance.RAPlatz.sPoolPath, "benutzer", RARuntime.Instance.RABenutzer.lNummer.ToString, "razv.ini")
        End Function

        Friend Function Read(Of T As New)(section As String) As T
            Dim values As New T
            Dim ini As String
            ' If the path cannot be built, the defaults are returned unread.
            Try
                ini = UserIni()
            Catch ex As Exception
                Return values
            End Try
            For Each p In GetType(T).GetProperties()
                ' Read-only properties cannot be filled, so they are skipped.
                If Not p.CanWrite Then Continue For
                Dim text = RARuntime.Instance.RAGetProfile(section, p.Name, "", ini)
                ' Blank values keep the default, so the INI cannot set a string to empty.
                If String.IsNullOrWhiteSpace(text) Then Continue For
                text = text.Trim()
                Dim pt = p.PropertyType
                Dim nt = Nullable.GetUnderlyingType(pt)
                ' Unwrapping first sends a nullable enum to the IsEnum branch instead of the
                ' generic-list branch.
                If nt IsNot Nothing Then pt = nt
                If pt Is GetType(Boolean) Then
                    ' Only "1" or "true" in any case gives True. "yes" or "0" gives False.
                    p.SetValue(values, text = "1" OrElse text.Equals("true", StringComparison.OrdinalIgnoreCase))
                ElseIf pt Is GetType(Integer) Then
                    ' Val reads the leading number with "." as the decimal point. "14 Tage" gives
                    ' 14 and "abc" gives 0. CInt rounds halves to even, so "2.5" gives 2. A number
                    ' beyond Integer range throws OverflowException, which Read does not catch.
                    p.SetValue(values, CInt(Val(text)))
                ElseIf pt Is GetType(String) Then
                    p.SetValue(values, text)
                ElseIf pt.IsEnum Then
                    ' The text can be a name in any case or a number. An unknown name throws, and
                    ' Read does not catch it.
                    p.SetValue(values, [Enum].Parse(pt, text, True))
                ElseIf pt Is GetType(Finanzkonto) Then
                    p.SetValue(values, New Finanzkonto With {.Nummer = CInt(Val(text))})
                ElseIf pt.IsGenericType AndAlso pt.GetGenericArguments()(0).IsEnum Then
                    Dim et = pt.GetGenericArguments()(0)
                    Dim list = DirectCast(Activator.CreateInstance(GetType(List(Of )).MakeGenericType(et)), IList)
                    ' "A, b ,,C" yields A, b and C, each parsed case-insensitively. Empty pieces
                    ' are dropped.
                    For Each part In text.Split(","c).Select(Function(s) s.Trim()).Where(Function(s) s <> "")
                        list.Add([Enum].Parse(et, part, True))
                    Next
                    ' The List(Of element) fits properties declared as IList(Of element).
                    p.SetValue(values, list)
                End If
            Next
            ' Properties of any other type, such as Wiedervorlagensachbearbeiter, keep their
            ' initial value.
            Return values
        End Function
    End Module
End Namespace

Namespace Settings.Mahnverfahren
    ''' <summary>
    ''' Settings of the dunning procedure (section [MahnverfahrenSettings] of the user's razv.ini).
    ''' </summary>
    Public Class MahnverfahrenSettings
        Friend Const Section As String = "MahnverfahrenSettings"
        Public ReadOnly Property Values As MahnverfahrenSettingValues
        Public Sub New(values As MahnverfahrenSettingValues)
            Me.Values = values
        End Sub
    End Class

    Public Class Wiedervorlagensachbearbeiter
        Public Property WiedervorlagenSachbearbeiter As String = ""
    End Class

    Public Class MahnverfahrenSettingValues
        Public Property ZinsrueckstandAusweisen As Berechnungszeitpunkt?
        Public Property WvAllgemeinSbWieAktenSb As Boolean = True
        Public Property WvAllgemeinSb As New Wiedervorlagensachbearbeiter
        ''' <summary>
        ''' Read skips WvAllgemeinSb because no branch handles its type. This writable String
        ''' property carries the INI key WvAllgemeinSachbearbeiter into the nested object instead.
        ''' </summary>
        Public Property WvAllgemeinSachbearbeiter As String
            Get
                Return WvAllgemeinSb.WiedervorlagenSachbearbeiter
            End Get
            Set(value As String)
                WvAllgemeinSb.WiedervorlagenSachbearbeiter = value
            End Set
        End Property
    End Class
End Namespace

Namespace Settings.Factory
    Public Module LibFactory
        Public Function GetZvSettings() As ZvSettings
            ' Each call reads the INI again and returns new objects. Nothing is cached.
            Return New ZvSettings(SettingsReader.Read(Of ZvSettingValues)(ZvSettings.Section))
        End Function

        Public Function GetMahnverfahrenSettings() As Mahnverfahren.MahnverfahrenSettings
            Return New Mahnverfahren.MahnverfahrenSettings(SettingsReader.Read(Of Mahnverfahren.MahnverfahrenSettingValues)(Mahnverfahren.MahnverfahrenSettings.Section))
        End Function
    End Module
End Namespace
