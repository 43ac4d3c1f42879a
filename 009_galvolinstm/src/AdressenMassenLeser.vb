' Reads all addresses in bulk through two IAdressenMassenLeser implementations, one using a
' filtered list query and one using address files. The SQL variant fills a list and then computes
' derived properties for each address. The file variant reads file contents into a 100-slot array
' and pulls address numbers out with a regex tied to each slot's index. It then loads each number
' one by one. Both variants log any failure to the Stammdaten log and rethrow it with its original
' stack.
Imports galvolin.common.extensions
Imports System.Text.RegularExpressions

Public Class AdressenMassenLeserSql
   Implements IAdressenMassenLeser

   ''' <summary>
   ''' Invoked once per GetAdressen call rather than at construction, so the setting current at read
   ''' time applies to the whole batch.
   ''' </summary>
   Private _getrennteNamensAusgabeGetter As Func(Of Boolean)

   Private _NeuerDatenPath As String = String.Empty

   Public Sub New(ByVal getrennteAusgabeDesNamensGetter As Func(Of Boolean))

      _getrennteNamensAusgabeGetter = getrennteAusgabeDesNamensGetter

   End Sub

   Public Sub New(ByVal getrennteAusgabeDesNamensGetter As Func(Of Boolean),
                  ByVal neuerDatenPath As String)

      _getrennteNamensAusgabeGetter = getrennteAusgabeDesNamensGetter
      _NeuerDatenPath = neuerDatenPath

   End Sub

   Public Function GetAdressen(Optional ByVal adressTyp As AdressTyp = AdressTyp.Normal) As IList(Of Adresse) Implements IAdressenMassenLeser.GetAdressen
      Try
         Dim liste As New clsListen

         liste.View.eViewType = clsListenView.eViewTypes.AlleAdressdaten

         SetupFilters(liste.Filter, adressTyp)

         Dim adressen As New List(Of Adresse)

         ' Only a non-empty path overrides the pool the list reads from; otherwise the default is
         ' kept.
         If Not String.IsNullOrEmpty(_NeuerDatenPath) Then liste.alternativesPoolKuerzel = _NeuerDatenPath

         liste.FillAdressliste(adressen)

         Dim getrennteAusgabeDesNamens = _getrennteNamensAusgabeGetter.Invoke

         ' Null entries are skipped for the derived-property step but remain in the returned list.
         Dim bekanntegueltigeAdressen = adressen.Where(Function(a) a IsNot Nothing)

         For Each adresse In bekanntegueltigeAdressen
            ' A failure on one address is logged with its Nr and the loop continues, so one bad
            ' record does not abort the batch.
            Try
               MSSQLAdressen.SetAddressPropertiesDerivedFromOtherProperties(AdrStruktur:=adresse,
                                                                             getrennteAusgabedesNamens:=getrennteAusgabeDesNamens)
               AdressenClass.AdresseSonderanpassungWennPostfach(adresse, False)
            Catch ex As Exception
               modMain_akten.LogDatei("Fehler beim setzen von erweiterten Adresseigenschaften bei Adresse " + adresse.Nr,
                                      modMain_akten.LogDateien.Stammdaten,
                                      modMain_akten.AktionLog.Kopieren,
                                      modMain_akten.StatusLog.Fehler,
                                      Nothing)
            End Try
         Next

         Return adressen
      Catch ex As Exception
         modMain_akten.LogDatei("Fehler beim Lesen von Adressen: " + ex.ToString,
                                modMain_akten.LogDateien.Stammdaten,
                                modMain_akten.AktionLog.Kopieren,
                                modMain_akten.StatusLog.Fehler,
                                Nothing)
         Throw
      End Try

   End Function

   Private Shared Sub SetupFilters(ByVal filter As clsListenFilter, ByVal adressTyp As AdressTyp)

      ' Exactly Gerichtsort selects only those addresses (Nur), and Gerichtsort combined with
      ' other flags includes them (Mit). Anything else excludes them (Ohne). Equality is tested
      ' first because HasFlag would also be true for the pure value.
      If adressTyp = AdressTyp.Gerichtsort Then

         filter.Gerichtsorteadressen = clsListenFilter.eOhneMitNur.Nur

      ElseIf adressTyp.HasFlag(AdressTyp.Gerichtsort) Then

         filter.Gerichtsorteadressen = clsListenFilter.eOhneMitNur.Mit

      Else

         filter.Gerichtsorteadressen = clsListenFilter.eOhneMitNur.Ohne

      End If

      ' Vertreter and Bankverbindung are set to Mit whatever adressTyp is.
      filter.Vertreter = clsListenFilter.eOhneMitNur.Mit
      filter.Bankverbindung = clsListenFilter.eOhneMitNur.Mit

   End Sub

