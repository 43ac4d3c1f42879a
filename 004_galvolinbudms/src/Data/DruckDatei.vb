' Derives the user number, document number and two-digit year of a print file from its file name.
' Setting File, which only this assembly may do, lowercases the name and at once parses it again
' through GetValues and CheckDDNrInternEx. The read-only properties then expose the parsed values.
' The pool path is stored but takes no part in the parsing.
Imports System.Text
Imports System.Text.RegularExpressions

Namespace Data
    Public Class DruckDatei
        Private m_iNummer As Integer  ' Nummer Druckdatei
        Private m_shJahrgang As Short  ' Jahrgang
        Private m_shBenutzer As Short ' Benutzernummer
        Private m_sFile As String
        Private m_PoolPath As String

        Public ReadOnly Property Nummer As Integer
            Get
                Return m_iNummer
            End Get
        End Property

        Public ReadOnly Property Jahrgang As Short
            Get
                Return m_shJahrgang
            End Get
        End Property

        Public ReadOnly Property Benutzer As Short
            Get
                Return m_shBenutzer
            End Get
        End Property

        Public Property File As String
            Get
                Return m_sFile
            End Get
            Friend Set(ByVal value As String)
                m_sFile = value.ToLower()
                GetValues()
            End Set
        End Property

        <Obsolete("Poolpath spielt z.Zt. keine Rolle mehr")>
        Public Property PoolPath As String
            Get
                Return m_PoolPath
            End Get
            Set(value As String)
                m_PoolPath = value.ToLower
            End Set
        End Property

        ''' <summary>
        ''' Nummer receives the combined value from CheckDDNrInternEx. A missing or non-numeric year
        ''' leaves Jahrgang at 0.
        ''' </summary>
        Private Sub GetValues()
            Dim iBenutzer As Integer = 0
            Dim sJahrgang As String = ""

            'Benutzer-Anwender-Konformität aller Druckdokumente bewerkstelligen:
            'Sollte es zu Duplikatsdokumenten im Pool kommen, so ist eine inkonsistente Anwenderzuordnung die Konsequenz
            m_iNummer = CheckDDNrInternEx(m_sFile, iBenutzer, sJahrgang)
            ' After CheckDDNrInternEx the user number is at most 250, so the narrowing to Short
            ' cannot overflow.
            m_shBenutzer = iBenutzer

            If Not Int16.TryParse(sJahrgang, m_shJahrgang) Then m_shJahrgang = 0
        End Sub

        ''' <summary>
        ''' In the pattern, \\d is a literal backslash followed by the letter d, not a digit class.
        ''' RightToLeft makes the rightmost "d&lt;user&gt;\d&lt;doc&gt;[-yy]" segment of the name
        ''' win. For example, "x\d12\d345-23" gives user 12, year "23" and 12 * 1000000 + 345 =
        ''' 12000345. The user digits may be empty, and a user above 250 is reset to 0, so the
        ''' result is then just the document number. No match gives 0; an exception is reported
        ''' through Tools.ErrorMessage and also gives 0.
        ''' </summary>
        Private Function CheckDDNrInternEx(sFileName As String, ByRef lBenutzer As Integer, ByRef sJahrgang As String) As Integer
            Try
                Dim Builder As New StringBuilder

                With Builder
                    .Append("(?'PoolPath')")
                    .Append("d(?'Benutzenummer'[0-9]{0,3})")
                    .Append("\\d(?'DocNummer'[0-9]{1,6})")
                    .Append("(-(?'Jahrgang'[0-9]{2,2}))?")
                End With

                With New Regex(Builder.ToString, RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
                    Dim Pat As Match

                    Pat = .Match(RARuntime.Instance.RAStripExtension(sFileName))

                    If Pat.Success Then
                        lBenutzer = Pat.Result("${Benutzenummer}").RANoNothing.RAToInteger(0)

                        If lBenutzer > 250 Then lBenutzer = 0

                        sJahrgang = Pat.Result("${Jahrgang}").RANoNothing
                        Dim lNummer As Integer = Pat.Result("${DocNummer}").RANoNothing.RAToInteger(0)
                        CheckDDNrInternEx = lBenutzer * 1000000 + lNummer ' Benutzernummer * 1.000.000 + Nummer (0 - 999.999)
                    Else
                        CheckDDNrInternEx = 0
                    End If
                End With

            Catch ex As Exception
                Tools.ErrorMessage(ex, True)
                CheckDDNrInternEx = 0
            End Try
        End Function

        ''' <summary>
        ''' The pool path comes from the workstation settings; all parsed values stay 0 until File
        ''' is set.
        ''' </summary>
        Public Sub New()
            m_PoolPath = RARuntime.Instance.RAPlatz.sPoolPath
            m_iNummer = 0
            m_shBenutzer = 0
            m_shJahrgang = 0
            m_sFile = String.Empty
        End Sub

        <Obsolete("Poolpath spielt z.Zt. keine Rolle mehr")>
        Public Sub New(PoolPath As String, sFile As String)
            Me.New()

            Me.PoolPath = PoolPath
            Me.File = sFile
        End Sub

        ''' <summary>
        ''' The File setter runs the parse, so the numeric properties are filled when this
        ''' constructor returns.
        ''' </summary>
        Public Sub New(sFile As String)
            Me.New()
            Me.File = sFile
        End Sub

    End Class
End Namespace
