' Holds an Aktennummer (LaufendeNummer, Jahrgang, Unteraktennummer) plus an optional numeric
' Unterkonto, and converts it between the Filecontrol format, the Anzeige format, the Aktennummer
' text and an integer Aktenindex. The Filecontrol and Anzeige parsers each match an anchored regex
' assembled from the pattern fields at the end of the class. They widen a two-digit year through
' Aktennummer.AsFourDigitYear, check each number, and then construct through the central
' constructor, the only place Unterkonto is validated and stored. Ordering runs through CompareTo,
' which the relational operators and the three nested comparers reuse, while = compares the four
' field values directly.
Imports System.Text.RegularExpressions

Namespace Akten

    Public Class ZvAktennummer
        Implements IComparable(Of ZvAktennummer)
        Implements IEquatable(Of ZvAktennummer)
        Implements ICloneable

#Region "Helper classes"

        ''' <summary>
        ''' Orders through the class operators, so Nothing sorts before any instance and two Nothing
        ''' values compare equal; = decides equality by the four field values, and &lt; falls back
        ''' to CompareTo.
        ''' </summary>
        Private Class ZvAktennummerComparer
            Implements IComparer(Of ZvAktennummer)

            Public Function Compare(x As ZvAktennummer, y As ZvAktennummer) As Integer Implements IComparer(Of ZvAktennummer).Compare
                If x = y Then
                    Return 0
                ElseIf x < y Then
                    Return -1
                Else
                    Return 1
                End If
            End Function
        End Class

        ''' <summary>
        ''' Parses both strings in Filecontrol format with the default separator; a string that
        ''' fails becomes Nothing, so unparseable strings compare equal to each other and sort
        ''' before every valid one.
        ''' </summary>
        Private Class FileControlFormatComparer
            Implements IComparer(Of String)

            Private _comparer As ZvAktennummerComparer = New ZvAktennummerComparer

            Public Function Compare(x As String, y As String) As Integer Implements IComparer(Of String).Compare
                Dim zvAktennummer1 As ZvAktennummer = Nothing
                ZvAktennummer.TryParse(x, zvAktennummer1)
                Dim zvAktennummer2 As ZvAktennummer = Nothing
                ZvAktennummer.TryParse(y, zvAktennummer2)
                Return _comparer.Compare(zvAktennummer1, zvAktennummer2)
            End Function
        End Class

        ''' <summary>
        ''' Same as the Filecontrol comparer but parses through TryGetFromAktennummer, so the
        ''' resulting instances never carry an Unterkonto.
        ''' </summary>
        Private Class AktennummerComparer
            Implements IComparer(Of String)

            Private _comparer As ZvAktennummerComparer = New ZvAktennummerComparer

            Public Function Compare(x As String, y As String) As Integer Implements IComparer(Of String).Compare
                ' Initialised to Nothing because TryGetFromAktennummer leaves its out argument
                ' untouched on failure; a failed string then sorts first.
                Dim zvAktennummer1 As ZvAktennummer = Nothing
                ZvAktennummer.TryGetFromAktennummer(x, zvAktennummer1)
                Dim zvAktennummer2 As ZvAktennummer = Nothing
                ZvAktennummer.TryGetFromAktennummer(y, zvAktennummer2)
                Return _comparer.Compare(zvAktennummer1, zvAktennummer2)
            End Function
        End Class

#End Region

#Region "Fields"