End Class

Public Class AdressenMassenLeserFileSystem
   Implements IAdressenMassenLeser

   Private msNeuerDatenPath As String = String.Empty

   Public Sub New()
   End Sub

   Public Sub New(ByVal neuerDatenPfad As String)
      msNeuerDatenPath = neuerDatenPfad
   End Sub

   Public Function GetAdressen(Optional ByVal adressTyp As AdressTyp = AdressTyp.Normal) As IList(Of Adresse) Implements IAdressenMassenLeser.GetAdressen
      Try
         Dim addresses As New List(Of Adresse)

         Dim addressUtil As New AdressenClass
         If Not String.IsNullOrEmpty(msNeuerDatenPath) Then addressUtil.AdressDLL_NeuerDatenPath = msNeuerDatenPath

         ' When both flags are set, normal addresses come before Gerichtsort addresses in the
         ' result.
         If adressTyp.HasFlag(AdressTyp.Normal) Then

            Dim tmpAddresses = Me.ReadOrdinaryAddresses(addressUtil)

            If tmpAddresses IsNot Nothing Then addresses.AddRange(tmpAddresses)

         End If

         If adressTyp.HasFlag(AdressTyp.Gerichtsort) Then

            Dim gerichtsOrtAddresses = Me.ReadGerichtsOrtAddresses(addressUtil)

            If gerichtsOrtAddresses IsNot Nothing Then addresses.AddRange(gerichtsOrtAddresses)

         End If

         Return addresses
      Catch ex As Exception

         modMain_akten.LogDatei("Fehler beim Lesen von Adressen: " + ex.ToString,
                                modMain_akten.LogDateien.Stammdaten,
                                modMain_akten.AktionLog.Kopieren,
                                modMain_akten.StatusLog.Fehler,
                                Nothing)
         Throw
      End Try
   End Function

   Private Function ReadOrdinaryAddresses(ByVal addressUtil As AdressenClass) As IList(Of Adresse)

      ' Upper bound 99 gives 100 slots, indexes 0 to 99. GetAddresses relies on this range when it
      ' maps an address number to its slot.
      Dim adrfiles(99) As String

      addressUtil.LeseAdrAll(adrfiles, Enums.ExceptionHandling.ReThrow)

      Return Me.GetAddresses(adrfiles)

   End Function

   Private Function ReadGerichtsOrtAddresses(ByVal addressUtil As AdressenClass) As IList(Of Adresse)

      Dim adrfiles(99) As String
      addressUtil.LeseGOAdrAll(adrfiles, Enums.ExceptionHandling.ReThrow)

      Return Me.GetAddresses(adrfiles)

   End Function

   Private Function GetAddresses(ByVal adressFileContents() As String) As IList(Of Adresse)

      Dim addresses As New List(Of Adresse)
      Dim adressTool As New AdressenClass

      For Each addressNr In Me.GetAddressNumbers(adressFileContents)

         Dim fileIdx As Integer = addressNr

         ' Numbers up to 99 use their own value as the slot, and larger ones use their last two
         ' digits: 1234 reads slot 34, 105 reads slot 5.
         If addressNr > 99 Then fileIdx = addressNr Mod 100

         Dim tmpAddress As New Adresse

         Try
            ' Exceptions are logged and swallowed. The Nr check below then drops any address that
            ' was not loaded.
            adressTool.GetAdresse(addressNr.ToString,
                                  tmpAddress,
                                  String.Empty,
                                  adressFileContents(fileIdx),
                                  True, True,
                                  Enums.ExceptionHandling.ReThrow)
         Catch ex As Exception
            modMain_akten.LogDatei("at GetAddresses, ex:" + ex.ToString,
                                   modMain_akten.LogDateien.Stammdaten,
                                   modMain_akten.AktionLog.Kopieren,
                                   modMain_akten.StatusLog.Fehler,
                                   Nothing)
         End Try

         If tmpAddress IsNot Nothing AndAlso tmpAddress.Nr = addressNr.ToString Then
            addresses.Add(tmpAddress)
         End If
      Next
      Return addresses
   End Function

   Private Delegate Function RefArgFunc(Of T1 As Class, T2)(ByRef arg1 As T1) As T2

   Private Function ReturnOutParam(ByVal execFn As RefArgFunc(Of String(), Boolean),
                                   ByVal arrayUpperBound As Integer) As String()

      Dim data(arrayUpperBound) As String

      If Not execFn(data) Then Throw New Exception("error reading files")

      Return data
   End Function

   Private Function GetAddressNumbers(ByVal addressFileContents() As String) As IList(Of Integer)

      ' The indexed SelectMany overload passes each element's array position as fileIndex, so each
      ' content is parsed with the pattern for its own slot. Distinct loads a number found in
      ' several slots only once.
      Return addressFileContents _
             .SelectMany(AddressOf ParseAddressNumbers) _
             .Distinct _
             .ToList

   End Function

   Public Shared Function ParseAddressNumbers(ByVal fileContent As String, ByVal fileIndex As Integer) As IEnumerable(Of Integer)
      ' Empty or whitespace slots yield no numbers.
      If String.IsNullOrWhiteSpace(fileContent) Then Return Enumerable.Empty(Of Integer)

      Const ADR_NR_GROUP As String = "adrnr"

      Dim adrNrPattern As String = BuildRegexPatternForAddressNrFromFileContent(fileIndex, ADR_NR_GROUP)

      Dim addressNumbers = Regex.Matches(fileContent, adrNrPattern, RegexOptions.Multiline) _
                           .OfType(Of Match) _
                           .Select(Function(m) m.Groups(ADR_NR_GROUP)) _
                           .Where(Function(g) g IsNot Nothing AndAlso g.Success) _
                           .Select(Function(g)
                                      Dim nr As Integer
                                      ' -1 marks a failed parse. Like a captured 0, which slot 0
                                      ' can produce, it is removed by the nr > 0 filter.
                                      Return If(Integer.TryParse(g.Value, nr), nr, -1)
                                   End Function) _
                           .Where(Function(nr) nr > 0)

      Return addressNumbers

   End Function

   ''' <summary>
   ''' Example: file number 5 leaves 7 - 1 = 6 free digits, giving
   ''' ^(?&lt;adrnr&gt;\d{0,6}5)\*(?:\r\n|\r|\n). This matches a line "105*" and captures 105. With
   ''' Multiline, ^ matches at each line start, and a line break must follow the asterisk.
   ''' </summary>
   Public Shared Function BuildRegexPatternForAddressNrFromFileContent(ByVal addressFileNr As Integer, ByVal adrNrGroupName As String) As String
      Dim lineBreakPattern As String = "(?:\r\n|\r|\n)"
      Dim maxDigits As Integer = 7
      Dim fileNrDigits As Integer = CountDigits(addressFileNr)
      ' Math.Max keeps the quantifier from going negative when the file number has more than seven
      ' digits.
      Dim freeDigits As Integer = Math.Max(maxDigits - fileNrDigits, 0)

      Return String.Format("^(?<{0}>\d{{0,{1}}}{2})\*{3}",
                           adrNrGroupName, freeDigits, addressFileNr, lineBreakPattern)
   End Function


   ''' <summary>
   ''' Counts digits recursively: 12345 gives 5, and 0 or any single digit gives 1.
   ''' </summary>
   Public Shared Function CountDigits(ByVal nr As Integer) As Integer
      Dim firstPow As Integer = 1

      Dim rest As Integer = nr \ 10

      If rest >= 1 Then Return firstPow + CountDigits(rest)
      Return firstPow
   End Function

End Class
