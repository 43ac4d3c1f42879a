' Builds the PDF file name of an Akte book from an Aktennummer and an optional DMS folder. The
' name packs the Akte number, a short designation, the names of the first Anspruchsteller and
' first Anspruchsgegener, the folder and the license number. It uses "_", "~" and "#" as
' separators. Each free-text part goes through replaceConventionChars first, so it cannot contain
' those separators. User Akten take a separate path that uses the user's name from the settings
' and no party names.
Imports galvolin.bu.dms.DMSData

Namespace Data.EABuch

    Public Class clsEAkteBuchFilenameConvention

        ''' <summary>
        ''' After MakeFileSystemFriendly, "#" and "~" become "%" and "_" becomes "=". This keeps a
        ''' name part from being read as a separator in the finished file name.
        ''' </summary>
        Shared Private Function replaceConventionChars(sIn As String) As String
            Return sIn.MakeFileSystemFriendly(New List(Of Char)(), "%"c).Replace("#", "%").Replace("_", "=").Replace("~", "%")
        End Function

        Shared Function makeFilename(aktenNrObj As Aktennummer, dmsfolder As DMSDocumentFolder) As String
            Dim sRet As String = String.Empty
            ' User Akten are routed away before any party lookup is done.
            If aktenNrObj.IstBenutzerAkte = True Then
                sRet = makeFilename4BenutzerAkte(aktenNrObj, dmsfolder)
            Else
                With aktenNrObj
                    If .UnterAkte > 0 Then
                        ' Example: Nummer 123, Jahrgang2 24 and Referat 5 give "123-2405"; with
                        ' UnterAkte 2 the result is "123-24-205". Referat is padded to two digits.
                        sRet = $"{ .Nummer }-{ .Jahrgang2 }-{ .UnterAkte }{ .Referat:00}"
                    Else
                        sRet = $"{ .Nummer }-{ .Jahrgang2 }{ .Referat:00}"
                    End If

                    Dim sAktenBez As String = .AktenBezeichnungKurz
                    ' Truncation happens before escaping, so the limit applies to the raw
                    ' designation.
                    If sAktenBez.Length > 20 Then
                        sAktenBez = sAktenBez.Substring(0, 20)
                    End If
                    sAktenBez = replaceConventionChars(sAktenBez)
                    sAktenBez = "_" & sAktenBez

                    Dim sAktenBez1 As String = String.Empty  'Spielfeld1_n;

                    ' Only the first Anspruchsteller is used. Its name follows the designation
                    ' directly, with no separator of its own.
                    For Each obj As galvolin.stm.clsAktenbeteiligter In .Beteiligte
                        If obj.lBeteiligtenArt = galvolin.stm.RABeteiligtenArt.Anspruchsteller Then
                            sAktenBez1 = getNameFrom(obj.lAdressnummer)
                            sAktenBez1 = replaceConventionChars(sAktenBez1)
                            Exit For
                        End If
                    Next

                    Dim sAktenBez2 As String = String.Empty
                    For Each obj As galvolin.stm.clsAktenbeteiligter In .Beteiligte
                        If obj.lBeteiligtenArt = galvolin.stm.RABeteiligtenArt.Anspruchsgegener Then
                            sAktenBez2 = getNameFrom(obj.lAdressnummer)
                            sAktenBez2 = replaceConventionChars(sAktenBez2)
                            Exit For
                        End If
                    Next
                    ' The "~" is added even when there is no Anspruchsgegener, so this separator
                    ' is always present.
                    sAktenBez2 = "~" & sAktenBez2
                    sRet = sRet & sAktenBez & sAktenBez1 & sAktenBez2
                    'append DMS-Ordner/End if

                    If (dmsfolder IsNot Nothing) Then
                        Dim sDMSOrdnerName As String = replaceConventionChars(dmsfolder.Name)
                        ' The folder is appended as "_Name(ID)", and only when a folder is given.
                        sRet = sRet & "_" & sDMSOrdnerName & "(" & dmsfolder.ID & ")"
                    End If
                    'append DMS-Ordner/End if
                    'append Client-ID
                    sRet = sRet & "#" + clsEABuch.TheRALizenzNrForFile
                    'append Client-ID

                    'append Extension
                    sRet = sRet & ".pdf"
                    'append Extension
                End With
            End If
            Return sRet
        End Function

        Shared Function makeFilename4BenutzerAkte(aktenNrObj As Aktennummer, dmsfolder As DMSDocumentFolder) As String
            Dim sRet As String
            With aktenNrObj
                If .UnterAkte > 0 Then
                    sRet = $"{ .Nummer }-{ .Jahrgang2 }-{ .UnterAkte }{ .Referat:00}"
                Else
                    sRet = $"{ .Nummer }-{ .Jahrgang2 }{ .Referat:00}"
                End If

                Dim sAktenBez As String = "Unbekannt"
                ' CShort throws an OverflowException when Nummer is outside the Short range.
                ' Unknown user numbers fall back to "Unbekannt".
                If Main.Settings.arBenutzer().ContainsKey(CShort(aktenNrObj.Nummer)) Then
                    sAktenBez = Main.Settings.arBenutzer()(CShort(aktenNrObj.Nummer)).Name
                End If
                If sAktenBez.Length > 20 Then
                    sAktenBez = sAktenBez.Substring(0, 20)
                End If
                sAktenBez = replaceConventionChars(sAktenBez)
                sAktenBez = "_" & sAktenBez

                Dim sAktenBez1 As String = String.Empty  'Spielfeld1_n;

                Dim sAktenBez2 As String = String.Empty
                ' User Akten have no parties, but the empty party slot and the "~" keep the same
                ' layout as makeFilename.
                sAktenBez2 = "~" & sAktenBez2
                sRet = sRet & sAktenBez & sAktenBez1 & sAktenBez2
                'append DMS-Ordner/End if
                If (dmsfolder IsNot Nothing) Then
                    Dim sDMSOrdnerName As String = replaceConventionChars(dmsfolder.Name)
                    sRet = sRet & "_" & sDMSOrdnerName & "(" & dmsfolder.ID & ")"
                End If
                'append DMS-Ordner/End if
                'append Client-ID
                sRet = sRet & "#" + clsEABuch.TheRALizenzNrForFile
                'append Client-ID


                'append Extension
                sRet = sRet & ".pdf"
                'append Extension

            End With
            Return sRet
        End Function

        ''' <summary>
        ''' Any exception from the lookup yields Nothing instead of being passed on.
        ''' </summary>
        Shared Private Function getAdresse(lAdressNr As Long) As galvolin.stm.Adresse
            Dim s As New galvolin.stm.AdressenClass
            Dim rMandant As New galvolin.stm.Adresse
            Try
                s.GetAdresse(lAdressNr.ToString, rMandant, "", "", True, True)
            Catch ex As Exception
                rMandant = Nothing
            End Try
            Return rMandant
        End Function

        ''' <summary>
        ''' A missing address gives an empty string, so that name part simply drops out of the file
        ''' name.
        ''' </summary>
        Shared Private Function getNameFrom(lAdrNr As Long) As String
            Dim sRet As String
            Dim adr As galvolin.stm.Adresse = getAdresse(lAdrNr)
            If adr IsNot Nothing Then
                sRet = adr.Vor_Nachname
            Else
                sRet = String.Empty
            End If

            Return sRet
        End Function


    End Class

End Namespace
