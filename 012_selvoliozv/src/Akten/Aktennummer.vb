' Case file numbers are held as immutable values of running number, four-digit year and sub-file
' number, read from text and written back as text. TryParse does all the reading; Parse and
' ParseSave wrap it, the one throwing AktennummerFormatException on bad text, the other returning
' Nothing. CompareTo orders by year, then running number, then sub-file. Equals, the operators and
' GetHashCode all rest on those same three fields.
Namespace Akten
    ''' <summary>
    ''' A case file number: running number, year (four digits) and sub-file (0 = main file).
    ''' Text form "123/21" or "123/21-2" (read also with four-digit year or "+").
    ''' </summary>
    Public Class Aktennummer
        Implements IComparable(Of Aktennummer)
        Implements IEquatable(Of Aktennummer)

        Public ReadOnly Property LaufendeNummer As Integer
        Public ReadOnly Property Jahrgang As Integer
        Public ReadOnly Property Unteraktennummer As Integer

        Public Sub New(laufendeNummer As Integer, jahrgang As Integer, Optional unteraktennummer As Integer = 0)
            Me.LaufendeNummer = laufendeNummer
            Me.Jahrgang = jahrgang
            Me.Unteraktennummer = unteraktennummer
        End Sub

        Public ReadOnly Property Hauptakte As Aktennummer
            Get
                ' A main file returns itself; a sub-file returns a new main file with sub-file 0,
                ' so 123/2021-2 gives 123/2021.
                Return If(Unteraktennummer = 0, Me, New Aktennummer(LaufendeNummer, Jahrgang))
            End Get
        End Property

        ''' <summary>
        ''' Two-digit years below the separator are 20xx, the others 19xx.
        ''' </summary>
        Public Shared Function AsFourDigitYear(jahr As Integer, Optional twoDigitYearSeparator As Integer = 70) As Integer
            ' Values of 100 or more count as four-digit already. With separator 70, 21 becomes
            ' 2021, 85 becomes 1985 and 70 becomes 1970.
            If jahr >= 100 Then Return jahr
            Return If(jahr < twoDigitYearSeparator, 2000 + jahr, 1900 + jahr)
        End Function

        Public ReadOnly Property IsUnterakte As Boolean
            Get
                ' Only a positive sub-file number counts; 0 marks the main file.
                Return Unteraktennummer > 0
            End Get
        End Property

        Public Shared Function TryParse(text As String, ByRef aktennummer As Aktennummer) As Boolean
            Return TryParse(text, 70, aktennummer)
        End Function

        Public Shared Function TryParse(text As String, twoDigitYearSeparator As Integer, ByRef aktennummer As Aktennummer) As Boolean
            ' Setting Nothing first means every False return leaves the result empty.
            aktennummer = Nothing
            If text Is Nothing Then Return False
            ' The text needs digits, a slash and a two- or four-digit year, then optionally "-" or
            ' "+" and sub-file digits, with spaces allowed around the separators. " 123 / 2021 + 2
            ' " matches as 123, 2021 and 2, while a three-digit year fails.
            Dim m = System.Text.RegularExpressions.Regex.Match(text.Trim(), "^(\d+)\s*/\s*(\d{2}|\d{4})(?:\s*[-+]\s*(\d+))?$")
            If Not m.Success Then Return False
            Dim lfd, jahr, unter As Integer
            ' Digit runs too long for Integer fail here rather than throw, and running number 0 is
            ' rejected.
            If Not Integer.TryParse(m.Groups(1).Value, lfd) OrElse lfd < 1 Then Return False
            If Not Integer.TryParse(m.Groups(2).Value, jahr) Then Return False
            jahr = AsFourDigitYear(jahr, twoDigitYearSeparator)
            ' Without a sub-file group, unter stays 0, so the result is a main file.
            If m.Groups(3).Success AndAlso Not Integer.TryParse(m.Groups(3).Value, unter) Then Return False
            aktennummer = New Aktennummer(lfd, jahr, unter)
            Return True
        End Function

        ''' <summary>
        ''' Throws AktennummerFormatException where the text is no case number.
        ''' </summary>
        Public Shared Function Parse(text As String) As Aktennummer
            Dim result As Aktennummer = Nothing
            If Not TryParse(text, result) Then Throw New AktennummerFormatException(text)
            Return result
        End Function

        ''' <summary>
        ''' Nothing where the text is no case number.
        ''' </summary>
        Public Shared Function ParseSave(text As String) As Aktennummer
            Dim result As Aktennummer = Nothing
            TryParse(text, result)
            Return result
        End Function

        Public Overrides Function ToString() As String
            ' The year is written with two digits, so 123/2021-2 prints "123/21-2". Reading it
            ' back with the default separator restores the year only for 1970 to 2069.
            Return $"{LaufendeNummer}/{Jahrgang Mod 100:00}" & If(Unteraktennummer <> 0, $"-{Unteraktennummer}", "")
        End Function

        Public Function CompareTo(other As Aktennummer) As Integer Implements IComparable(Of Aktennummer).CompareTo
            ' Nothing sorts before any case number.
            If other Is Nothing Then Return 1
            Dim c = Jahrgang.CompareTo(other.Jahrgang)
            If c = 0 Then c = LaufendeNummer.CompareTo(other.LaufendeNummer)
            If c = 0 Then c = Unteraktennummer.CompareTo(other.Unteraktennummer)
            Return c
        End Function

        Public Overloads Function Equals(other As Aktennummer) As Boolean Implements IEquatable(Of Aktennummer).Equals
            ' Equality follows CompareTo, so equal values also sort together.
            Return other IsNot Nothing AndAlso CompareTo(other) = 0
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            Return Equals(TryCast(obj, Aktennummer))
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return (LaufendeNummer * 397 Xor Jahrgang) * 31 + Unteraktennummer
        End Function

        Public Shared Operator =(a As Aktennummer, b As Aktennummer) As Boolean
            ' Two Nothing values are equal; Nothing and an instance are not.
            If a Is Nothing Then Return b Is Nothing
            Return a.Equals(b)
        End Operator

        Public Shared Operator <>(a As Aktennummer, b As Aktennummer) As Boolean
            Return Not a = b
        End Operator
    End Class
End Namespace

Namespace Akten
    <Serializable()>
    Public Class AktennummerFormatException
        Inherits FormatException

        Public Sub New(aktennummer As String)
            MyBase.New(String.Format("Die Aktennummer {0} hat ein falsches Format.", aktennummer))
        End Sub
    End Class
End Namespace