#Region "Const"

        ''' <summary>
        ''' Weight of Jahrgang in the Aktenindex: index = Jahrgang * 1000000 + LaufendeNummer, e.g.
        ''' Jahrgang 1234 and LaufendeNummer 56 give 1234000056. The encoding only reverses cleanly
        ''' while LaufendeNummer stays below this value.
        ''' </summary>
        Private Const _multiplierForAktenindex As Int32 = 1000000

#End Region

        ''' <summary>
        ''' Used only by the constructor to accept an Unterkonto made solely of ASCII digits after
        ''' trimming.
        ''' </summary>
        Private Shared ReadOnly _unterkontenRegex As Regex = New Regex("^[0-9]+$")

#End Region

#Region "Properties"

        ''' <summary>
        ''' Set only by the constructor and never Nothing; Hauptakte, LaufendeNummer, Jahrgang and
        ''' Unteraktennummer all read through it, so they cannot disagree with it.
        ''' </summary>
        Public ReadOnly Property Aktennummer As Aktennummer

        Public ReadOnly Property Hauptakte As Aktennummer
            Get
                Return Aktennummer.Hauptakte
            End Get
        End Property

        Public ReadOnly Property LaufendeNummer As Integer
            Get
                Return Aktennummer.LaufendeNummer
            End Get
        End Property

        Public ReadOnly Property Jahrgang As Integer
            Get
                Return Aktennummer.Jahrgang
            End Get
        End Property

        Public ReadOnly Property Unteraktennummer As Integer
            Get
                Return Aktennummer.Unteraktennummer
            End Get
        End Property

        ''' <summary>
        ''' Either empty or a digit string that fits Int32, kept as written, so leading zeros
        ''' survive: 007 and 7 are different values.
        ''' </summary>
        Public ReadOnly Property Unterkonto As String

        ''' <summary>
        ''' An empty string means no Unterkonto, because the constructor never stores Nothing here.
        ''' </summary>
        Public ReadOnly Property IsUnterkonto As Boolean
            Get
                Return Not String.IsNullOrEmpty(Unterkonto)
            End Get
        End Property

#End Region

#Region "Constructor"

        ''' <summary>
        ''' An Unterkonto of Nothing here reaches the central constructor and is stored as an empty
        ''' string.
        ''' </summary>
        Public Sub New(laufendeNummer As Integer, jahrgang As Integer, Optional unterakte As Integer = 0, Optional unterkonto As String = Nothing)
            Me.New(New Aktennummer(laufendeNummer, jahrgang, unterakte), unterkonto)
        End Sub

        ''' <summary>
        ''' For values without an Unterkonto; the empty string takes the blank branch of the central
        ''' constructor.
        ''' </summary>
        Public Sub New(aktennummer As Aktennummer)
            Me.New(aktennummer, "")
        End Sub

        ''' <summary>
        ''' Every other constructor, parser, Clone and AsHauptkontonummer ends here. Blank or
        ''' Nothing becomes an empty string; otherwise the trimmed text must be digits only and
        ''' parse as Int32. For example, " 15 " is stored as 15, while 1a or 99999999999 raise
        ''' ArgumentException.
        ''' </summary>
        Public Sub New(aktennummer As Aktennummer, unterkonto As String)
            If aktennummer Is Nothing Then
                Throw New ArgumentNullException("aktennummer")
            End If
            Me.Aktennummer = aktennummer
            If Not String.IsNullOrWhiteSpace(unterkonto) Then
                Dim match = _unterkontenRegex.Match(unterkonto.Trim())
                If Not match.Success Then
                    Throw New ArgumentException($"{unterkonto} ist ungültige Eingabe für {NameOf(unterkonto)}.")
                End If
                Dim utkonr As Int32 = 0
                ' The regex admits arbitrarily long digit runs, so this check rejects values
                ' beyond Int32.MaxValue that CompareUnterkonto could not parse later.
                If Not Int32.TryParse(match.Value, utkonr) Then
                    Throw New ArgumentException($"{unterkonto} ist ungültige Eingabe für {NameOf(unterkonto)}.")
                End If
                Me.Unterkonto = match.Value
            Else
                Me.Unterkonto = ""
            End If
        End Sub

#End Region

