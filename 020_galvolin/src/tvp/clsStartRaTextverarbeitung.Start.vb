Namespace tvp

''' <summary>
''' Starts the office's word processor through its automation object and reports when it is ready
''' (TextverarbeitungBereitOderTimeOut). The word processor is a host program: CreateObject finds it
''' only where COM serves its ProgId; otherwise the start ends as wdResult_CreateObjectFailed.
''' </summary>
Partial Public Class clsStartRaTextverarbeitung

    Public Event TextverarbeitungBereitOderTimeOut(ByVal sender As Object, ByVal bTimeOut As Boolean)

    Public Property MsgHandle As Integer
    Public Property wdReturn As wdResultwert = wdResultwert.wdResult_uninitialisiert
    Public Property WordVersion As Integer
    Public Property sParameterAllgemein As String
    Public Property TimeOutWertInSekunden As Double = 30

    ''' <summary>The started word processor's automation object.</summary>
    Public Property oTextverarbeitung As Object

    Private ReadOnly _DokumenteZumOeffnen As New List(Of String)

    ''' <summary>A document the word processor opens when StarteEineTextverarbeitung has started it.</summary>
    Public Sub AddDokumentZumOeffnen(ByVal sDateiname As String)
        _DokumenteZumOeffnen.Add(sDateiname)
    End Sub

    Public Function StarteEineTextverarbeitung(ByVal eTextverarbeitung As raTextverarbeitung, ByVal eStartoption As WindowStyle) As Boolean
        Dim sProgId As String
        Select Case eTextverarbeitung
            Case raTextverarbeitung.raTV_bevorzugt, raTextverarbeitung.raTV_Winword
                sProgId = "Word.Application"
            Case Else
                wdReturn = wdResultwert.wdResult_SchnittstelleNichtEingerichtet
                Return False
        End Select

        Try
            oTextverarbeitung = CreateObject(sProgId)
        Catch ex As Exception
            oTextverarbeitung = Nothing
        End Try
        If oTextverarbeitung Is Nothing Then
            wdReturn = wdResultwert.wdResult_CreateObjectFailed
            Return False
        End If

        Try
            oTextverarbeitung.Visible = (eStartoption <> WindowStyle.Hide)
            WordVersion = CInt(Val(oTextverarbeitung.Version))
            For Each sDokument In _DokumenteZumOeffnen
                oTextverarbeitung.Documents.Open(FileName:=sDokument)
            Next
            wdReturn = wdResultwert.wdResult_Ok_Word
        Catch ex As Exception
            wdReturn = wdResultwert.wdResult_KeineKommunikationMitTV
        End Try
        RaiseEvent TextverarbeitungBereitOderTimeOut(Me, wdReturn <> wdResultwert.wdResult_Ok_Word)
        Return wdReturn = wdResultwert.wdResult_Ok_Word
    End Function

    Public Enum raTextverarbeitung
        raTV_bevorzugt = 0
        raTV_Winword = 1
        raTV_Kanzleitextverarbeitung = 2
        raTV_keine = 4
        Word = raTV_Winword
        raTVRAW = raTV_bevorzugt
        open4jet = raTV_Kanzleitextverarbeitung
    End Enum

    Public Enum WindowStyle
        Hide = 0
        NormalFocus = 1
        MinimizedFocus = 2
        MaximizedFocus = 3
        NormalNoFocus = 4
        MinimizedNoFocus = 6
    End Enum

    ''' <summary>Numbers as the callers' result values read them.</summary>
    Public Enum wdResultwert
        wdResult_uninitialisiert = -10
        wdResult_Ok_Word = 0
        wdResult_KeineKommunikationMitTV = -2
        wdResult_CreateObjectFailed = -4
        wdResult_SchnittstelleNichtEingerichtet = -5
        ufOK = wdResult_Ok_Word
        ''' <summary>The word processor answers, but did not take the job yet.</summary>
        ufNurVerbindungAufgebaut = 1
    End Enum
End Class
End Namespace
