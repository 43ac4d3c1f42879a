' Copies the selection criteria of a FokoFilter onto a clsFilter, clearing and refilling its lists
' and overwriting most scalar fields. Aktenarten are merged into one bitmask. Whenever info values
' or a Sachstand key are set, the target's read mode gains the raEnumAkteInfos_lesen flag. Of the
' fields written, lLeseArt is only ever widened, and lAdressnummerBeteiligter keeps its previous
' value when no Aktenbeteiligter is given.
Imports selvolio.zv.Foko
Imports galvolin.stm

Namespace Akten
    Public Module FilterExtensions
        <Runtime.CompilerServices.Extension()>
        Public Sub Assign(filter As clsFilter, quelle As FokoFilter)
            filter.sVonAktennummer = quelle.AkteVon.AsAktennummer
            filter.sBisAktennummer = quelle.AkteBis.AsAktennummer

            ' Reset before OR-ing, so an empty Aktenarten list gives 0 and earlier types are
            ' dropped; for example, values 1 and 4 combine to 5.
            filter.lAktenTyp = 0
            For Each aktenart In quelle.Aktenarten
                filter.lAktenTyp = filter.lAktenTyp Or aktenart
            Next
            ' Each list is cleared and refilled, so the target ends with exactly the source's
            ' entries; the Any checks only skip empty loops.
            filter.Sachbearbeiter.Clear()
            If quelle.Aktensachbearbeiter.Any() Then
                For Each sachbearbeiter As String In quelle.Aktensachbearbeiter
                    filter.Sachbearbeiter.Add(sachbearbeiter)
                Next
            End If
            filter.Referate.Clear()
            If quelle.Referate.Any() Then
                For Each referat In quelle.Referate
                    filter.Referate.Add(referat)
                Next
            End If
            filter.Aktenkennzeichen.Clear()
            If quelle.Aktenkennzeichen.Any() Then
                For Each kennzeichen In quelle.Aktenkennzeichen
                    filter.Aktenkennzeichen.Add(kennzeichen)
                Next
            End If
            filter.Infos.Clear()
            If quelle.Akteninfos.Any() Then
                ' Reading Akteninfos is switched on only when infos are filtered; the flag is
                ' OR-ed in, so an earlier flag is never cleared here.
                filter.lLeseArt = filter.lLeseArt Or clsAktenroutinen.raEnumlleseart.raEnumAkteInfos_lesen
                For Each info As Integer In quelle.Akteninfos
                    filter.Infos.Add(info)
                Next
            End If
            If quelle.Aktenbeteiligter.HasValue Then
                filter.lAdressnummerBeteiligter = quelle.Aktenbeteiligter.Value
            End If
            ' Nothing or empty becomes an empty string, so the field is never left Nothing.
            filter.sMandantoGegner_Aktenkurz = If(String.IsNullOrEmpty(quelle.Name), String.Empty, quelle.Name)
            If Not String.IsNullOrEmpty(quelle.SachstandKey) Then
                filter.lLeseArt = filter.lLeseArt Or clsAktenroutinen.raEnumlleseart.raEnumAkteInfos_lesen
                filter.sSachstand = quelle.SachstandKey
            End If
            ' Ausschließlich sets both flags, Einschließlich only bMitAbgelegtenAkten, and any
            ' other value leaves both False.
            filter.bMitAbgelegtenAkten = {FokoFilter.AbgelegteAkten.Ausschließlich, FokoFilter.AbgelegteAkten.Einschließlich}.Contains(quelle.AbgelegteAkte)
            filter.bNurAbgelegteAkten = quelle.AbgelegteAkte = FokoFilter.AbgelegteAkten.Ausschließlich
        End Sub

    End Module
End Namespace