#Region "Operators"

        ''' <summary>
        ''' Value equality over LaufendeNummer, Jahrgang, Unteraktennummer and the Unterkonto text;
        ''' two Nothing operands are equal, Nothing and an instance are not.
        ''' </summary>
        Public Shared Operator =(operand1 As ZvAktennummer, operand2 As ZvAktennummer) As Boolean
            If operand1 Is Nothing AndAlso operand2 Is Nothing Then
                Return True
            ElseIf operand1 Is Nothing Then
                Return False
            ElseIf operand2 Is Nothing Then
                Return False
            Else
                Return operand1.LaufendeNummer = operand2.LaufendeNummer AndAlso
                    operand1.Jahrgang = operand2.Jahrgang AndAlso
                    operand1.Unteraktennummer = operand2.Unteraktennummer AndAlso
                    operand1.Unterkonto = operand2.Unterkonto
            End If
        End Operator

        Public Shared Operator <>(operand1 As ZvAktennummer, operand2 As ZvAktennummer) As Boolean
            Return Not (operand1 = operand2)
        End Operator

        ''' <summary>
        ''' Nothing is smaller than any instance, consistent with CompareTo returning 1 for a
        ''' Nothing argument.
        ''' </summary>
        Public Shared Operator <(operand1 As ZvAktennummer, operand2 As ZvAktennummer) As Boolean
            If operand1 Is Nothing AndAlso operand2 Is Nothing Then
                Return False
            ElseIf operand1 Is Nothing Then
                Return True
            ElseIf operand2 Is Nothing Then
                Return False
            Else
                Return operand1.CompareTo(operand2) < 0
            End If
        End Operator

        Public Shared Operator >(operand1 As ZvAktennummer, operand2 As ZvAktennummer) As Boolean
            If operand1 Is Nothing AndAlso operand2 Is Nothing Then
                Return False
            ElseIf operand1 Is Nothing Then
                Return False
            ElseIf operand2 Is Nothing Then
                Return True
            Else
                Return operand1.CompareTo(operand2) > 0
            End If
        End Operator

        ''' <summary>
        ''' Defined as the negation of &gt;, so Nothing &lt;= Nothing is True.
        ''' </summary>
        Public Shared Operator <=(operand1 As ZvAktennummer, operand2 As ZvAktennummer) As Boolean
            Return Not operand1 > operand2
        End Operator

        ''' <summary>
        ''' Negation of &lt;, so Nothing &gt;= Nothing is likewise True.
        ''' </summary>
        Public Shared Operator >=(operand1 As ZvAktennummer, operand2 As ZvAktennummer) As Boolean
            Return Not operand1 < operand2
        End Operator

#End Region

#Region "Static Methods"

