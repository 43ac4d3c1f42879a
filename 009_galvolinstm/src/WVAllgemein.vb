' Turns the year part of a case-file number into a four-digit year, or 0 when it cannot.
Option Strict On
Option Explicit On

#Region "WV-Spezialfunktionen"

Friend Module WVAllgemein

    ''' <summary>
    ''' Reads the digits after the first slash, or the whole string when there is none. Two-digit
    ''' years below 51 become 20xx and others 19xx, four-digit years stay, and three or more than
    ''' four digits give 0. For example, 123/05 gives 2005, 123/99 gives 1999, 123/2024 gives 2024
    ''' and 123/199 gives 0.
    ''' </summary>
    Friend Function lAktenJahrgang(ByVal sAktenNr As String) As Integer
        Try
            Dim lSlash As Integer
            Dim lJahr As Integer
            Dim sKontrollwert As String
            lSlash = InStr(sAktenNr, "/")
            lJahr = CInt(Val(Mid$(sAktenNr, lSlash + 1)))
            ' Val yields 0 for text such as 00 or ab, and only text starting with two zeros passes
            ' on: 123/00 gives 2000, while 123/0 and 123/ab give 0.
            If lJahr = 0 Then
                sKontrollwert = Mid$(sAktenNr, lSlash + 1)
                If Len(sKontrollwert) > 1 Then
                    If Asc(sKontrollwert) <> Asc("0") Then
                        lAktenJahrgang = 0
                        Exit Function
                    Else
                        If Asc(Mid$(sKontrollwert, 2, 1)) <> Asc("0") Then
                            lAktenJahrgang = 0
                            Exit Function
                        End If
                    End If
                Else
                    lAktenJahrgang = lJahr
                    Exit Function
                End If
            End If
            sKontrollwert = CStr(lJahr)
            Select Case Len(sKontrollwert)
                Case 3, Is > 4
                    lAktenJahrgang = 0
                    Exit Function
                Case Is < 3
                    If lJahr < 51 Then
                        lJahr += 2000
                    Else
                        lJahr += 1900
                    End If
            End Select
            lAktenJahrgang = lJahr
        Catch ex As Exception
            ' After an error the message box is shown and the function returns 0, its unset
            ' default.
            MsgBox(ex.Message.ToString() & vbCrLf &
                   ex.StackTrace.ToString(),
                   MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal Or MsgBoxStyle.Question,
                   "lAktenjahrgang")
        End Try
    End Function

End Module
#End Region
