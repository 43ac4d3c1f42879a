' Deletes every stored draft of one ZV-Akte and reports the outcome as an OperationResult.
' DeleteDrafts first removes barcode files under the pool's MB_SAVE tree, then checks the draft
' directory and deletes the three kinds of PfÜB draft and the ZVA draft there, merging all failure
' messages into one result. File names come from the Akte's running number, its year modulo 100
' and either its Unterkonto or Unteraktennummer; the public name builders let other code locate
' the same files.
Option Explicit On
Option Infer Off

Imports System.IO
Imports selvolio.zv.Akten
Imports Selvolio.ZV.Core

Namespace Foko.IO
    Friend Class ZvDraftUtils

        ''' <summary>
        ''' Shared runtime instance whose RAPlatz.sPoolPath is the root for both the draft directory
        ''' and MB_SAVE.
        ''' </summary>
        Private Shared ReadOnly raMain As galvolin.common.ramain.RARuntime = galvolin.common.ramain.RARuntime.Instance

        ''' <summary>
        ''' Empty constructor; every operation is Shared and needs no instance.
        ''' </summary>
        Public Sub New()
        End Sub

#Region "Öffentlich: Löschung ALLER Entwürfe zu einer ZV-Akte"
        ''' <summary>
        ''' Löscht von der angegebenen ZV-Akte alle existierenden Entwürfe. Soll Bestandteil des Shred-Prrozesses sein.
        ''' </summary>
        ''' <param name="zvakte"></param>
        Public Shared Function DeleteDrafts(zvakte As ZvAktennummer) As OperationResult
            ' Löscht alle vorhandenen Barcodefiles des Briefkopfes "entwurf"
            Dim boOpResultBarcodeFiles As OperationResult = DeleteBarcodeFiles(zvakte)
            ' Barcode deletion has already run at this point; if the draft directory is missing or
            ' empty the method returns Cancelled and the barcode result is not reported.
            Dim draftDirectory As String = System.IO.Path.Combine(raMain.RAPlatz.sPoolPath, "zvt\zvm\entwurf")
            If Not System.IO.Directory.Exists(draftDirectory) Then
                Return New OperationResult(ResultState.Cancelled, "Das Entwurfsverzeichnis existiert nicht.")
            End If
            Try
                ' An error while listing the directory ends the method with Failed before any
                ' draft file is touched.
                Dim anzFiles As Integer = System.IO.Directory.GetFiles(draftDirectory).Length
                If anzFiles = 0 Then
                    Return New OperationResult(ResultState.Cancelled, "Das Entwurfsverzeichnis ist leer.")
                End If
            Catch ex As Exception
                Return New OperationResult(ResultState.Failed, "Zugriff auf das Entwurfsverzeichnis: " + ex.Message)
            End Try

            Dim pfuebResult As OperationResult = DeletePfübDrafts(zvakte, draftDirectory)
            Dim zvaDraftResult As OperationResult = DeleteZvaDraft(zvakte, draftDirectory)
            ' Succeeded only when all three steps are Good; otherwise messages of the failed steps
            ' are joined by line breaks in the order PfÜB, ZVA, barcode, the last two with a
            ' prefix.
            If pfuebResult.Good AndAlso zvaDraftResult.Good AndAlso boOpResultBarcodeFiles.Good Then
                Return New OperationResult(ResultState.Succeeded, "")
            Else
                Dim gesamtmeldung As String = String.Empty
                If Not pfuebResult.Good Then
                    gesamtmeldung = pfuebResult.Message
                End If
                If Not zvaDraftResult.Good Then
                    If Not String.IsNullOrEmpty(gesamtmeldung) Then
                        gesamtmeldung += vbCrLf
                    End If
                    gesamtmeldung += "Löschung des ZVA-Entwurfes: " & zvaDraftResult.Message
                End If
                If Not boOpResultBarcodeFiles.Good Then
                    If Not String.IsNullOrEmpty(gesamtmeldung) Then
                        gesamtmeldung += vbCrLf
                    End If
                    gesamtmeldung += "Löschung von Barcode-Dateien: " & boOpResultBarcodeFiles.Message
                End If
                Return New OperationResult(ResultState.Failed, gesamtmeldung)
            End If
        End Function

#End Region

#Region "Löschen von Drafts: Barcode-Dateien"

        ''' <summary>
        ''' Searches each subdirectory of MB_SAVE for a "barcode" folder and deletes matching PDFs
        ''' there. Failures are collected per file instead of thrown, so one locked file does not
        ''' stop the rest; any collected message makes the result Failed.
        ''' </summary>
        Private Shared Function DeleteBarcodeFiles(zvakte As ZvAktennummer) As OperationResult
            ' Muster der Barcode-Dateien
            Dim barcodeFilePattern As String = GetBarcodeFilePattern(zvakte)
            ' Arbeitsordner der temporären Barcode-Dateien
            Dim pfad As String = System.IO.Path.Combine(raMain.RAPlatz.sPoolPath, "MB_SAVE")
            Dim errormessage As New Text.StringBuilder

            ' 2. Verzeichnisebene durchlaufen
            For Each user As String In Directory.GetDirectories(pfad)
                ' Unterordner "barcode" durchlaufen
                For Each barcodedir As String In Directory.GetDirectories(user, "barcode")
                    ' Welche Dateien passen auf das Muster?
                    For Each barcodefile As String In Directory.GetFiles(barcodedir, barcodeFilePattern)
                        ' Beziehe Dateinamen und Dateiname der Parameterdatei ein
                        Dim dateinameteile As String() = Path.GetFileName(barcodefile).Split("_"c)
                        ' The name part before the first "_" identifies the document, e.g.
                        ' "BC7_123_21.pdf" gives "BC7", whose parameter file is "BC7.brc" beside
                        ' the PDF.
                        Dim def As String = String.Format("{0}.brc", Path.Combine(Path.GetDirectoryName(barcodefile), dateinameteile(0)))
                        Try
                            System.IO.File.Delete(barcodefile)
                            ' Parameterdatei löschen
                            If System.IO.File.Exists(def) Then
                                System.IO.File.Delete(def)
                                ' übrige Dateien des Dokuments clean_up
                                Dim patt As String = String.Format("{0}.???", dateinameteile(0))
                                ' Only when the .brc file existed are the document's other files
                                ' removed: every "<part>.???" in the folder one level above the
                                ' barcode folder.
                                For Each li As String In Directory.GetFiles(Path.GetDirectoryName(barcodedir), patt)
                                    System.IO.File.Delete(li)
                                Next
                            End If
                        Catch ex As Exception
                            errormessage.AppendLine(ex.Message)
                        End Try
                    Next
                Next
            Next
            Dim fehlermessage As String = errormessage.ToString
            If String.IsNullOrEmpty(fehlermessage) Then
                Return New OperationResult(ResultState.Succeeded, "")
            Else
                Return New OperationResult(ResultState.Failed, fehlermessage)
            End If
        End Function

        Private Shared Function GetBarcodeFilePattern(zvakte As ZvAktennummer) As String
            If zvakte.Unteraktennummer > 0 Then
                ' Unteraktennummer takes precedence over Unterkonto here; number 123, year 2021
                ' and Unteraktennummer 2 give "BC*_123_21-2.pdf", and "{1:00}" pads years such as
                ' 2005 to "05".
                Return String.Format("BC*_{0}_{1:00}-{2}.pdf", zvakte.LaufendeNummer, zvakte.Jahrgang Mod 100, zvakte.Unteraktennummer)

            ElseIf Not String.IsNullOrEmpty(zvakte.Unterkonto) Then
                ' Unterkonto "03" gives "BC*_123_21*Ukto*-03.pdf"; the plain case gives
                ' "BC*_123_21.pdf".
                Return String.Format("BC*_{0}_{1:00}*Ukto*-{2}.pdf", zvakte.LaufendeNummer, zvakte.Jahrgang Mod 100, zvakte.Unterkonto)
            Else
                Return String.Format("BC*_{0}_{1:00}.pdf", zvakte.LaufendeNummer, zvakte.Jahrgang Mod 100)
            End If
        End Function