#Region "FileControlFormat"

        '''YYY_00 
        ''' <summary>
        ''' Prueft vor dem Konstruieren einer ZvAktennummer-Instanz, ob der String in FilecontrolFormat korrekt ist
        ''' </summary>
        ''' <returns>true, wenn korrekt</returns>
        Public Shared Function TryParse(zvAktennummerInFilecontrolFormat As String, ByRef zvAktennumerOut As ZvAktennummer) As Boolean
            ' Passes 70 as the default two-digit year separator, the same default the other
            ' single-argument parsers use.
            Return TryParse(zvAktennummerInFilecontrolFormat, 70, zvAktennumerOut)
        End Function

        ''' <summary>
        ''' Prueft vor dem Konstruieren einer ZvAktennummer-Instanz, ob der String in FilecontrolFormat korrekt ist
        ''' </summary>
        ''' <param name="zvAktennummerInFilecontrolFormat">Aktennummer in Filecontrol-Format</param>
        ''' <param name="twoDigitYearSeparator">Separator für die Trennung 2/4Y</param>
        ''' <param name="zvAktennumerOut"> die geparste Aktennummer</param>
        ''' <returns>true, wenn korrekt</returns>
        Public Shared Function TryParse(zvAktennummerInFilecontrolFormat As String, twoDigitYearSeparator As Int32, ByRef zvAktennumerOut As ZvAktennummer) _
            As [Boolean]
            ' Cleared first so the out argument is Nothing on every False return.
            zvAktennumerOut = Nothing
            If zvAktennummerInFilecontrolFormat Is Nothing Then Return False
            ' Accepts running/year with an optional +Unteraktennummer and an optional dash plus
            ' Unterkonto; e.g. 42/34+3-15 yields running 42, year 34, Unteraktennummer 3 and
            ' Unterkonto 15.
            Dim match = _fileControlFormatRegex.Match(If(zvAktennummerInFilecontrolFormat?.Trim(), ""))
            If Not match.Success Then
                Return False
            End If
            Dim parsedLaufendeNummer As Int32
            ' Digit runs too long for Int32 fail here instead of throwing; a running number of 0
            ' is rejected just below.
            If Not Int32.TryParse(match.Groups("running").ToString(), parsedLaufendeNummer) Then
                Return False
            End If
            If parsedLaufendeNummer < 1 Then
                Return False
            End If

            Dim parsedJahrgang As Int32
            If Not Int32.TryParse(match.Groups("year").ToString(), parsedJahrgang) Then
                Return False
            End If
            ' Only a two-digit year is widened by AsFourDigitYear with the given separator; a
            ' four-digit year is used unchanged.
            If match.Groups("twoDigitYear").Success Then
                parsedJahrgang = Aktennummer.AsFourDigitYear(parsedJahrgang, twoDigitYearSeparator)
            End If
            Dim parsedUnteraktennummer As Int32
            ' The group is empty when no + part was present, which yields Unteraktennummer 0.
            Dim unteraktennummerAsString = match.Groups("unteraktennr").ToString()
            If Not String.IsNullOrEmpty(unteraktennummerAsString) Then
                If Not String.IsNullOrEmpty(unteraktennummerAsString) AndAlso
                    Not Int32.TryParse(unteraktennummerAsString, parsedUnteraktennummer) Then
                    Return False
                End If
            Else
                parsedUnteraktennummer = 0
            End If

            Dim unterkontoAsString = match.Groups("utkonr").ToString()
            ' Checks the Unterkonto range beforehand, so an oversized value returns False without
            ' reaching the constructor's exception.
            If Not String.IsNullOrWhiteSpace(unterkontoAsString) AndAlso Not Int32.TryParse(unterkontoAsString, 0) Then
                Return False
            End If

            ' Any exception from either constructor is turned into False, so this method reports
            ' failure only through its result.
            Try
                zvAktennumerOut = New ZvAktennummer(parsedLaufendeNummer, parsedJahrgang, parsedUnteraktennummer, unterkontoAsString)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Konstruiert eine Instanz aus fileControlFormat mit Jahr zweistellig
        ''' </summary>
        ''' <remarks>YYY_00</remarks>
        Public Shared Function GetFromFileControlFormat(zvAktennummerInFilecontrolFormat As String) As ZvAktennummer
            ' Same default separator 70 as TryParse.
            Return GetFromFileControlFormat(zvAktennummerInFilecontrolFormat, 70)
        End Function

        ''' <summary>
        ''' Konstruiert eine Instanz aus fileControlFormat mit Jahr zweistellig
        ''' </summary>
        ''' <param name="zvAktennummerInFilecontrolFormat">Aktennummer in Filecontrol-Format</param>
        ''' <param name="twoDigitYearSeparator">Separator für die Trennung 2/4Y</param>
        ''' <remarks>YYY_00</remarks>
        Public Shared Function GetFromFileControlFormat(zvAktennummerInFilecontrolFormat As String,
                                                        twoDigitYearSeparator As Int32) As ZvAktennummer
            ' Nothing is reported as ArgumentNullException; every other parse failure becomes
            ' AktennummerFormatException carrying the input.
            If zvAktennummerInFilecontrolFormat Is Nothing Then
                Throw New ArgumentNullException(NameOf(zvAktennummerInFilecontrolFormat))
            End If
            Dim result As ZvAktennummer = Nothing
            If Not TryParse(zvAktennummerInFilecontrolFormat, twoDigitYearSeparator, result) Then
                Throw New AktennummerFormatException(zvAktennummerInFilecontrolFormat)
            End If
            Return result
        End Function

#End Region

