Imports log4net
Imports galvolin.stm

Namespace Akten

Public Module AktenExtensions

    ''' <summary>
    ''' Gibt den ersten Ansprechpartner zurück, der zu einer Adresse gehört oder <c>Nothing</c>, wenn 
    ''' die Adresse keine Ansprechpartner-Adresse ist oder wenn der Adresse kein Ansprechpartner in 
    ''' der Akte zugeordnet ist oder wenn Adresse oder Ansprechpartner nicht gefunden wurden.
    ''' </summary>
    ''' <param name="akte">Das Akten-Objekt</param>
    ''' <param name="adr">Die Adresse, für die der Ansprechpartner gefunden werden soll.</param>
    ''' <returns>Den Ansprechpartner oder <c>Nothing</c></returns>
    <System.Runtime.CompilerServices.Extension>
    Public Function GetAnsprechpartner( _
                    ByVal akte As galvolin.stm.clsAkte, _
                    ByVal adr As galvolin.stm.Adresse) As galvolin.stm.clsAnsprechpartner

        If akte Is Nothing Then Throw New ArgumentNullException("akte")
        If adr Is Nothing Then Throw New ArgumentNullException("adr")

        Dim adrNr = 0
        ' A non-numeric address number cannot match any party, so it returns Nothing rather than
        ' throwing.
        If Not Integer.TryParse(adr.Nr, adrNr) Then
            Return Nothing
        End If

        ' If several parties carry the same address number, only the first one found is used.
        Dim aktBet = _
            akte.colAktenbeteiligte.FirstOrDefault(Function(bet) bet.lAdressnummer = adrNr)

        'gefunden (die Adresse ist ein Akten-[Ansprechpartner] geworden)
        If aktBet Is Nothing Then Return Nothing

        ' Zero means no concrete contact was chosen on the party. Only the first entry of its
        ' contact list decides the result, and an empty list gives Nothing.
        If aktBet.lAnsprechpartnerNr = 0 Then
            'Es wurde kein konkreter ANsprechpartner ausgewählt,
            ' werden aber in der Akte als AP aufgeführt

            If aktBet.AnsprechpartnerListe.Any Then
                ' The selection-list marker is no real contact number, so the address's first
                ' contact is returned instead of matching by number.
                If aktBet.AnsprechpartnerListe.First.AnsprechpartnerNr = _
                    clsAktenbeteiligterAnsprechpartner.AnsprechpartnerNrWertFuerAuswahlliste Then
                    Return adr.colAnsprechpartner.FirstOrDefault()
                Else
                    Return adr.colAnsprechpartner.FirstOrDefault(Function(a) a.lAnsprechpartnerNr = _
                        aktBet.AnsprechpartnerListe.First.AnsprechpartnerNr)
                End If
            Else
                Return Nothing
            End If

        ElseIf aktBet.lAnsprechpartnerNr = 255 Then

            ' For Ansprechpartner aus der Adresse laden - und den als 
            ' Standardansprechpartner aus der Akte (255) zurückgeben
            ' Erster Eintrag reicht deshalb aus, da es nur maximal {1} gibt!
            Return adr.colAnsprechpartner.FirstOrDefault()

        Else
            'wir gehen davon aus, das es genau einen Treffer gibt:
            Return adr.colAnsprechpartner.FirstOrDefault(Function(a) a.lAnsprechpartnerNr = aktBet.lAnsprechpartnerNr)
        End If

    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function IsOk(akte As galvolin.stm.clsAkte) As Boolean

        If akte Is Nothing Then Throw New ArgumentNullException("akte")

        Dim log As ILog = LibFactory.GetLogger()
        log.Debug(String.Format("Akte.IsOk({0})..", If(akte IsNot Nothing, akte.sAktennummer, "leeres Akten-Objekt")))

        Dim ok As Boolean = False
        If Not akte Is Nothing Then
            ' Both a convertible creation date and a file number that is not empty or blank are
            ' needed. Either one missing gives False.
            If IsDate(akte.dtAnlagedatum) Then
                ok = Not String.IsNullOrWhiteSpace(akte.sAktennummer)
            End If
        End If

        log.Debug("Akte.IsOk.." & ok.ToString)
        Return ok

    End Function


    <System.Runtime.CompilerServices.Extension()>
    Public Function Aktennummer(ByVal akte As galvolin.stm.clsAkte) As Selvolio.ZV.Akten.Aktennummer

        ' Unlike the other methods, akte is not checked for Nothing here.
        Return Selvolio.ZV.Akten.Aktennummer.ParseSave(akte.sAktennummer)

    End Function


#Region "Beteiligte wegen Getrennte Adressverwaltung"


    <System.Runtime.CompilerServices.Extension()>
    Public Function Mandanten(akte As clsAkte) As IEnumerable(Of clsAktenbeteiligter)

        ' ToArray takes a snapshot, so later changes to the party collection do not show in the
        ' returned result.
        Return akte.colAktenbeteiligte _
            .Where(Function(b) b.lBeteiligtenArt = RABeteiligtenArt.Mandant) _
            .ToArray()

    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function Mandantenadressen(akte As clsAkte) As IEnumerable(Of galvolin.stm.Adresse)

        Return akte _
            .Mandanten() _
            .AsAdressen() _
            .ToArray()

    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function Gegner(akte As clsAkte) As IEnumerable(Of clsAktenbeteiligter)

        Return akte.colAktenbeteiligte _
            .Where(Function(b) b.lBeteiligtenArt = RABeteiligtenArt.Gegner) _
            .ToArray()

    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function Gegneradressen(akte As clsAkte) As IEnumerable(Of galvolin.stm.Adresse)

        Return akte _
            .Gegner() _
            .AsAdressen() _
            .ToArray()

    End Function

#End Region


End Module
End Namespace
