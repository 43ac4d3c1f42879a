' Provides the shared helpers for address records. It recognises a company's legal form from its
' name and turns it into display text and name suffixes. It also classifies salutation keys,
' splits street and place strings, and loads, saves and formats addresses. The legal-form table is
' read once from two tab-separated option files and merged into one case-insensitive dictionary,
' and every table lookup here reads it after InitRechtsformen. Name detection goes from
' PrepareFirmenname to ErmittleRechtsformEnumAusName to RechtsformEnumToString, and
' ErmittleRechtsformZusatzFuerFirmenAdresse uses that result to decide whether a suffix is still
' missing. Saving goes through the external AdressenClass and compares the stored record with the
' new one to write history entries.
Imports System.Text
Imports System.Text.RegularExpressions
Imports talrevik.business.stammdaten
Imports talrevik.business.stammdaten.CoreModel
Imports talrevik.central.generic.output
Imports Selvolio.Common.Settings
Imports selvolio.zv.Core
Imports galvolin.common.contracts

Namespace Adressen
Public Module AdressenUtils

    ''' <summary>
    ''' Evaluated once, on first access, from the runtime setting RADat(145): true when that text
    ''' contains the letter "B". Later changes to the setting are not seen by this process. It picks
    ''' the label "Anwaltskanzlei" over "Rechtsanwälte" in CreateAnredeMap and
    ''' AnredeschlüsselToString.
    ''' </summary>
    Private ReadOnly _anredeAnwaltskanzlei As New Lazy(Of Boolean)(Function() RaMain.RADat(145).IndexOf("B") > -1)

    Public ReadOnly Property AnredeAnwaltskanzlei As Boolean
        Get
            Return _anredeAnwaltskanzlei.Value
        End Get
    End Property

    ''' <summary>
    ''' Merged legal-form table keyed by short form, filled on first use by InitRechtsformen and
    ''' reused afterwards. Keys compare without regard to case because the dictionary comes from
    ''' GetRechtsformen with StringComparer.InvariantCultureIgnoreCase; Nothing means not loaded
    ''' yet.
    ''' </summary>
    Private _rechtsformen As IDictionary(Of String, RechtsformInfo) = Nothing

    ''' <summary>
    ''' Enthält alle Rechtsformen mit Langbezeichnung und Vertreterbezeichnung der Standard-Option-Datei AdrRecht.msk und AdrRechtSonstige.
    ''' </summary>
    Public Function GetRechtsformInfo(rechtsform As String) As RechtsformInfo
        ' Each method that reads _rechtsformen makes this call first, so the table is loaded
        ' before the lookup.
        InitRechtsformen()

        Dim rechtsformInfoInitial As RechtsformInfo = Nothing
        Dim rechtsformInfo As RechtsformInfo

        ' An unknown short form yields an empty entry marked SourceList.None instead of Nothing,
        ' so callers can read fields without a null check.
        If Not _rechtsformen.TryGetValue(rechtsform, rechtsformInfoInitial) Then
            rechtsformInfo = New RechtsformInfo()
            rechtsformInfo.Source = RechtsformInfo.SourceList.None
        Else
            rechtsformInfo = rechtsformInfoInitial
        End If

        Dim i = rechtsformInfo

        ' A fresh object is returned so that a caller changing its fields cannot alter the cached
        ' entry that other lookups share. Example: a missing key such as "xyz" returns a new
        ' instance whose Source is None and whose other fields hold their defaults.
        Return New RechtsformInfo() With
        {.Einzelfirma = i.Einzelfirma,
        .Langbezeichnung = i.Langbezeichnung,
        .Rechtsform = i.Rechtsform,
        .Source = i.Source,
        .Vertreterbezeichnung = i.Vertreterbezeichnung,
        .ZweistufigeVertreterVerkettung = i.ZweistufigeVertreterVerkettung}
    End Function

    ''' <summary>
    ''' Maps a detected legal form to its short display text. None gives an empty string, which
    ''' IsFirma and GetAdressInfo read as "no legal form found".
    ''' ErmittleRechtsformZusatzFuerFirmenAdresse compares these strings with stored legal forms, so
    ''' changing a spelling here changes which suffixes get appended.
    ''' </summary>
    Public Function RechtsformEnumToString(value As RechtsformEnum) As String
        Dim rechtsform = String.Empty

        Select Case value
            Case RechtsformEnum.ADÖR
                rechtsform = "AdöR"
            Case RechtsformEnum.AG
                rechtsform = "AG"
            Case RechtsformEnum.AG_AG
                rechtsform = "AG aG"
            Case RechtsformEnum.AG_IG
                rechtsform = "AG i.G."
            Case RechtsformEnum.AG_IL
                rechtsform = "AG i.L."
            Case RechtsformEnum.AG_CO
                rechtsform = "AG & Co."
            Case RechtsformEnum.AG_CO_KG
                rechtsform = "AG & Co. KG"
            Case RechtsformEnum.AG_CO_KG_IL
                rechtsform = "AG & Co. KG i.L."
            Case RechtsformEnum.AG_CO_OHG
                rechtsform = "AG & Co. OHG"
            Case RechtsformEnum.AG_CO_OHG_IL
                rechtsform = "AG & Co. OHG i.L."
            Case RechtsformEnum.AG_KOREA
                rechtsform = "AG koreanisches Recht"
            Case RechtsformEnum.AG_SCHWEIZ
                rechtsform = "AG nach Schweizer Recht"
            Case RechtsformEnum.AO
                rechtsform = "AO"
            Case RechtsformEnum.APS
                rechtsform = "APS"
            Case RechtsformEnum.AS_
                rechtsform = "AS" 'AS
            Case RechtsformEnum.BV
                rechtsform = "B.V."
            Case RechtsformEnum.BV_CO
                rechtsform = "B.V. & Co."
            Case RechtsformEnum.BV_CO_KG
                rechtsform = "B.V. & Co. KG"
            Case RechtsformEnum.BV_CO_OHG
                rechtsform = "B.V. & Co. OHG"
            Case RechtsformEnum.CV
                rechtsform = "C.V."
            Case RechtsformEnum.DAC
                rechtsform = "DAC"
            Case RechtsformEnum.DOO
                rechtsform = "D.o.o."
            Case RechtsformEnum.EG
                rechtsform = "e.G."
            Case RechtsformEnum.EG_IG
                rechtsform = "e.G. i.G."
            Case RechtsformEnum.EG_IL
                rechtsform = "e.G. i.L."
            Case RechtsformEnum.EK
                rechtsform = "e.K."
            Case RechtsformEnum.EKFM
                rechtsform = "e.Kfm."
            Case RechtsformEnum.EKFR
                rechtsform = "e.Kfr."
            Case RechtsformEnum.EV
                rechtsform = "e.V."
            Case RechtsformEnum.EV_IL
                rechtsform = "e.V. i.L."
            Case RechtsformEnum.EV_CO_KG
                rechtsform = "e.V. & Co. KG"
            Case RechtsformEnum.EWIV
                rechtsform = "EWIV"
            Case RechtsformEnum.GAG
                rechtsform = "gAG"
            Case RechtsformEnum.GBR
                rechtsform = "GbR"
            Case RechtsformEnum.GBR_CO_KG
                rechtsform = "GbR & Co. KG"
            Case RechtsformEnum.GBR_CO_OHG
                rechtsform = "GbR & Co. OHG"
            Case RechtsformEnum.GEMEINDE
                rechtsform = "Gemeinde"
            Case RechtsformEnum.GEMEINDEVERBAND
                rechtsform = "Gemeindeverband"
            Case RechtsformEnum.GEWERKSCHAFT
                rechtsform = "Gewerkschaft"
            Case RechtsformEnum.GGMBH
                rechtsform = "gGmbH"
            Case RechtsformEnum.GMBH
                rechtsform = "GmbH"
            Case RechtsformEnum.GMBH_IG
                rechtsform = "GmbH i.G."
            Case RechtsformEnum.GMBH_IL
                rechtsform = "GmbH i.L."
            Case RechtsformEnum.GMBH_CO
                rechtsform = "GmbH & Co."
            Case RechtsformEnum.GMBH_CO_GBR
                rechtsform = "GmbH & Co. GbR"
            Case RechtsformEnum.GMBH_CO_KG
                rechtsform = "GmbH & Co. KG"
            Case RechtsformEnum.GMBH_CO_KG_AA
                rechtsform = "GmbH & Co. KG aA"
            Case RechtsformEnum.GMBH_CO_KG_IL
                rechtsform = "GmbH & Co. KG i.L."
            Case RechtsformEnum.GMBH_CO_OHG
                rechtsform = "GmbH & Co. OHG"
            Case RechtsformEnum.GMBH_CO_OHG_IL
                rechtsform = "GmbH & Co. OHG i.L."
            Case RechtsformEnum.INCORPORATED
                rechtsform = "Inc."
            Case RechtsformEnum.INNUNG
                rechtsform = "Innung"
            Case RechtsformEnum.KDÖR
                rechtsform = "KdöR"
            Case RechtsformEnum.KFT
                rechtsform = "Kft."
            Case RechtsformEnum.KG
                rechtsform = "KG"
            Case RechtsformEnum.KG_AA
                rechtsform = "KG aA"
            Case RechtsformEnum.KG_IL
                rechtsform = "KG i.L."
            Case RechtsformEnum.KS
                rechtsform = "K/S"
            Case RechtsformEnum.KIRCHE_EVANGELISCH
                rechtsform = "evang. Kirche"
            Case RechtsformEnum.KIRCHE_KATHOLISCH
                rechtsform = "kath. Kirche"
            Case RechtsformEnum.KIRCHENGEMEINDE
                rechtsform = "Kirchengemeinde"
            Case RechtsformEnum.KIRCHLICHE_STIFTUNG
                rechtsform = "kirchliche Stiftung"
            Case RechtsformEnum.LAND
                rechtsform = "Land"
            Case RechtsformEnum.LANDKREIS
                rechtsform = "Landkreis"
            Case RechtsformEnum.LANDSCHAFTSVERBAND
                rechtsform = "Landschaftsverband"
            Case RechtsformEnum.LDA
                rechtsform = "Lda"
            Case RechtsformEnum.LLC
                rechtsform = "LLC"
            Case RechtsformEnum.LLP
                rechtsform = "LLP"
            Case RechtsformEnum.LTD
                rechtsform = "Ltd."
            Case RechtsformEnum.LTD_CO_KG
                rechtsform = "Ltd. & Co. KG"
            Case RechtsformEnum.NICHT_EINGETRAGENER_VEREIN
                rechtsform = "nicht eingetragener Verein"
            Case RechtsformEnum.NV
                rechtsform = "N.V."
            Case RechtsformEnum.OHG
                rechtsform = "OHG"
            Case RechtsformEnum.OHG_IL
                rechtsform = "OHG i.L."
            Case RechtsformEnum.PARTEI
                rechtsform = "Partei"
            Case RechtsformEnum.PARTG
                rechtsform = "Partnerschaftsgesellschaft"
            Case RechtsformEnum.PARTG_MBB
                rechtsform = "Partnerschaftsgesellschaft mbB"
            Case RechtsformEnum.PARTNERSCHAFT
                rechtsform = "Partnerschaft"
            Case RechtsformEnum.PARTNERSCHAFT_IL
                rechtsform = "Partnerschaft i.L."
            Case RechtsformEnum.PLC
                rechtsform = "PLC"
            Case RechtsformEnum.PLC_CO_KG
                rechtsform = "PLC & Co. KG"
            Case RechtsformEnum.REEDEREI
                rechtsform = "Reederei"
            Case RechtsformEnum.SCE
                rechtsform = "SCE"
            Case RechtsformEnum.SCE_MBH
                rechtsform = "SCE mbH"
            Case RechtsformEnum.SDBR
                rechtsform = "SdbR"
            Case RechtsformEnum.SDÖR
                rechtsform = "SdöR"
            Case RechtsformEnum.SDPR
                rechtsform = "SdpR"
            Case RechtsformEnum.SA
                rechtsform = "S.A."
            Case RechtsformEnum.SARL
                rechtsform = "S.A.R.L."
            Case RechtsformEnum.SAS
                rechtsform = "S.A.S."
            Case RechtsformEnum.SCS
                rechtsform = "SCS"
            Case RechtsformEnum.SE
                rechtsform = "SE"
            Case RechtsformEnum.SE_CO_KG
                rechtsform = "SE & Co. KG"
            Case RechtsformEnum.SE_CO_KG_AA
                rechtsform = "SE & Co. KG aA"
            Case RechtsformEnum.SNC
                rechtsform = "SNC"
            Case RechtsformEnum.SL
                rechtsform = "S.L."
            Case RechtsformEnum.SPA
                rechtsform = "SPA"
            Case RechtsformEnum.SPRL
                rechtsform = "SPRL"
            Case RechtsformEnum.SPZOO
                rechtsform = "Sp.Z.O.O."
            Case RechtsformEnum.SRL
                rechtsform = "SRL"
            Case RechtsformEnum.STADT
                rechtsform = "Stadt"
            Case RechtsformEnum.STIFTUNG
                rechtsform = "Stiftung"
            Case RechtsformEnum.STIFTUNG_IL
                rechtsform = "Stiftung i.L."
            Case RechtsformEnum.STIFTUNG_CO_KG
                rechtsform = "Stiftung & Co. KG"
            Case RechtsformEnum.STIFTUNG_CO_KG_AA
                rechtsform = "Stiftung & Co. KG aA"
            Case RechtsformEnum.STIFTUNG_CO_KG_IL
                rechtsform = "Stiftung & Co. KG i.L."
            Case RechtsformEnum.STIFTUNG_CO_OHG
                rechtsform = "Stiftung & Co. OHG"
            Case RechtsformEnum.STIFTUNG_CO_OHG_IL
                rechtsform = "Stiftung & Co. OHG i.L."
            Case RechtsformEnum.UG
                rechtsform = "UG (haftungsbeschränkt)"
            Case RechtsformEnum.UG_IL
                rechtsform = "UG (haftungsbeschränkt) i.L."
            Case RechtsformEnum.UG_CO_KG
                rechtsform = "UG (haftungsbeschränkt) & Co. KG"
            Case RechtsformEnum.UG_CO_KG_AA
                rechtsform = "UG (haftungsbeschränkt) & Co. KG aA"
            Case RechtsformEnum.VOF
                rechtsform = "V.O.F."
            Case RechtsformEnum.VVAG
                rechtsform = "VV aG"
            Case RechtsformEnum.WEG
                rechtsform = "WEG"
            Case RechtsformEnum.WV
                rechtsform = "WV"
            ' Reached for None and for any integer cast to the enum that matches no listed member.
            Case Else
                rechtsform = String.Empty
        End Select

        Return rechtsform
    End Function


    ''' <summary>
    ''' Builds _rechtsformen once. The AdrRecht.msk entries come first, then AdrRechtSonstige.msk
    ''' adds the short forms that are not there yet. A short form present in both files keeps the
    ''' AdrRecht data and gets both source flags, which is what IsStandardRechtsform tests. A
    ''' missing file contributes nothing, because GetRechtsformen returns an empty dictionary for
    ''' it.
    ''' </summary>
    Private Sub InitRechtsformen()
        ' The null check is the only guard: once set, the table is not reloaded, so edits to the
        ' option files are not picked up by this process.
        If _rechtsformen Is Nothing Then
            ' The merged table is the first file's dictionary object itself, so it keeps that
            ' dictionary's case-insensitive comparer.
            Dim rechtsformen = GetRechtsformen(RaMain.RAGetPoolOrDatFileName("AdrRecht.msk", "mas"), RechtsformInfo.SourceList.AdrRecht)
            _rechtsformen = rechtsformen
            rechtsformen = GetRechtsformen(RaMain.RAGetPoolOrDatFileName("AdrRechtSonstige.msk", "mas"), RechtsformInfo.SourceList.AdrRechtSonstige)
            For Each r In rechtsformen.Keys
                If _rechtsformen.ContainsKey(r) Then
                    ' SourceList is combined with Or as a flag set; the AdrRecht entry stays in
                    ' place and only records its second origin.
                    _rechtsformen(r).Source = _rechtsformen(r).Source Or RechtsformInfo.SourceList.AdrRechtSonstige
                Else
                    _rechtsformen.Add(r, rechtsformen(r))
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' True when the short form exists in the table and its entry carries the AdrRecht flag,
    ''' including forms listed in both files. Forms found only in AdrRechtSonstige and unknown text
    ''' give False. A Nothing argument throws on ToLowerInvariant.
    ''' </summary>
    Public Function IsStandardRechtsform(rechtsform As String) As Boolean
        InitRechtsformen()

        Dim rechtsformInLowerCase = rechtsform.ToLowerInvariant()

        If _rechtsformen.ContainsKey(rechtsformInLowerCase) Then

            Return _rechtsformen(rechtsformInLowerCase).Source.HasFlag(RechtsformInfo.SourceList.AdrRecht)
        Else
            Return False
        End If


    End Function

    ''' <summary>
    ''' Checks whether following representative links from an address leads back to an address
    ''' already on the current chain. On True, the two ByRef arguments receive the number of the
    ''' address that holds the offending link and the number it points to; on False both are 0.
    ''' </summary>
    Friend Function GibtEsRingvertretung(
    basisAdressnummer As Integer,
    ByRef falscherVerweisStart As Integer,
    ByRef falscherVerweisZiel As Integer) As Boolean

        ' Holds the addresses on the current path from the start address, not every address
        ' visited.
        Dim usedNumbers As ISet(Of Integer) = New HashSet(Of Integer)

        Return GibtEsRingvertretungRecursive(basisAdressnummer, usedNumbers, falscherVerweisStart, falscherVerweisZiel)

    End Function

    ''' <summary>
    ''' Depth-first walk over GetVertreterIds. An address enters usedNumbers on entry and leaves it
    ''' on exit, so only a link back to an ancestor counts as a ring; two branches reaching the same
    ''' representative do not. Example: 1 lists 2, 2 lists 3 and 3 lists 1; at 3 the link to 1 is
    ''' found in the set, so start = 3 and target = 1. Each level loads its address through
    ''' LoadAdresse.
    ''' </summary>
    Private Function GibtEsRingvertretungRecursive(
    currentAdressnummer As Integer,
    usedNumbers As ISet(Of Integer),
    ByRef falscherVerweisStart As Integer,
    ByRef falscherVerweisZiel As Integer,
    Optional level As Integer = 0) As Boolean

        ' Only the outermost call clears the outputs; Nothing for an Integer is 0.
        If level = 0 Then
            falscherVerweisStart = Nothing
            falscherVerweisZiel = Nothing
        End If

        ' Address number 0 (Nothing) ends this branch without a ring.
        If currentAdressnummer = Nothing Then Return False

        ' Chains deeper than 100 links stop this branch and report no ring, which bounds the
        ' recursion depth.
        If level > 100 Then Return False

        usedNumbers.Add(currentAdressnummer)

        Dim currentAdresse As galvolin.stm.Adresse = LoadAdresse(currentAdressnummer)

        ' Each representative link of the current address is followed in turn; the first ring
        ' found ends the whole search.
        For Each nextAdressnummer In currentAdresse.GetVertreterIds
            ' A hit returns at once and leaves numbers in the set, which does not matter because
            ' the search is over.
            If usedNumbers.Contains(nextAdressnummer) Then
                falscherVerweisStart = currentAdressnummer
                falscherVerweisZiel = nextAdressnummer
                Return True
            Else
                If GibtEsRingvertretungRecursive(nextAdressnummer, usedNumbers, falscherVerweisStart, falscherVerweisZiel, level + 1) Then Return True
            End If
        Next

        ' Backtracking step: removing the number lets other branches pass through this address
        ' again without a false ring.
        usedNumbers.Remove(currentAdressnummer)

        Return False
    End Function

    ''' <summary>
    ''' Reads one tab-separated option file in code page 1252 into a case-insensitive dictionary
    ''' keyed by column 0. A missing or empty file name, or a file that does not exist, yields an
    ''' empty dictionary instead of an error. Dictionary.Add throws ArgumentException if two rows
    ''' share a short form, compared without regard to case.
    ''' </summary>
    Private Function GetRechtsformen(filename As String, source As RechtsformInfo.SourceList) As Dictionary(Of String, RechtsformInfo)
        Dim rechtsformen As New Dictionary(Of String, RechtsformInfo)(StringComparer.InvariantCultureIgnoreCase)

        If String.IsNullOrEmpty(filename) Then
            Return rechtsformen
        End If

        If Not System.IO.File.Exists(filename) Then
            Return rechtsformen
        End If

        Dim rechtsformenLines = System.IO.File.ReadAllLines(filename, Encoding.GetEncoding(1252))

        ' Starts at index 1, so the first line of the file is not parsed as an entry.
        For index = 1 To rechtsformenLines.Length - 1
            Dim tokens = rechtsformenLines(index).Split(vbTab)
            Dim rechtsform As New RechtsformInfo() With {.Source = source}

            ' Columns are read by position: a row with fewer fields leaves the later properties at
            ' their defaults, and fields after the fifth are ignored.
            For i = 0 To tokens.GetUpperBound(0)
                Select Case i
                    Case 0
                        rechtsform.Rechtsform = tokens(i)
                    Case 1
                        ' An empty long name falls back to the short form in column 0.
                        rechtsform.Langbezeichnung = If(tokens(i).Length > 0, tokens(i), tokens(i - 1))
                    Case 2
                        ' With no representative title in the file, the title is derived by
                        ' running name detection on a sample name built from the short form.
                        ' Example: short form "GmbH" gives "Test GmbH", which
                        ' ErmittleFirmierungAusName classifies as GMBH and for which it reports
                        ' "Geschäftsführer" through its ByRef argument.
                        If String.IsNullOrEmpty(tokens(i)) Then
                            Dim vertreterBezeichnung = String.Empty
                            ErmittleFirmierungAusName("Test " & rechtsform.Rechtsform, "", vertreterBezeichnung)
                            rechtsform.Vertreterbezeichnung = vertreterBezeichnung
                        Else
                            rechtsform.Vertreterbezeichnung = tokens(i)
                        End If
                    Case 3
                        ' Any non-empty text in column 3 marks the two-stage representative chain.
                        rechtsform.ZweistufigeVertreterVerkettung = tokens(i).Length > 0
                    Case 4
                        ' Val reads the leading number of column 4: 3 marks a sole-trader entry, 4
                        ' also sets the two-stage flag, and other values change nothing. Column 4
                        ' is read after column 3, so a 4 sets the flag even when column 3 is
                        ' empty.
                        Dim valueOfColumn4 = Val(tokens(i))

                        If valueOfColumn4 = 3 Then
                            rechtsform.Einzelfirma = True
                        Else
                            If valueOfColumn4 = 4 Then
                                rechtsform.ZweistufigeVertreterVerkettung = True
                            End If
                        End If
                End Select
            Next

            ' Keyed by the column 0 text exactly as read from the file.
            rechtsformen.Add(rechtsform.Rechtsform, rechtsform)
        Next

        Return rechtsformen
    End Function

    ''' <summary>
    ''' Builds the letter salutation for an address: the first contact person with a non-blank
    ''' sBriefanrede wins, otherwise IAnr is used. A non-empty result always ends with a line break,
    ''' and a comma goes before it unless the text already ends with a comma or exclamation mark.
    ''' Example: "Sehr geehrte Damen und Herren" becomes that text plus "," and CRLF. With no
    ''' salutation at all the result is empty and has no line break.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension>
    Public Function GetAnredeFuerAdresse(adr As galvolin.stm.Adresse) As String

        Dim anrede As String = String.Empty

        For Each ansprechpartner In adr.colAnsprechpartner
            If Not String.IsNullOrWhiteSpace(ansprechpartner.sBriefanrede) Then

                anrede = ansprechpartner.sBriefanrede

                Exit For
            End If
        Next

        If String.IsNullOrWhiteSpace(anrede) Then
            anrede = adr.IAnr.Trim()
            'Das ist ein Notbehelf. Wenn § 28 datentraeger.dll eine andere Briefanrede gibt wie die gespeicherte.
        End If

        If Not String.IsNullOrWhiteSpace(anrede) Then
            If anrede.EndsWith(",") OrElse anrede.EndsWith("!") Then
                anrede &= vbCrLf
            Else
                anrede &= "," & vbCrLf
            End If

        End If

        Return anrede
    End Function

    ''' <summary>
    ''' Normalises a legal form for the MB Antrag: text containing "GbR" becomes "GbR", and text
    ''' containing "LLP" becomes "Partnerschaftsgesellschaft", tested in that order. Example: "GmbH
    ''' &amp; Co. GbR" returns "GbR"; other text is returned unchanged.
    ''' </summary>
    Private Function PrepareRechtsformForMbAntrag(rechtsform As String) As String
        Dim pos As Integer

        pos = InStr(rechtsform, "GbR")
        If pos > 0 Then
            Return "GbR"
        End If

        pos = InStr(rechtsform, "LLP")
        If pos > 0 Then
            Return "Partnerschaftsgesellschaft"
        End If

        Return rechtsform
    End Function

    ''' <summary>
    ''' Extension form for an address record: Nothing, and addresses whose AnrSchl is not Firma or
    ''' Sonstige, get no suffix; the rest are checked with the full name and the stored legal form.
    ''' </summary>
    <Runtime.CompilerServices.Extension>
    Public Function ErmittleRechtsformZusatzFuerFirmenAdresse(adr As galvolin.stm.Adresse) As String
        If adr Is Nothing Then Return String.Empty

        If Not IsFirma(adr.AnrSchl) Then Return String.Empty

        Return ErmittleRechtsformZusatzFuerFirmenAdresse(adr.Vor_Nachname, adr.sRechtsform)

    End Function


    ''' <summary>
    ''' Ermittelt anhand des Namens und der Rechtsform den Rechtsform-String, der ggf. an die Adresse angefügt werden muss.
    ''' </summary>
    Public Function ErmittleRechtsformZusatzFuerFirmenAdresse(firmenname As String, rechtsform As String) As String

        ' Returns the text to add to a company name so that it shows its legal form. That is
        ' usually a leading space plus the legal form. For Landkreis and Landschaftsverband it is
        ' the legal form plus a trailing space, for use as a prefix. It is empty when the name
        ' already shows the form. These first exits cover a blank name or form and a name that
        ' already begins with the form followed by a space.
        If String.IsNullOrWhiteSpace(firmenname) OrElse String.IsNullOrWhiteSpace(rechtsform) OrElse firmenname.TrimStart.StartsWith(rechtsform & " ") Then Return String.Empty

        ' If name detection on the firm name already yields exactly this legal form, nothing is
        ' added. Example: "Muster GmbH" with "GmbH" returns empty here, since detection classifies
        ' it as GMBH.
        If ErmittleFirmierungAusName(Replace(firmenname, " & Co ", " & Co. "), String.Empty) = rechtsform Then Return String.Empty

        ' The candidate result, which is the legal form with a leading space.
        Dim fertig As String = String.Format(" {0}", rechtsform)

        ' Case-sensitive substring test. Example: "Muster GmbH & Co. KG" with "GmbH" is not caught
        ' by detection, which gives "GmbH & Co. KG", but it contains " GmbH", so no suffix is
        ' added.
        If firmenname.Contains(fertig) Then Return String.Empty

        Select Case rechtsform
            Case "e.Kfm.", "e.Kfr."
                ' For the registered-trader forms a name that already shows "e.K" keeps as it is.
                ' Double spaces are collapsed and ". " closed up before the case-insensitive
                ' search. Example: rechtsform "e.Kfr." and name "Anna Meier e. K." become "Anna
                ' Meier e.K.", which contains " e.K", so the result is empty.
                If InStr(1, Replace(Replace(firmenname, "  ", " "), ". ", "."), " e.K", CompareMethod.Text) > 0 Then
                    Return String.Empty

                End If

                Return fertig

            Case Else
                ' The other forms are tested by their first space-separated token, padded with
                ' spaces for whole-word matches; firmenname_ is the trimmed name padded the same
                ' way. Example: "GmbH & Co. KG" gives token "GmbH" and padded token " GmbH ".
                Dim sZTok() As String = Split(rechtsform, " ")
                Dim firmenname_ As String = " " & firmenname.Trim & " "
                Dim rechtsformTokenJoined As String = " " & sZTok(0) & " "

                ' Each branch skips the suffix when the token, or a spelled-out form of the legal
                ' form, already appears in the name, and otherwise returns the suffix; the first
                ' branch whose token test matches decides. InStr with CompareMethod.Text ignores
                ' case.
                If sZTok(0).StartsWith("AG") Then
                    If (InStr(1, firmenname_, rechtsformTokenJoined, CompareMethod.Text) > 0) OrElse (InStr(1, firmenname_, " Aktiengesellschaft", CompareMethod.Text) > 0) Then
                        Return String.Empty


                    Else
                        Return fertig

                    End If

                ElseIf (StrComp(sZTok(0), "AdöR", CompareMethod.Text) = 0) Then
                    ' AndAlso binds tighter than OrElse, so this reads: token found, or "anstalt",
                    ' " öffentl" and " Rechts" all found. The KdÖR, OHG and UG conditions below
                    ' group the same way.
                    If (InStr(1, firmenname_, rechtsformTokenJoined, CompareMethod.Text) > 0) OrElse (InStr(1, firmenname_, "anstalt", CompareMethod.Text) > 0) AndAlso firmenname_.Contains(" öffentl") AndAlso firmenname_.Contains(" Rechts") Then
                        Return String.Empty


                    Else
                        Return fertig

                    End If

                ElseIf (sZTok(0).StartsWith("GbR")) Then
                    ' Hyphens become spaces before the token search, so "Muster-GbR" counts as
                    ' containing " GbR ".
                    If (InStr(1, Replace(firmenname_, "-", " "), rechtsformTokenJoined, CompareMethod.Text) > 0) OrElse (firmenname.Contains(" Gesellsch") AndAlso firmenname.Contains(" bürg") AndAlso firmenname.Contains(" Recht")) Then
                        Return String.Empty


                    Else
                        Return fertig

                    End If

                ElseIf (sZTok(0) = "GmbH & Co. GbR") Then
                    If (InStr(1, Replace(firmenname_, "-", " "), rechtsformTokenJoined, CompareMethod.Text) > 0) Then
                        Return String.Empty


                    Else
                        Return fertig

                    End If

                ElseIf (sZTok(0).Contains("GmbH")) Then
                    ' For any token containing "GmbH", the name is searched for "GMBH" or " MBH"
                    ' ignoring case, or for the German word parts for company, limited or
                    ' liability. This also covers forms such as "GmbH & Co. KG", whose first token
                    ' is "GmbH".
                    If (InStr(1, firmenname, "GMBH", CompareMethod.Text) > 0) OrElse (InStr(1, firmenname, " MBH", CompareMethod.Text) > 0) OrElse (firmenname.Contains(" Gesellsch")) OrElse (firmenname.Contains(" beschr")) OrElse firmenname.Contains(" Haft") Then
                        Return String.Empty


                    Else
                        Return fertig

                    End If

                ElseIf (sZTok(0) = "Inc.") Then
                    If (InStr(1, firmenname_, rechtsformTokenJoined, CompareMethod.Text) > 0) OrElse (InStr(1, firmenname_, "incorporated", CompareMethod.Text) > 0) Then
                        Return String.Empty


                    Else
                        Return fertig

                    End If

                ElseIf (sZTok(0) = "Innung") Then
                    ' Here the bare token is searched, without the padding spaces.
                    If (InStr(1, firmenname_, sZTok(0), CompareMethod.Text) > 0) Then
                        Return String.Empty

                    Else
                        Return fertig

                    End If

                ElseIf (StrComp(sZTok(0), "KdÖR", CompareMethod.Text) = 0) Then
                    If (InStr(1, firmenname_, rechtsformTokenJoined, CompareMethod.Text) > 0) OrElse (InStr(1, firmenname_, " Körpersch", CompareMethod.Text) > 0) AndAlso firmenname_.Contains(" öffentl") AndAlso firmenname_.Contains(" Rechts") Then
                        Return String.Empty


                    Else
                        Return fertig

                    End If

                ElseIf (sZTok(0).StartsWith("KG")) Then
                    If (InStr(1, firmenname_, rechtsformTokenJoined, CompareMethod.Text) > 0) OrElse (InStr(1, firmenname_, " Kommanditges", CompareMethod.Text) > 0) Then
                        Return String.Empty


                    Else
                        Return fertig

                    End If

                ElseIf (sZTok(0) = "K/S") Then
                    If (InStr(1, firmenname_, rechtsformTokenJoined, CompareMethod.Text) > 0) OrElse (InStr(1, firmenname_, " Kommanditsel", CompareMethod.Text) > 0) Then
                        Return String.Empty


                    Else
                        Return fertig

                    End If

                ElseIf (sZTok(0) = "Lda") Then
                    If (InStr(1, firmenname_, rechtsformTokenJoined, CompareMethod.Text) > 0) OrElse (InStr(1, firmenname_, " Limitada", CompareMethod.Text) > 0) Then
                        Return String.Empty


                    Else
                        Return fertig

                    End If

                ElseIf (InStr(sZTok(0), "Ltd") > 0) Then
                    If (InStr(1, firmenname_, rechtsformTokenJoined, CompareMethod.Text) > 0) OrElse (InStr(1, firmenname_, " Limited ", CompareMethod.Text) > 0) Then
                        Return String.Empty


                    Else
                        Return fertig

                    End If

                ElseIf (sZTok(0) = "Partnerschaftsgesellschaft") Then
                    ' A name with " Partner" or " PartG " anywhere, or with the full word, needs
                    ' no suffix.
                    If (InStr(1, firmenname_, " Partner", CompareMethod.Text) > 0) OrElse (InStr(1, firmenname_, " PartG ", CompareMethod.Text) > 0) OrElse (InStr(1, firmenname.Trim, sZTok(0), CompareMethod.Text) > 0) Then
                        Return String.Empty


                    Else
                        Return fertig

                    End If

                ElseIf (sZTok(0) = "OHG") Then
                    If (InStr(1, firmenname_, rechtsformTokenJoined, CompareMethod.Text) > 0) OrElse (InStr(1, firmenname_, " offene ", CompareMethod.Text) > 0) AndAlso (firmenname_.IndexOf(" Handelsgesellsch") > -1) Then
                        Return String.Empty


                    Else
                        Return fertig

                    End If

                ElseIf (InStr(sZTok(0), "PLC") > 0) Then
                    If (InStr(1, firmenname_, rechtsformTokenJoined, CompareMethod.Text) > 0) OrElse ((InStr(1, firmenname_, " Public ", CompareMethod.Text) > 0) AndAlso (InStr(1, firmenname_, " Limited ", CompareMethod.Text) > 0)) Then
                        Return String.Empty


                    Else
                        Return fertig

                    End If

                ElseIf (sZTok(0) = "SCE mbH") Then
                    If (InStr(1, firmenname_, rechtsformTokenJoined, CompareMethod.Text) > 0) OrElse ((InStr(1, firmenname_, " SCE ", CompareMethod.Text) > 0) AndAlso (InStr(firmenname_, " beschr") > 0) AndAlso (InStr(firmenname_, " Haft") > 0)) Then
                        Return String.Empty


                    Else
                        Return fertig

                    End If

                ElseIf (sZTok(0).StartsWith("Sd") OrElse sZTok(0) = "Stiftung") Then
                    If (InStr(1, firmenname_, rechtsformTokenJoined, CompareMethod.Text) > 0) OrElse ((InStr(1, firmenname_, " Stiftung ", CompareMethod.Text) > 0) AndAlso firmenname_.Contains(" Rechts")) Then
                        Return String.Empty


                    Else
                        Return fertig

                    End If

                ElseIf (sZTok(0).StartsWith("UG")) Then
                    ' Unlike most branches, the token search here passes no CompareMethod, so it
                    ' follows the project's Option Compare setting.
                    If (InStr(1, firmenname_, rechtsformTokenJoined) > 0) OrElse (firmenname_.Contains(" UG ") OrElse firmenname_.Contains(" Unternehmergesellsch") AndAlso firmenname_.Contains(" haftungsbeschränkt")) Then
                        Return String.Empty


                    Else
                        Return fertig

                    End If

                ElseIf (sZTok(0) = "VVaG") Then
                    If (InStr(1, firmenname_, rechtsformTokenJoined, CompareMethod.Text) > 0) OrElse (InStr(1, firmenname_, " Versicherungsverein", CompareMethod.Text) > 0) Then
                        Return String.Empty


                    Else
                        Return fertig

                    End If

                ElseIf (rechtsform = "Landkreis") OrElse (rechtsform = "Landschaftsverband") Then
                    If (InStr(1, firmenname_, rechtsformTokenJoined, CompareMethod.Text) > 0) Then
                        Return String.Empty


                    Else
                        ' The legal form is returned with a trailing space as a prefix;
                        ' GetFirmenbezeichnungInklusiveRechtsform puts it in front of the name.
                        Return rechtsform & " "

                    End If

                ElseIf rechtsform.Contains("Kirche") Then
                    ' Church forms match on the token, or on "evang" or "kath" together with
                    ' "kirche" anywhere in the lower-cased name.
                    If InStr(1, firmenname_, rechtsformTokenJoined, CompareMethod.Text) > 0 OrElse (firmenname_.ToLower().Contains("evang") AndAlso firmenname_.ToLower().Contains("kirche")) OrElse (firmenname_.ToLower().Contains("kath") AndAlso firmenname_.ToLower().Contains("kirche")) Then
                        Return String.Empty
                    Else
                        Return fertig
                    End If

                End If

                ' Reached when no branch above matched the first token. This fallback looks for
                ' the token, or the token without its first character, after a space in the name
                ' with hyphens turned into spaces.
                Dim fa As String = Replace(firmenname, "-", " ") 'Gestolpert über "ADÖR - Anstalt des öffentlichen Rechts"

                If (InStr(1, fa, " " & sZTok(0), CompareMethod.Text) = 0) AndAlso (InStr(1, fa, " " & sZTok(0).Substring(1), CompareMethod.Text) = 0) Then
                    ' If neither is found, the check is repeated with dots removed from the legal
                    ' form, so "S.A.R.L." is then tried as "SARL" and "ARL".
                    sZTok = Split(Replace(rechtsform, ".", Nothing), " ")

                    ' The suffix is returned when both passes find nothing. Example: "Dupont" with
                    ' "S.A.R.L." finds none of " S.A.R.L.", " .A.R.L.", " SARL" or " ARL" and
                    ' returns " S.A.R.L.".
                    If (InStr(1, fa, " " & sZTok(0), CompareMethod.Text) = 0) AndAlso (InStr(1, fa, " " & sZTok(0).Substring(1), CompareMethod.Text) = 0) Then
                        Return fertig
                    End If

                End If

        End Select

        ' A name that contains the token in either pass gets no suffix.
        Return String.Empty
    End Function

    ''' <summary>
    ''' Ermittelt anhand des Firmen- bzw. Adressnamens einschließlich Rechtsform die Firmierung.
    ''' Gibt es etwas, das hier nicht bedacht ist, dann kann es doch sinnvoll sein, die AdrRecht.msk um die fehlenden Rechtsformen zu ergänzen
    ''' und bei der Adresskontrolle die Rechtsformen zu hinterfragen. Ein Verlauf im Protokoll sollte auch gespeichert werden.
    ''' </summary>
    Public Function ErmittleRechtsformEnumAusName(faName As String, auslandskennzeichen As String, ByRef vertreter As String) As RechtsformEnum
        ' Classifies a company name into a RechtsformEnum and sets vertreter to the matching
        ' representative title. Tests run in a fixed order and the first one that matches decides,
        ' so a name with several markers gets the earliest. Registered-trader and GbR markers, for
        ' instance, win over everything below. auslandskennzeichen only affects the AG branch.
        vertreter = Nothing
        ' Every test works on the normalised name: dots, commas and hyphens are spaces and there
        ' is one space at each end, so markers such as " KG " can be matched as whole words.
        Dim bgbBezeichnung = PrepareFirmenname(faName)

        Dim rValue As RechtsformEnum = RechtsformEnum.None

        ' A blank or Nothing name returns None, and vertreter stays Nothing.
        If String.IsNullOrEmpty(bgbBezeichnung.Trim) Then
            Return rValue
        End If

        Dim bgbBezeichnungu As String = bgbBezeichnung.ToUpper
        Dim pos As Integer
        ' posCO, set below, is the 1-based start of the last " CO " in the upper-cased name, 0 if
        ' absent; comparing it with the other positions tells whether a form comes before or after
        ' "& Co". Example: " Muster GmbH & Co KG " gives posmbH 10, posCO 15 and posKG 18, so the
        ' mbH branch below picks GMBH_CO_KG.
        Dim posCO As Integer

        'Position von CO ermitteln
        posCO = InStrRev(bgbBezeichnungu & " ", " CO ")

        ' "mbH" also matches inside "GmbH", so this serves as the GmbH marker.
        Dim posmbH As Integer = InStr(bgbBezeichnung, "mbH")

        Dim posKG As Integer
        posKG = InStr(bgbBezeichnung, " KG")

        ' Falls back to the spelled-out "Kommanditges" when no " KG" is present.
        If posKG = 0 Then
            posKG = InStr(bgbBezeichnung, " Kommanditges")
        End If

        Dim posOHG As Integer = InStr(bgbBezeichnung, " OHG")
        Dim posAA = InStr(bgbBezeichnung, " aA")
        Dim posKGaA = InStr(bgbBezeichnung, " KGaA")
        Dim posmibB = InStr(bgbBezeichnung, " mbB")
        ' Liquidation and formation are read from the spaced forms that "i.L." and "i.G." take
        ' after normalisation, or from the written-out words.
        Dim illiquidation As Boolean = bgbBezeichnung.IndexOf(" i L ") > 1
        illiquidation = illiquidation OrElse bgbBezeichnung.IndexOf(" in Liquidation") > 1
        Dim ingruendung As Boolean = bgbBezeichnung.IndexOf(" i G ") > 1
        ingruendung = ingruendung OrElse bgbBezeichnung.IndexOf(" in Gründung") > 1

        ' Registered traders: the upper-cased name gives EKFR if "KFR" appears anywhere, else EKFM
        ' for "KFM", otherwise EK. No representative title is set for them.
        If IsEingetragenerKaufmann(bgbBezeichnung) Then
            If bgbBezeichnungu.IndexOf("KFR") > -1 Then
                rValue = RechtsformEnum.EKFR

            ElseIf bgbBezeichnungu.IndexOf("KFM") > -1 Then
                rValue = RechtsformEnum.EKFM

            Else
                rValue = RechtsformEnum.EK

            End If

        ElseIf IsBgbGesellschaft(bgbBezeichnung) Then
            ' GbR in any spelling accepted by IsBgbGesellschaft. With "Co", OHG or KG after it is
            ' checked before a GmbH partner.
            vertreter = "Gesellschafter"

            rValue = RechtsformEnum.GBR

            If posCO > 0 Then
                vertreter = "Vorstand"

                If posOHG > posCO Then
                    rValue = RechtsformEnum.GBR_CO_OHG

                ElseIf posKG > posCO Then
                    rValue = RechtsformEnum.GBR_CO_KG

                ElseIf posmbH > 0 AndAlso posCO > posmbH Then
                    ' mbH before "Co" gives GMBH_CO_GBR with Geschäftsführer. If "Co" is present
                    ' but none of the three cases applies, the form stays GBR with the title
                    ' "Vorstand".
                    vertreter = "Geschäftsführer"
                    rValue = RechtsformEnum.GMBH_CO_GBR
                End If

            End If

        ElseIf IsStiftungÖffentlichenRechts(bgbBezeichnung) Then
            ' The three foundation tests run before the AG and later tests, so a name with
            ' "Stiftung" and " öff" is classified here.
            vertreter = "Vorstand"

            rValue = RechtsformEnum.SDÖR

        ElseIf IsStiftungBürgerlichenRechts(bgbBezeichnung) Then
            vertreter = "Vorstand"

            rValue = RechtsformEnum.SDBR

        ElseIf IsStiftungPrivatenRechts(bgbBezeichnung) Then
            vertreter = "Vorstand"

            rValue = RechtsformEnum.SDPR

        ElseIf IsWirtschaftlicherVerein(bgbBezeichnung) Then
            vertreter = "Vorstand"

            rValue = RechtsformEnum.WV

        ElseIf IsWohnungsEigentümerGemeinschaft(bgbBezeichnung) Then
            rValue = RechtsformEnum.WEG

        ElseIf bgbBezeichnungu.Contains("ADÖR") Then
            vertreter = "Vorstand"

            rValue = RechtsformEnum.ADÖR

        ElseIf bgbBezeichnung.Contains(" AG ") OrElse bgbBezeichnung.Contains(" Aktienges") Then
            ' "Co" takes precedence over the country, formation and liquidation checks. KG is
            ' tested before OHG, and liquidation picks the _IL variants.
            vertreter = "Vorstand"

            If posCO > 0 Then
                If posKG > 0 Then
                    rValue = If(illiquidation, RechtsformEnum.AG_CO_KG_IL, RechtsformEnum.AG_CO_KG)

                ElseIf posOHG > 0 Then
                    rValue = If(illiquidation, RechtsformEnum.AG_CO_OHG_IL, RechtsformEnum.AG_CO_OHG)

                Else
                    rValue = RechtsformEnum.AG_CO

                End If

            ElseIf auslandskennzeichen = "CH" Then
                ' The country code is compared exactly as passed, so "CH" and "ROK" must match
                ' character for character; the name text is tried after the codes.
                vertreter = "Verwaltungsrat"
                rValue = RechtsformEnum.AG_SCHWEIZ

            ElseIf auslandskennzeichen = "ROK" Then
                vertreter = "Verwaltungsrat"
                rValue = RechtsformEnum.AG_KOREA

            ElseIf bgbBezeichnung.ToLower.Contains("nach schweizer recht") Then
                vertreter = "Verwaltungsrat"
                rValue = RechtsformEnum.AG_SCHWEIZ

            ElseIf bgbBezeichnung.ToLower.Contains("koreanisch") AndAlso bgbBezeichnung.Contains("Recht") Then
                vertreter = "Verwaltungsrat"
                rValue = RechtsformEnum.AG_KOREA

            ElseIf ingruendung Then
                rValue = RechtsformEnum.AG_IG

            ElseIf illiquidation Then
                rValue = RechtsformEnum.AG_IL

            Else
                rValue = RechtsformEnum.AG

            End If

        ElseIf bgbBezeichnungu.Contains(" GAG ") Then
            vertreter = "Vorstand"
            rValue = RechtsformEnum.GAG

        ElseIf bgbBezeichnungu.Contains(" EWIV ") Then
            vertreter = "Geschäftsführer"
            rValue = RechtsformEnum.EWIV

        ElseIf bgbBezeichnungu.Contains(" BV ") Then
            ' B.V. forms: KG with Co, then Co with OHG, then plain Co; the plain B.V. gets
            ' Geschäftsführer.
            If (posKG > 0) AndAlso (posCO > 0) Then
                vertreter = "Vorstand"
                rValue = RechtsformEnum.BV_CO_KG

            ElseIf posCO > 0 Then
                vertreter = "Vorstand"

                If posOHG > 0 Then
                    rValue = RechtsformEnum.BV_CO_OHG
                Else
                    rValue = RechtsformEnum.BV_CO
                End If

            Else
                vertreter = "Geschäftsführer"
                rValue = RechtsformEnum.BV

            End If

        ElseIf bgbBezeichnung.EndsWith(" CV ") Then
            ' EndsWith on the padded name means the marker must be the last word. The original
            ' case is used here, so " CV " must already be in capitals, unlike the DOO test on the
            ' upper-cased copy.
            vertreter = "Geschäftsführer"
            rValue = RechtsformEnum.CV

        ElseIf IsDesignatedActivityCompany(bgbBezeichnung) Then
            vertreter = "Geschäftsführer"
            rValue = RechtsformEnum.DAC

        ElseIf bgbBezeichnungu.EndsWith(" DOO ") Then
            vertreter = "Direktor"

            rValue = RechtsformEnum.DOO

        ElseIf bgbBezeichnung.Contains(" eG ") OrElse bgbBezeichnung.Contains(" e G ") Then
            vertreter = "Vorstand"
            rValue = RechtsformEnum.EG

        ElseIf bgbBezeichnung.Contains(" e V ") OrElse bgbBezeichnung.Contains(" eV ") Then
            ' e.V. with both "Co" and KG is EV_CO_KG; otherwise liquidation switches both the form
            ' and the title to the liquidator variants.
            If (posCO > 0 AndAlso posKG > 0) Then
                vertreter = "Vorstand"
                rValue = RechtsformEnum.EV_CO_KG
            Else
                vertreter = If(illiquidation, "Liquidator", "Vorstand")
                rValue = If(illiquidation, RechtsformEnum.EV_IL, RechtsformEnum.EV)
            End If

        ElseIf bgbBezeichnung.Contains("gGmbH") Then
            vertreter = "Geschäftsführer"
            rValue = RechtsformEnum.GGMBH

        ElseIf bgbBezeichnung.Contains(" UG ") Then

            ' UG: liquidation wins over everything else. KG together with Co gives the KG aA
            ' variant when " KGaA" or " aA" appears.
            If illiquidation Then
                rValue = RechtsformEnum.UG_IL
                vertreter = "Liquidator"
            Else
                vertreter = "Geschäftsführer"
                If posKG > 0 AndAlso posCO > 0 Then
                    If posKGaA > 0 OrElse posAA > 0 Then
                        rValue = RechtsformEnum.UG_CO_KG_AA
                    Else
                        rValue = RechtsformEnum.UG_CO_KG
                    End If

                Else
                    rValue = RechtsformEnum.UG

                End If

            End If

        ElseIf bgbBezeichnungu.Contains(" INC ") OrElse bgbBezeichnungu.Contains("INCORPORATED ") Then
            vertreter = "Geschäftsführer"
            rValue = RechtsformEnum.INCORPORATED

        ElseIf bgbBezeichnungu.Contains("INNUNG ") Then
            vertreter = "Vorstand"
            rValue = RechtsformEnum.INNUNG

        ElseIf bgbBezeichnungu.Contains("KIRCHE") Then
            ' A name containing "KIRCHE" but neither " EVANG" nor " KATH" stays None with no
            ' title, and the later tests are not tried because this branch was taken.
            If bgbBezeichnungu.Contains(" EVANG") Then
                vertreter = "Presbyterium"
                rValue = RechtsformEnum.KIRCHE_EVANGELISCH

            ElseIf bgbBezeichnungu.Contains(" KATH") Then
                vertreter = "Kirchenvorstand"
                rValue = RechtsformEnum.KIRCHE_KATHOLISCH

            End If

        ElseIf bgbBezeichnung.Contains(" Ltd ") OrElse bgbBezeichnung.Contains(" Limited ") Then
            vertreter = "Direktor"

            If posCO > 0 AndAlso posKG > 0 Then
                rValue = RechtsformEnum.LTD_CO_KG
            Else
                rValue = RechtsformEnum.LTD
            End If

        ElseIf bgbBezeichnungu.Contains(" KDÖR ") Then
            vertreter = "Vorstand"
            rValue = RechtsformEnum.KDÖR

        ElseIf bgbBezeichnungu.EndsWith(" KFT ") Then
            vertreter = "Geschäftsführer"
            rValue = RechtsformEnum.KFT

        ElseIf bgbBezeichnungu.EndsWith(" K/S ") OrElse bgbBezeichnung.EndsWith(" Kommanditselskab ") Then
            vertreter = "Vorstand"
            rValue = RechtsformEnum.KS

        ElseIf bgbBezeichnungu.Contains("LANDKREIS") Then
            vertreter = "Landrat"
            rValue = RechtsformEnum.LANDKREIS

        ElseIf bgbBezeichnungu.EndsWith(" LDA ") OrElse bgbBezeichnungu.EndsWith(" LIMITADA ") Then
            vertreter = "Geschäftsführer"
            rValue = RechtsformEnum.LDA

        ElseIf bgbBezeichnungu.EndsWith(" LLC ") Then
            vertreter = "Partner"
            rValue = RechtsformEnum.LLC

        ElseIf bgbBezeichnungu.EndsWith(" LLP ") Then
            vertreter = "Partner"
            rValue = RechtsformEnum.LLP

        ElseIf bgbBezeichnungu.EndsWith(" NV ") OrElse bgbBezeichnungu.EndsWith(" N V ") Then
            vertreter = "Vorstand"
            rValue = RechtsformEnum.NV

        ElseIf bgbBezeichnungu.EndsWith(" PLC ") Then
            vertreter = "Direktor"
            If posCO > 0 AndAlso posKG > 0 Then
                rValue = RechtsformEnum.PLC_CO_KG
            Else
                rValue = RechtsformEnum.PLC
            End If
        ElseIf bgbBezeichnungu.EndsWith(" SA ") OrElse bgbBezeichnungu.EndsWith(" S A ") Then
            vertreter = "Vorstand"
            rValue = RechtsformEnum.SA

        ElseIf bgbBezeichnungu.EndsWith(" SAS ") OrElse bgbBezeichnungu.EndsWith(" S A S ") Then
            vertreter = "Vorstand"
            rValue = RechtsformEnum.SAS

        ElseIf bgbBezeichnungu.EndsWith(" SARL ") OrElse bgbBezeichnungu.EndsWith(" S A R L ") Then
            vertreter = "Geschäftsführer"
            rValue = RechtsformEnum.SARL

        ElseIf bgbBezeichnung.Contains(" SCE ") Then
            ' mbH, or both "beschr" and "Haft", selects the limited-liability SCE with its own
            ' title.
            If posmbH > 0 OrElse ((bgbBezeichnung.IndexOf("beschr") > 0) AndAlso (bgbBezeichnung.IndexOf("Haft") > 0)) Then
                vertreter = "Geschäftsführender Vorstand"
                rValue = RechtsformEnum.SCE_MBH
            Else
                vertreter = "Vorstand"
                rValue = RechtsformEnum.SCE
            End If

        ElseIf bgbBezeichnungu.EndsWith(" SCS ") OrElse bgbBezeichnungu.EndsWith(" S C S ") Then
            vertreter = "Komplementär"
            rValue = RechtsformEnum.SCS

        ElseIf bgbBezeichnungu.EndsWith(" SE ") OrElse bgbBezeichnungu.EndsWith(" S E ") Then
            vertreter = "Vorstand"
            If posCO > 0 AndAlso posKG > 0 Then
                If posKGaA > 0 OrElse posAA > 0 Then
                    rValue = RechtsformEnum.SE_CO_KG_AA
                Else
                    rValue = RechtsformEnum.SE_CO_KG
                End If
            Else
                rValue = RechtsformEnum.SE
            End If
        ElseIf bgbBezeichnungu.EndsWith(" SL ") OrElse bgbBezeichnungu.EndsWith(" S L ") Then
            vertreter = "Verwalter"
            rValue = RechtsformEnum.SL

        ElseIf bgbBezeichnungu.EndsWith(" SNC ") OrElse bgbBezeichnungu.EndsWith(" S N C ") Then
            vertreter = "Gesellschafter"
            rValue = RechtsformEnum.SNC

        ElseIf bgbBezeichnungu.EndsWith(" SPA ") OrElse bgbBezeichnungu.EndsWith(" S P A ") Then
            vertreter = "Vorstand"
            rValue = RechtsformEnum.SPA

        ElseIf bgbBezeichnungu.EndsWith(" SPZOO ") OrElse bgbBezeichnungu.EndsWith(" S P Z O O ") Then
            vertreter = "Geschäftsführer"
            rValue = RechtsformEnum.SPZOO

        ElseIf bgbBezeichnungu.EndsWith(" SRL ") OrElse bgbBezeichnungu.EndsWith(" S R L ") Then
            vertreter = "Geschäftsführer"
            rValue = RechtsformEnum.SRL

        ElseIf bgbBezeichnungu.Contains("STIFTUNG ") Then
            vertreter = "Vorstand"

            ' With "Co", a foundation needs KG or OHG to be classified and otherwise stays None;
            ' without "Co", liquidation picks STIFTUNG_IL.
            If posCO > 0 Then
                If posKG > 0 Then
                    rValue = If(illiquidation, RechtsformEnum.STIFTUNG_CO_KG_IL, RechtsformEnum.STIFTUNG_CO_KG)
                ElseIf posOHG > 0 Then
                    rValue = If(illiquidation, RechtsformEnum.STIFTUNG_CO_OHG_IL, RechtsformEnum.STIFTUNG_CO_OHG)

                End If

            Else
                rValue = If(illiquidation, RechtsformEnum.STIFTUNG_IL, RechtsformEnum.STIFTUNG)
            End If


        ElseIf bgbBezeichnungu.Contains(" VOF ") OrElse bgbBezeichnungu.Contains(" V O F ") Then
            vertreter = "Gesellschafter"
            rValue = RechtsformEnum.VOF

        ElseIf bgbBezeichnung.Contains("VVaG") Then
            vertreter = "Vorstand"
            rValue = RechtsformEnum.VVAG

        ElseIf posOHG > 0 Then
            ' OHG is tested after all foreign and special forms: mbH together with Co gives the
            ' GmbH & Co. OHG form, otherwise a plain OHG.
            If posmbH > 0 AndAlso posCO > 0 Then
                vertreter = "Geschäftsführer"
                rValue = If(illiquidation, RechtsformEnum.GMBH_CO_OHG_IL, RechtsformEnum.GMBH_CO_OHG)

            Else
                vertreter = "Gesellschafter"
                rValue = If(illiquidation, RechtsformEnum.OHG_IL, RechtsformEnum.OHG)

            End If

        ElseIf posmbH > 0 Then
            vertreter = "Geschäftsführer"


            If posCO > 0 AndAlso posCO > posmbH Then 'Bei Unterbeteiligung ist die mbH vor allem VOR dem " Co " maßgeblich

                ' KG must follow "Co". A KG aA marker gives GMBH_CO_KG_AA regardless of
                ' liquidation, and Co after mbH without a later KG gives GMBH_CO.
                If posKG > 0 AndAlso posKG > posCO Then
                    If posKGaA > 0 OrElse posAA > 0 Then
                        rValue = RechtsformEnum.GMBH_CO_KG_AA
                    Else
                        rValue = If(illiquidation, RechtsformEnum.GMBH_CO_KG_IL, RechtsformEnum.GMBH_CO_KG)
                    End If

                Else
                    rValue = RechtsformEnum.GMBH_CO
                End If

            ElseIf illiquidation Then
                rValue = RechtsformEnum.GMBH_IL

            ElseIf ingruendung Then
                rValue = RechtsformEnum.GMBH_IG

            Else
                rValue = RechtsformEnum.GMBH

            End If

        ElseIf bgbBezeichnungu.Contains(" KGAA") OrElse bgbBezeichnungu.Contains(" KG AA") Then
            vertreter = "Komplementär"
            rValue = RechtsformEnum.KG_AA

        ElseIf bgbBezeichnung.Contains(" KG ") Then
            vertreter = "Komplementär"
            rValue = If(illiquidation, RechtsformEnum.KG_IL, RechtsformEnum.KG)

        ElseIf bgbBezeichnung.Contains(" & Partner") Then
            ' " & Partner" counts as a partnership only without mbH and Co; otherwise the result
            ' stays None. " mbB" selects PARTG_MBB.
            If (posmbH = 0) AndAlso (posCO = 0) Then
                vertreter = "Partner"

                If posmibB > 0 Then
                    rValue = RechtsformEnum.PARTG_MBB
                Else
                    rValue = RechtsformEnum.PARTG
                End If

            End If
        ElseIf bgbBezeichnung.Contains(" Partner") Then
            vertreter = "Partner"

            ' A partner name with the word "gesellschaft" is a PartG, otherwise a Partnerschaft.
            If bgbBezeichnung.ToLower.Contains("gesellschaft") Then
                rValue = If(posmibB > 0, RechtsformEnum.PARTG_MBB, RechtsformEnum.PARTG)
            Else
                rValue = RechtsformEnum.PARTNERSCHAFT
            End If
        Else
            ' Last resort: a mutual insurer is recognised when "versicherung", in any case, is
            ' followed later by " a G ", " aG " or " auf Gegenseitigkeit ".
            pos = InStr(1, bgbBezeichnung, "versicherung", CompareMethod.Text)

            If pos > 0 Then
                If (InStr(pos + 1, bgbBezeichnung, " a G ") > 0) OrElse (InStr(pos + 1, bgbBezeichnung, " aG ") > 0) Then
                    vertreter = "Vorstand"
                    rValue = RechtsformEnum.VVAG

                ElseIf (InStr(pos + 1, bgbBezeichnung, " auf Gegenseitigkeit ") > 0) Then
                    vertreter = "Vorstand"
                    rValue = RechtsformEnum.VVAG

                End If

            End If
        End If

        ' None when no test matched. vertreter can still be set in that case, as in the foundation
        ' branch with Co but without KG or OHG.
        Return rValue
    End Function

    ''' <summary>
    ''' Ermittelt anhand des Firmen- bzw. Adressnamens einschließlich Rechtsform die Firmierung.
    ''' Gibt es etwas, das hier nicht bedacht ist, dann kann es doch sinnvoll sein, die AdrRecht.msk um die fehlenden Rechtsformen zu ergänzen
    ''' und bei der Adresskontrolle die Rechtsformen zu hinterfragen. Ein Verlauf im Protokoll sollte auch gespeichert werden.
    ''' </summary>
    Public Function ErmittleFirmierungAusName(faName As String, auslandskennzeichen As String) As String
        Dim vertreter As String = Nothing

        ' Overload for callers that do not need the representative title.
        Return ErmittleFirmierungAusName(faName, auslandskennzeichen, vertreter)
    End Function

    ''' <summary>
    ''' Ermittelt anhand des Firmen- bzw. Adressnamens einschließlich Rechtsform die Firmierung.
    ''' Gibt es etwas, das hier nicht bedacht ist, dann kann es doch sinnvoll sein, die AdrRecht.msk um die fehlenden Rechtsformen zu ergänzen
    ''' und bei der Adresskontrolle die Rechtsformen zu hinterfragen. Ein Verlauf im Protokoll sollte auch gespeichert werden.
    ''' </summary>
    Public Function ErmittleFirmierungAusName(faName As String, auslandskennzeichen As String, ByRef vertreter As String) As String
        ' Detected legal form as display text, empty when none is found. Example: "Muster GmbH &
        ' Co. KG" gives "GmbH & Co. KG", and vertreter is set to "Geschäftsführer".
        Return RechtsformEnumToString(ErmittleRechtsformEnumAusName(faName, auslandskennzeichen, vertreter))
    End Function

    ''' <summary>
    ''' eigentlich alle, die keine liquidation sind und eine rechtform haben (deren Firma aus mehr als 2 firmierungsteilen besteht z. B. mit plc & co kg)
    ''' </summary>
    Public Function FirmierungIstDreistufig(faName As String) As Boolean
        ' Names with "i.L." after the first character or with "Liquidation" return False before
        ' anything else. After that, each Co-KG test is tried in turn; each one only checks that
        ' its marker stands before the last " CO ".
        If faName.IndexOf("i.L.") > 0 OrElse faName.Contains("Liquidation") Then
            Return False

        ElseIf IsGmbhCoKg(faName) Then
            Return True

        ElseIf IsAgCoKg(faName) Then
            Return True

        ElseIf IsEvCoKg(faName) Then
            Return True

        ElseIf IsUgCoKg(faName) Then
            Return True

        ElseIf IsStiftungCoKg(faName) Then
            Return True

        ElseIf IsLtdCoKg(faName) Then
            Return True

        ElseIf IsPlcCoKg(faName) Then
            Return True

        ElseIf IsBvCoKg(faName) Then
            Return True

        Else
            Return False

        End If
    End Function

    Public Function IsAgCoKg(FaName As String) As Boolean
        Dim pos, posa As Integer

        FaName = PrepareFirmenname(FaName)

        ' True when "AG" appears before the last " CO " of the normalised, upper-cased name.
        posa = InStrRev(FaName.ToUpper, " CO ")
        pos = InStr(FaName, "AG")

        Return (pos > 0) AndAlso (posa > 0) AndAlso (posa > pos)
    End Function

    Public Function IsAg(faName As String) As Boolean
        ' The appended space lets a trailing "AG" count as the word " AG "; a space must stand
        ' before it.
        faName = faName & " "
        Return faName.ToUpper.Contains(" AG ")
    End Function

    ''' <summary>
    ''' Reverse order to the other Co tests: "KG" or "Kommanditges" must come after the last " CO ".
    ''' Example: " Muster GmbH &amp; Co KG " has " CO " at 15 and "KG" at 19, so True.
    ''' </summary>
    Public Function IsCoKg(FaName As String) As Boolean
        Dim posa, pos As Integer
        FaName = PrepareFirmenname(FaName)

        posa = InStrRev(FaName.ToUpper, " CO ")
        pos = InStr(FaName, "KG")

        If pos = 0 Then
            pos = InStr(FaName, "Kommanditges")
        End If

        Return (pos > 0) AndAlso (posa > 0) AndAlso (posa < pos)
    End Function

    Public Function IsGmbH(FaName As String) As Boolean
        ' Runs full name detection and looks for "GmbH" in the resulting text, so gGmbH, GmbH i.L.
        ' and the GmbH & Co. forms count as well.
        FaName = ErmittleFirmierungAusName(FaName, "")
        Return InStr(FaName, "GmbH") > 0
    End Function

    Public Function IsUgCoKg(FaName As String) As Boolean
        Dim pos, posa As Integer

        FaName = PrepareFirmenname(FaName)

        posa = InStrRev(FaName.ToUpper, " CO ")
        ' " UG " must stand before the last " CO ".
        pos = InStr(FaName, " UG ")

        Return (pos > 0) AndAlso (posa > 0) AndAlso (posa > pos)
    End Function


    Public Function IsDesignatedActivityCompany(FaName As String) As Boolean
        ' Lower-cases the normalised name and accepts " dac " as a word, or all of "designated",
        ' "activity" and "company" anywhere.
        FaName = PrepareFirmenname(FaName).ToLower()

        Return FaName.Contains(" dac ") OrElse (FaName.Contains("designated") AndAlso FaName.Contains("activity") AndAlso FaName.Contains("company"))
    End Function

    Public Function IsLtdCoKg(FaName As String) As Boolean
        Dim pos, posa As Integer
        FaName = PrepareFirmenname(FaName)


        posa = InStrRev(FaName.ToUpper, " CO ")
        ' "Ltd" is matched anywhere, ignoring case, and must stand before the last " CO ".
        pos = InStr(1, FaName, "Ltd", CompareMethod.Text)

        Return (pos > 0) AndAlso (posa > 0) AndAlso (posa > pos)
    End Function

    Public Function IsPlcCoKg(FaName As String) As Boolean

        Dim pos, posa As Integer
        FaName = PrepareFirmenname(FaName)


        posa = InStrRev(FaName.ToUpper, " CO ")
        ' "Plc" is matched anywhere, ignoring case, and must stand before the last " CO ".
        pos = InStr(1, FaName, "Plc", CompareMethod.Text)

        Return (pos > 0) AndAlso (posa > 0) AndAlso (posa > pos)
    End Function

    Public Function IsEvCoKg(FaName As String) As Boolean
        Dim pos, posa As Integer
        FaName = PrepareFirmenname(FaName)


        posa = InStrRev(FaName.ToUpper, " CO ")
        ' "Ev" is matched ignoring case and without word bounds, and must stand before the last "
        ' CO ".
        pos = InStr(1, FaName, "Ev", CompareMethod.Text)

        Return (pos > 0) AndAlso (posa > 0) AndAlso (posa > pos)
    End Function

    Public Function IsBvCoKg(FaName As String) As Boolean

        Dim pos, posa As Integer


        FaName = PrepareFirmenname(FaName)


        posa = InStrRev(FaName.ToUpper, " CO ")
        ' "Bv" is matched ignoring case and without word bounds, and must stand before the last "
        ' CO ".
        pos = InStr(1, FaName, "Bv", CompareMethod.Text)

        Return (pos > 0) AndAlso (posa > 0) AndAlso (posa > pos)
    End Function

    Public Function IsStiftungCoKg(FaName As String) As Boolean
        Dim posStiftung, posCO As Integer


        ' Requires IsStiftung first; then the marker found by GetPositionStiftung must stand
        ' before the last " CO ".
        If Not IsStiftung(FaName) Then Return False

        FaName = PrepareFirmenname(FaName)

        posCO = InStrRev(FaName.ToUpper, " CO ")
        posStiftung = GetPositionStiftung(FaName)

        Return (posStiftung > 0) AndAlso (posCO > 0) AndAlso (posCO > posStiftung)
    End Function

    ''' <summary>
    ''' Broader than IsGbR: no normalisation and no word bounds, so the abbreviations count anywhere
    ''' in the raw text, ignoring case. The spelled-out form needs all three word parts.
    ''' </summary>
    Public Function IsBgbGesellschaft(sfirmenname As String) As Boolean
        If InStr(1, sfirmenname, "GBR", CompareMethod.Text) > 0 Then Return True

        If InStr(1, sfirmenname, "GDBR", CompareMethod.Text) > 0 Then Return True

        If InStr(1, sfirmenname, "BGB", CompareMethod.Text) > 0 Then Return True

        If InStr(1, sfirmenname, "Gesellsch", CompareMethod.Text) > 0 AndAlso InStr(1, sfirmenname, "bürgerl", CompareMethod.Text) > 0 AndAlso InStr(1, sfirmenname, "Recht", CompareMethod.Text) > 0 Then Return True

        Return False
    End Function

    ''' <summary>
    ''' Converts a numeric salutation key to the enum; empty, non-numeric or undefined values become
    ''' Sonstige.
    ''' </summary>
    Public Function GetAnredeschlüsselFromNumeric(anredeschlüssel As String) As AdressTypes.AnredeSchlüssel
        Dim defaultValue As AdressTypes.AnredeSchlüssel = AdressTypes.AnredeSchlüssel.Sonstige

        If String.IsNullOrEmpty(anredeschlüssel) Then Return defaultValue
        If Not IsNumeric(anredeschlüssel) Then Return defaultValue

        Dim iAnredeschlüsselAsInt As Integer = Int32.Parse(anredeschlüssel)

        If [Enum].IsDefined(GetType(AdressTypes.AnredeSchlüssel), iAnredeschlüsselAsInt) Then
            Return DirectCast(Int32.Parse(anredeschlüssel), AdressTypes.AnredeSchlüssel)

        Else
            Return defaultValue

        End If

    End Function

    ''' <summary>
    ''' Reads a salutation key from a stored number or from free text. Example: "Frau Notarin
    ''' Schmidt" gives Notarin, because " notarin " is tested before " frau ". Text without any
    ''' keyword gives Sonstige.
    ''' </summary>
    Public Function GetAnredeschlüssel(anrede As String) As AdressTypes.AnredeSchlüssel

        ' Blank input means a custom salutation, not Sonstige.
        If String.IsNullOrWhiteSpace(anrede) Then Return AdressTypes.AnredeSchlüssel.IndividuelleBriefanrede

        Dim iAnredeschlüsselAsInt As Integer

        ' A number that is a defined member is taken directly, without the text search.
        If Int32.TryParse(anrede, iAnredeschlüsselAsInt) AndAlso [Enum].IsDefined(GetType(AdressTypes.AnredeSchlüssel), iAnredeschlüsselAsInt) Then
            Return DirectCast(iAnredeschlüsselAsInt, AdressTypes.AnredeSchlüssel)

        End If

        ' Lower-casing and padding with spaces lets each keyword be matched as a whole word, also
        ' at the start or end, and the first keyword found in the order below wins.
        anrede = $" {anrede.ToLower()} "

        If anrede.Contains(" notarin ") Then
            Return AdressTypes.AnredeSchlüssel.Notarin

        End If

        If anrede.Contains(" notar ") Then
            Return AdressTypes.AnredeSchlüssel.Notar

        End If

        If anrede.Contains(" herr ") Then
            Return AdressTypes.AnredeSchlüssel.Herr

        End If

        If anrede.Contains(" frau ") Then
            Return AdressTypes.AnredeSchlüssel.Frau

        End If

        If anrede.Contains(" firma ") Then
            Return AdressTypes.AnredeSchlüssel.Firma

        End If

        If anrede.Contains(" gmbh ") Then
            Return AdressTypes.AnredeSchlüssel.Firma

        End If

        If anrede.Contains(" ug ") Then
            Return AdressTypes.AnredeSchlüssel.Firma

        End If

        If anrede.Contains(" rechtsanwalt ") Then
            Return AdressTypes.AnredeSchlüssel.Rechtsanwalt

        End If

        If anrede.Contains(" anwaltskanzlei ") Then
            Return AdressTypes.AnredeSchlüssel.Anwaltskanzlei

        End If

        If anrede.Contains(" rechtsanwältin ") Then
            Return AdressTypes.AnredeSchlüssel.Rechtsanwältin

        End If

        If anrede.Contains(" ehe ") Then
            Return AdressTypes.AnredeSchlüssel.Eheleute

        End If

        Return AdressTypes.AnredeSchlüssel.Sonstige
    End Function


    Public Function GetAdresskennzeichen2(sValue As String) As String
        Dim sSubstring As String

        ' First five characters, trimmed; shorter input is only trimmed.
        sSubstring = GetSubstring(sValue, 5)


        Return sSubstring.Trim()
    End Function


    Public Function GetAdresskennzeichen3(sValue As String) As String
        Dim sSubstring As String

        ' First three characters, trimmed; shorter input is only trimmed.
        sSubstring = GetSubstring(sValue, 3)


        Return sSubstring.Trim()
    End Function

    Private Function GetSubstring(sValue As String, lMaxLength As Integer) As String
        Dim sSubstring As String

        sSubstring = sValue

        ' Shorter strings are returned as they are; Nothing throws on Length.
        If sValue.Length > lMaxLength Then sSubstring = sValue.Substring(0, lMaxLength)


        Return sSubstring
    End Function

    ''' <summary>
    ''' Looks up the merged legal-form table for MB Antrag data; unknown forms give a new AdressInfo
    ''' with its fields unset.
    ''' </summary>
    Private Function GetAdressInfoFromRechtsform(rechtsform As String) As AdressInfo
        Dim adressInfo As New AdressInfo()
        Dim rechtsformInfo As RechtsformInfo

        InitRechtsformen()

        Dim kuerzelMitteilungenAnderer = rechtsform.ToLowerInvariant()

        ' If the text is not in the table and contains "(bgb" after its third character, the part
        ' before it is tried. Example: "GbR (BGB-Gesellschaft)" becomes "gbr (bgb-gesellschaft)";
        ' "(bgb" is at index 4, so "gbr" is looked up.
        Dim pos = kuerzelMitteilungenAnderer.IndexOf("(bgb")
        If (Not _rechtsformen.ContainsKey(kuerzelMitteilungenAnderer) AndAlso pos > 2) Then
            kuerzelMitteilungenAnderer = kuerzelMitteilungenAnderer.Substring(0, pos).Trim()
        End If


        If _rechtsformen.ContainsKey(kuerzelMitteilungenAnderer) Then
            rechtsformInfo = _rechtsformen(kuerzelMitteilungenAnderer)
            adressInfo.VertreterBezeichnung = rechtsformInfo.Vertreterbezeichnung
            ' The short form passes through PrepareRechtsformForMbAntrag, so GbR and LLP variants
            ' collapse to their common names; the two-stage flag is reported as IsGmbhCoKg.
            adressInfo.Rechtsform = PrepareRechtsformForMbAntrag(rechtsformInfo.Rechtsform)
            adressInfo.IsGmbhCoKg = rechtsformInfo.ZweistufigeVertreterVerkettung
            adressInfo.IsEinzelfirma = rechtsformInfo.Einzelfirma
        End If

        Return adressInfo
    End Function

    ''' <summary>
    ''' True when some short form in the table appears, case-sensitively, in a longer name; a name
    ''' equal to a short form does not count.
    ''' </summary>
    Public Function ContainsRechtsform(name As String) As Boolean
        InitRechtsformen()

        For Each rechtsformInfo In _rechtsformen.Values
            If name.Length > rechtsformInfo.Rechtsform.Length AndAlso name.IndexOf(rechtsformInfo.Rechtsform, StringComparison.InvariantCulture) > -1 Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Joins academic title, first name, nobility title and surname with single spaces, skipping
    ''' empty parts.
    ''' </summary>
    Public Function GetVorNachnameInklusiveAdelUndTitel(adr As galvolin.stm.Adresse) As String
        Dim sb As New StringBuilder
        Dim s = adr.sAkademischerTitel
        If Not String.IsNullOrEmpty(s) Then sb.Append(s)

        s = adr.Vor
        If Not String.IsNullOrEmpty(s) Then sb.Append(If(sb.Length > 0, " ", "") & s)

        s = adr.sAdelsprädikat
        If Not String.IsNullOrEmpty(s) Then sb.Append(If(sb.Length > 0, " ", "") & s)

        s = adr.Nam
        If Not String.IsNullOrEmpty(s) Then sb.Append(If(sb.Length > 0, " ", "") & s)

        Return sb.ToString.Trim()
    End Function

    ''' <summary>
    ''' Removes the longest short form found in the name, together with the character before it and
    ''' everything after it. Example: with entries "GmbH" and "GmbH &amp; Co. KG", "Muster GmbH
    ''' &amp; Co. KG" keeps "Muster". A match at position 0, or no match, returns the name
    ''' unchanged.
    ''' </summary>
    Public Function RemoveRechtsform(firma As String) As String
        Dim rechtsformInfoForDeletion As RechtsformInfo = Nothing

        InitRechtsformen()

        For Each rechtsformInfo In _rechtsformen.Values
            If firma.Length > rechtsformInfo.Rechtsform.Length AndAlso firma.IndexOf(rechtsformInfo.Rechtsform, StringComparison.InvariantCulture) > -1 Then
                If rechtsformInfoForDeletion Is Nothing Then
                    rechtsformInfoForDeletion = rechtsformInfo
                Else
                    ' When two matches have the same length, the one met first in dictionary order
                    ' is kept.
                    If rechtsformInfoForDeletion.Rechtsform.Length < rechtsformInfo.Rechtsform.Length Then
                        rechtsformInfoForDeletion = rechtsformInfo
                    End If
                End If
            End If
        Next

        If rechtsformInfoForDeletion IsNot Nothing Then
            Dim pos = firma.IndexOf(rechtsformInfoForDeletion.Rechtsform)

            If pos > 0 Then
                Return firma.Substring(0, pos - 1)
            End If
        End If

        Return firma
    End Function


    ''' <summary>
    ''' Gathers MB Antrag data for an address: legal form, salutation key, first representative's
    ''' name, and the company name with any missing legal-form suffix. sRechtsform and Alkz must not
    ''' be Nothing, since Trim is called on them.
    ''' </summary>
    Public Function GetAdressInfo(firmenAdresse As galvolin.stm.Adresse) As AdressInfo
        Dim rechtsform = firmenAdresse.sRechtsform.Trim()
        Dim alkz = firmenAdresse.Alkz.Trim()

        ' Organisations without a stored legal form get one detected from the name and country
        ' code.
        If firmenAdresse.IsOrganization AndAlso String.IsNullOrEmpty(rechtsform) Then rechtsform = ErmittleFirmierungAusName(firmenAdresse.Vor_Nachname, alkz)

        Dim adressInfo As AdressInfo

        If Not String.IsNullOrWhiteSpace(rechtsform) Then
            adressInfo = GetAdressInfoFromRechtsform(rechtsform)
        Else
            adressInfo = New AdressInfo()
        End If

        ' Uses the text parser, so a stored number becomes its member and free text is scanned for
        ' keywords.
        adressInfo.AnredeSchlüssel = GetAnredeschlüssel(firmenAdresse.AnrSchl)

        ' Only the first representative is considered; if it is not an individual person, no name
        ' is set.
        For Each v In firmenAdresse.GetVertreter()
            If Not AdressenUtils.IsEinzelperson(v.AnrSchl) Then Exit For

            adressInfo.VertreterName = v.Vor_Nachname.Trim()
            Exit For
        Next

        adressInfo.FirmenBezeichnung = firmenAdresse.Vor_Nachname.Trim()

        If adressInfo.Rechtsform.Length > 0 Then
            ' The suffix comes from ErmittleRechtsformZusatzFuerFirmenAdresse and is appended to
            ' the trimmed company name.
            Dim rechtsformZusatz = ErmittleRechtsformZusatzFuerFirmenAdresse(adressInfo.FirmenBezeichnung, adressInfo.Rechtsform)

            If rechtsformZusatz.Length > 0 Then
                adressInfo.FirmenBezeichnung &= rechtsformZusatz
            End If

            Return adressInfo
        End If

        Return adressInfo
    End Function

    ''' <summary>
    ''' Für MB Antrag
    ''' </summary>
    Public Function GetFirmenbezeichnungInklusiveRechtsform(firmenbezeichnung As String, rechtsform As String) As String
        ' Like the suffix step in GetAdressInfo, but a Landkreis prefix is put in front. Example:
        ' "Musterstadt" with "Landkreis" gives "Landkreis Musterstadt", and "Muster" with
        ' "S.A.R.L." gives "Muster S.A.R.L.".
        Dim fb As String = firmenbezeichnung

        If rechtsform.Length > 0 Then
            Dim rechtsformZusatz = ErmittleRechtsformZusatzFuerFirmenAdresse(firmenbezeichnung, rechtsform)

            If rechtsformZusatz.Length > 0 Then
                Select Case rechtsformZusatz.Trim()
                    Case "Landkreis" 'Landkreis [Name des Landkreises]
                        rechtsformZusatz &= firmenbezeichnung

                        Return rechtsformZusatz

                    Case Else
                        fb &= rechtsformZusatz

                End Select

                Return fb
            End If
        End If

        Return fb
    End Function

    ''' <summary>
    ''' Für MB Antrag
    ''' </summary>
    Public Function GetKirchenvertreterByRechtsform(rechtsform As String) As String

        ' Exact, case-sensitive match: "Evang. Kirche" gives Presbyterium, and any other text
        ' gives Kirchenvorstand.
        Select Case rechtsform
            Case "Evang. Kirche"
                Return "Presbyterium"
            Case Else
                Return "Kirchenvorstand"

        End Select

    End Function

    Public Function IsBundesland(firmenname As String) As Boolean
        ' The words are matched with a case-sensitive Contains on the normalised name, so " LAND "
        ' and " BUNDESREPUBLIK " must be written in capitals.
        firmenname = PrepareFirmenname(firmenname)

        If firmenname.Contains(" LAND ") Then Return True
        If firmenname.Contains(" BUNDESREPUBLIK ") Then Return True

        Return False
    End Function


    Public Function IsÖffentlicheAnstalt(sFirmenName As String) As Boolean
        sFirmenName = PrepareFirmenname(sFirmenName)

        ' Spelled-out forms need the noun plus " öff" and " Recht"; the abbreviations below ignore
        ' case and must stand as separate words after normalisation.
        If (InStr(1, sFirmenName, " Anstalt ") > 0) AndAlso (InStr(1, sFirmenName, " öff") > 0) AndAlso (InStr(1, sFirmenName, " Recht") > 0) Then Return True
        If (InStr(1, sFirmenName, " Körperschaft ") > 0) AndAlso (InStr(1, sFirmenName, " öff") > 0) AndAlso (InStr(1, sFirmenName, " Recht") > 0) Then Return True
        If (InStr(1, sFirmenName, " Stiftung ") > 0) AndAlso (InStr(1, sFirmenName, " öff") > 0) AndAlso (InStr(1, sFirmenName, " Recht") > 0) Then Return True
        If InStr(1, sFirmenName, " ADÖR ", CompareMethod.Text) > 0 Then Return True 'Anstalt des öff Rechts
        If InStr(1, sFirmenName, " AÖR ", CompareMethod.Text) > 0 Then Return True 'Anstalt des öff Rechts
        If InStr(1, sFirmenName, " KDÖR ", CompareMethod.Text) > 0 Then Return True 'Körperschaft des öff Rechts
        If InStr(1, sFirmenName, " KÖR ", CompareMethod.Text) > 0 Then Return True 'Körperschaft des öff Rechts
        If InStr(1, sFirmenName, " SDÖR ", CompareMethod.Text) > 0 Then Return True 'Stiftung des öff Rechts
        If InStr(1, sFirmenName, " SÖR ", CompareMethod.Text) > 0 Then Return True 'Stiftung des öff Rechts

        Return False
    End Function

    Public Function IsWohnungsEigentümerGemeinschaft(sFirmenname As String) As Boolean
        ' " WEG " as a word, or the spelled-out community word, marks a condominium owners'
        ' association.
        sFirmenname = PrepareFirmenname(sFirmenname)

        If sFirmenname.IndexOf(" WEG ") > -1 Then Return True
        If sFirmenname.IndexOf(" Wohnungseigentümerge") > -1 Then Return True

        Return False
    End Function

    Public Function IsEingetragenerKaufmann(sFirmenname As String) As Boolean
        ' After normalisation "e.K." and "e.Kfm." read " e K " and " e Kfm", so dotted and
        ' undotted spellings both match.
        sFirmenname = PrepareFirmenname(sFirmenname)

        If sFirmenname.IndexOf(" e K ") > -1 Then Return True
        If sFirmenname.IndexOf(" e Kfm") > -1 Then Return True
        If sFirmenname.IndexOf(" e Kfr") > -1 Then Return True
        If sFirmenname.IndexOf("eingetr") > -1 AndAlso sFirmenname.IndexOf(" Kauf") > -1 Then Return True

        Return False
    End Function

    Public Function IsStiftung(sFirmenname As String) As Boolean
        sFirmenname = PrepareFirmenname(sFirmenname)
        Return (GetPositionStiftung(sFirmenname) > 0)
    End Function

    ''' <summary>
    ''' 1-based position of the first foundation marker: "Stiftung" as written, else "SdbR", "SdöR"
    ''' or "SdpR" ignoring case; 0 when none is present.
    ''' </summary>
    Private Function GetPositionStiftung(FaName As String) As Integer

        Dim pos As Integer

        pos = InStr(1, FaName, "Stiftung")

        If pos = 0 Then pos = InStr(1, FaName, "SdbR", CompareMethod.Text)

        If pos = 0 Then pos = InStr(1, FaName, "SdöR", CompareMethod.Text)

        If pos = 0 Then pos = InStr(1, FaName, "SdpR", CompareMethod.Text)


        Return pos
    End Function


    ''' <summary>
    ''' Stiftung des öffentlichen Rechts  sDÖR
    ''' Stiftung des bürgerlichen Rechts  SdbR
    ''' Stiftung des privaten Rechts      sdPR
    ''' </summary>
    Public Function KurzformStiftungToLangform(stiftungsname As String) As String
        ' Expands the foundation abbreviations, using the third character to pick the word.
        ' Example: "SdbR" gives "Stiftung des bürgerlichen Rechts". Text not starting with "sd" in
        ' any case is returned trimmed, and with any other third character the trimmed input is
        ' placed between the fixed words.
        Dim rechtsformTeile = stiftungsname.Trim()

        If Not rechtsformTeile.StartsWith("sd", StringComparison.InvariantCultureIgnoreCase) Then Return rechtsformTeile

        Select Case stiftungsname.Substring(2, 1).ToLower()
            Case "b"
                rechtsformTeile = "bürgerlichen"

            Case "ö"
                rechtsformTeile = "öffentlichen"

            Case "p"
                rechtsformTeile = "privaten"

            Case Else
                Exit Select

        End Select

        Return "Stiftung des " & rechtsformTeile & " Rechts"
    End Function


    Public Function IsEingetragenerVerein(sFirmenname As String) As Boolean
        ' "e.V." becomes " e V " after normalisation; the spelled-out form needs "eingetr" and
        ' "Verein".
        sFirmenname = PrepareFirmenname(sFirmenname)

        If InStr(sFirmenname, " eV ") > 0 Then Return True
        If InStr(sFirmenname, " e V ") > 0 Then Return True
        If InStr(sFirmenname, "eingetr") > 0 AndAlso InStr(sFirmenname, "Verein") > 0 Then Return True

        Return False
    End Function


    Public Function IsGbR(sFirmenname As String) As Boolean
        ' Word-bounded counterpart of IsBgbGesellschaft, working on the normalised name.
        sFirmenname = PrepareFirmenname(sFirmenname)

        If InStr(1, sFirmenname, " GBR ", CompareMethod.Text) > 0 Then Return True
        If InStr(1, sFirmenname, " GDBR ", CompareMethod.Text) > 0 Then Return True
        If InStr(1, sFirmenname, " BGB ", CompareMethod.Text) > 0 Then Return True
        If InStr(1, sFirmenname, " Gesellsch", CompareMethod.Text) > 0 AndAlso InStr(1, sFirmenname, " bürgerl", CompareMethod.Text) > 0 AndAlso InStr(1, sFirmenname, " Recht", CompareMethod.Text) > 0 Then Return True

        Return False
    End Function

    Public Function IsStiftungÖffentlichenRechts(sFirmenname As String) As Boolean
        ' The abbreviation ignores case; the long form needs "Stiftung" and " öff" as written,
        ' both found with IndexOf.
        sFirmenname = PrepareFirmenname(sFirmenname)

        If InStr(1, sFirmenname, " SdöR ", CompareMethod.Text) > 0 Then Return True
        If sFirmenname.IndexOf("Stiftung") > -1 AndAlso sFirmenname.IndexOf(" öff") > -1 Then Return True

        Return False
    End Function


    Public Function IsStiftungBürgerlichenRechts(sFirmenname As String) As Boolean
        sFirmenname = PrepareFirmenname(sFirmenname)

        If InStr(1, sFirmenname, " SdbR ", CompareMethod.Text) > 0 Then Return True
        If InStr(sFirmenname, "Stiftung") > 0 AndAlso InStr(sFirmenname, " bürg") > 0 Then Return True

        Return False
    End Function

    Public Function IsStiftungPrivatenRechts(sFirmenname As String) As Boolean
        sFirmenname = PrepareFirmenname(sFirmenname)

        If InStr(1, sFirmenname, " SdpR ", CompareMethod.Text) > 0 Then Return True
        If InStr(sFirmenname, "Stiftung") > 0 AndAlso InStr(sFirmenname, " priv") > 0 Then Return True

        Return False
    End Function

    Public Function IsWirtschaftlicherVerein(sFirmenname As String) As Boolean
        sFirmenname = PrepareFirmenname(sFirmenname)

        ' Uses the non-short-circuit Or and And, so all three InStr calls run; the result is the
        ' same as with OrElse and AndAlso.
        Return (InStr(1, sFirmenname, " WV ", CompareMethod.Text) > 0) Or ((InStr(sFirmenname, "wirtsch") > 0) And (InStr(sFirmenname, " Verein") > 0))
    End Function

    ''' <summary>
    ''' True when the address is a company and its first representative is one too. Later
    ''' representatives are not looked at, and an address without representatives gives False.
    ''' </summary>
    Private Function FirmaVertrittFirma(adresse As galvolin.stm.Adresse) As Boolean
        If Not IsFirma(adresse.AnrSchl) Then Return False

        For Each iVertreterAdrNr In adresse.GetVertreterIds

            Return IsFirma(LoadAdresse(iVertreterAdrNr).AnrSchl)


        Next

        Return False
    End Function


    Public Function IsCoKgFirma(FaName As String) As Boolean
        ' Works on the normalised name, where "Co.KG" has become "Co KG", so the "Co KG"
        ' alternative is the one that usually matches; "CoKG" is matched as written, and matching
        ' is case-sensitive.
        Dim iKGCoPosition As New Regex("Co[ \.]KG|CoKG")
        FaName = PrepareFirmenname(FaName)

        Return iKGCoPosition.IsMatch(FaName)
    End Function

    Public Function IsGmbhCoKg(FaName As String) As Boolean
        Dim pos, posa As Integer

        FaName = PrepareFirmenname(FaName)

        ' "mbH" must come before the last " CO ". Example: " Muster GmbH & Co KG " gives 10 and
        ' 15, so True.
        posa = InStrRev(FaName.Trim.ToUpper() & " ", " CO ")
        pos = InStr(FaName, "mbH")

        Return (pos > 0) AndAlso (posa > 0) AndAlso (posa > pos)
    End Function

    ''' <summary>
    ''' Normalises differently from PrepareFirmenname: dots are dropped, double spaces collapsed,
    ''' the space after "&amp;" removed, and the text upper-cased and padded. Example: "Muster B.V.
    ''' &amp; Co. KG" becomes " MUSTER BV &amp;CO KG ", which contains " BV ". Blank input gives
    ''' False.
    ''' </summary>
    Public Function IsAusländischeRechtsform(firmierung As String) As Boolean
        If String.IsNullOrEmpty(firmierung) Then Return False

        firmierung = Replace(firmierung, ".", "")
        firmierung = Replace(firmierung, "  ", " ")
        firmierung = Replace(firmierung, "  &", "&")
        firmierung = Replace(firmierung, "& ", "&")
        firmierung = " " & firmierung.Trim.ToUpper & " "

        If InStr(firmierung, " BV ") > 0 Then Return True 'als eingetragene UG oder GmbH auch mbH vertretungsberechtigt

        If InStr(firmierung, " BV&CO ") > 0 Then Return True 'als eingetragene UG oder GmbH auch mbH vertretungsberechtigt

        If InStr(firmierung, " CV ") > 0 Then Return True

        If InStr(firmierung, " DOO ") > 0 Then Return True 'als eingetragene UG oder GmbH auch mbH vertretungsberechtigt

        If InStr(firmierung, " EWIV ") > 0 Then Return True

        If InStr(firmierung, " LLC ") > 0 Then Return True 'als eingetragene Einzelperson auch Vertreter

        If InStr(firmierung, " LLP ") > 0 Then Return True


        If InStr(firmierung, " LTD ") > 0 Then Return True 'als eingetragene Einzelperson auch Vertreter

        If InStr(firmierung, " NV ") > 0 Then Return True

        If InStr(firmierung, " PLC ") > 0 Then Return True 'als PLC & Co.KG

        If InStr(firmierung, " PLC&CO ") > 0 Then Return True

        If InStr(firmierung, " SA ") > 0 Then Return True

        If InStr(firmierung, " SARL ") > 0 Then Return True

        If InStr(firmierung, " SAS ") > 0 Then Return True

        If InStr(firmierung, " SE ") > 0 Then Return True

        If InStr(firmierung, " SL ") > 0 Then Return True

        If InStr(firmierung, " SPZOO ") > 0 Then Return True

        If InStr(firmierung, " SRL ") > 0 Then Return True

        If InStr(firmierung, " VOF ") > 0 Then Return True 'als Einzelperson ist kein Vertreter fest

        Return False
    End Function


    ''' <summary>
    ''' Normalises a name for the marker searches in this module. Example: "Muster KG a.A." becomes
    ''' "Muster KG a A ", then " a A " turns into " aA ", and trimming and padding give " Muster KG
    ''' aA ".
    ''' </summary>
    Private Function PrepareFirmenname(firmenname As String) As String
        ' Empty input yields two spaces, so word searches find nothing and Trim gives an empty
        ' string.
        If String.IsNullOrEmpty(firmenname) Then Return "  "

        firmenname = firmenname.Replace(".", " ")
        firmenname = firmenname.Replace(",", " ")
        firmenname = firmenname.Replace("-", " ")
        firmenname = firmenname.Replace(" a A ", " aA ")
        firmenname = " " & firmenname.Trim & " "
        ' One Replace pass halves longer runs, so three spaces leave two.
        firmenname = firmenname.Replace("  ", " ")

        Return firmenname
    End Function

    ''' <summary>
    ''' Returns the first address line of the first suitable representative, with "Herrn" and "Frau"
    ''' removed. When bGmbHCoKG is set, a representative qualifies only if Val of its AnrSchl is
    ''' below 3; otherwise the first representative is taken. Without a match the result is empty.
    ''' </summary>
    Private Function ErmittleVertreterBezeichnungAusErsterAdresszeile(clsFirmenAdresse As galvolin.stm.Adresse, bGmbHCoKG As Boolean) As String
        For Each v In clsFirmenAdresse.GetVertreterIds()

            Dim vAdresse As galvolin.stm.Adresse = LoadAdresse(v)

            If (Not bGmbHCoKG) OrElse (Val(vAdresse.AnrSchl) < 3) Then

                Return vAdresse.Adr1.Replace("Herrn", String.Empty).Replace("Frau", String.Empty)

            End If

        Next

        Return String.Empty
    End Function


    <System.Runtime.CompilerServices.Extension>
    Public Function CloneAdresse(a As galvolin.stm.Adresse) As galvolin.stm.Adresse
        ' Delegates the copy to CloneObject in selvolio.zv.Core.Utils.
        Return selvolio.zv.Core.Utils.CloneObject(a)
    End Function