#Region "Aktennummer (MarioceClassic)"

        ''' <summary>
        ''' Konstruiert eine Instanz aus der Aktennummer im Marioce-Classic-Format
        ''' </summary>
        ''' <param name="aktennummerString">Aktennummer im Marioce-Classic-Format</param>
        Public Shared Function TryGetFromAktennummer(aktennummerString As String,
                                                     ByRef zvAktennumerOut As ZvAktennummer) As Boolean
            Return TryGetFromAktennummer(aktennummerString, 70, zvAktennumerOut)
        End Function

        ''' <summary>
        ''' Konstruiert eine Instanz aus der Aktennummer im Marioce-Classic-Format
        ''' </summary>
        ''' <param name="aktennummerString">Aktennummer im Marioce-Classic-Format</param>
        ''' <param name="twoDigitYearSeparator">Separator für die Trennung 2/4Y</param>
        Public Shared Function TryGetFromAktennummer(aktennummerString As String,
                                                     twoDigitYearSeparator As Int32,
                                                     ByRef zvAktennumerOut As ZvAktennummer) As Boolean
            ' Parsing is fully delegated to Aktennummer.TryParse, so no Unterkonto is read from
            ' this format and the result's Unterkonto is empty. Unlike TryParse, a failure leaves
            ' zvAktennumerOut as the caller passed it.
            Dim parsedAktennummer As Aktennummer = Nothing
            If Aktennummer.TryParse(aktennummerString, twoDigitYearSeparator, parsedAktennummer) Then
                zvAktennumerOut = New ZvAktennummer(parsedAktennummer)
                Return True
            End If
            Return False
        End Function

        Public Shared Function GetFromAktenindex(aktenindex As Int32,
                                                 Optional unteraktennummer As Int32 = 0,
                                                 Optional unterkonto As String = "") As ZvAktennummer
            ' Reverses AsAktenindex: 1234000056 Mod 1000000 gives LaufendeNummer 56, and the
            ' remaining 1234000000 \ 1000000 gives Jahrgang 1234. Unteraktennummer and Unterkonto
            ' are not part of the index and must be supplied separately.
            Dim lfdNr = aktenindex Mod _multiplierForAktenindex
            Dim jahr = (aktenindex - lfdNr) \ _multiplierForAktenindex
            Return New ZvAktennummer(lfdNr, jahr, unteraktennummer, unterkonto)
        End Function

        ''' <summary>
        ''' Konstruiert eine Instanz aus der Aktennummer im Marioce-Classic-Format
        ''' </summary>
        ''' <param name="aktennummerString">Aktennummer im Marioce-Classic-Format</param>
        Public Shared Function GetFromAktennummer(aktennummerString As String) As ZvAktennummer
            If aktennummerString Is Nothing Then
                Throw New ArgumentNullException(NameOf(aktennummerString))
            End If
            Dim result As ZvAktennummer = Nothing
            If Not TryGetFromAktennummer(aktennummerString, result) Then
                Throw New AktennummerFormatException(aktennummerString)
            End If
            Return result
        End Function

#End Region

#Region "Anzeigeformat"

        ''' <summary>
        ''' Konstruiert eine Instanz aus der Aktennummer im Anzeigeformat
        ''' </summary>
        ''' <param name="zvAktennummerAsAnzeige">Aktennummer im Anzeigeformat</param>
        Public Shared Function TryGetFromAnzeige(zvAktennummerAsAnzeige As String,
                                                 ByRef zvAktennumerOut As ZvAktennummer) As Boolean
            ' Same default separator 70 as the other parsers.
            Return TryGetFromAnzeige(zvAktennummerAsAnzeige, 70, zvAktennumerOut)
        End Function

        ''' <summary>
        ''' Konstruiert eine Instanz aus der Aktennummer im Anzeigeformat
        ''' </summary>
        ''' <param name="zvAktennummerAsAnzeige">Aktennummer im Anzeigeformat</param>
        ''' <param name="twoDigitYearSeparator">Separator für die Trennung 2/4Y</param>
        Public Shared Function TryGetFromAnzeige(zvAktennummerAsAnzeige As String,
                                                 twoDigitYearSeparator As Int32,
                                                 ByRef zvAktennumerOut As ZvAktennummer) As Boolean
            zvAktennumerOut = Nothing

            ' Display form: running/year, an optional dash or minus plus Unteraktennummer, then
            ' optional whitespace, Ukto., a dash and the Unterkonto. This is the shape AsAnzeige
            ' produces, since \s also matches its non-breaking space and Trim removes surrounding
            ' ones.
            Dim match = _asAnzeigeRegex.Match(If(zvAktennummerAsAnzeige?.Trim(), ""))
            If Not match.Success Then
                Return False
            End If
            Dim parsedLaufendeNummer As Int32
            If Not Int32.TryParse(match.Groups("running").ToString(), parsedLaufendeNummer) Then
                Return False
            End If
            If parsedLaufendeNummer < 1 Then
                Return False
            End If

            Dim parsedJahrgang As Int32
            If Not Int32.TryParse(match.Groups("year").ToString(), parsedJahrgang) Then
                Return False
            End If
            ' Year, Unteraktennummer and Unterkonto handling mirror TryParse step for step; only
            ' the regex differs.
            If match.Groups("twoDigitYear").Success Then
                parsedJahrgang = Aktennummer.AsFourDigitYear(parsedJahrgang, twoDigitYearSeparator)
            End If
            Dim parsedUnteraktennummer As Int32
            Dim unteraktennummerAsString = match.Groups("unteraktennr").ToString()
            If Not String.IsNullOrEmpty(unteraktennummerAsString) Then
                If Not String.IsNullOrEmpty(unteraktennummerAsString) AndAlso
                    Not Int32.TryParse(unteraktennummerAsString, parsedUnteraktennummer) Then
                    Return False
                End If
            Else
                parsedUnteraktennummer = 0
            End If

            Dim unterkontoAsString = match.Groups("utkonr").ToString()
            If Not String.IsNullOrWhiteSpace(unterkontoAsString) AndAlso Not Int32.TryParse(unterkontoAsString, 0) Then
                Return False
            End If

            Try
                zvAktennumerOut = New ZvAktennummer(parsedLaufendeNummer, parsedJahrgang, parsedUnteraktennummer, unterkontoAsString)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

