''' <summary>
''' Holds three text lines that start empty (betreffclass), and converts a case file number between
''' the text form "number/year" and its integer parts. AktenNrConvert keeps the number and a
''' four-digit year in two fields. Setting Akte parses text into them, reading Akte formats them
''' back with a two-digit year, and AkteToInt packs both into one integer.
''' </summary>
Public Class betreffclass

    Private m_zl1 As String = String.Empty
    Private m_zl2 As String = String.Empty
    Private m_zl3 As String = String.Empty

    Public Property zl1() As String
        Get
            Return m_zl1
        End Get
        Set(ByVal value As String)
            m_zl1 = value
        End Set
    End Property


    Public Property zl2() As String
        Get
            Return m_zl2
        End Get
        Set(ByVal value As String)
            m_zl2 = value
        End Set
    End Property


    Public Property zl3() As String
        Get
            Return m_zl3
        End Get
        Set(ByVal value As String)
            m_zl3 = value
        End Set
    End Property
End Class
Public Class AktenNrConvert

    Dim mAktenNummer As Integer
    Dim mAktenJahrgang As Integer

    Public Property Akte() As String
        Get
            ' Only the last two digits of the year are shown, zero-padded, so 2005 gives "…/05".
            Return String.Format("{0}/{1,2:00}", mAktenNummer, mAktenJahrgang Mod 100)
        End Get
        Set(ByVal value As String)
            If value.Trim().Length = 0 Then
                AktenNummer = 0
                mAktenJahrgang = 0
                Exit Property
            End If

            ' Only one or two parts are handled. With three or more parts, or for any part that is
            ' not numeric, the previous values stay.
            Dim Daten() As String = value.Split("/")
            Select Case Daten.Length
                Case 0
                    AktenNummer = 0
                    mAktenJahrgang = 0

                Case 1
                    If IsNumeric(Daten(0)) Then AktenNummer = Convert.ToInt32(Daten(0))
                    ' This writes the field directly, so the year becomes 0 and is not expanded.
                    mAktenJahrgang = 0

                Case 2
                    If IsNumeric(Daten(0)) Then AktenNummer = Convert.ToInt32(Daten(0))
                    ' Going through AktenJahrgang expands two-digit years, so "123/87" yields
                    ' number 123 and year 1987.
                    If IsNumeric(Daten(1)) Then AktenJahrgang = Convert.ToInt32(Daten(1))
            End Select
        End Set
    End Property

    Public Property AktenNummer() As Integer
        Get
            Return mAktenNummer
        End Get
        Set(ByVal value As Integer)
            mAktenNummer = value
        End Set
    End Property

    Public Property AktenJahrgang() As Integer
        Get
            Return mAktenJahrgang
        End Get
        Set(ByVal value As Integer)
            ' Values below 50 become 20xx and values 50–99 become 19xx. Larger values such as 2019
            ' are kept as they are.
            If (value < 50) Then
                value = value + 2000 'Die Zahl ist 20xx
            ElseIf value < 100 Then
                value = value + 1900 'Die Zahl ist 19xx
            End If
            mAktenJahrgang = value
        End Set
    End Property

    Public ReadOnly Property AkteToInt() As Integer
        Get
            ' The year sits in the millions and the number below it: 1987 and 123 give 1987000123.
            ' Ordering therefore follows year, then number, as long as the number stays below
            ' 1000000.
            Return AktenJahrgang * 1000000 + AktenNummer
        End Get
    End Property

End Class