#Region "Anrede"

    Public Function IsMaskulin(anredeschlüssel As String) As Boolean
        If String.IsNullOrEmpty(anredeschlüssel) Then Return False

        ' CType converts the key text to Integer, so text that is not a number throws
        ' InvalidCastException. The string overloads of IsFeminin, IsPlural, IsEinzelperson,
        ' IsVerbraucher and IsAdresseMitIndividuellerAnrede behave the same, unlike IsFirma, which
        ' returns False.
        Return IsMaskulin(DirectCast(CType(anredeschlüssel, Integer), AdressTypes.AnredeSchlüssel))
    End Function

    Public Function IsMaskulin(anredeschlüssel As Integer) As Boolean
        Return IsMaskulin(DirectCast(anredeschlüssel, AdressTypes.AnredeSchlüssel))
    End Function

    Public Function IsMaskulin(anredeschlüssel As AdressTypes.AnredeSchlüssel) As Boolean
        ' Male keys: Herr, Notar and Rechtsanwalt.
        Select Case anredeschlüssel
            Case AdressTypes.AnredeSchlüssel.Herr, AdressTypes.AnredeSchlüssel.Notar, AdressTypes.AnredeSchlüssel.Rechtsanwalt
                Return True

            Case Else
                Return False

        End Select

    End Function

    Public Function IsFeminin(anredeschlüssel As String) As Boolean
        If String.IsNullOrEmpty(anredeschlüssel) Then Return False

        Return IsFeminin(DirectCast(CType(anredeschlüssel, Integer), AdressTypes.AnredeSchlüssel))
    End Function

    Public Function IsFeminin(anredeschlüssel As Integer) As Boolean
        Return IsFeminin(DirectCast(anredeschlüssel, AdressTypes.AnredeSchlüssel))
    End Function

    Public Function IsFeminin(anredeschlüssel As AdressTypes.AnredeSchlüssel) As Boolean
        ' Female keys: Frau, Rechtsanwältin and Notarin.
        Select Case anredeschlüssel
            Case AdressTypes.AnredeSchlüssel.Frau, AdressTypes.AnredeSchlüssel.Rechtsanwältin, AdressTypes.AnredeSchlüssel.Notarin
                Return True

            Case Else
                Return False

        End Select

    End Function

    Public Function IsPlural(anredeschlüssel As String) As Boolean
        If String.IsNullOrEmpty(anredeschlüssel) Then Return False

        Return IsPlural(DirectCast(CType(anredeschlüssel, Integer), AdressTypes.AnredeSchlüssel))
    End Function

    Public Function IsPlural(anredeschlüssel As Integer) As Boolean
        Return IsPlural(DirectCast(anredeschlüssel, AdressTypes.AnredeSchlüssel))
    End Function

    Public Function IsPlural(anredeschlüssel As AdressTypes.AnredeSchlüssel) As Boolean
        ' Keys addressed in the plural: companies, law firms and married couples.
        Select Case anredeschlüssel
            Case AdressTypes.AnredeSchlüssel.Firma,
                AdressTypes.AnredeSchlüssel.Anwaltskanzlei,
                AdressTypes.AnredeSchlüssel.Eheleute
                Return True

            Case Else
                Return False

        End Select

    End Function

    Public Function IsEinzelperson(anredeschlüssel As String, Optional nurHerrFrau As Boolean = False) As Boolean
        If String.IsNullOrEmpty(anredeschlüssel) Then Return False

        Return IsEinzelpersonIntern(DirectCast(CType(anredeschlüssel, Integer), AdressTypes.AnredeSchlüssel), nurHerrFrau)
    End Function

    Public Function IsEinzelperson(anredeschlüssel As Integer, Optional nurHerrFrau As Boolean = False) As Boolean
        Return IsEinzelpersonIntern(DirectCast(anredeschlüssel, AdressTypes.AnredeSchlüssel), nurHerrFrau)
    End Function

    Public Function IsEinzelperson(anredeschlüssel As AdressTypes.AnredeSchlüssel, Optional nurHerrFrau As Boolean = False) As Boolean
        Return IsEinzelpersonIntern(anredeschlüssel, nurHerrFrau)
    End Function

    Private Function IsEinzelpersonIntern(anredeschlüssel As AdressTypes.AnredeSchlüssel, nurHerrFrau As Boolean) As Boolean
        ' Herr and Frau always count as individuals; the professional keys count only when
        ' nurHerrFrau is False.
        Select Case anredeschlüssel
            Case AdressTypes.AnredeSchlüssel.Herr, AdressTypes.AnredeSchlüssel.Frau
                Return True

            Case AdressTypes.AnredeSchlüssel.Notar,
                AdressTypes.AnredeSchlüssel.Rechtsanwalt, AdressTypes.AnredeSchlüssel.Rechtsanwältin, AdressTypes.AnredeSchlüssel.Notarin
                Return Not nurHerrFrau

            Case Else
                Return False

        End Select

    End Function

    Public Function IsFirma(faName As String, auslandskennzeichen As String) As Boolean
        ' A name counts as a company when name detection finds any legal form.
        Return Not String.IsNullOrEmpty(ErmittleFirmierungAusName(faName, auslandskennzeichen))
    End Function

    Public Function IsFirma(anredeschlüssel As String) As Boolean
        ' Blank or non-numeric keys give False instead of throwing.
        If String.IsNullOrWhiteSpace(anredeschlüssel) Then Return False

        If Not IsNumeric(anredeschlüssel) Then Return False

        Return IsFirma(DirectCast(CType(anredeschlüssel, Integer), AdressTypes.AnredeSchlüssel))
    End Function

    Public Function IsFirma(anredeschlüssel As Integer) As Boolean
        Return IsFirma(DirectCast(anredeschlüssel, AdressTypes.AnredeSchlüssel))
    End Function

    Public Function IsFirma(anredeschlüssel As AdressTypes.AnredeSchlüssel) As Boolean
        ' Sonstige is treated as a company as well as Firma;
        ' ErmittleRechtsformZusatzFuerFirmenAdresse and FirmaVertrittFirma use this test.
        Return anredeschlüssel = AdressTypes.AnredeSchlüssel.Firma OrElse anredeschlüssel = AdressTypes.AnredeSchlüssel.Sonstige
    End Function

    Public Function IsVerbraucher(anredeschlüssel As String) As Boolean
        If String.IsNullOrEmpty(anredeschlüssel) Then Return False

        Return IsVerbraucher(DirectCast(CType(anredeschlüssel, Integer), AdressTypes.AnredeSchlüssel))
    End Function

    Public Function IsVerbraucher(anredeschlüssel As Integer) As Boolean
        Return IsVerbraucher(DirectCast(anredeschlüssel, AdressTypes.AnredeSchlüssel))
    End Function

    Public Function IsVerbraucher(anredeschlüssel As AdressTypes.AnredeSchlüssel) As Boolean
        ' Consumers are Herr, Frau and Eheleute; the professional keys are not.
        Return New AdressTypes.AnredeSchlüssel() {AdressTypes.AnredeSchlüssel.Herr, AdressTypes.AnredeSchlüssel.Frau, AdressTypes.AnredeSchlüssel.Eheleute}.Contains(anredeschlüssel)
    End Function

    Public Function IsAdresseMitIndividuellerAnrede(anredeschlüssel As String) As Boolean
        If String.IsNullOrEmpty(anredeschlüssel) Then Return False

        Return IsAdresseMitIndividuellerAnrede(DirectCast(CType(anredeschlüssel, Integer), AdressTypes.AnredeSchlüssel))
    End Function

    Public Function IsAdresseMitIndividuellerAnrede(anredeschlüssel As Integer) As Boolean
        Return IsAdresseMitIndividuellerAnrede(DirectCast(anredeschlüssel, AdressTypes.AnredeSchlüssel))
    End Function

    Public Function IsAdresseMitIndividuellerAnrede(anredeschlüssel As AdressTypes.AnredeSchlüssel) As Boolean
        Return (anredeschlüssel = AdressTypes.AnredeSchlüssel.IndividuelleBriefanrede)
    End Function

