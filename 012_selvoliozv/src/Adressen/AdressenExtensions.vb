' Extension methods for Adresse and clsAnsprechpartner that classify an address by its AnrSchl
' code, build display names, split the street field and manage the Ver field. Ver holds
' comma-separated address numbers and may also contain "A" and "*" characters. GetVertreterIds is
' the one parser of that format: GetVertreter, GetKorrespondenzempfänger and AddVertreter all
' build on it, while RemoveVertreter and Save clean the raw string themselves. Loading and saving
' go through AdressenUtils; Load then copies the loaded fields into the existing instance with
' Assign.
Imports galvolin.stm

Namespace Adressen

    Public Module AdressenExtensions


        ''' <summary>
        ''' AnrSchl codes counted as lawyers by IsLawyer. Contains compares whole strings exactly,
        ''' so a code with extra spaces such as " 5" does not match.
        ''' </summary>
        Private ReadOnly _anredeschlüsselAnwälte As String() = {"5", "6", "7"}
        ''' <summary>
        ''' AnrSchl codes that IsLawyer also accepts, next to the lawyer codes above.
        ''' </summary>
        Private ReadOnly _anredeschlüsselNotare As String() = {"3", "10"}
        ''' <summary>
        ''' AnrSchl codes for IsKanzleipostfach. "6" also appears in the lawyer list, so such an
        ''' address passes both checks.
        ''' </summary>
        Private ReadOnly _anredeschlüsselBeaKanzleipostfach As String() = {"4", "6", "9"}

        ''' <summary>
        ''' Liefert die Adressnummer eines Adress-Objektes als Integer.
        ''' </summary>
        ''' <param name="address"></param>
        ''' <returns>OK: gibt adress.Nr als Integer zurück
        ''' ist adress.Nr leer oder nicht als Integer konvertierbar,
        ''' wird nothing zurückgegeben</returns>
        <System.Runtime.CompilerServices.Extension()>
        Public Function Id(address As Adresse) As Integer?
            ' TryParse writes into nr; the starting 0 is never returned because a failed parse
            ' leaves the method early. Example: Nr "12" gives 12, while "", "12a" or a value too
            ' large for Integer give Nothing.
            Dim nr As Integer = 0
            If Not Integer.TryParse(address.Nr, nr) Then
                Return Nothing
            End If
            Return nr
        End Function

        ''' <summary>
        ''' Removes every "*" from a Ver string, e.g. "3*,5" becomes "3,5". Callers therefore must
        ''' not pass Nothing, since that throws ArgumentNullException.
        ''' </summary>
        Private Function ClearStarProblem(ByVal ver As String) As String
            If (ver Is Nothing) Then
                Throw New ArgumentNullException("ver")
            End If

            Return Replace(ver, "*", Nothing)
        End Function


        ''' <summary>
        ''' Prüft, ob es sich bei der Adresse um einen Anwalt oder Notar handelt.
        ''' </summary>
        ''' <returns></returns>
        <System.Runtime.CompilerServices.Extension()>
        Public Function IsLawyer(this As Adresse) As Boolean
            If (this Is Nothing) Then
                Throw New ArgumentNullException("this")
            End If

            ' An address counts as a lawyer when its code is in either the lawyer list or the
            ' notary list.
            Return (_anredeschlüsselAnwälte.Contains(this.AnrSchl) OrElse _anredeschlüsselNotare.Contains(this.AnrSchl))
        End Function

        ''' <summary>
        ''' Prüft, ob die Govello-ID gefüllt ist.
        ''' </summary>
        ''' <param name="adresse">die zu prüfende Adresse</param>
        ''' <returns>True/False; False, wenn adresse selbst Nothing ist.</returns>
        <System.Runtime.CompilerServices.Extension()>
        Public Function HasGovelloId(adresse As Adresse) As Boolean
            ' The null-conditional operator yields Nothing for a missing address, and
            ' IsNullOrWhiteSpace then turns that into False instead of an exception.
            Return Not String.IsNullOrWhiteSpace(adresse?.sGovelloID)
        End Function

        ''' <summary>
        ''' Prüft, ob die Beadresse gefüllt ist.
        ''' </summary>
        ''' <param name="adresse">die zu prüfende Adresse</param>
        ''' <returns>True/False; False, wenn adresse selbst Nothing ist.</returns>
        <System.Runtime.CompilerServices.Extension()>
        Public Function HasBeaId(adresse As Adresse) As Boolean
            Return Not String.IsNullOrWhiteSpace(adresse?.BeaId)
        End Function

        ''' <summary>
        ''' Prüft, ob die Adresse einen gültigen BeA-Benutzer enthält.
        ''' </summary>
        ''' <param name="this"></param>
        ''' <returns></returns>
        <System.Runtime.CompilerServices.Extension()>
        Public Function IsValidBeaUser(this As Adresse) As Boolean
            If (this Is Nothing) Then
                Throw New ArgumentNullException("this")
            End If

            ' Combines the two code checks. An address with a notary code also passes, because
            ' IsLawyer includes notaries.
            Return ((IsLawyer(this)) OrElse (IsKanzleipostfach(this)))
        End Function


        ''' <summary>
        ''' Prüft, ob es sich bei der Adresse um ein BeA-Kanzleipostfach handelt.
        ''' </summary>
        ''' <returns></returns>
        <System.Runtime.CompilerServices.Extension()>
        Public Function IsKanzleipostfach(this As Adresse) As Boolean
            If (this Is Nothing) Then
                Throw New ArgumentNullException("this")
            End If

            Return _anredeschlüsselBeaKanzleipostfach.Contains(this.AnrSchl)
        End Function

        ''' <summary>
        ''' Prüft, ob es sich bei der Adresse um eine Frau handelt.
        ''' </summary>
        ''' <returns></returns>
        <System.Runtime.CompilerServices.Extension()>
        Public Function IsFeminin(this As Adresse) As Boolean
            If (this Is Nothing) Then
                Throw New ArgumentNullException("this")
            End If

            ' Here and in the following checks, the decision is made by AdressenUtils from the raw
            ' AnrSchl code.
            Return AdressenUtils.IsFeminin(this.AnrSchl)
        End Function

        ''' <summary>
        ''' Prüft, ob es sich bei der Adresse um einen Mann handelt.
        ''' </summary>
        ''' <returns></returns>
        <System.Runtime.CompilerServices.Extension()>
        Public Function IsMaskulin(this As Adresse) As Boolean
            If (this Is Nothing) Then
                Throw New ArgumentNullException("this")
            End If

            Return AdressenUtils.IsMaskulin(this.AnrSchl)
        End Function

        ''' <summary>
        ''' Prüft, ob es sich bei dieser Adresse um eine natürliche Person handelt.
        ''' </summary>
        ''' <returns></returns>
        <System.Runtime.CompilerServices.Extension()>
        Public Function IsNaturalPerson(this As Adresse) As Boolean
            If (this Is Nothing) Then
                Throw New ArgumentNullException("this")
            End If

            ' The False argument is handed through unchanged to AdressenUtils.IsEinzelperson.
            Return AdressenUtils.IsEinzelperson(this.AnrSchl, False)
        End Function

        ''' <summary>
        ''' Prüft, ob es sich bei dieser Adresse um eine Firma, einen Verein oder eine Behörde handelt.
        ''' </summary>
        ''' <returns></returns>
        <System.Runtime.CompilerServices.Extension()>
        Public Function IsOrganization(this As Adresse) As Boolean
            If (this Is Nothing) Then
                Throw New ArgumentNullException("this")
            End If

            Return AdressenUtils.IsFirma(this.AnrSchl)
        End Function

        ''' <summary>
        ''' Ermittelt den Namen der Adresse, ggf. um akadem. Titel und Adelsprädikat erweitert.
        ''' </summary>
        ''' <returns></returns>
        <System.Runtime.CompilerServices.Extension()>
        Public Function GetNameMitAkademischenTitelUndAdel(this As Adresse) As String
            If (this Is Nothing) Then
                Throw New ArgumentNullException("this")
            End If

            ' Builds "Nachname, Vorname" from sNachnameMitAkadUndAdel. The comma part is added
            ' only when Vor has text, so an address without a first name yields just the surname
            ' part.
            Dim sb As New Text.StringBuilder
            sb.Append(this.sNachnameMitAkadUndAdel)
            If Not String.IsNullOrEmpty(this.Vor) Then
                sb.Append(String.Format(", {0}", this.Vor))
            End If
            Return sb.ToString
        End Function

        ''' <summary>
        ''' liefert die Gerichtskennzahl für den ERV aus dem Freifeld Notiz 
        ''' </summary>
        ''' <returns>Gerichtskennzahl oder Empty, falls nicht gefüllt</returns>
        <System.Runtime.CompilerServices.Extension()>
        Public Function ErvGerichtsKennzahl(this As Adresse) As String
            If this Is Nothing Then
                Throw New ArgumentNullException("this")
            End If

            Dim result As String = String.Empty

            Dim notizfeld = this.Notiz

            If String.IsNullOrWhiteSpace(notizfeld) Then
                Return result
            End If

            ' The marker is searched case-sensitively and only its first occurrence counts.
            ' Without the marker the result stays Empty.
            Dim secStartPos As Integer = notizfeld.IndexOf("ERV-Gerichtskennzahl:")
            If secStartPos < 0 Then
                Return result
            End If

            Dim secStartLen As Integer = "ERV-Gerichtskennzahl:".Length
            ' Takes everything after the marker and trims it, so spaces or line breaks right after
            ' the colon are dropped. Example: Notiz "x" & vbCrLf & "ERV-Gerichtskennzahl: K1" &
            ' vbCrLf & "y" gives "K1" & vbCrLf & "y" here.
            result = notizfeld.Substring(secStartPos + secStartLen).Trim()

            ' Keeps only the first line. Because the text was trimmed, a CR LF found here follows
            ' the value, so the example above ends as "K1". Only a CR LF pair counts as a line
            ' break; a lone LF does not.
            Dim nl As Integer = result.IndexOf(vbCrLf)
            If (nl > 0) Then
                result = result.Substring(0, nl).Trim()
            End If

            Return result
        End Function

        ''' <summary>
        ''' Returns the legal form only for organizations and Empty for any other AnrSchl. A stored
        ''' sRechtsform wins; when it is blank, the form is derived from Vor_Nachname and Alkz.
        ''' </summary>
        <System.Runtime.CompilerServices.Extension()>
        Public Function Rechtsform(this As Adresse) As String
            If this Is Nothing Then
                Throw New ArgumentNullException("this")
            End If

            Dim result As String
            If Not this.IsOrganization Then
                result = String.Empty
            Else
                result = this.sRechtsform
                If String.IsNullOrWhiteSpace(result) Then
                    result = AdressenUtils.ErmittleFirmierungAusName(this.Vor_Nachname, this.Alkz)
                End If
            End If

            Return result
        End Function


        ''' <summary>
        ''' Ermittelt den Namen der Adresse, ggf. um akadem. Titel und Adelsprädikat erweitert.
        ''' </summary>
        ''' <param name="adr"></param>
        ''' <returns></returns>
        <System.Runtime.CompilerServices.Extension()>
        Public Function GetVollerNameMitAkademischenTitelUndAdel(adr As Adresse) As String
            If (adr Is Nothing) Then
                Throw New ArgumentNullException("adr")
            End If

            Dim sb As New Text.StringBuilder

            ' All four parts are trimmed first so the prefix tests and the final spacing work on
            ' clean values.
            Dim v As String = adr.Vor.Trim()
            Dim n As String = adr.Nam.Trim()
            Dim akkadT As String = adr.sAkademischerTitel.Trim()
            Dim akkadA As String = adr.sAdelsprädikat.Trim()

            ' Skips the academic title when Vor already starts with it. Example: title "Dr." and
            ' Vor "Dr. X" add the title once, not twice.
            If (Not String.IsNullOrEmpty(akkadT)) AndAlso (Not v.StartsWith(akkadT)) Then
                sb.Append(akkadT)
            End If

            If (Not String.IsNullOrEmpty(v)) Then
                sb.AppendFormat(" {0}", v)
            End If

            ' The nobility prefix is likewise left out when Nam already begins with it.
            If (Not String.IsNullOrEmpty(akkadA)) AndAlso (Not n.StartsWith(akkadA)) Then
                sb.AppendFormat(" {0}", akkadA)
            End If

            ' Each part is appended with a leading space, and Nam is always appended. The final
            ' Trim removes the leading space left when no title was written, e.g. title "" and Vor
            ' "X" with Nam "Y" give "X Y".
            sb.AppendFormat(" {0}", n)

            Return sb.ToString.Trim
        End Function

        ''' <summary>
        ''' Gibt Vorname, abgekürzt sowie Nachname zurück
        ''' </summary>
        ''' <param name="this"></param>
        ''' <returns></returns>
        <System.Runtime.CompilerServices.Extension()>
        Public Function VNachname(this As Adresse) As String
            If (this Is Nothing) Then
                Throw New ArgumentNullException("this")
            End If

            Dim sb As New Text.StringBuilder

            ' Only the first character of the trimmed first name is kept. Example: Vor " Xy " and
            ' Nam "Z" give "X. Z". An empty Vor yields Nam alone.
            Dim V As String = this.Vor.Trim
            If (Not String.IsNullOrEmpty(V)) Then
                sb.Append(V.Substring(0, 1) & ". ")
            End If
            sb.Append(this.Nam)

            Return sb.ToString
        End Function

        ''' <summary>
        ''' Gibt Anrede, Vorname und Nachname zurück.
        ''' </summary>
        ''' <param name="this"></param>
        ''' <returns></returns>
        <System.Runtime.CompilerServices.Extension()>
        Public Function AnredeVorNachname(this As Adresse) As String
            If (this Is Nothing) Then
                Throw New ArgumentNullException("this")
            End If

            Dim sb As New Text.StringBuilder

            ' The numeric AnrSchl is mapped to the enum first. Sonstige adds no salutation,
            ' Eigene_Anrede uses the free-text IAnr, and every other key uses the text
            ' AdressenUtils provides for that key.
            Dim anrschl As AdressTypes.AnredeSchlüssel = AdressenUtils.GetAnredeschlüsselFromNumeric(this.AnrSchl)
            Select Case anrschl
                Case AdressTypes.AnredeSchlüssel.Sonstige
                    ' nur Vor- und Nachname
                Case AdressTypes.AnredeSchlüssel.Eigene_Anrede
                    sb.AppendFormat("{0} ", this.IAnr)
                Case Else
                    sb.AppendFormat("{0} ", AdressenUtils.AnredeschlüsselToString(anrschl))
            End Select

            ' The salutation cases above end with a space, so it sits between salutation and name.
            sb.Append(this.Vor_Nachname)

            Return sb.ToString
        End Function

        ''' <summary>
        ''' Gibt den (oder die) in der Strasse enthaltene(n) Hausnummer(n) zurück.
        ''' </summary>
        ''' <param name="this"></param>
        ''' <returns></returns>
        <System.Runtime.CompilerServices.Extension()>
        Public Function Hausnummer(this As Adresse) As String
            If (this Is Nothing) Then
                Throw New ArgumentNullException("this")
            End If

            Dim hausnr As String = String.Empty
            Dim strassenname As String = ""

            ' SplitStrasseHausnummer returns its parts through the by-reference arguments. Only
            ' the house number part is kept here; Strassenname and Strassenzusatz call the same
            ' split and keep other parts.
            AdressenUtils.SplitStrasseHausnummer(this.Stra, strassenname, hausnr)

            ' The result is returned by assigning to the function name, which is the same as
            ' Return hausnr.
            Hausnummer = hausnr
        End Function

        ''' <summary>
        ''' Gibt den Strassennamen zurück.
        ''' </summary>
        ''' <param name="this"></param>
        ''' <returns></returns>
        <System.Runtime.CompilerServices.Extension()>
        Public Function Strassenname(this As Adresse) As String
            If (this Is Nothing) Then
                Throw New ArgumentNullException("this")
            End If

            Dim name As String = String.Empty
            Dim hausnr As String = ""

            ' Same split as in Hausnummer; only the street name part is returned.
            AdressenUtils.SplitStrasseHausnummer(this.Stra, name, hausnr)

            Strassenname = name
        End Function

        ''' <summary>
        ''' Gibt einen evtl. in der Strasse enthaltenen Strassenzusatz zurück.
        ''' </summary>
        ''' <param name="this"></param>
        ''' <returns></returns>
        <System.Runtime.CompilerServices.Extension()>
        Public Function Strassenzusatz(this As Adresse) As String
            If (this Is Nothing) Then
                Throw New ArgumentNullException("this")
            End If

            Dim zusatz As String = String.Empty
            Dim strassenname As String = ""
            Dim hausnr As String = ""

            ' This is the only caller here that uses the overload with a fourth output for the
            ' street addition.
            AdressenUtils.SplitStrasseHausnummer(this.Stra, strassenname, hausnr, zusatz)
            Strassenzusatz = zusatz
        End Function

        ''' <summary>
        ''' Die Funktion ermittelt die Adresse des Korrespondenzempfängers. Das ist einer der Vertreter.
        ''' </summary>
        ''' <param name="adr">Die Adresse des urspruenglichen Nehmers</param>
        ''' <returns>der Korrespondenzempfänger oder nothing, wenn im speziellen Fall adr keinen Vertreter hat,</returns>
        ''' <remarks></remarks>
        <Runtime.CompilerServices.Extension()>
        Public Function GetKorrespondenzempfänger(adr As Adresse) As Adresse
            If (adr Is Nothing) Then
                Throw New ArgumentNullException("adr")
            End If

            ' A correspondence recipient exists only when Ver starts with "A". Otherwise the
            ' method returns Nothing even if Ver lists representatives.
            If (String.IsNullOrEmpty(adr.Ver) OrElse (Not adr.Ver.StartsWith("A"))) Then
                Return Nothing
            Else
                Dim colVertreter As IList(Of Integer) = GetVertreterIds(adr)
                If (colVertreter.Count = 0) Then
                    Return Nothing
                Else
                    'immer nur eine Adresse
                    Dim vertreter As Adresse = AdressenUtils.LoadAdresse(colVertreter.Item(0))
                    Return vertreter
                End If
            End If
        End Function

        ''' <summary>
        ''' Gibt den Namen eines Ansprechpartners als String zurück.
        ''' </summary>
        ''' <param name="ap">Ein Ansprechpartner-Objekt.</param>
        ''' <returns></returns>
        <Runtime.CompilerServices.Extension()>
        Public Function GetAnsprechpartnernameAsString(ap As clsAnsprechpartner) As String
            If (ap Is Nothing) Then
                Throw New ArgumentNullException("ap")
            End If

            ' A linked address number wins over the fields stored on the contact itself. It is
            ' used only when the loaded address has a non-blank Nr.
            If (ap.lAdressnummer > 0) Then
                Dim adr As Adresse = AdressenUtils.LoadAdresse(ap.lAdressnummer)
                If (adr IsNot Nothing) AndAlso (Not String.IsNullOrWhiteSpace(adr.Nr)) Then
                    Return adr.Vor_Nachname
                End If
            End If

            ' Fallback order without a usable linked address: sAnsprechpartner, then "sVorname
            ' sNachname" when both are filled, then sNachname alone, and Empty when sNachname is
            ' Nothing.
            If Not String.IsNullOrWhiteSpace(ap.sAnsprechpartner) Then
                Return ap.sAnsprechpartner
            End If

            If (Not String.IsNullOrWhiteSpace(ap.sVorname)) AndAlso (Not String.IsNullOrWhiteSpace(ap.sNachname)) Then
                Return String.Format("{0} {1}", ap.sVorname, ap.sNachname)
            End If

            Return If(ap.sNachname, String.Empty)
        End Function

        ''' <summary>
        ''' Gibt die Anrede eines Ansprechpartners als String zurück.
        ''' </summary>
        ''' <param name="ap">Ein Ansprechpartner-Objekt.</param>
        ''' <returns></returns>
        <Runtime.CompilerServices.Extension()>
        Public Function GetAnsprechpartneranredeAsString(ap As clsAnsprechpartner) As String
            If (ap Is Nothing) Then
                Throw New ArgumentNullException("ap")
            End If

            ' Same linked-address rule as in the name method. With a loaded address IAnr is
            ' returned, otherwise sBriefanrede, which is not checked for blank values.
            If (ap.lAdressnummer > 0) Then
                Dim adr As Adresse = AdressenUtils.LoadAdresse(ap.lAdressnummer)
                If (adr IsNot Nothing) AndAlso (Not String.IsNullOrWhiteSpace(adr.Nr)) Then
                    Return adr.IAnr
                End If
            End If

            Return ap.sBriefanrede
        End Function

        ''' <summary>
        ''' Ermittelt die Anrede der Adresse.
        ''' </summary>
        ''' <param name="adr"></param>
        ''' <returns></returns>
        ''' <remarks>veraltet</remarks>
        <Obsolete()>
        <Runtime.CompilerServices.Extension()>
        Public Function GetAnrede(adr As Adresse) As String
            ' Returns IAnr directly, without the null check the other extension methods perform.
            Return adr.IAnr
        End Function

        ''' <summary>
        ''' Ermittelt die Ids der Vertreter als Liste.
        ''' </summary>
        ''' <param name="adr"></param>
        ''' <returns></returns>
        <System.Runtime.CompilerServices.Extension()>
        Public Function GetVertreterIds(adr As Adresse) As IList(Of Integer)

            If (adr Is Nothing) Then
                Throw New ArgumentNullException("adr")
            End If

            Dim vertretersichten As IList(Of Integer) = New List(Of Integer)
            ' Nothing or empty Ver yields an empty list, never Nothing, so callers can always read
            ' Count.
            If String.IsNullOrEmpty(adr?.Ver) Then
                Return vertretersichten
            End If

            ' Replace removes every "A" anywhere in the string, not only at the start;
            ' ClearStarProblem then removes every "*".
            Dim temp As String = Replace(adr.Ver, "A", Nothing)
            temp = ClearStarProblem(temp)

            If String.IsNullOrEmpty(temp) Then
                Return vertretersichten
            End If

            Dim ids As String() = temp.Split(","c)

            For Each idstr As String In ids
                ' Skips empty parts and the address's own number. Nr is compared as text, so "07"
                ' is not treated as the same as Nr "7".
                If String.IsNullOrEmpty(idstr) OrElse adr.Nr.Equals(idstr) Then
                    Continue For
                End If
                Dim curid As Integer = 0
                ' Only positive integers are kept, and duplicates are dropped while the first-seen
                ' order is kept. Example: Nr "10" and Ver "A10,*7,7,,x,0" give the list [7].
                If Integer.TryParse(idstr, curid) Then
                    If (curid > 0) Then
                        If Not vertretersichten.Contains(curid) Then
                            vertretersichten.Add(curid)
                        End If
                    End If
                End If
            Next

            Return vertretersichten
        End Function

        ''' <summary>
        ''' Ermittelt die Adressen der Vertreter als Liste.
        ''' </summary>
        ''' <param name="adr"></param>
        ''' <returns></returns>
        <System.Runtime.CompilerServices.Extension()>
        Public Function GetVertreter(adr As Adresse) As IList(Of Adresse)

            If (adr Is Nothing) Then
                Throw New ArgumentNullException("adr")
            End If

            Dim vertretersichten As IList(Of Adresse) = New List(Of Adresse)
            If (String.IsNullOrEmpty(adr.Ver)) Then
                Return vertretersichten
            End If

            ' Loads each id in the order GetVertreterIds returns it. The value LoadAdresse returns
            ' is added unchanged, so the list has one entry per id.
            For Each vsAdrNr As Integer In GetVertreterIds(adr)
                vertretersichten.Add(AdressenUtils.LoadAdresse(vsAdrNr))
            Next

            Return vertretersichten
        End Function

        ''' <summary>
        ''' Fügt eine Adressnummer als Vertreter zur Adresse hinzu.
        ''' </summary>
        ''' <param name="adr"></param>
        ''' <param name="vertreterAdrNr"></param>
        ''' <remarks></remarks>
        <System.Runtime.CompilerServices.Extension()>
        Public Sub AddVertreter(adr As Adresse, vertreterAdrNr As Integer)

            If (adr Is Nothing) Then
                Throw New ArgumentNullException("adr")
            End If

            ' bEmpty stays True only when Ver contains no valid representative id. The loop leaves
            ' the method early when the number is already present, so no duplicates are added.
            Dim bEmpty As Boolean = True
            For Each vsAdrNr As Integer In GetVertreterIds(adr)
                If (vsAdrNr = vertreterAdrNr) Then
                    Exit Sub
                End If
                bEmpty = False
            Next

            ' Appends ",number" to the existing Ver. Example: Ver "A3" plus 5 gives "A3,5". When
            ' no valid id was found, Ver is overwritten with the number alone, so any earlier
            ' content, including an "A", is replaced.
            adr.Ver = If(bEmpty, "", adr.Ver & ",") & vertreterAdrNr.ToString
        End Sub


        ''' <summary>
        ''' Entfernt eine Adressnummer als Vertreter aus der Adresse.
        ''' </summary>
        ''' <param name="adr"></param>
        ''' <param name="vertreterAdrNr"></param>
        ''' <remarks></remarks>
        <System.Runtime.CompilerServices.Extension()>
        Public Sub RemoveVertreter(adr As Adresse, vertreterAdrNr As Integer)

            If (adr Is Nothing) Then
                Throw New ArgumentNullException("adr")
            End If

            If (String.IsNullOrEmpty(adr.Ver)) Then
                Exit Sub
            End If

            ' Remembers whether Ver held an "A" so it can be put back as a prefix after the list
            ' is rebuilt.
            Dim anwaltAlterNeu As Boolean = adr.Ver.Contains("A")
            Dim vstemp As String = ClearStarProblem(Replace(adr.Ver, "A", Nothing))

            ' Ver is rebuilt from scratch. Every part that differs from the number as text is
            ' appended again, and the first kept part gets the "A" prefix when one was there.
            ' Example: Ver "A3,5,7" minus 5 gives "A3,7".
            adr.Ver = String.Empty
            Dim vsAs As String = vertreterAdrNr.ToString
            For Each vsStr As String In vstemp.Split(","c)
                ' The match is textual, so removing 5 leaves a stored "05" in place. If nothing
                ' remains, Ver stays Empty with no "A".
                If (vsAs <> vsStr) Then
                    adr.Ver = If(String.IsNullOrEmpty(adr.Ver), If(anwaltAlterNeu, "A", ""), adr.Ver & ",") & vsStr
                End If
            Next
        End Sub

        ''' <summary>
        ''' Copies the listed fields of quelle onto adr, including Nr, so afterwards adr carries the
        ''' identity of quelle. Both arguments must be non-Nothing.
        ''' </summary>
        <System.Runtime.CompilerServices.Extension()>
        Public Sub Assign(adr As Adresse, quelle As Adresse)
            If (adr Is Nothing) Then
                Throw New ArgumentNullException("adr")
            End If

            If (quelle Is Nothing) Then
                Throw New ArgumentNullException("quelle")
            End If

            adr.Adr1 = quelle.Adr1
            adr.Alkz = quelle.Alkz
            adr.AnrSchl = quelle.AnrSchl
            adr.bEBriefkasten = quelle.bEBriefkasten
            adr.Bem = quelle.Bem
            adr.Ber = quelle.Ber
            adr.bLoeschSchutz = quelle.bLoeschSchutz
            adr.bstandardanrede = quelle.bstandardanrede
            adr.bUSt_ID_NummerVerwenden = quelle.bUSt_ID_NummerVerwenden
            adr.bVorsteuerabzug = quelle.bVorsteuerabzug
            adr.Code = quelle.Code

            ' The collections of adr stay the same list instances; only their contents are
            ' replaced by the entries of quelle.
            adr.colAnsprechpartner.Clear()
            adr.colAnsprechpartner.AddRange(quelle.colAnsprechpartner)

            adr.colBankverbindung.Clear()
            adr.colBankverbindung.AddRange(quelle.colBankverbindung)

            adr.cSelbstbeteiligungsbetrag = quelle.cSelbstbeteiligungsbetrag
            adr.cStundensatz = quelle.cStundensatz
            adr.dtÄnderungsdatum = quelle.dtÄnderungsdatum
            adr.dtAnlagedatum = quelle.dtAnlagedatum
            adr.fax = quelle.fax
            adr.GDat = quelle.GDat
            adr.GNam = quelle.GNam
            adr.HandelRegisterNr = quelle.HandelRegisterNr
            adr.HomePage = quelle.HomePage
            adr.IAnr = quelle.IAnr
            adr.lÄnderungsBenutzerNr = quelle.lÄnderungsBenutzerNr
            adr.lAnlegeBenutzerNr = quelle.lAnlegeBenutzerNr
            adr.lOrginalAdrnummer = quelle.lOrginalAdrnummer
            adr.lRechtsschutzAdrNr = quelle.lRechtsschutzAdrNr
            adr.MAIL = quelle.MAIL
            adr.Nach_Vorname = quelle.Nach_Vorname
            adr.Nam = quelle.Nam
            adr.Nr = quelle.Nr
            adr.Notiz = quelle.Notiz
            adr.Ort = quelle.Ort
            adr.OrtNam = quelle.OrtNam
            adr.PLZ = quelle.PLZ
            adr.Postfach_Nr = quelle.Postfach_Nr
            adr.Postfach_Ort = quelle.Postfach_Ort
            adr.Postfach_PLZ = quelle.Postfach_PLZ
            adr.Registergericht = quelle.Registergericht
            adr.RSV = quelle.RSV
            adr.sAdelsprädikat = quelle.sAdelsprädikat
            adr.sAkademischerTitel = quelle.sAkademischerTitel
            adr.sEBriefkastenNummer = quelle.sEBriefkastenNummer
            adr.Sel = quelle.Sel
            adr.Selektion2 = quelle.Selektion2
            adr.sErsteAdressZeile = quelle.sErsteAdressZeile
            adr.sGeburtsOrt = quelle.sGeburtsOrt
            adr.sInternetTelefon = quelle.sInternetTelefon
            adr.sKennzeichen3 = quelle.sKennzeichen3
            adr.sKennzifferMahnbescheid = quelle.sKennzifferMahnbescheid
            adr.sKennzifferPBMahnbescheid = quelle.sKennzifferPBMahnbescheid
            adr.sKontoinhaber = quelle.sKontoinhaber
            adr.sMobilTelefon = quelle.sMobilTelefon
            adr.sRechtsform = quelle.sRechtsform
            adr.sStaatangehörigkeit = quelle.sStaatangehörigkeit
            adr.sSteuernummer = quelle.sSteuernummer
            adr.Stra = quelle.Stra
            adr.sUSt_ID_Nummer = quelle.sUSt_ID_Nummer
            adr.sVermerkeZusaetze = quelle.sVermerkeZusaetze
            adr.Tel = quelle.Tel
            adr.Tel_2 = quelle.Tel_2
            adr.Ver = quelle.Ver
            adr.Vor = quelle.Vor
            adr.Vor_Nachname = quelle.Vor_Nachname
            adr.Zus = quelle.Zus
            adr.Zustellung = quelle.Zustellung
        End Sub

        ''' <summary>
        ''' Speichert die Adresse. Änderungen werden in die Datenbank geschrieben. Neue Adressen bekommen eine neue AdressNr.
        ''' </summary>
        ''' <param name="adr"></param>
        <Runtime.CompilerServices.Extension()>
        Public Sub Save(adr As Adresse)
            If (adr Is Nothing) Then
                Throw New ArgumentNullException("adr")
            End If

            ' Nr is logged before saving so a new address shows up as an empty number in the first
            ' log entry.
            Dim _log As log4net.ILog = LibFactory.GetLogger()
            _log.Debug(String.Format("Adresse.Save({0})..", adr.Nr))

            Dim adrclass As New AdressenClass()
            ' Checked before SaveAdresse, because afterwards the Nr of a new address is no longer
            ' empty and the log below could not tell new from existing.
            Dim isnull As Boolean = String.IsNullOrEmpty(adr.Nr)
            ' Every "*" is stripped from Ver before writing. A Nothing Ver makes ClearStarProblem
            ' throw here, before anything is saved.
            adr.Ver = ClearStarProblem(adr.Ver)
            AdressenUtils.SaveAdresse(adrclass, adr)

            If (isnull) Then
                _log.Debug("Neue Adressnummer: " & adr.Nr)
            End If
            _log.Debug("Adresse.Save..done")
        End Sub

        ''' <summary>
        ''' Lädt die Adress anhand der als Parameter übergebenen Adressnummer aus der Datenbank.
        ''' </summary>
        ''' <param name="adr"></param>
        ''' <param name="adrNr"></param>
        <Runtime.CompilerServices.Extension()>
        Public Sub Load(adr As Adresse, adrNr As Integer)
            If (adr Is Nothing) Then
                Throw New ArgumentNullException("adr")
            End If

            ' The loaded address is copied into adr by Assign, so callers keep their own instance.
            ' If LoadAdresse returns Nothing, Assign throws ArgumentNullException.
            Dim neueadr As Adresse = AdressenUtils.LoadAdresse(adrNr)
            Assign(adr, neueadr)
        End Sub
    End Module

End Namespace