#End Region

        ''' <summary>
        ''' True exactly when TryParse accepts the string in Filecontrol format with the default
        ''' separator; the parsed value is discarded.
        ''' </summary>
        Public Shared Function CheckZvAktennummer(zvAktennummerInFileControlFormat As String) As Boolean
            Dim result As ZvAktennummer = Nothing
            Return ZvAktennummer.TryParse(zvAktennummerInFileControlFormat, result)
        End Function

        ''' <summary>
        ''' Each of these factories returns a new comparer instance.
        ''' </summary>
        Public Shared Function GetComparer() As IComparer(Of ZvAktennummer)
            Return New ZvAktennummerComparer
        End Function

        Public Shared Function GetFileControlFormatComparer() As IComparer(Of String)
            Return New FileControlFormatComparer
        End Function

        Public Shared Function GetAktennummerComparer() As IComparer(Of String)
            Return New AktennummerComparer
        End Function

#End Region

#Region "Instance Methods"

#Region "Output / Info"

        ''' <summary>
        ''' Text form read by TryParse: the year is cut to two digits, +Unteraktennummer is written
        ''' only when above 0, and -Unterkonto only when present. For example, 42, 1234, 3 and 15
        ''' give 42/34+3-15. Parsing this back depends on AsFourDigitYear restoring the century.
        ''' </summary>
        Public ReadOnly Property AsFileControlFormat As String
            Get
                Dim filecontrol = $"{LaufendeNummer}/{Jahrgang Mod 100:00}"
                If Unteraktennummer > 0 Then
                    filecontrol = $"{filecontrol}+{Unteraktennummer}"
                End If
                If Not String.IsNullOrWhiteSpace(Unterkonto) Then
                    filecontrol = $"{filecontrol}-{Unterkonto}"
                End If
                Return filecontrol
            End Get
        End Property

        ''' <summary>
        ''' Adds a non-breaking space, Ukto., a Unicode minus sign and the Unterkonto to the
        ''' non-breaking form, so the text does not wrap and matches the Anzeige regex.
        ''' </summary>
        Public ReadOnly Property AsAnzeige As String
            Get
                Dim anzeige = AsAktennummerNonBreaking
                If Not String.IsNullOrWhiteSpace(Unterkonto) Then
                    anzeige = $"{anzeige}{ChrW(160)}Ukto.{ChrW(&H2212)}{Unterkonto}"
                End If
                Return anzeige
            End Get
        End Property

        ''' <summary>
        ''' Delegates to Aktennummer.ToString and therefore never includes the Unterkonto.
        ''' </summary>
        Public ReadOnly Property AsAktennummer As String
            Get
                Return Aktennummer.ToString()
            End Get
        End Property

        ''' <summary>
        ''' Like AsFileControlFormat without the Unterkonto, but joins Unteraktennummer with the
        ''' minus sign U+2212 instead of +, e.g. 42/34−3.
        ''' </summary>
        Public ReadOnly Property AsAktennummerNonBreaking As String
            Get
                Dim result = $"{LaufendeNummer}/{Jahrgang Mod 100:00}"
                If Unteraktennummer > 0 Then
                    result = $"{result}{ChrW(&H2212)}{Unteraktennummer}"
                End If
                Return result
            End Get
        End Property

        Public ReadOnly Property AsAktenindex As Int32
            Get
                ' Computed in Long and capped at Int32.MaxValue so large years cannot overflow:
                ' Jahrgang 2148 would give 2148000000 and is returned as 2147483647, which
                ' GetFromAktenindex no longer maps back to the same number.
                Return CInt(Math.Min(CLng(_multiplierForAktenindex) * Jahrgang + LaufendeNummer, CLng(Int32.MaxValue)))
            End Get
        End Property

        Public ReadOnly Property AsHauptkontonummer As ZvAktennummer
            Get
                ' Drops the Unterkonto but keeps the Unteraktennummer, sharing the same
                ' Aktennummer instance.
                Return New ZvAktennummer(Aktennummer)
            End Get
        End Property

        <Obsolete("Use Property Aktennummer", True)>
        Public ReadOnly Property AsAkte As Aktennummer
            Get
                Return Aktennummer
            End Get
        End Property

        ''' <summary>
        ''' Formatiert die Aktennummer auf links-verschiebbare Spaltenanzeige
        ''' </summary>
        Public Function GetAlignedAnzeige(Optional widthOfRunning As Int32 = 6) As String
            Dim maxStringValue = New String("#"c, widthOfRunning)
            Dim result As String
            ' Left-pads the running number with spaces to widthOfRunning so numbers align in a
            ' column; longer numbers are not cut. For example, 42 with width 6 gives four spaces
            ' before 42/34.
            result = $"{LaufendeNummer.ToString().PadLeft(widthOfRunning)}/{Jahrgang Mod 100:00}"
            If Unteraktennummer > 0 Then
                ' Unlike AsAnzeige, this and the Ukto. part use the ASCII hyphen.
                result = $"{result}-{Unteraktennummer}"
            End If
            If Not String.IsNullOrWhiteSpace(Unterkonto) Then
                result = $"{result} Ukto.-{Unterkonto}"
            End If
            ' Every space, the padding and the one before Ukto. alike, becomes Chr(160) so the
            ' column does not wrap.
            Return result.Replace(" "c, Chr(160))
        End Function

        ''' <summary>
        ''' The Filecontrol format is the default text form.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return AsFileControlFormat
        End Function

