' Models the entries of the Creditreform status report and writes them out. Sachstandsaktion wraps
' an action number and tells whether it is free text or a payment. SachstandItem turns one entry
' into a tab-separated line, and that text is what AppendSachstandItems appends to the pool's
' vc\sachstand.txt. IsVcAkte and GetVcAkteData look up a case's Creditreform numbers in
' vc\vcakten.ini under the case number's section.
Imports galvolin.common.ramain
Imports galvolin.stm

Namespace Sachstand.Creditreform
    ''' <summary>
    ''' A status action of the Creditreform status report, by its number (8990 is free text).
    ''' </summary>
    Public Class Sachstandsaktion
        Private Const Sonstiges As Integer = 8990

        Public ReadOnly Property Nummer As Integer

        Private Sub New(nummer As Integer)
            Me.Nummer = nummer
        End Sub

        ''' <summary>
        ''' Any integer is accepted and each call creates a new instance. Equals is not overridden,
        ''' so two actions with the same number are equal only as the same object.
        ''' </summary>
        Public Shared Function GetAction(nummer As Integer) As Sachstandsaktion
            Return New Sachstandsaktion(nummer)
        End Function

        Public ReadOnly Property IsSonstiges As Boolean
            Get
                Return Nummer = Sonstiges
            End Get
        End Property

        ''' <summary>
        ''' Payment actions are the 8100 group.
        ''' </summary>
        Public ReadOnly Property IsZahlung As Boolean
            Get
                ' Integer division drops the last two digits. 8100 and 8199 give 81, so both are
                ' payments. 8200 gives 82 and 810 gives 8, so neither is.
                Return Nummer \ 100 = 81
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return Nummer.ToString()
        End Function
    End Class

    Public Class Zahlungsinfo
        Public Property ZahlungsbetragCreditreform As Decimal
        Public Property ZahlungsbetragGesamt As Decimal
        Public Property BetragRestforderung As Decimal
    End Class

    ''' <summary>
    ''' One status entry for the Creditreform case.
    ''' </summary>
    Public Class SachstandItem
        Public Property Programm As Integer
        Public Property AktennummerVC As String = ""
        Public Property MitgliedsnummerVC As String = ""
        Public Property Sachbearbeiter As String = ""
        Public Property Aktennummer As String = ""
        Public Property Aktionsnummer As Sachstandsaktion
        Public Property Sachstandstext As String = ""
        ''' <summary>
        ''' Left unset, this is Date.MinValue and prints as 01.01.0001.
        ''' </summary>
        Public Property DatumSachstand As Date
        Public Property NameGlaeubiger As String = ""
        Public Property NameSchuldner As String = ""
        Public Property NameEinzahler As String = ""
        Public Property ZahlungsbetragVC As Double
        Public Property ZahlungsbetragGesamt As Double
        Public Property Restforderung As Double

        Public Overrides Function ToString() As String
            ' The column order is not the property order: Sachbearbeiter comes after the date, and
            ' the text comes last. A missing action gives Nothing through ?., which String.Join
            ' writes as an empty field. The amounts use the current culture, so 12.5 becomes
            ' "12,50" under a German culture. In the date format, "." is a literal.
            Return String.Join(vbTab, {Programm.ToString(), AktennummerVC, MitgliedsnummerVC, Aktennummer, Aktionsnummer?.ToString(),
                DatumSachstand.ToString("dd.MM.yyyy"), Sachbearbeiter, NameGlaeubiger, NameSchuldner, NameEinzahler,
                ZahlungsbetragVC.ToString("0.00"), ZahlungsbetragGesamt.ToString("0.00"), Restforderung.ToString("0.00"), Sachstandstext})
        End Function
    End Class
End Namespace

Namespace Sachstand.Akten
    ''' <summary>
    ''' Creditreform data of a case: the pool's vc\vcakten.ini holds per case number (section
    ''' "123/21") the Creditreform case number (Aktennummer) and member number (Mitgliedsnummer).
    ''' Status entries are appended to vc\sachstand.txt, from where they are sent.
    ''' </summary>
    Public Module SachstandIO
        Private Function VcDir() As String
            ' The status files sit in the vc folder below the pool path of the running
            ' workstation.
            Return IO.Path.Combine(RARuntime.Instance.RAPlatz.sPoolPath, "vc")
        End Function

        <Runtime.CompilerServices.Extension()>
        Public Sub GetVcAkteData(akte As clsAkte, ByRef aktennummer As String, ByRef mitgliedsnummer As String)
            Dim ini = IO.Path.Combine(VcDir(), "vcakten.ini")
            Dim section = akte.sAktennummer
            ' The case number is the section name, for example "123/21". A missing section or key
            ' gives "" through the default.
            aktennummer = RARuntime.Instance.RAGetProfile(section, "Aktennummer", "", ini)
            mitgliedsnummer = RARuntime.Instance.RAGetProfile(section, "Mitgliedsnummer", "", ini)
        End Sub

        <Runtime.CompilerServices.Extension()>
        Public Function IsVcAkte(akte As clsAkte) As Boolean
            Dim aktennummer = "", mitgliedsnummer = ""
            GetVcAkteData(akte, aktennummer, mitgliedsnummer)
            ' Only the Creditreform case number decides. A case with a member number but no case
            ' number does not count.
            Return aktennummer <> ""
        End Function

        Public Sub AppendSachstandItems(items As IEnumerable(Of Creditreform.SachstandItem))
            ' CreateDirectory does nothing when the folder already exists. AppendAllLines creates
            ' the file when it is missing and writes one line per item, so an empty sequence still
            ' creates the file.
            IO.Directory.CreateDirectory(VcDir())
            IO.File.AppendAllLines(IO.Path.Combine(VcDir(), "sachstand.txt"), items.Select(Function(i) i.ToString()))
        End Sub
    End Module
End Namespace