#End Region

#Region "Orte und Straßen"

    ''' <summary>
    ''' Versteht genau die beiden Formate:
    ''' 123456 Ort,ab, Straße
    ''' 123456 Ort,ab, bc- Straße
    ''' </summary>
    Public Sub SplitOrtStrasse(ortStrasse As String, ByRef ort As String, ByRef strasse As String)
        ' Splits the text at commas: the first part is the place, and the remaining parts, each
        ' trimmed, form the street joined by single spaces. Example: "123456 Ort,ab, bc- Straße"
        ' gives ort "123456 Ort" and strasse "ab bc- Straße". Without a comma strasse is empty;
        ' empty or Nothing input throws ArgumentNullException.
        If String.IsNullOrEmpty(ortStrasse) Then Throw New ArgumentNullException(NameOf(ortStrasse))

        Dim iZTok() As String

        ort = ortStrasse.Trim
        strasse = ""

        If InStr(ort, ",") > 0 Then
            iZTok = Split(ort, ",")
            ort = iZTok(0)

            For z = 1 To iZTok.GetUpperBound(0)
                strasse = strasse & iZTok(z).Trim & " "
            Next

            strasse = strasse.Trim
        End If

    End Sub

    ''' <summary>
    ''' Splits a street line into name, house number and the part after the last "/". The house
    ''' number starts at the last token that ContainsNumbers reports, moving further left when the
    ''' token before it starts with "/" or "-". Single-token lines and listed allotment colonies
    ''' keep the whole text as the street name.
    ''' </summary>
    Public Sub SplitStrasseHausnummer(strasseHausnummer As String, ByRef strassenname As String, ByRef hausnummer As String, ByRef strassenzusatz As String)
        Dim pos As Integer

        strassenname = ""
        hausnummer = ""
        strassenzusatz = ""

        If String.IsNullOrWhiteSpace(strasseHausnummer) Then Exit Sub


        pos = InStrRev(strasseHausnummer, "/")

        '28.04.2013 - Neue Hausnummerngrammatik
        If pos > 0 Then
            ' The extra part is the text after the last "/", and the "/" stays with the street
            ' part. Example: "Hauptstr. 5/2" gives strassenzusatz "2" and keeps "Hauptstr. 5/" for
            ' the split.
            strassenzusatz = strasseHausnummer.Substring(pos)
            strasseHausnummer = strasseHausnummer.Substring(0, pos)
        End If

        strassenname = strasseHausnummer

        Dim zTok() As String
        zTok = strasseHausnummer.Split(" ")


        ' Known colony addresses keep their numbers inside the street name.
        If StrasseIstEinSonderfall(strasseHausnummer, zTok) Then Exit Sub


        ' A single token is a street name without a number.
        If zTok.GetUpperBound(0) = 0 Then Exit Sub


        Dim i = 0

        ' Streets literally named "Straße" or "Privatstraße" followed by a number keep both tokens
        ' as the name when a third token exists. Example: "Straße 5 12" gives name "Straße 5" and
        ' number "12".
        If (StrComp(zTok(0), "Straße", CompareMethod.Text) = 0) OrElse (StrComp(zTok(0), "Privatstraße", CompareMethod.Text) = 0) Then
            If IsNumeric(zTok(1)) And zTok.GetUpperBound(0) > 1 Then
                i = 2

            End If

        End If

        ' Backward scan from the last token; a numeric token at index 0 or 1 ends the scan at
        ' once.
        If i = 0 Then
            'Suchen, wo die Hausnummer fängt, notfalls selbst im Straßennamen. Bislang: Hausnummer kam immer vorm Ende.
            For iRue = zTok.GetUpperBound(0) To 0 Step -1
                If zTok(iRue).ContainsNumbers(True) Then
                    i = iRue
                    'Allerdings könnte es sich auch um "Nr." oder etwas Ähnliches handeln.

                    If iRue > 1 Then
                        If (Not zTok(iRue - 1).StartsWith("/") AndAlso Not zTok(iRue - 1).StartsWith("-")) Then
                            Exit For

                        End If

                    Else
                        Exit For

                    End If

                End If

            Next

        End If

        ' Tokens before i form the name and the rest form the number. Example: "Am Markt" has no
        ' numeric token, so i stays 0, the number receives "Am Markt", and the swap below moves it
        ' back into the name.
        strassenname = String.Join(" ", zTok, 0, i)

        If i < zTok.GetUpperBound(0) Then
            hausnummer = String.Join(" ", zTok, i, 1 + zTok.GetUpperBound(0) - i)
        Else
            hausnummer = zTok(zTok.GetUpperBound(0))
        End If

        If String.IsNullOrWhiteSpace(strassenname) Then
            strassenname = hausnummer
            hausnummer = ""
        End If

    End Sub

    ''' <summary>
    ''' Overload that discards the part after "/".
    ''' </summary>
    Public Sub SplitStrasseHausnummer(strasseHausnummer As String, ByRef strassenname As String, ByRef hausnummer As String)
        Dim strassenzusatz As String = ""

        strassenname = ""
        hausnummer = ""

        SplitStrasseHausnummer(strasseHausnummer, strassenname, hausnummer, strassenzusatz)

    End Sub

    Private Function StrasseIstEinSonderfall(strasseHausnummer As String, token() As String) As Boolean

        If String.IsNullOrWhiteSpace(strasseHausnummer) Then Return False

        ' Only lines starting with "KLGV" or "Kolonie", in any case, are checked against the fixed
        ' list, and the list search ignores case too.
        If Not ((StrComp(token(0), "KLGV", CompareMethod.Text) = 0) OrElse (StrComp(token(0), "Kolonie", CompareMethod.Text) = 0)) Then Return False

        If _Kleingartenvereine Is Nothing Then InitKleingartenvereine()

        For Each k In _Kleingartenvereine
            If strasseHausnummer.ToUpper.Contains(k.ToUpper) Then Return True
        Next

        Return False
    End Function

    ''' <summary>
    ''' Filled on first use by InitKleingartenvereine.
    ''' </summary>
    Private _Kleingartenvereine As IList(Of String) = Nothing

    Private Sub InitKleingartenvereine()
        _Kleingartenvereine = New List(Of String)(New String() _
        {"KLGV 206 PZ",
         "KLGV 216 PZ",
         "KLGV 222 PZ",
         "KLGV 238 PZ",
         "KLGV 419 PZ",
         "KLGV 421 PZ",
         "KLGV 516 PZ",
         "KLGV 602 PZ",
         "Kolonie Johannisberg",
         "Kolonie am Bahndamm"})

    End Sub

    ''' <summary>
    ''' Splits text such as "A-1010 Wien" into country code, postcode and place at the first run of
    ''' digits. Example: "A-1010 Wien" gives "A", "1010" and "Wien". Without any digit the whole
    ''' trimmed text stays in ort.
    ''' </summary>
    Public Sub SplitAlkzPlzOrt(alkzPlzOrt As String, ByRef auslandskennzeichen As String, ByRef plz As String, ByRef ort As String)

        If alkzPlzOrt Is Nothing Then alkzPlzOrt = String.Empty

        ort = alkzPlzOrt.Trim
        plz = String.Empty
        auslandskennzeichen = String.Empty

        ' da drin ist also : Plz/Ort und/oder AlKz
        If (ort.Length = 0) Then Exit Sub

        Dim iPosNumFirst As Integer = -1
        Dim iPosNumNext As Integer = -1
        Dim iNumLength As Integer

        ' Records the first digit and extends the run while digits follow; the first non-digit
        ' after the run ends the loop, so later numbers stay in the place name.
        For i = 0 To ort.Length - 1
            If ort(i) >= "0"c AndAlso ort(i) <= "9"c Then
                If iPosNumFirst < 0 Then iPosNumFirst = i
                iPosNumNext = i
            ElseIf iPosNumNext > -1 Then
                Exit For
            End If
        Next

        If iPosNumFirst < 0 Then Exit Sub

        iNumLength = iPosNumNext - iPosNumFirst + 1

        If iPosNumFirst > 0 Then auslandskennzeichen = ort.Substring(0, iPosNumFirst)

        plz = ort.Substring(iPosNumFirst, iNumLength)
        ' The appended space keeps Substring valid when the digits end the text, in which case the
        ' place is empty.
        ort = (ort & " ").Substring(iPosNumNext + 1).Trim

        ' Text before the digits becomes the country code with spaces and hyphens removed and
        ' upper-cased.
        auslandskennzeichen = auslandskennzeichen.Replace(" ", String.Empty).Replace("-", String.Empty).ToUpper
        ' Padding to three characters before Substring avoids an exception for short codes;
        ' TrimEnd removes the padding again.
        auslandskennzeichen = (auslandskennzeichen & "   ").Substring(0, 3).TrimEnd

        ' The domestic code is stored as empty.
        If auslandskennzeichen = "D" Then auslandskennzeichen = ""
    End Sub