#End Region

#Region "Löschen von Drafts: PfÜB-Dokumente"
        ''' <summary>
        ''' Löscht in Ra.Main alle (zu einer bestimmten ZvAktennummer gehörenden) PfÜB-Entwürfe
        ''' </summary>
        ''' <param name="zvakte">ZvAktennummer</param>
        Private Shared Function DeletePfübDrafts(zvakte As ZvAktennummer, draftdirectory As String) As OperationResult
            ' All three kinds are tried in this order, and a draft file that does not exist counts
            ' as success.
            Dim pfuebDokumentarten() As PfübArtEnum = New PfübArtEnum() {PfübArtEnum.Geld, PfübArtEnum.Unterhalt, PfübArtEnum.Durchsuchung}
            Dim sb As String = String.Empty
            For Each pfuebDokumentart As PfübArtEnum In pfuebDokumentarten
                Dim pfuebDraftFilepath As String = System.IO.Path.Combine(draftdirectory, GetPfübDraftFilename(zvakte, pfuebDokumentart))
                If System.IO.File.Exists(pfuebDraftFilepath) Then
                    Try
                        System.IO.File.Delete(pfuebDraftFilepath)
                    Catch ex As Exception
                        ' Failures accumulate one per line, each prefixed with the kind's context
                        ' text, so one Failed result lists every file that could not be deleted.
                        If Not String.IsNullOrEmpty(sb) Then
                            sb += vbCrLf
                        End If
                        Dim herkunft As String = "Löschung Entwurf " & GetPfübContext(pfuebDokumentart) & ": "
                        sb += herkunft + ex.Message
                    End Try
                End If
            Next
            If String.IsNullOrEmpty(sb) Then
                Return New OperationResult(ResultState.Succeeded, "")
            Else
                Return New OperationResult(ResultState.Failed, sb)
            End If
        End Function

        ''' <summary>
        ''' Selects file prefix and context text; a value outside these three yields empty strings
        ''' from both helpers.
        ''' </summary>
        Public Enum PfübArtEnum
            Durchsuchung = 0
            Geld = 1
            Unterhalt = 2
        End Enum
        ''' <summary>
        ''' Liefert den Dateinamen eines PfÜB-Entwurfes der angegebenen Art
        ''' </summary>
        ''' <returns></returns>
        Public Shared Function GetPfübDraftFilename(zvakte As ZvAktennummer, pfübart As PfübArtEnum) As String
            ' E.g. Geld for Akte 123 of 2021 with neither Unterkonto nor Unterakte gives
            ' "GP_123_21.ini".
            Dim pfx As String = GetPfübPrefix(pfübart)
            Dim sfx As String = GetPfübSuffix(zvakte)
            Return pfx & sfx & ".ini"
        End Function
        Public Shared Function GetPfübContext(pfübart As PfübArtEnum) As String
            Select Case pfübart
                Case PfübArtEnum.Durchsuchung
                    Return "Richterliche Durchsuchungsanordnung"
                Case PfübArtEnum.Geld
                    Return "PfÜB wegen gewöhnlicher Geldforderungen"
                Case PfübArtEnum.Unterhalt
                    Return "PfÜB wegen Unterhaltsforderungen"
                Case Else
                    Return String.Empty
            End Select
        End Function
        Private Shared Function GetPfübPrefix(pfübart As PfübArtEnum) As String
            Select Case pfübart
                Case PfübArtEnum.Durchsuchung
                    Return "DA_"
                Case PfübArtEnum.Geld
                    Return "GP_"
                Case PfübArtEnum.Unterhalt
                    Return "UP_"
                Case Else
                    Return String.Empty
            End Select
        End Function

        ''' <summary>
        ''' Unlike the barcode pattern, Unterkonto wins over Unteraktennummer here: "123_21-03" for
        ''' Unterkonto "03", "123_21+2" for Unteraktennummer 2, otherwise "123_21".
        ''' </summary>
        Private Shared Function GetPfübSuffix(zvakte As ZvAktennummer) As String
            'Signatur "AKTENJAHR"(2-stellig)_"AKTENNUMMER"_0_"UNTERKONTO"( == ZVA-Entwurf, IP-Versand || Standarddruck)
            Dim fileCtrlChunk1 As String = (zvakte.Jahrgang Mod 100).ToString("00")
            If Not String.IsNullOrWhiteSpace(zvakte.Unterkonto) Then
                Return String.Format("{0}_{1}-{2}", zvakte.LaufendeNummer, fileCtrlChunk1, zvakte.Unterkonto)
            ElseIf zvakte.Unteraktennummer > 0 Then
                Return String.Format("{0}_{1}+{2}", zvakte.LaufendeNummer, fileCtrlChunk1, zvakte.Unteraktennummer)
            Else
                Return String.Format("{0}_{1}", zvakte.LaufendeNummer, fileCtrlChunk1)
            End If
        End Function

