' Checks whether pool files list a file number as a main account and collects its subaccounts.
' Both functions turn the number into a file path below the pool path, then search the file text
' for a line holding the number followed by z*. SucheZVUnterkonten walks the suffixed files with
' Dir, while SucheZVHauptkonto checks a single file.
Imports galvolin.common.contracts
Imports galvolin.common.ramain

Module zv_common_suchukto

    Public Function SucheZVUnterkonten(ByVal sAktnr As String, Optional ByRef Lst_Auswahl As System.Collections.IList = Nothing, Optional ByRef bNurEinUnterkonto As Boolean = False) As Integer
        Dim sLaenge As String
        Dim sNummer As String
        Dim sZeile As String

        Dim sDatei As String

        Dim bUnitkontenLst As Boolean

        If Not (Lst_Auswahl Is Nothing) Then
            Lst_Auswahl.Clear()
            bUnitkontenLst = True
        End If

        Dim bindex_as_long As Integer
        Dim nAnzahl As Integer

        bindex_as_long = sAktnr.IndexOf("-")


        ' Keeps the first index-1 characters: '12345-2', with the hyphen at index 5, becomes
        ' '1234'.
        If bindex_as_long > 3 Then
            sAktnr = Left$(sAktnr, bindex_as_long - 1)
        End If

        ' A CRLF is put in front of the text so that a match on the first line counts.
        ' vbTextCompare ignores case, and * is matched literally.
        sZeile = vbCrLf & sAktnr & "z*" & vbCrLf

        ' Old layout: 7 + 100 gives ' 107', so '07z' and ZVT\07z. New layout: 1234 + 10000 gives
        ' '1234z', split into ZVTNEU\12\34z. And binds tighter than Or, so 0000z also takes the
        ' new path.
        If (Not RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.ZV9_Vorkehrungen_2018_10_30)) Then
            sLaenge = Right$(Str$(Val(sAktnr) + 100), 2) & "z"
        Else
            sLaenge = Right$(Str$(Val(sAktnr) + 10000), 4) & "z"
        End If

        If Len(sLaenge) = 3 Then
            sLaenge = "ZVT\" & sLaenge
        ElseIf Len(sLaenge) = 5 And Val(Left$(sLaenge, 4)) > 0 Or sLaenge = "0000z" Then
            sLaenge = "ZVTNEU\" & Left$(sLaenge, 2) & "\" & Right$(sLaenge, 3)
        End If

        sLaenge = RARuntime.Instance.RAAddBackSlash(RAPLATZ.sPoolPath) & sLaenge
        sDatei = RARuntime.Instance.RAStripFilename(sLaenge)
        ' Dir returns bare names, so the folder sDatei is put back in front before reading. The
        ' Like tests accept names such as 07z-1 or 34z-12.
        sLaenge = Dir$(sLaenge & "-*", FileAttribute.Archive)

        If sLaenge > "" Then
            Do
                sLaenge = LCase$(sLaenge)
                If sLaenge Like "##z" _
                             OrElse sLaenge Like "##z-#" _
                             OrElse sLaenge Like "##z-##" Then
                    sNummer = My.Computer.FileSystem.ReadAllText(sDatei & "\" & sLaenge)
                    If InStr(1, vbCrLf & sNummer, sZeile, vbTextCompare) > 0 Then
                        nAnzahl = nAnzahl + 1
                        ' With bNurEinUnterkonto the loop stops at the first hit, so the result is
                        ' 1.
                        If bNurEinUnterkonto Then
                            FileClose(bindex_as_long)
                            Exit Do
                        Else
                            ' Adds the number plus the name from its fourth character: '1234' with
                            ' '34z-2' gives '1234-2', or '1234 Ukto.-2' in the Ralf stand.
                            If (Not (RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.Ralf))) Then
                                If (bUnitkontenLst) Then Lst_Auswahl.Add(sAktnr & Mid$(sLaenge, 4))
                            Else
                                If (bUnitkontenLst) Then Lst_Auswahl.Add(sAktnr & " Ukto." & Mid$(sLaenge, 4))
                            End If
                        End If
                    End If
                End If
                sLaenge = FileSystem.Dir()
            Loop Until sLaenge <= ""
        End If

        SucheZVUnterkonten = nAnzahl

    End Function


    Public Function SucheZVHauptkonto(ByVal sAktennummer As String) As Boolean
        Dim sLaenge As String
        Dim sDatei As String
        Dim sNummer As String
        Dim sZeile As String


        Dim imin As Integer
        imin = sAktennummer.IndexOf("-")

        Dim postfix As String
        postfix = ""

        If imin > 3 Then
            ' postfix starts at one-based position imin, one character before the hyphen, and is
            ' appended to the file path.
            postfix = Mid$(sAktennummer, imin)
            sAktennummer = Left$(sAktennummer, imin - 1)
        End If

        ' In the Ralf stand a plus sign is read as a hyphen.
        If (RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.Ralf)) Then
            If InStr(sAktennummer, "+") > 0 Then
                sAktennummer = Replace(sAktennummer, "+", "-")
            End If
        End If

        sZeile = vbCrLf & sAktennummer & "z*" & vbCrLf

        If (Not RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.ZV9_Vorkehrungen_2018_10_30)) Then
            sLaenge = Right$(Str$(Val(sAktennummer) + 100), 2) & "z"
        Else
            sLaenge = Right$(Str$(Val(sAktennummer) + 10000), 4) & "z"
        End If

        If Len(sLaenge) = 3 Then
            sLaenge = "ZVT\" & sLaenge
        ElseIf Len(sLaenge) = 5 And Val(Left$(sLaenge, 4)) > 0 Or sLaenge = "0000z" Then
            sLaenge = "ZVTNEU\" & Left$(sLaenge, 2) & "\" & Right$(sLaenge, 3)
        End If

        sLaenge = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath) & sLaenge & postfix
        sDatei = RARuntime.Instance.RAStripFilename(sLaenge)
        sLaenge = Dir$(sLaenge, FileAttribute.Archive)
        If sLaenge > "" Then
            ' Names containing a dot are skipped; without a matching line the result stays False.
            If InStr(sLaenge, ".") = 0 Then
                sNummer = My.Computer.FileSystem.ReadAllText(sDatei & "\" & sLaenge)
                If InStr(1, vbCrLf & sNummer, sZeile, vbTextCompare) > 0 Then
                    SucheZVHauptkonto = True
                End If
            End If
        End If

    End Function

End Module