#End Region

#End Region

#Region "Implements IComparable"

        Public Overloads Overrides Function GetHashCode() As Int32
            ' Hashes the same four values that = compares, so instances equal under = get equal
            ' hash codes.
            Return $"{LaufendeNummer}_{Jahrgang}_{Unteraktennummer}_{Unterkonto}".GetHashCode()
        End Function

        Public Function Clone() As Object Implements ICloneable.Clone
            ' Rebuilds through the integer constructor, which creates a new Aktennummer and
            ' validates the Unterkonto again.
            Return New ZvAktennummer(LaufendeNummer, Jahrgang, Unteraktennummer, Unterkonto)
        End Function

        ''' <summary>
        ''' A Nothing argument sorts first, so any instance is greater. Otherwise
        ''' Aktennummer.CompareTo decides, and only a tie falls through to the Unterkonto
        ''' comparison.
        ''' </summary>
        Public Function CompareTo(other As ZvAktennummer) As Int32 Implements IComparable(Of ZvAktennummer).CompareTo
            If other Is Nothing Then
                Return 1
            Else
                Dim result = Aktennummer.CompareTo(other.Aktennummer)
                If result = 0 Then
                    Return CompareUnterkonto(other.Unterkonto)
                Else
                    Return result
                End If
            End If
        End Function

        ''' <summary>
        ''' Compares the current Unterkonto with the Unterkonto of another Instance
        ''' </summary>
        ''' <returns>
        ''' 0 if the Unterkonten are equal,<br/>
        ''' a negative value if the current is lesser than the other and<br/>
        ''' a positive value if the current is greater than the other
        ''' </returns>
        ''' <remarks>
        ''' Die Hauptakte ohne Unterkonto ist kleiner als die mit Unterkonto.
        ''' </remarks>
        Private Function CompareUnterkonto(otherUnterkonto As String) As Int32
            ' Unterkonto is never Nothing after construction, so an empty value means no
            ' Unterkonto, which sorts before any present one.
            If String.Equals(Unterkonto, otherUnterkonto) Then
                Return 0
            ElseIf String.IsNullOrEmpty(Unterkonto) Then
                Return -1
            ElseIf String.IsNullOrEmpty(otherUnterkonto) Then
                Return 1
            End If
            ' Both values passed the constructor's Int32 check, so Parse cannot fail here.
            Dim utkonrThis = Int32.Parse(Unterkonto)
            Dim utkonrOther = Int32.Parse(otherUnterkonto)
            If utkonrThis = utkonrOther Then
                ' Same number written differently, such as 007 and 7: the culture-aware text order
                ' is reversed, so 007 sorts after 7. This keeps them distinct, as = treats them.
                Return -1 * Unterkonto.CompareTo(otherUnterkonto)
            Else
                ' Both numbers are non-negative, so the difference cannot overflow, and its sign
                ' gives the order.
                Return utkonrThis - utkonrOther
            End If
        End Function

        Public Overloads Function Equals(other As ZvAktennummer) As Boolean Implements IEquatable(Of ZvAktennummer).Equals
            ' Unlike =, this defers to Aktennummer.Equals for the number part and then compares
            ' the Unterkonto text ordinally.
            Return Aktennummer.Equals(other?.Aktennummer) AndAlso String.Equals(Unterkonto, other.Unterkonto)
        End Function

        Public Overloads Overrides Function Equals(obj As Object) As Boolean
            Dim other = TryCast(obj, ZvAktennummer)
            ' Anything that is not a ZvAktennummer, including Nothing, is unequal.
            Return other IsNot Nothing AndAlso Equals(other)
        End Function

