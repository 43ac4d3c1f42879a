' Static helpers for PDF and print files: deleting files and their empty GUID-style folders,
' checking and removing documents in the DMS e-file, and counting PDF pages. Each method handles
' its own errors, by returning a code or False or by passing them to GenerateError; no state is
' shared between calls. DeleteSubFolder only removes a folder that is already empty, so it has an
' effect only after the file inside, for example via LoescheDatei, is gone.
Imports System.IO
Imports galvolin.bu.dms
Imports galvolin.bu.dms.Data
Imports galvolin.common.xptrace
Imports galvolin.common.ramain

Public Class clsPDF
    ''' <summary>
    ''' Returns the folder holding Pfad only when its name matches the Like pattern {*-*-*-*-*} or
    ''' is exactly 32 characters long, and the folder has no entries; otherwise it returns Nothing.
    ''' For C:\Temp\{a-b-c-d-e}\x.pdf, the folder {a-b-c-d-e} qualifies once x.pdf is gone.
    ''' Exceptions, such as a missing folder, also give Nothing.
    ''' </summary>
    Private Shared Function GetSubfolder(ByVal Pfad As String) As String

        GetSubfolder = Nothing
        Try

            Dim sPfad = System.IO.Path.GetDirectoryName(Pfad)
            Dim sOrdner = Path.GetFileName(sPfad)
            If sOrdner Like "{*-*-*-*-*}" OrElse sOrdner.Length = 32 Then
                Dim di As New IO.DirectoryInfo(sPfad)
                If di.GetFileSystemInfos.Count = 0 Then 'leerer Ordner
                    Return sPfad
                End If
            End If
        Catch ex As Exception
            'Kein Fehler, wenn es ein Ordner ist
        End Try

    End Function

    Public Shared Function DeleteSubFolder(ByVal Pfad As String) As Boolean

        Dim sFolder = GetSubfolder(Pfad)

        If Not String.IsNullOrEmpty(sFolder) Then
            Try
                ' Without the recursive flag, Directory.Delete removes only an empty folder; any
                ' failure returns False.
                System.IO.Directory.Delete(sFolder)
                Return True
            Catch ex As IO.IOException

            Catch ex As Exception

            End Try
        End If

        Return False

    End Function

    Public Shared Function LoescheDatei(ByVal vsPfad As String, _
                                        Optional ByVal vsGrund As String = "") As Integer
        '-----------------------------------------------------
        'Datei löschen, falls sie schreibgeschützt is, entsprechende Option anbieten.
        'Gibt bei Abbruch d.Nutzers eine Negative Ganzzahl zurück, bei Fehler die Fehlernummer, ansonsten 0
        '-----------------------------------------------------
        LoescheDatei = 0
        Dim iErr As Integer = 0

        Try
            ' File.Delete does not throw for a missing file, so that case returns 0.
            File.Delete(vsPfad)
        Catch ex As Exception
            iErr = Err.Number
            ' Err.Number is derived from the caught exception. Codes 70 and 75 lead to a prompt
            ' only when vsGrund is non-empty; otherwise, as for every other code, the number is
            ' returned unchanged.
            Select Case iErr
                Case 70, 75 'Datei schreibgeschützt
                    If Len(vsGrund) > 0 Then
                        If MsgBox("Die Datei " & vsPfad & " ist schreibgeschützt." & vbCr & _
                                  "Soll die Datei trotzdem gelöscht werden?" _
                                  , vbYesNo, "Datei löschen") = vbYes Then
                            Err.Clear()
                            ' Setting only the archive attribute replaces the read-only flag so
                            ' that Kill can remove the file; the error number after Kill becomes
                            ' the result.
                            SetAttr(vsPfad, vbArchive)
                            If Err.Number = 0 Then
                                Kill(vsPfad)
                                iErr = Err.Number
                            End If
                        Else
                            ' Declining returns -1, which keeps a user abort apart from positive
                            ' error numbers.
                            iErr = -1
                        End If
                    End If
            End Select
        End Try
        If iErr <> 0 Then LoescheDatei = iErr

    End Function

    ''' <summary>
    ''' Both of these checks return True in every case.
    ''' </summary>
    Public Shared Function IstPDFmit2007verfuegbar() As Boolean

        Return True

    End Function

    Public Shared Function IstPDFmit2007installiert() As Boolean

        Return True

    End Function

    Public Shared Function AlsTextArchivieren() As Boolean
        ' Only the bit with value 2 of the default save format decides: a value of 3 returns
        ' False, a value of 1 returns True.
        If (galvolin.bu.dms.Data.DMSDocument.SaveFormatEAkteDefault And 2) = 2 Then
            AlsTextArchivieren = False
        Else
            AlsTextArchivieren = True
        End If
    End Function

    ''' <summary>
    ''' Überprüft, ob ein PDF (basierend auf dem Pfadparameter) in DMS bereits vorhanden ist.
    ''' </summary>
    ''' <param name="vsPfad">PDF, was 
    ''' geprüft werden soll.
    ''' </param>
    Public Shared Function IstDokumentInEAkte(ByVal vsPfad As String) As Boolean
        ' Queries by path only and returns True when at least one document matches. On an
        ' exception, GenerateError is called and the result stays False. The Finally block clears
        ' and disposes the list on every path, including the early Return.
        Dim dl As DMSDocumentList = Nothing
        Try
            dl = New DMSDocumentList
            dl.QueryDocuments(Nothing, Nothing, vsPfad)
            Return dl.Count > 0
        Catch
            GenerateError("clsPDF.IstDokumentInEAkte")
        Finally
            If dl IsNot Nothing Then
                dl.Clear()
                dl.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Prüfung, ob der e-Akten neben e-Akte noch Dateien führt
    ''' </summary>
    Public Shared Function GenerellDDarchivieren() As Boolean
        GenerellDDarchivieren = False
        ' If setting 607 contains ELO, the result is False. Otherwise the File flag of the active
        ' DMS modes decides, and any non-zero value converts to True.
        If InStr(RARuntime.Instance.RADat(607), "ELO") = 0 Then
            GenerellDDarchivieren = (RARuntime.Instance.RAGetActiveDMSModes() And DMSModes.File)
        End If

    End Function

    Public Shared Function AlteDDarchivieren(ByVal vsPfad As String, _
                                             Optional ByVal vbKeineDD As Boolean = False) As Integer
        ' Rückgabe:    0 wenn alles geklappt hat
        '            > 0 bei Fehler: Err-Code zurückgeben!
        '------------------------------------

        AlteDDarchivieren = 0
        Dim iError As Integer

        Try
            If Not GenerellDDarchivieren() Then Exit Function

            Dim dl As New DMSDocumentList
            ' A Delete result below 1 is returned as its absolute value, so -3 gives 3 and 0 gives
            ' 0 with no message. A result of 1 or more shows the archived message and returns 0.
            dl.QueryDocuments(CType(4, DMSModes), Nothing, vsPfad)

            iError = dl.Delete()

            If iError < 1 Then
                AlteDDarchivieren = Math.Abs(iError)
            Else
                RARuntime.Instance.RAMsgBoxEx("Druckdatei wurde in E-Akte archiviert", MsgBoxStyle.Information, "Löschen/Überschreiben")
            End If
        Catch
            ' Exceptions go to GenerateError, and the function then returns 0.
            GenerateError("clsPDF.AlteDDarchivieren")
        End Try
    End Function

    ''' <summary>
    ''' Prüft eine PDF Datei auf die Seitenanzahl ab
    ''' </summary>
    Public Shared Function GetAnzahlSeitenPDF(ByVal Dateiname As String) As Integer
        ' Returns 0 for a missing file or any error; otherwise the page count is read after
        ' PagesPerPage is set to PageCount1.
        GetAnzahlSeitenPDF = 0
        Try
            If File.Exists(Dateiname) Then
                Using pdf As New common.out.Printing.PrintDocument.PDFPrintDocument
                    pdf.FileName = Dateiname
                    pdf.PagesPerPage = common.out.Printing.PagesPerPage.PageCount1
                    GetAnzahlSeitenPDF = pdf.CountPages
                End Using
            End If
        Catch ex As Exception
            GenerateError("clsPDF.GetAnzahlSeitenPDF")
        End Try
    End Function

End Class
