Imports System.IO
Imports galvolin.common.ramain

Partial Public Class AdressenClass

    ''' <summary>
    ''' Name search in the pool's name index (NAM\ file of the name's first letter), the way the
    ''' index is kept without SQL Server: every line that holds sName gives an address number; the
    ''' address is read and added to colDaten when its main name starts with sName and, with
    ''' sVorname, its first name starts with sVorname. sName is upper case; with bNameZusatz it
    ''' ends in "*" and the name suffix (e.g. "MEIER*VON").
    ''' </summary>
    Private Function SucheNachNamen(ByVal sName As String, ByVal sVorname As String, ByRef colDaten As colSuchNachnamenEx,
                                    ByVal bKeineDatenPools As Boolean, ByVal bAnsprechpartner As Boolean, ByVal bNameZusatz As Boolean) As Boolean
        Dim sSuch As String = sName
        If bNameZusatz Then sSuch = Left(sSuch, InStr(sSuch & "*", "*") - 1).Trim()
        If sSuch.Length = 0 Then Return False
        Dim sPool As String = If(msNeuerDatenPath.Length > 0, msNeuerDatenPath, RAPLATZ.sPoolPath)
        Dim sRest As String = String.Empty
        Dim sDatei As String = Path.Combine(Path.Combine(sPool, "NAM"), DateinameFürNam(LCase(sSuch), sRest))
        If Not File.Exists(sDatei) Then Return False
        Dim bAOCX As Boolean = InStr(RARuntime.Instance.RADat(260), "AOCX") > 0
        Dim gefunden As New List(Of Integer)
        For Each sZeile As String In File.ReadAllLines(sDatei, System.Text.Encoding.Default)
            If UCase(RARuntime.Instance.RAToAnsi(sZeile)).Contains(sSuch) = False Then Continue For
            Dim sNr As String = If(bAOCX, Left(sZeile, 5), Left(sZeile, InStr(sZeile & "|", "|") - 1)).Trim()
            Dim lNr As Integer = CInt(Val(sNr))
            If lNr <= 0 OrElse gefunden.Contains(lNr) Then Continue For
            Dim adr As New Adresse
            GetAdresse(lNr.ToString(), adr)
            Dim sZusatz As String = String.Empty
            If Not UCase(namenszusatz(adr.Nam, sZusatz, 0)).Trim().StartsWith(sSuch) Then Continue For
            If sVorname.Length > 0 AndAlso Not UCase(adr.Vor).Trim().StartsWith(sVorname.Trim()) Then Continue For
            gefunden.Add(lNr)
            Dim info As New clsAdrInfo With {
                .lAdressnummer = lNr, .sDatenpoolbezeichnung = sPool, .bAktuellerDatenpool = True,
                .sNachname = adr.Nam, .sVorname = adr.Vor, .sPostleitzahl = adr.PLZ, .sOrt = adr.Ort, .sStraße = adr.Stra,
                .sSelektionskennzeichen = adr.Sel, .sAdresszusatz = adr.Zus, .sTelefon1 = adr.Tel, .sTelefax = adr.fax,
                .sTelefon2 = adr.Tel_2, .sMobil = adr.sMobilTelefon, .sGebDat = String.Empty, .sEMail = adr.MAIL,
                .sGerichtskennzahl = String.Empty, .sVertreter = String.Empty, .sAnsprechpartner = String.Empty}
            info.sStringEintrag = String.Join(vbTab, {lNr.ToString(), sPool, info.sNachname, info.sVorname, info.sPostleitzahl,
                info.sOrt, info.sStraße, info.sSelektionskennzeichen, info.sAdresszusatz, info.sTelefon1, info.sTelefax,
                info.sTelefon2, info.sMobil, info.sGebDat, info.sEMail})
            colDaten.Add(info)
        Next
        Return colDaten.Count > 0
    End Function

End Class
