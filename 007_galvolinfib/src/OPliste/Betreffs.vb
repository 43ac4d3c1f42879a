' Loads the subject lines that a case file stores for one participant and keeps them in three
' trimmed properties with placeholders resolved. HoleBetreff reads the file with its participants
' and picks the participant by address number. It merges that participant's up to three subject
' lines into one pipe-separated string, splits it back into Betreff1 to Betreff3, and then runs
' each line through the rubrum placeholder replacement.
Option Explicit On

Imports galvolin.common.contracts
Imports galvolin.common.ramain
Imports galvolin.stm

Namespace OPliste

Public Class Betreffs

    Private _Betreff1 As String
    Private _Betreff2 As String
    Private _Betreff3 As String
    Private _Beteiligtenart As RABeteiligtenArt

    Public Property Betreff1 As String
        Get
            Return _Betreff1
        End Get
        Set(value As String)
            _Betreff1 = value.Trim
        End Set
    End Property

    Public Property Betreff2 As String
        Get
            Return _Betreff2
        End Get
        Set(value As String)
            _Betreff2 = value.Trim
        End Set
    End Property

    Public Property Betreff3 As String
        Get
            Return _Betreff3
        End Get
        Set(value As String)
            _Betreff3 = value.Trim
        End Set
    End Property

    Public Property Beteiligtenart As RABeteiligtenArt
        Get
            Return _Beteiligtenart
        End Get
        Set(value As RABeteiligtenArt)
            _Beteiligtenart = value
        End Set
    End Property

    ''' <summary>
    ''' Returns True when lookup and substitution finish, and False after any exception, which is
    ''' shown in a message box. Beteiligtenart keeps its earlier value when no participant matches
    ''' and the address is not the first opponent's.
    ''' </summary>
    Public Function HoleBetreff(ByVal Akte As String, ByVal Adresse As String, ByVal beteiligter As RABeteiligtenArt) As Boolean
        Dim piPos As Integer
        Dim pcBetreff As String = ""
        Dim pXPlatzhalter As New galvolin.bu.wdm.XPlatzhalter(sAufruferInstanz:=Nothing)
        Try
            Dim oAkte As clsAkte
            With New clsAktenroutinen
                ' The file is read without taking a record lock, and only the participant data is
                ' requested.
                .AktenDLL_KeinenDatensatzLock = True
                oAkte = .getakte_net(Akte, clsAktenroutinen.raEnumlleseart.Beteiligte, False)
            End With
            Dim pcAdresse As String = Adresse
            ' For the first opponent's address, the subject comes from the first opponent's
            ' representative instead. If the address conversion stage is active and that
            ' representative has address 0, the opponent's own address is used again.
            If Val(Adresse) = oAkte.colAktenbeteiligte.LiefereBeteiligten(RABeteiligtenArt.Gegner, 1).lAdressnummer Then
                pcAdresse = oAkte.colAktenbeteiligte.LiefereBeteiligten(RABeteiligtenArt.GegnerVertreter, 1).lAdressnummer.ToString
                Beteiligtenart = RABeteiligtenArt.Gegner
                If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.Adressen) AndAlso CDbl(pcAdresse) = 0 Then
                    pcAdresse = Adresse
                End If
            End If
            ' Only the first participant with a matching address number counts. With no match the
            ' merged subject stays empty, so all three properties end up empty.
            For piIndex As Integer = 0 To oAkte.colAktenbeteiligte.Count - 1
                If Val(pcAdresse) = oAkte.colAktenbeteiligte(piIndex).lAdressnummer Then
                    Beteiligtenart = oAkte.colAktenbeteiligte(piIndex).lBeteiligtenArt
                    With oAkte.colAktenbeteiligte(piIndex)
                        pcBetreff = .sBetreffzeile1
                        If Len(.sBetreffzeile2) > 0 Then pcBetreff = pcBetreff & "|" & .sBetreffzeile2
                        If Len(.sBetreffzeile3) > 0 Then pcBetreff = pcBetreff & "|" & .sBetreffzeile3
                    End With
                    Exit For
                End If
            Next
            ' Joining and re-splitting drops an empty middle line: lines "A", "" and "C" give
            ' "A|C", so Betreff1 = "A", Betreff2 = "C" and Betreff3 = "".
            Betreff1 = ""
            Betreff2 = ""
            Betreff3 = ""
            piPos = InStr(pcBetreff, "|")
            If piPos > 0 Then
                Betreff1 = Left(pcBetreff, piPos - 1)
                pcBetreff = Mid(pcBetreff, piPos + 1)
                piPos = InStr(pcBetreff, "|")
                If piPos > 0 Then
                    Betreff2 = Left(pcBetreff, piPos - 1)
                    Betreff3 = Mid(pcBetreff, piPos + 1)
                Else
                    Betreff2 = pcBetreff
                End If
            Else
                Betreff1 = pcBetreff
            End If
            With pXPlatzhalter
                .xmodus = galvolin.bu.wdm.XPlatzhalter.XPLATZHALTER_BETRIEBSMODUS.Standard
                Betreff1 = .ReplaceRubrumWDM(oAkte, Akte, Betreff1, "")
                Betreff2 = .ReplaceRubrumWDM(oAkte, Akte, Betreff2, "")
                Betreff3 = .ReplaceRubrumWDM(oAkte, Akte, Betreff3, "")
            End With
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.ToString)
            Return False
        End Try
    End Function

End Class
End Namespace