#End Region


    ''' <summary>
    ''' Das holt sich die Adresse ohne Vertreter und Ansprechpartner! Für Vertreter daherr GetAdresse
    ''' </summary>
    Public Function LoadAdresse(adrNr As Integer) As galvolin.stm.Adresse

        ' Each call builds its own AdressenClass, so no instance or lock is shared with
        ' SaveAdresse or ExistsAdresse.
        Dim ra = New galvolin.stm.AdressenClass()
        Dim adr As galvolin.stm.Adresse = New galvolin.stm.Adresse()

        ra.GetrennteAusgabedesNamens = True 'hier nie entschieden, ob mit Stadt statt Gemeinde: Nur sinnvoll über Hilfsdateien.
        ra.AdressDLL_KeinAustausch = True

        'In der GetAdresse selbst werden Vertreter und Ansprechpartner nicht mitgeladen
        ra.GetAdresse(adrNr.ToString, adr)

        If adr Is Nothing OrElse adr.colAnsprechpartner Is Nothing Then
        Else
            Dim i = adr.colAnsprechpartner.Count
        End If


        If adr Is Nothing OrElse adr.colBankverbindung Is Nothing Then
        Else
            Dim i = adr.colBankverbindung.Count
        End If


        Return adr
    End Function

    ''' <summary>
    ''' Searches names through AdressDLL_SucheNachnamenEx and keeps hits flagged as belonging to the
    ''' current data pool. The result is a deferred query, so each enumeration loads every hit again
    ''' through LoadAdresse. A failed search gives an empty array.
    ''' </summary>
    Public Function FindAdressen(searchString As String) As IEnumerable(Of galvolin.stm.Adresse)
        Dim ra = New galvolin.stm.AdressenClass()
        Dim listSearchResult As New galvolin.stm.colSuchNachnamenEx()

        ra.GetrennteAusgabedesNamens = True 'hier nie entschieden, ob mit Stadt statt Gemeinde: Nur sinnvoll über Hilfsdateien.
        ra.AdressDLL_KeinAustausch = True


        If ra.AdressDLL_SucheNachnamenEx(searchString, listSearchResult) Then
            Return listSearchResult.Where(Function(x) x.bAktuellerDatenpool).Select(Function(x) LoadAdresse(x.lAdressnummer))
        End If

        Return {}
    End Function

    Public Sub SaveAdresse(adr As galvolin.stm.Adresse)
        ' Uses a new AdressenClass instance, so the SyncLock in the other overload only serialises
        ' callers that share an instance.
        SaveAdresse(New galvolin.stm.AdressenClass(), adr)
    End Sub

    ''' <summary>
    ''' Writes an address and a history entry. A positive numeric Nr means update; any other Nr
    ''' means insert, and a free number is stored in adr.Nr before PutAdresse. Example: Nr "42" for
    ''' a number that does not exist yet is written as an update without a new number, and history
    ''' logs it as newly created.
    ''' </summary>
    Public Sub SaveAdresse(adrUtils As galvolin.stm.AdressenClass, adr As galvolin.stm.Adresse)
        Dim bNewAdressnummer As Boolean = False
        Dim lAdrNr As Integer = 0

        ' The old record, the number allocation, the write and the history comparison run under
        ' one lock on adrUtils for callers sharing that instance.
        SyncLock adrUtils
            Dim isUpDate = Int32.TryParse(adr.Nr, lAdrNr) AndAlso lAdrNr > 0

            'Adresse holen, um hinterher zu sehen, ob sich etwas verändert hat, das protokolliert werden muss.
            Dim alteAdresse As galvolin.stm.Adresse = If(isUpDate AndAlso adrUtils.ExistiertAdresse(lAdrNr), LoadAdresse(lAdrNr), Nothing)

            If Not isUpDate Then
                Dim strAdrNr As String = adrUtils.AdressDLL_LeseLaufendeAdrnr

                ' --- freie Adreßnummer suchen
                adrUtils.AdressDLL_FreieAdreßNrSuchen(strAdrNr)
                ' --- leere Adresse mit neuer Nummer vorbelegen
                adr.Nr = strAdrNr
                ' --- laufende Adreßnummer fortschreiben
                adrUtils.AdressDLL_SchreibeLaufendeAdrnr(strAdrNr)
                ' --- Adresse hinzufügen
                bNewAdressnummer = True
            End If

            ' The fast name-file mode and the extra schreibe_nam_datei call below are used only
            ' for new addresses.
            adrUtils.AdressDLL_Schreibe_NamDatei_Schnell = bNewAdressnummer

            adrUtils.PutAdresse(adr, False, bNewAdressnummer)

            If (bNewAdressnummer) Then
                adrUtils.schreibe_nam_datei(adr, False)
            End If

            ' Runs after PutAdresse, comparing the record loaded before the save with adr as it
            ' now stands.
            WriteHistoryIfNecessary(alteAdresse, adr)
        End SyncLock

    End Sub


    ''' <summary>
    ''' Writes a history entry for a new address, or for an existing one when a postal field or the
    ''' bank accounts differ. Postal fields are compared ordinally, so a change of case alone
    ''' counts. Changes to name or phone alone write nothing.
    ''' </summary>
    Private Sub WriteHistoryIfNecessary(beforeSave As galvolin.stm.Adresse, updated As galvolin.stm.Adresse)
        If beforeSave Is Nothing Then
            Dim cah As galvolin.stm.clsAdressHistorie

            cah = New galvolin.stm.clsAdressHistorie()
            cah.AddHistorie(updated, "Adresse neu angelegt")

            Return
        End If

        Dim bAdresseHatSichGeaendert, bankVerbindungGeaendert As Boolean

        bAdresseHatSichGeaendert = (Not String.Equals(beforeSave.Stra, updated.Stra, StringComparison.Ordinal)) OrElse (Not String.Equals(beforeSave.Alkz, updated.Alkz, StringComparison.Ordinal)) OrElse (Not String.Equals(beforeSave.PLZ, updated.PLZ, StringComparison.Ordinal)) OrElse (Not String.Equals(beforeSave.OrtNam, updated.OrtNam, StringComparison.Ordinal)) OrElse (Not String.Equals(beforeSave.Postfach_Nr, updated.Postfach_Nr, StringComparison.Ordinal)) OrElse (Not String.Equals(beforeSave.Postfach_PLZ, updated.Postfach_PLZ, StringComparison.Ordinal)) OrElse (Not String.Equals(beforeSave.Postfach_Ort, updated.Postfach_Ort, StringComparison.Ordinal))
        bankVerbindungGeaendert = IsBankverbindungChanged(beforeSave, updated)

        If bAdresseHatSichGeaendert OrElse bankVerbindungGeaendert Then
            Dim cah As galvolin.stm.clsAdressHistorie

            cah = New galvolin.stm.clsAdressHistorie()
            ' The text names a bank change; a postal-only change is logged with an empty text.
            cah.AddHistorie(updated, If(bankVerbindungGeaendert, "Bankverbindung geändert", ""))
        End If


    End Sub


    ''' <summary>
    ''' Comparer from LibFactory, created on first use and then shared.
    ''' </summary>
    Private ReadOnly _bankComparer As Lazy(Of IEqualityComparer(Of galvolin.stm.clsBankverbindung)) = New Lazy(Of IEqualityComparer(Of galvolin.stm.clsBankverbindung))(AddressOf LibFactory.CreateBankverbindungEqualityComparerComparerSimple)

    Private ReadOnly Property BankComparer As IEqualityComparer(Of galvolin.stm.clsBankverbindung)
        Get
            Return _bankComparer.Value
        End Get
    End Property


    Private Function IsBankverbindungChanged(adresse1 As galvolin.stm.Adresse, adresse2 As galvolin.stm.Adresse) As Boolean
        ' SequenceEqual is order-sensitive: the same accounts in a different order count as a
        ' change. A Nothing collection on either side throws ArgumentNullException.
        Return Not adresse1.colBankverbindung.SequenceEqual(adresse2.colBankverbindung, BankComparer)
    End Function


    Public Function ExistsAdresse(adrNr As Integer) As Boolean
        Return ExistsAdresse(New galvolin.stm.AdressenClass(), adrNr)
    End Function


    Public Function ExistsAdresse(adrUtils As galvolin.stm.AdressenClass, adrNr As Integer) As Boolean
        Dim ex As Boolean

        ' Checks existence under the same lock that SaveAdresse takes on this instance.
        SyncLock adrUtils
            ex = adrUtils.ExistiertAdresse(adrNr)
        End SyncLock

        Return ex
    End Function

    ''' <summary>
    ''' Builds a new map of each salutation key to its list label on every call; the label for
    ''' Anwaltskanzlei depends on AnredeAnwaltskanzlei.
    ''' </summary>
    Public Function CreateAnredeMap() As IDictionary(Of AdressTypes.AnredeSchlüssel, String)
        Dim anredeMap As New Dictionary(Of AdressTypes.AnredeSchlüssel, String) From {{AdressTypes.AnredeSchlüssel.IndividuelleBriefanrede, "0 - Unbekannt"},
                                                                                      {AdressTypes.AnredeSchlüssel.Herr, "1 - Herr"},
                                                                                      {AdressTypes.AnredeSchlüssel.Frau, "2 - Frau"},
                                                                                      {AdressTypes.AnredeSchlüssel.Notar, "3 - Notar"},
                                                                                      {AdressTypes.AnredeSchlüssel.Firma, "4 - Firma"},
                                                                                      {AdressTypes.AnredeSchlüssel.Rechtsanwalt, "5 - Rechtsanwalt"},
                                                                                      {AdressTypes.AnredeSchlüssel.Anwaltskanzlei, "6 - " & If(AnredeAnwaltskanzlei, "Anwaltskanzlei", "Rechtsanwälte")},
                                                                                      {AdressTypes.AnredeSchlüssel.Rechtsanwältin, "7 - Rechtsanwältin"},
                                                                                      {AdressTypes.AnredeSchlüssel.Eheleute, "8 - Eheleute"},
                                                                                      {AdressTypes.AnredeSchlüssel.Sonstige, "9 - Sonstige"},
                                                                                      {AdressTypes.AnredeSchlüssel.Notarin, "10- Notarin"}}
        Return anredeMap
    End Function

    Public Function AnredeschlüsselToString(anrede As AdressTypes.AnredeSchlüssel) As String

        ' Plain salutation word for a key; IndividuelleBriefanrede and unlisted values give an
        ' empty string.
        Select Case anrede
            Case AdressTypes.AnredeSchlüssel.IndividuelleBriefanrede
                Return String.Empty
            Case AdressTypes.AnredeSchlüssel.Herr
                Return "Herr"
            Case AdressTypes.AnredeSchlüssel.Frau
                Return "Frau"
            Case AdressTypes.AnredeSchlüssel.Notar
                Return "Notar"
            Case AdressTypes.AnredeSchlüssel.Firma
                Return "Firma"
            Case AdressTypes.AnredeSchlüssel.Rechtsanwalt
                Return "Rechtsanwalt"
            Case AdressTypes.AnredeSchlüssel.Sonstige
                Return "Sonstige"
            Case AdressTypes.AnredeSchlüssel.Notarin
                Return "Notarin"
            Case AdressTypes.AnredeSchlüssel.Anwaltskanzlei
                Return If(AnredeAnwaltskanzlei, "Anwaltskanzlei", "Rechtsanwälte")
            Case AdressTypes.AnredeSchlüssel.Rechtsanwältin
                Return "Rechtsanwältin"
            Case AdressTypes.AnredeSchlüssel.Eheleute
                Return "Eheleute"
            Case Else
                Return String.Empty
        End Select
    End Function

    ''' <summary>
    ''' The 89001–99999 range of IsSelvoLioAdresse includes all numbers of this range.
    ''' </summary>
    Public Function IsRaGerichtsAdresse(adressnummer As Integer) As Boolean
        Return RaMain.RABetween(adressnummer, 90001, 99999)
    End Function

    Public Function IsSelvoLioAdresse(adressnummer As Integer) As Boolean
        Return RaMain.RABetween(adressnummer, 89001, 99999)
    End Function

    ''' <summary>
    ''' True when the trimmed, upper-cased code appears between pipe characters in the resource text
    ''' Auslandskennzeichen_EU_nicht_erfassen, so that text must wrap each code in "|". Blank input
    ''' and "D" give False.
    ''' </summary>
    Public Function IsEUAdresse(sAuslandsKennzeichen As String) As Boolean
        If String.IsNullOrWhiteSpace(sAuslandsKennzeichen) Then Return False

        sAuslandsKennzeichen = sAuslandsKennzeichen.Trim.ToUpper

        If sAuslandsKennzeichen = "D" Then Return False

        Return (RaMain.RAGetText(RAResStringID.Auslandskennzeichen_EU_nicht_erfassen).ToUpper.IndexOf("|" & sAuslandsKennzeichen & "|") > -1)
    End Function

    ''' <summary>
    ''' Alle Länder außer D und den EU-Staaten bekommen in Adressen fast immer den "alten" Text (D. h. Anschrift des Beglaubigten aus Empfangsbeglaubigung, von Amts wegen oder andere)
    ''' </summary>
    Public Function IsSonstigesAusland(sAuslandsKennzeichen As String) As Boolean
        ' Blank and "D" give False, so an address without a code is not treated as foreign; any
        ' other code missing from the EU list gives True.
        If String.IsNullOrWhiteSpace(sAuslandsKennzeichen) Then Return False

        sAuslandsKennzeichen = sAuslandsKennzeichen.Trim.ToUpper

        If sAuslandsKennzeichen = "D" Then Return False

        Return Not IsEUAdresse(sAuslandsKennzeichen)
    End Function

#Region "Adresse als String"
    ''' <summary>
    ''' Appends one line of address text: salutation or first address line if requested, title, name
    ''' and addition, optional birth data, phone and e-mail, then street and place. Optionally the
    ''' standard bank account follows on a new line. The fields of adr are trimmed in place through
    ''' TrimAddressFields, so Nothing values become empty strings on the caller's object.
    ''' </summary>
    <Runtime.CompilerServices.Extension>
    Public Sub AppendAddressToStringBuilder(ByRef builder As StringBuilder, adr As galvolin.stm.Adresse,
                                            Optional anredeÜbernehmen As Boolean = False,
                                            Optional bankÜbernehmen As Boolean = False,
                                            Optional geburtsdatumÜbernehmen As Boolean = False,
                                            Optional geburtsnameÜbernehmen As Boolean = False,
                                            Optional telefonÜbernehmen As Boolean = False,
                                            Optional eMailÜbernehmen As Boolean = False,
                                            Optional ersteAdresszeileÜbernehmen As Boolean = False)

        builder.ThrowIfNull("builder")
        adr.ThrowIfNull("adr")

        TrimAddressFields(adr)

        If anredeÜbernehmen OrElse ersteAdresszeileÜbernehmen Then
            Dim adr1 = adr.Adr1
            Dim code = adr.Code

            ' The first address line and Code stand in for each other when one is blank; with
            ' ersteAdresszeileÜbernehmen the first address line is used even when Code is set.
            If String.IsNullOrWhiteSpace(adr1) Then adr1 = code

            If String.IsNullOrWhiteSpace(code) AndAlso Not String.IsNullOrWhiteSpace(adr1) Then code = adr1

            If ersteAdresszeileÜbernehmen Then
                code = adr1
            End If

            ' Turns "Herrn" into "Herr" when a salutation is wanted.
            If anredeÜbernehmen Then code = code.Replace("Herrn", "Herr")

            If Not String.IsNullOrWhiteSpace(code) Then builder.AppendFormat("{0} ", code)
        End If

        If Not String.IsNullOrWhiteSpace(adr.sAkademischerTitel) Then builder.AppendFormat("{0} ", adr.sAkademischerTitel)

        Dim adelsprädikat As String = If(String.IsNullOrWhiteSpace(adr.sAdelsprädikat), String.Empty, adr.sAdelsprädikat & " ")

        ' First name, nobility title and surname with single spaces; Trim removes the leading
        ' space when Vor is empty.
        builder.Append(String.Format("{0} {1}{2}", adr.Vor, adelsprädikat, adr.Nam).Trim())
        If Not String.IsNullOrWhiteSpace(adr.Zus) Then builder.AppendFormat(", {0}", adr.Zus)

        If geburtsnameÜbernehmen Then
            If Not String.IsNullOrWhiteSpace(adr.GNam) Then builder.AppendFormat(", geb. {0}", adr.GNam)
            If Not String.IsNullOrWhiteSpace(adr.sGeburtsOrt) Then
                ' Birth place and birth date join an existing ", geb." part, and the test looks at
                ' the whole builder, including text the caller added before. Example: GNam
                ' "Schulz" and sGeburtsOrt "Köln" give ", geb. Schulz in Köln"; without a birth
                ' name the text is ", geb. in Köln".
                If builder.ToString.Contains(", geb.") Then
                    builder.AppendFormat(" in {0}", adr.sGeburtsOrt)
                Else
                    builder.AppendFormat(", geb. in {0}", adr.sGeburtsOrt)
                End If
            End If
        End If

        If geburtsdatumÜbernehmen AndAlso Not String.IsNullOrWhiteSpace(adr.GDat) Then
            If builder.ToString.Contains(", geb.") Then
                builder.AppendFormat(" am {0}", adr.GDat)
            Else
                builder.AppendFormat(", geb. am {0}", adr.GDat)
            End If
        End If

        If telefonÜbernehmen AndAlso Not String.IsNullOrWhiteSpace(adr.Tel) Then builder.AppendFormat(", Tel. {0}", adr.Tel)
        If eMailÜbernehmen AndAlso Not String.IsNullOrWhiteSpace(adr.MAIL) Then builder.AppendFormat(", E-Mail {0}", adr.MAIL)
        If Not String.IsNullOrWhiteSpace(adr.Stra) Then builder.AppendFormat(", {0}", adr.Stra)
        If Not String.IsNullOrWhiteSpace(adr.Ort) Then builder.AppendFormat(", {0}", adr.Ort)

        If bankÜbernehmen Then
            If adr.colBankverbindung IsNot Nothing Then
                Dim v = adr.colBankverbindung.StandardBankVerbindung()
                If v IsNot Nothing Then
                    ' The account is written only when both IBAN and BIC are non-empty.
                    If v.sIBAN.Length > 0 AndAlso v.sBIC.Length > 0 Then
                        builder.AppendLine()

                        ' Replacing " ," closes the gap left by an empty bank place, so "Konto:
                        ' Bank , IBAN" becomes "Konto: Bank, IBAN"; the IBAN is formatted by
                        ' ZvUtils.GetIbanFormatted.
                        Dim convertedText = String.Format("Konto: {0} {1}, IBAN {2}, BIC {3}", v.sBankname, v.sBankOrt, ZvUtils.GetIbanFormatted(v.sIBAN), v.sBIC).Replace(" ,", ",")
                        builder.Append(convertedText)

                        'Kontoinhaber-Angabe ist specielle Anforderung des PKH-Antrags und wird auch nur für diese Anwendungen mitgegeben
                        If Not String.IsNullOrWhiteSpace(v.sKontoinhaber) Then builder.AppendFormat(" Kontoinhaber: {0}", v.sKontoinhaber)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Bank line as a standalone string, with the raw IBAN and no comma before BIC, unlike the
    ''' builder version. It is empty when there is no standard account or when IBAN or BIC is empty.
    ''' </summary>
    Public Function GetBankverbindungAsString(address As galvolin.stm.Adresse) As String
        address.ThrowIfNull("address")

        Dim bankString = String.Empty

        If address.colBankverbindung IsNot Nothing Then
            Dim v = address.colBankverbindung.StandardBankVerbindung()
            If v IsNot Nothing Then
                If v.sIBAN.Length > 0 AndAlso v.sBIC.Length > 0 Then
                    bankString = String.Format("Konto: {0} {1}, IBAN {2} BIC {3}",
                                               v.sBankname, v.sBankOrt, v.sIBAN, v.sBIC).Replace(" ,", ",")

                    'Kontoinhaber-Angabe ist specielle Anforderung des PKH-Antrags und wird auch nur für diese Anwendungen mitgegeben
                    If Not String.IsNullOrWhiteSpace(v.sKontoinhaber) Then bankString = String.Format("{0} Kontoinhaber: {1}", bankString, v.sKontoinhaber)
                End If
            End If
        End If

        Return bankString
    End Function

    Public Function AddressToString(adr As galvolin.stm.Adresse,
                                    Optional anrede As Boolean = False,
                                    Optional bank As Boolean = False,
                                    Optional geburtsdatum As Boolean = False,
                                    Optional geburtsname As Boolean = False,
                                    Optional telefon As Boolean = False,
                                    Optional eMail As Boolean = False,
                                    Optional ersteAdresszeileÜbernehmen As Boolean = False) As String
        ' Convenience wrapper; it also trims the fields of adr through
        ' AppendAddressToStringBuilder.
        Dim builder As New StringBuilder
        AppendAddressToStringBuilder(builder, adr, anrede, bank, geburtsdatum, geburtsname, telefon, eMail, ersteAdresszeileÜbernehmen)

        Return builder.ToString
    End Function
#End Region

    ''' <summary>
    ''' Nothing becomes an empty string before trimming.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)>
    Private Function TrimNullable(value As String) As String
        Return (If(value, String.Empty)).Trim()
    End Function

    ''' <summary>
    ''' Shared runtime instance; the settings, file names and texts used in this module are read
    ''' through it.
    ''' </summary>
    Public ReadOnly Property RaMain As galvolin.common.ramain.RARuntime
        Get
            Return galvolin.common.ramain.RARuntime.Instance
        End Get
    End Property

    ''' <summary>
    ''' Trims each listed text field of the record in place and replaces Nothing with an empty
    ''' string; fields not listed here keep their values.
    ''' </summary>
    Public Sub TrimAddressFields(adr As galvolin.stm.Adresse)
        adr.Adr1 = TrimNullable(adr.Adr1)
        adr.Alkz = TrimNullable(adr.Alkz)
        adr.AnrSchl = TrimNullable(adr.AnrSchl)
        adr.Bem = TrimNullable(adr.Bem)
        adr.Ber = TrimNullable(adr.Ber)
        adr.Code = TrimNullable(adr.Code)
        adr.fax = TrimNullable(adr.fax)
        adr.GDat = TrimNullable(adr.GDat)
        adr.GNam = TrimNullable(adr.GNam)
        adr.HandelRegisterNr = TrimNullable(adr.HandelRegisterNr)
        adr.HomePage = TrimNullable(adr.HomePage)
        adr.IAnr = TrimNullable(adr.IAnr)
        adr.MAIL = TrimNullable(adr.MAIL)
        adr.Nam = TrimNullable(adr.Nam)
        adr.Notiz = TrimNullable(adr.Notiz)
        adr.OrtNam = TrimNullable(adr.OrtNam)
        adr.PLZ = TrimNullable(adr.PLZ)
        adr.Postfach_Nr = TrimNullable(adr.Postfach_Nr)
        adr.Postfach_Ort = TrimNullable(adr.Postfach_Ort)
        adr.Postfach_PLZ = TrimNullable(adr.Postfach_PLZ)
        adr.Registergericht = TrimNullable(adr.Registergericht)
        adr.RSV = TrimNullable(adr.RSV)
        adr.sAdelsprädikat = TrimNullable(adr.sAdelsprädikat)
        adr.sAkademischerTitel = TrimNullable(adr.sAkademischerTitel)
        adr.Sel = TrimNullable(adr.Sel)
        adr.Selektion2 = TrimNullable(adr.Selektion2)
        adr.sErsteAdressZeile = TrimNullable(adr.sErsteAdressZeile)
        adr.sGeburtsOrt = TrimNullable(adr.sGeburtsOrt)
        adr.sInternetTelefon = TrimNullable(adr.sInternetTelefon)
        adr.sKennzeichen3 = TrimNullable(adr.sKennzeichen3)
        adr.sMobilTelefon = TrimNullable(adr.sMobilTelefon)
        adr.sRechtsform = TrimNullable(adr.sRechtsform)
        adr.sSteuernummer = TrimNullable(adr.sSteuernummer)
        adr.sStaatangehörigkeit = TrimNullable(adr.sStaatangehörigkeit)
        adr.Stra = TrimNullable(adr.Stra)
        adr.sUSt_ID_Nummer = TrimNullable(adr.sUSt_ID_Nummer)
        adr.sVermerkeZusaetze = TrimNullable(adr.sVermerkeZusaetze)
        adr.Tel = TrimNullable(adr.Tel)
        adr.Tel_2 = TrimNullable(adr.Tel_2)
        adr.Ver = TrimNullable(adr.Ver)
        adr.Vor = TrimNullable(adr.Vor)
        adr.Zus = TrimNullable(adr.Zus)
    End Sub

    ''' <summary>
    ''' Legal forms that name detection can report. Members take implicit consecutive values from 0,
    ''' so inserting one shifts the numbers of all later members.
    ''' </summary>
    Public Enum RechtsformEnum
        ''' <summary>
        ''' Default result when no legal form is detected; RechtsformEnumToString maps it to an
        ''' empty string.
        ''' </summary>
        None
        ''' <summary>
        ''' Anstalt des öffentlichen Rechts
        ''' </summary>
        ADÖR
        AG
        AG_AG
        AG_IG
        AG_IL
        AG_CO
        AG_CO_KG
        AG_CO_KG_IL
        AG_CO_OHG
        AG_CO_OHG_IL
        AG_KOREA
        AG_SCHWEIZ
        AO
        APS
        AS_
        BV
        BV_CO
        BV_CO_KG
        BV_CO_OHG
        CV
        DAC
        DOO
        EG
        EG_IG
        EG_IL
        EK
        EKFM
        EKFR
        EV
        EV_IL
        EV_CO_KG
        EWIV
        GAG
        GBR
        GBR_CO_KG
        GBR_CO_OHG
        GEMEINDE
        GEMEINDEVERBAND
        GEWERKSCHAFT
        GGMBH
        GMBH
        GMBH_IG
        GMBH_IL
        GMBH_CO
        GMBH_CO_GBR
        GMBH_CO_KG
        GMBH_CO_KG_AA
        GMBH_CO_KG_IL
        GMBH_CO_OHG
        GMBH_CO_OHG_IL
        INCORPORATED
        INNUNG
        KDÖR
        KFT
        KG
        KG_AA
        KG_IL
        KS
        KIRCHE_EVANGELISCH
        KIRCHE_KATHOLISCH
        KIRCHENGEMEINDE
        KIRCHLICHE_STIFTUNG
        LAND
        LANDKREIS
        LANDSCHAFTSVERBAND
        LDA
        LLC
        LLP
        LTD
        LTD_CO_KG
        NICHT_EINGETRAGENER_VEREIN
        NV
        OHG
        OHG_IL
        PARTEI
        PARTG
        PARTG_MBB
        PARTNERSCHAFT
        PARTNERSCHAFT_IL
        PLC
        PLC_CO_KG
        REEDEREI
        SDBR
        SDÖR
        SDPR
        SA
        SARL
        SAS
        SCE
        SCE_MBH
        SCS
        SE
        SE_CO_KG
        SE_CO_KG_AA
        SNC
        SL
        SPA
        SPRL
        SPZOO
        SRL
        STADT
        STIFTUNG
        STIFTUNG_IL
        STIFTUNG_CO_KG
        STIFTUNG_CO_KG_AA
        STIFTUNG_CO_KG_IL
        STIFTUNG_CO_OHG
        STIFTUNG_CO_OHG_IL
        UG
        UG_IL
        UG_CO_KG
        UG_CO_KG_AA
        VOF
        VVAG
        WEG
        WV 'Wirtschaftlicher Verein
    End Enum
End Module

End Namespace