#End Region

#Region "Fields"

        ''' <summary>
        ''' Character class of the ASCII hyphen, the Unicode dashes U+2010 to U+2013 and the minus
        ''' sign U+2212, so both typed hyphens and the minus written by the display properties are
        ''' accepted as separators.
        ''' </summary>
        Private Shared ReadOnly _minusPattern As String =
            String.Format("[-{0}{1}{2}{3}{4}]", ChrW(&H2010), ChrW(&H2011), ChrW(&H2012), ChrW(&H2013), ChrW(&H2212))

        Private Const _runningGroupPattern As String = "(?<running>\d+)"
        Private Const _unterkontoPattern As String = "^[0-9]+$"
        ''' <summary>
        ''' The two-digit branch is tried first; inside the anchored patterns the engine backtracks
        ''' to four digits when two would leave digits unmatched, and the twoDigitYear group tells
        ''' the parsers which branch matched.
        ''' </summary>
        Private Const _yearGroupPattern As String = "(?<year>(?<twoDigitYear>\d{2})|(?<fourDigitYear>\d{4}))"

        Private Shared ReadOnly _hauptaktePattern As String =
                String.Format("{0}/{1}", _runningGroupPattern, _yearGroupPattern)

        Private Shared ReadOnly _unterakteMinusGroupPattern As String =
                String.Format("(?<unterakte>{0}(?<unteraktennr>\d+))", _minusPattern)

        Private Shared ReadOnly _unteraktePlusGroupPattern As String = "(?<unterakte>\+(?<unteraktennr>\d+))"

        Private Shared ReadOnly _unterkontoMinusGroupPattern As String =
                String.Format("(?<unterkonto>{0}(?<utkonr>\d+))", _minusPattern)

        Private Shared ReadOnly _unterkontoAnzeigeGroupPattern As String =
                String.Format("(?<unterkonto>\sUkto\.{0}(?<utkonr>\d+))", _minusPattern)

        ''' <summary>
        ''' Shared initializers run in declaration order, so each pattern and regex must stay below
        ''' every ReadOnly field it is built from; only the Const fragments are exempt as
        ''' compile-time values.
        ''' </summary>
        Private Shared ReadOnly _fileControlFormatPattern As String =
                String.Format("^{0}{1}?{2}?$", _hauptaktePattern, _unteraktePlusGroupPattern, _unterkontoMinusGroupPattern)

        Private Shared ReadOnly _fileControlFormatRegex As Regex = New Regex(_fileControlFormatPattern)

        Private Shared ReadOnly _asAnzeigePattern As String =
                String.Format("^{0}{1}?{2}?$", _hauptaktePattern, _unterakteMinusGroupPattern,
                              _unterkontoAnzeigeGroupPattern)

        ''' <summary>
        ''' IgnoreCase lets Ukto. be typed in any letter case.
        ''' </summary>
        Private Shared ReadOnly _asAnzeigeRegex As Regex =
            New Regex(_asAnzeigePattern, RegexOptions.IgnoreCase)

#End Region
    End Class
End Namespace
