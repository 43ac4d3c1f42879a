''' <summary>
''' Adds address rows to the STM dataset while skipping numbers already present.
''' </summary>
Friend Class STMDataSetHelper

    ''' <summary>
    ''' Returns False when the table already has a row for Adr.Nr. AlteAdr holds the last number
    ''' added, so a repeat of the same number is skipped as well.
    ''' </summary>
    Public Shared Function AddAdresse(ByVal Adr As Adresse, ByRef adressendata As STMdataset.AdressenTabDataTable, ByRef AlteAdr As String) As Boolean
        Dim vw As DataView
        Dim neueAdrNr As String
        vw = New DataView
        vw.Table = adressendata
        vw.RowFilter = "Adressnr=" & Adr.Nr
        If vw.Count > 0 Then
            Return False
        End If
        neueAdrNr = Adr.Nr
        If (Val(Adr.Nr) > 0 And AlteAdr <> neueAdrNr) Then
            AlteAdr = neueAdrNr
            Dim aadr As STMdataset.AdressenTabRow
            aadr = adressendata.NewAdressenTabRow()
            ' Val reads digits only up to the first non-digit, so "12a" is stored as 12. A zero or
            ' non-numeric number was already rejected by the check above.
            aadr.Adressnr = CInt(Val(Adr.Nr))
            aadr.K1 = Adr.Sel
            aadr.K2 = Adr.Selektion2
            aadr.Nachname = Adr.Nam
            aadr.Adresszusatz = Adr.Zus
            aadr.Vorname = Adr.Vor
            aadr.Straße = Adr.Stra
            aadr.PLZ = Adr.PLZ
            aadr.Ort = Adr.OrtNam
            aadr.Telefon = Adr.Tel
            aadr.Telefon2 = Adr.Tel_2
            aadr.Mobilnummer = Adr.sMobilTelefon
            adressendata.AddAdressenTabRow(aadr)
        End If
    End Function

    Public Shared Function AdresseErmitteln(ByVal clsAdressen As AdressenClass,
                                            ByVal AdrNr As String,
                                            ByRef adressendata As STMdataset.AdressenTabDataTable,
                                            ByRef AlteAdr As String,
                                            ByRef sSuchdatei As String) As Boolean
        Dim neueAdrNr As String
        Dim vw As DataView
        Dim Adr As Adresse
        Adr = New Adresse
        vw = New DataView
        vw.Table = adressendata
        vw.RowFilter = "Adressnr=" & AdrNr
        If vw.Count > 0 Then
            Return False
        End If
        ' The filter is cleared so the view no longer restricts the table.
        vw.RowFilter = ""
        If Len(AdrNr) > 0 And Val(AdrNr) > 0 Then
            clsAdressen.GetAdresse(AdrNr, Adr, "", sSuchdatei, True, False)
            neueAdrNr = AdrNr
            ' A row is added only when the loaded address has a positive Nr. A number that loads
            ' nothing adds no row.
            If Val(Adr.Nr) > 0 And AlteAdr <> neueAdrNr Then
                AlteAdr = neueAdrNr
                Dim aadr As STMdataset.AdressenTabRow
                aadr = adressendata.NewAdressenTabRow()
                aadr.Adressnr = CInt(Val(Adr.Nr))
                aadr.K1 = Adr.Sel
                aadr.K2 = Adr.Selektion2
                aadr.Nachname = Adr.Nam
                aadr.Adresszusatz = Adr.Zus
                aadr.Vorname = Adr.Vor
                aadr.Straße = Adr.Stra
                aadr.PLZ = Adr.PLZ
                aadr.Ort = Adr.OrtNam
                aadr.Telefon = Adr.Tel
                aadr.Telefon2 = Adr.Tel_2
                aadr.Mobilnummer = Adr.sMobilTelefon
                adressendata.AddAdressenTabRow(aadr)
            End If
        End If
    End Function

End Class
