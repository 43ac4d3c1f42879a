' Reads and writes the base-rate and current-account rate tables as plain text files in a STANDARD
' subfolder of the runtime's configured paths. The public methods only choose the file path and
' pass it to one shared loader or one shared saver. Both use a format of alternating date and rate
' lines. The Korrentzins table is always saved to the pool path. Loading it prefers the pool file
' and falls back to the data-path copy.
Option Explicit On
Option Strict On

Imports galvolin.common.ramain

Namespace Interest
Public Class InterestTableManager
    Implements IInterestTableManager

    Const filenameBasiszins = "DISKONT.TXT"
    Const filenameKorrentzins = "KORRENT.TXT"
    Const directoryName = "STANDARD"

    ''' <summary>
    ''' Rates are written and parsed with this fixed culture, so the decimal separator does not
    ''' depend on the machine's settings. Dates do not use it.
    ''' </summary>
    Shared culture As System.Globalization.CultureInfo = Globalization.CultureInfo.CreateSpecificCulture("en-GB")
    Shared encoding As System.Text.Encoding = System.Text.Encoding.UTF8

    Public Sub SaveBasiszinstabelle(table As IEnumerable(Of math.Financial.SonderzinsEintrag)) Implements IInterestTableManager.SaveBasiszinstabelle
        Dim filename As String
        filename = IO.Path.Combine(RARuntime.Instance.RAPlatz.sDatPath, directoryName, filenameBasiszins)

        Me.SaveSonderzinstabelle(filename, table)
    End Sub

    Public Function LoadBasiszinstabelle() As IEnumerable(Of math.Financial.SonderzinsEintrag) Implements IInterestTableManager.LoadBasiszinstabelle
        Dim filename As String
        filename = IO.Path.Combine(RARuntime.Instance.RAPlatz.sDatPath, directoryName, filenameBasiszins)

        Return Me.LoadSonderzinstabelle(filename)
    End Function

    Public Function LoadKorrentzinstabelle() As System.Collections.Generic.IEnumerable(Of math.Financial.SonderzinsEintrag) Implements IInterestTableManager.LoadKorrentzinstabelle
        Dim filename As String
        filename = IO.Path.Combine(RARuntime.Instance.RAPlatz.sPoolPath, directoryName, filenameKorrentzins)

        ' If no pool copy exists, the data-path copy is read instead, although saving never writes
        ' there.
        If Not IO.File.Exists(filename) Then
            filename = IO.Path.Combine(RARuntime.Instance.RAPlatz.sDatPath, directoryName, filenameKorrentzins)
        End If

        Return Me.LoadSonderzinstabelle(filename)
    End Function

    Public Sub SaveKorrentzinstabelle(table As IEnumerable(Of math.Financial.SonderzinsEintrag)) Implements IInterestTableManager.SaveKorrentzinstabelle
        Dim filename As String
        filename = IO.Path.Combine(RARuntime.Instance.RAPlatz.sPoolPath, directoryName, filenameKorrentzins)

        Me.SaveSonderzinstabelle(filename, table)
    End Sub

    Private Function LoadSonderzinstabelle(filename As String) As IEnumerable(Of math.Financial.SonderzinsEintrag)
        Dim result As New List(Of math.Financial.SonderzinsEintrag)

        ' A missing file yields an empty table, not an error.
        If IO.File.Exists(filename) Then
            Dim lines() As String
            lines = IO.File.ReadAllLines(filename, encoding)

            ' Non-blank lines alternate between a date and its rate, so blank lines between
            ' entries are harmless. A final date with no following rate is dropped without error.
            Dim isDate As Boolean = True
            Dim d As Date
            Dim r As Double
            For Each s In lines.Where(Function(l) Not String.IsNullOrWhiteSpace(l))
                If isDate Then
                    ' Dates are parsed with the current culture, which matches the
                    ' ToShortDateString output written by the saver.
                    If Not Date.TryParse(s, d) Then
                        Throw New IO.InvalidDataException("Die Zinstabelle enthält ungültige Einträge")
                    End If
                Else
                    If Double.TryParse(s, System.Globalization.NumberStyles.Float, culture, r) Then
                        result.Add(New math.Financial.SonderzinsEintrag(d, r))
                    Else
                        Throw New IO.InvalidDataException("Die Zinstabelle enthält ungültige Einträge")
                    End If
                End If
                isDate = Not isDate
            Next
        End If

        Return result
    End Function

    Private Sub SaveSonderzinstabelle(filename As String, table As IEnumerable(Of math.Financial.SonderzinsEintrag))
        Dim str As New System.Text.StringBuilder

        For Each se In table
            ' Each entry becomes two lines with the date first, the order the loader's alternating
            ' read expects.
            str.AppendLine(se.ErsterTag.ToShortDateString)
            str.AppendLine(se.Zinssatz.ToString(culture))
        Next

        IO.File.WriteAllText(filename, str.ToString)
    End Sub
End Class
End Namespace