#End Region

#Region "Löschen von Drafts: ZVA-Entwurf"
        ''' <summary>
        ''' Löscht den ZVA-Entwurf durch direkten Dateizugriff
        ''' </summary>
        ''' <param name="zvakte"></param>
        ''' <param name="draftdirectory"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Shared Function DeleteZvaDraft(zvakte As ZvAktennummer, draftdirectory As String) As OperationResult
            ' A missing ZVA draft is not an error; only a failed deletion returns Failed, carrying
            ' just the exception text.
            Dim zvaDraftFilepath As String = System.IO.Path.Combine(draftdirectory, GetZvaDraftFilename(zvakte))
            If System.IO.File.Exists(zvaDraftFilepath) Then
                Try
                    System.IO.File.Delete(zvaDraftFilepath)
                Catch ex As Exception
                    Return New OperationResult(ResultState.Failed, ex.Message)
                End Try
            End If
            Return New OperationResult(ResultState.Succeeded, "")
        End Function

        ''' <summary>
        ''' The year is not padded, so 2005 becomes "5", unlike the PfÜB and barcode names.
        ''' Unterkonto "03" gives "ZVA_123_21_0_03.xml"; otherwise the Unteraktennummer follows,
        ''' e.g. "ZVA_123_21_2_.xml", or "ZVA_123_21_0_.xml" when it is zero.
        ''' </summary>
        Public Shared Function GetZvaDraftFilename(zvakte As ZvAktennummer) As String
            Dim jahrGekuerzt As Integer = zvakte.Jahrgang Mod 100

            If Not String.IsNullOrWhiteSpace(zvakte.Unterkonto) Then
                Return String.Format("ZVA_{0}_{1}_0_{2}", zvakte.LaufendeNummer, jahrGekuerzt, zvakte.Unterkonto) & ".xml"
            Else
                Return String.Format("ZVA_{0}_{1}_{2}_", zvakte.LaufendeNummer, jahrGekuerzt, zvakte.Unteraktennummer) & ".xml"
            End If
        End Function

#End Region
    End Class
End Namespace
