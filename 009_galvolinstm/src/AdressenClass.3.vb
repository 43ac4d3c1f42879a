' Copies an existing address into a notary numbering range. NeueNotarAdresse reads the last used
' number from NADR.MRK under the notary path, loads the source address, saves it under the next
' number and writes that number back. It retries up to ten times, pausing 500 ms between attempts.
' A PutAdresse overload sets the error-display field before delegating.
Option Explicit On

Imports System.Net.Mail
Imports adressen.basedef
Imports ADODB
Imports talrevik.business.registerkarten
Imports galvolin.basedef
Imports galvolin.common.ramain
Imports Selvolio.Adressen.Shared
Imports Selvolio.Adressen.Shared.Entities
Imports galvolin.dat.vstDat
Imports Selvolio.Kbs.Shared.Adressdaten.Entities

Partial Public Class AdressenClass

    ''' <summary>
    ''' Returns the new notary number, or 0 when every attempt fails.
    ''' </summary>
    Public Function NeueNotarAdresse(ByRef NAdresse As Integer, ByRef NotarPath As String) As Integer

        Dim ADR As New Adresse

        Dim msb As String
        Dim msnadr As String
        Dim li As Integer
        Dim lnat As Integer

        For li = 0 To 9
            Try
                lnat = 0

                Dim sNewAdrnr As String = CStr(NAdresse)
                mbNotarAdrSpeichern = True
                msNotarPath = NotarPath

                Dim msNadrPath As String = NotarPath & "\nadr"
                RARuntime.Instance.RACreatePath(msNadrPath)
                msb = msNadrPath & "\NADR.MRK"
                If RARuntime.Instance.RAFileExist(msb) Then
                    ' Val takes the leading number of the file text, so text without one gives 0.
                    msnadr = Val(FileIO.FileSystem.ReadAllText(msb)).ToString
                Else
                    msnadr = 0
                End If

                GetAdresse(sNewAdrnr, ADR, "", "", True, False)

                ' Example: a marker of 4999 gives lnat 5000, and integer division by 1000 gives
                ' mlNotarnummer "5".
                lnat = msnadr + 1
                mlNotarnummer = CStr(lnat \ 1000)
                ' Keeps the source number on the record before Nr is replaced.
                ADR.lOrginalAdrnummer = Val(ADR.Nr)
                ADR.Nr = lnat.ToString

                PutAdresse(ADR, False, True)

                ' The marker is written only after PutAdresse returns, so a failed save retries
                ' with the same number.
                FileIO.FileSystem.WriteAllText(msb, lnat.ToString, False)
                mbNotarAdrSpeichern = False
                Exit For
            Catch ex As Exception

                ' On the tenth failure the error is shown and 0 is returned.
                If li = 9 Then
                    MsgBox(ex.Message.ToString & vbNewLine & ex.StackTrace.ToString, MsgBoxStyle.SystemModal + MsgBoxStyle.Critical + MsgBoxStyle.Question, "NeueNotarAdresse")
                    lnat = 0
                    Exit For
                Else
                    RARuntime.Instance.RABSleep(500)
                End If

            End Try

        Next

        NeueNotarAdresse = lnat

    End Function

    Private Function TryGetIsCommunicationDataIndexingActive() As Boolean
        Try
            ' Any exception while reading the setting counts as inactive.
            Return RARuntime.Instance.RADat(283).Contains("#namk#")
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Overloads Sub PutAdresse(ByRef ADR As Adresse, ByRef AdresseLöschen As Boolean, ByRef SchnellAnlage As Boolean, ByVal FehlermeldungenAnzeigen As Boolean)
        ' Kept in a field rather than passed, so it remains set after this call.
        mFehlermeldungenAnzeigen = FehlermeldungenAnzeigen
        PutAdresse(ADR, AdresseLöschen, SchnellAnlage)
    End Sub

End Class
