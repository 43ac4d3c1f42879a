Imports System.Numerics
Imports System.Text
Imports talrevik.business.stammdaten
Imports galvolin.stm

Namespace Adressen

    Public Class RechtsformInfo

        Public Property Rechtsform As String = String.Empty
        Public Property Langbezeichnung As String = String.Empty
        Public Property Vertreterbezeichnung As String = String.Empty
        Public Property Einzelfirma As Boolean = False

        ''' <summary>
        ''' Spezialfall bslw. Geschäftsführer von Geschäftsführers
        ''' </summary>
        Public Property ZweistufigeVertreterVerkettung As Boolean = False


        <Flags>
        Public Enum SourceList
            None = 0
            AdrRecht = 1
            AdrRechtSonstige = 2
            ''' <summary>
            ''' Alle combines both flags and has the value 3.
            ''' </summary>
            Alle = AdrRecht Or AdrRechtSonstige
        End Enum

        ''' <summary>
        ''' By default only AdrRecht is used as the source.
        ''' </summary>
        Public Property Source As SourceList = SourceList.AdrRecht
    End Class

#Region "class AdressInfo"

    Public Class AdressInfo
        Public Property FirmenBezeichnung As String = String.Empty
        Public Property IsEinzelfirma As Boolean = False
        Public Property IsGmbhCoKg As Boolean = False
        Public ReadOnly Property IsWohnungsEigentümerGemeinschaft As Boolean
            Get
                ' The match is exact and case-sensitive, so only "WEG" counts.
                Return Rechtsform = "WEG"
            End Get
        End Property
        Public Property Rechtsform As String = String.Empty
        Public Property VertreterName As String = String.Empty
        Public Property VertreterBezeichnung As String = String.Empty
        Public Property AnredeSchlüssel As AdressTypes.AnredeSchlüssel = AdressTypes.AnredeSchlüssel.IndividuelleBriefanrede
    End Class

#End Region

#Region "-- class UiKontoverbindung --"

    Public Class UiKontoverbindung
        Public Property AdrNr() As Integer
        Public Property Inhaber() As String
        Public Property Bank() As String
        Public Property Kontonummer() As String
        Public Property Bankleitzahl() As String
        Public Property Bic() As String
        Public Property Iban() As String
        Public Property Ort() As String

        Public Sub New()
            Clear()
        End Sub

        Public Sub Clear()
            AdrNr = 0
            ClearBankverbindung()
        End Sub

        ''' <summary>
        ''' Unlike Clear, this keeps AdrNr.
        ''' </summary>
        Private Sub ClearBankverbindung()
            Inhaber = String.Empty
            Bank = String.Empty
            Kontonummer = String.Empty
            Bankleitzahl = String.Empty
            Bic = String.Empty
            Iban = String.Empty
            Ort = String.Empty
        End Sub

        Public ReadOnly Property IsValid() As Boolean
            Get
                If Inhaber.Trim.Length = 0 Then Return False
                If Iban.Trim.Length = 0 Then Return False

                ' The match is case-sensitive and untrimmed, so "de…" or a leading blank takes the
                ' non-German branch. There the BIC is mandatory.
                If Iban.StartsWith("DE") Then
                    'prüfen ob BIC leer (wird bevorzugt verwendet) bzw. ungültige Länge
                    If Not String.IsNullOrEmpty(Bic.Trim()) AndAlso Not (Bic.Trim().Length = 8 OrElse Bic.Trim().Length = 11) Then Return False

                    'deutsche Iban muß 22 oder 27 Stellen lang sein
                    If CheckIBAN(Iban) Then
                        Return True
                    Else
                        Return False
                    End If
                Else
                    'surrogierte IBAN muß mindestens 15 Stellen lang sein
                    If Iban.Trim.Length < 15 Then Return False

                    'prüfen ob BIC leer (wird bevorzugt verwendet) bzw. ungültige Länge
                    If Not (Bic.Trim.Length = 8 OrElse Bic.Trim.Length = 11) Then Return False
                End If

                'alle Prüfungen erfolgreich
                Return True
            End Get
        End Property

        Public Sub Assign(ByVal adressnummer As Integer)
            Dim adresse As Adresse = AdressenUtils.LoadAdresse(adressnummer)
            Assign(adresse)
        End Sub

        Public Sub Assign(ByVal adresse As Adresse)
            ' Bank data is cleared first, so an address without a number or without bank
            ' connections never keeps values from a previous call.
            ClearBankverbindung()

            AdrNr = Val(adresse.Nr)
            ' Numbers below 1 count as "no address", and no bank data is loaded.
            If AdrNr < 1 Then
                AdrNr = 0
                Exit Sub
            End If

            If adresse.colBankverbindung.Count <> 0 Then
                Dim verbindung As clsBankverbindung = adresse.colBankverbindung.StandardBankVerbindung
                Assign(verbindung)
                ' The address's name is used only when the standard connection has no account
                ' holder.
                If String.IsNullOrEmpty(Inhaber) Then Inhaber = adresse.Vor_Nachname
            End If
        End Sub

        Public Sub Assign(ByVal bv As clsBankverbindung)
            ' AdrNr is left untouched so that the connection stays attached to the current
            ' address. A Nothing argument leaves all bank fields empty.
            ClearBankverbindung()

            If bv Is Nothing Then Exit Sub
            Inhaber = bv.sKontoinhaber
            Bank = bv.sBankname
            Bankleitzahl = bv.sBankleitzahl
            Bic = bv.sBIC
            Iban = bv.sIBAN
            Kontonummer = bv.sKontonummer
            Ort = bv.sBankOrt
        End Sub

        Public Overrides Function ToString() As String
            Dim sb As New StringBuilder
            sb.AppendFormat("Kto: {0}, BLZ: {1}, Inhaber: {2}, bei der {3} in {4}", Kontonummer, Bankleitzahl, Inhaber, Bank, Ort)

            If Not String.IsNullOrEmpty(Iban) Then
                sb.AppendFormat(" IBAN: {0}", Iban)
            End If

            If Not String.IsNullOrEmpty(Bic) Then
                sb.AppendFormat(" BIC: {0}", Bic)
            End If

            Return sb.ToString()
        End Function


        Private Function CheckIBAN(ByVal iban As String) As Boolean
            Dim IBANOK As Boolean = False

            ' A 22-character value passes on length alone, and its content is not inspected.
            If iban.Trim.Length = 22 Then ' Iban Ohne Blanks
                IBANOK = True
            ElseIf iban.Trim.Length = 27 Then ' Iban mit Blank
                ' With blanks, each group of 4 characters is followed by one blank. The blanks sit
                ' at 0-based positions 4, 9, 14, 19 and 24, and 22 characters plus 5 blanks gives
                ' 27.
                Dim ibanpos As Integer = 4
                Dim blank As String = " "
                For i As Integer = 1 To 5
                    If iban.Substring(ibanpos, 1) = blank Then
                        IBANOK = True
                        ibanpos += 5
                    Else
                        IBANOK = False
                        Exit For
                    End If
                Next
            End If

            Return IBANOK
        End Function

        Private Function IbanChecksumCheck(ByVal iban As String) As Boolean
            Dim cleanedIban As String = iban.ToUpper().Replace(" ", "").Replace("-", "")
            Dim ibanFront = cleanedIban.Substring(4)
            Dim ibanBack = cleanedIban.Substring(0, 4)
            Dim ibanJoined = ibanFront & ibanBack
            Dim ibanNumeric As String = ""

            For Each c As Char In ibanJoined
                If Char.IsLetter(c) Then
                    ibanNumeric &= (AscW(c) - 55).ToString()
                Else
                    ibanNumeric &= c.ToString()
                End If
            Next

            Dim ibanDecimal As Decimal = Decimal.Parse(ibanNumeric)
            Return ibanDecimal Mod 97 = 1
        End Function

    End Class

#End Region


    ''' <summary>
    ''' Implements the ISO 13616 International Bank Account Number (IBAN) checksum validation algoritm.
    ''' see: http://en.wikipedia.org/wiki/International_Bank_Account_Number
    ''' </summary>
    Public NotInheritable Class Iban


        Private Const MOD_VALUE As Integer = 97
        Private Const MAXIMUM_LENGTH As Integer = 34
        Private Const MINIMUM_LENGTH As Integer = 15
        Private Const CHECKSUM_LENGTH As Integer = 2
        Private Const READABLE_BLOCK_LENGTH As Integer = 4

        'Ref: ISO 7064.
        Private Shared _characterValues As New Dictionary(Of Char, Byte) From {
        {"A"c, 10}, {"B"c, 11}, {"C"c, 12}, {"D"c, 13}, {"E"c, 14}, {"F"c, 15}, {"G"c, 16},
        {"H"c, 17}, {"I"c, 18}, {"J"c, 19}, {"K"c, 20}, {"L"c, 21}, {"M"c, 22}, {"N"c, 23},
        {"O"c, 24}, {"P"c, 25}, {"Q"c, 26}, {"R"c, 27}, {"S"c, 28}, {"T"c, 29}, {"U"c, 30},
        {"V"c, 31}, {"W"c, 32}, {"X"c, 33}, {"Y"c, 34}, {"Z"c, 35}}
        Private _iban As String = ""

        ''' <summary>
        ''' Creates a new Iban object from the specified <paramref name="iban" /> string.
        ''' </summary>
        ''' <param name="iban">An IBAN string.</param>
        ''' <exception cref="System.ArgumentNullException">Iban;Value can not be null.</exception>
        Public Sub New(ByVal iban As String)
            If iban Is Nothing Then Throw New ArgumentNullException(NameOf(iban))
            Me.Value = iban
        End Sub

        ''' <summary>
        ''' Creates a new Iban object from the specified <paramref name="countrycode" /> and
        ''' <paramref name="bban" />.
        ''' </summary>
        ''' <param name="countrycode">An ISO 3166 Alpha-2 country code (2 characters).</param>
        ''' <param name="bban">
        ''' A Basic Bank Account Number (BBAN) - meaning bank account number. Can not be shorter than
        ''' 11 characters.
        ''' </param>
        ''' <exception cref="System.ArgumentNullException">Value can not be null.</exception>
        ''' <exception cref="System.ArgumentException">
        ''' Countrycode must be 2 characters long.
        ''' or
        ''' Bban can not be shorter than 11 characters.
        ''' or
        ''' Bban can not be longer than 30 characters.
        ''' </exception>
        Public Sub New(ByVal countrycode As String, ByVal bban As String)
            If countrycode Is Nothing Then Throw New ArgumentNullException(NameOf(countrycode))
            If bban Is Nothing Then Throw New ArgumentNullException(NameOf(bban))

            If countrycode.Length <> 2 Then Throw New ArgumentException(String.Format("{0} must be 2 characters long.", NameOf(countrycode)))
            ' Country code (2) plus check digits (2) plus BBAN must give 15–34 characters. That
            ' means the BBAN must have 11–30 characters, which matches the messages.
            If (countrycode.Length + CHECKSUM_LENGTH + bban.Length) < MINIMUM_LENGTH Then Throw New ArgumentException(String.Format("{0} can not be shorter than 11 characters.", NameOf(bban)))
            If (countrycode.Length + CHECKSUM_LENGTH + bban.Length) > MAXIMUM_LENGTH Then Throw New ArgumentException(String.Format("{0} can not be longer than 30 characters.", NameOf(bban)))

            Me.GenerateIban(countrycode, bban)
        End Sub

        ''' <summary>
        ''' Gets or sets the raw IBAN string value.
        ''' </summary>
        ''' <value>The raw IBAN value as a string.</value>
        ''' <exception cref="System.ArgumentNullException">Iban;Value can not be null.</exception>
        Public Property Value() As String
            Get
                Return If(_iban Is Nothing, String.Empty, _iban)
            End Get
            Set(ByVal value As String)
                If value Is Nothing Then
                    Throw New ArgumentNullException(NameOf(value))
                End If
                ' The value is stored uppercase and without blanks, so Equals and GetHashCode
                ' treat "de89 …" and "DE89…" as the same IBAN. Hyphens are kept.
                _iban = value.ToUpper().Replace(" ", String.Empty)
            End Set
        End Property

        ''' <summary>
        ''' Gets a value indicating whether the current IBAN is valid.
        ''' </summary>
        ''' <value><c>true</c> if this instance is valid; otherwise, <c>false</c>.</value>
        Public ReadOnly Property IsValid() As Boolean
            Get
                Return Validate(Value)
            End Get
        End Property

        ''' <summary>
        ''' Validates the specified <paramref name="iban" /> string.
        ''' </summary>
        ''' <param name="iban">An IBAN string.</param>
        ''' <returns><c>true</c> if the IBAN is valid; otherwise, <c>false</c>.</returns>
        ''' <exception cref="System.ArgumentNullException">Iban;Value can not be null.</exception>
        Public Shared Function Validate(ByVal iban As String) As Boolean
            If iban Is Nothing Then Throw New ArgumentNullException(NameOf(iban))

            ' Length is measured before spaces are removed, so spaces count toward the 15–34
            ' limits.
            If iban.Length > MAXIMUM_LENGTH OrElse iban.Length < MINIMUM_LENGTH Then Return False

            iban = iban.ToUpper().Replace(" ", String.Empty)
            Dim countrycode As String = iban.Substring(0, 2)
            Dim checksum As String = iban.Substring(2, 2)
            Dim bban As String = iban.Substring(4)

            Try
                ' A FormatException means the BBAN held a character that is neither a digit nor
                ' A–Z, such as '-'. That counts as invalid rather than an error.
                Return CalculateChecksum(countrycode, bban) = checksum
            Catch ex As FormatException
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Generates a new bank account IBAN from a specified German <paramref name="bankleitzahl" /> and
        ''' <paramref name="kontonummer" />.
        ''' </summary>
        ''' <param name="bankleitzahl">A German bank number.</param>
        ''' <param name="kontonummer">A bank account number.</param>
        ''' <returns>A new Iban instance.</returns>
        ''' <exception cref="System.ArgumentNullException">
        ''' Bankleitzahl;Value can not be null.
        ''' or
        ''' Kontonummer;Value can not be null.
        ''' </exception>
        Public Shared Function CreateGermanIban(ByVal bankleitzahl As String, ByVal kontonummer As String) As Iban

            If bankleitzahl Is Nothing Then
                Throw New ArgumentNullException(NameOf(bankleitzahl))
            End If

            If kontonummer Is Nothing Then
                Throw New ArgumentNullException(NameOf(kontonummer))
            End If

            'Calculate the checksum from the countrycode and the BBAN, the BBAN then
            'being checksum + bank number + account number
            Dim bankleitzahlBlock As String = bankleitzahl.PadLeft(8, "0"c)
            ' PadLeft only fills and never truncates. A 4-digit account number becomes 6 zeros
            ' plus the 4 digits. With an 8-digit bank code this gives an 18-character BBAN and a
            ' 22-character IBAN. Longer inputs give longer IBANs.
            Dim kontonummerBlock As String = kontonummer.PadLeft(10, "0"c)
            Dim iban As New Iban("DE", bankleitzahlBlock & kontonummerBlock)
            Return iban
        End Function

        ''' <summary>
        ''' Letters in bban must already be uppercase A–Z, because only those keys exist in the
        ''' table. Any other non-digit leaves bban non-numeric, and BigInteger.Parse then throws
        ''' FormatException. Both country code characters must be uppercase A–Z too. Any other
        ''' character is not a key in the table.
        ''' </summary>
        Private Shared Function CalculateChecksum(ByVal countrycode As String, ByVal bban As String) As String

            'ISO 7064 uses "The mod-97-10 checksum". In order to calculate the check digits
            'you take the BBAN plus the letters of the country code converted to numbers,
            'for example, DE for Germany converts to 13 14 (A=10, B=11 etc.) and then adds
            'two zeros to the end of the number.

            'For bank account CONV 81929284 85043000 50 with check number DE we add
            '2 zeros to the BBAN and append 1314:
            'CONV8192928485043000501314 and derive the check number from it.

            For Each character As Char In bban
                If _characterValues.ContainsKey(character) Then
                    bban = bban.Replace(character.ToString(), _characterValues(character).ToString())
                End If
            Next

            Dim checksum = BigInteger.Parse(String.Format("{0}{1}{2}00", bban, _characterValues(countrycode(0)), _characterValues(countrycode(1)))) Mod MOD_VALUE
            ' The remainder is 0–96, so the check digits are 2–98. A remainder of 96 gives 2,
            ' which is padded to "02".
            Dim checksum2 As BigInteger = 98 - checksum
            Return checksum2.ToString().PadLeft(2, "0"c)
        End Function

        Private Sub GenerateIban(ByVal countrycode As String, ByVal bban As String)
            countrycode = countrycode.ToUpper()

            'Calculate the checksum from the countrycode and the BBAN, the BBAN then
            'being checksum + bank number + account number
            Dim checksum As String = CalculateChecksum(countrycode, bban)
            Me.Value = countrycode & checksum & bban
        End Sub

        ''' <summary>
        ''' Returns a string that represents the current IBAN in readable format (XXXX XXXX XXXX ...).
        ''' </summary>
        ''' <returns>A string that represents the current object.</returns>
        Public Overrides Function ToString() As String
            Dim str As String = String.Empty
            For i As Integer = 0 To Value.Length - 1
                str &= Value(i)
                ' A blank follows every 4th character. A 22-character IBAN ends with a 2-character
                ' block, while a length that is a multiple of 4 leaves a trailing blank.
                If (i + 1) Mod READABLE_BLOCK_LENGTH = 0 Then str &= " "
            Next
            Return str
        End Function

        ''' <summary>
        ''' Determines whether the specified <see cref="T:System.Object" /> is equal to this instance.
        ''' </summary>
        ''' <param name="obj">The object to compare with this instance.</param>
        ''' <returns>
        ''' <c>true</c> if the specified <see cref="T:System.Object" /> is equal to this instance; otherwise,
        ''' <c>false</c>.
        ''' </returns>
        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            ' An exact type match is required, so any other type is never equal, even if it
            ' carries the same text.
            If obj Is Nothing OrElse obj.GetType() IsNot GetType(Iban) Then
                Return False
            End If

            Dim iban As Iban = TryCast(obj, Iban)
            Dim ibanValue As String = If(iban Is Nothing, Nothing, iban.Value)

            If ibanValue Is Nothing Then
                Return False
            Else
                Return Value = ibanValue
            End If
        End Function

        ''' <summary>
        ''' Returns a hash code for this instance.
        ''' </summary>
        ''' <returns>A hash code for this instance, suitable for use in hashing algorithms and data structures like a hash table.</returns>
        Public Overrides Function GetHashCode() As Integer
            Return If(Value Is Nothing, 0, Value.GetHashCode())
        End Function

        ''' <summary>
        ''' Implements the operator ==.
        ''' </summary>
        ''' <param name="iban1">The iban1.</param>
        ''' <param name="iban2">The iban2.</param>
        ''' <returns>The result of the operator.</returns>
        Public Shared Operator =(ByVal iban1 As Iban, ByVal iban2 As Iban) As Boolean
            ' Two Nothing operands are equal, and one Nothing operand makes them unequal. Only
            ' when both are set is Equals called.
            If iban1 Is Nothing AndAlso iban2 Is Nothing Then
                Return True
            ElseIf iban1 Is Nothing OrElse iban2 Is Nothing Then
                Return False
            Else
                Return iban1.Equals(iban2)
            End If
        End Operator

        ''' <summary>
        ''' Implements the operator !=.
        ''' </summary>
        ''' <param name="iban1">The iban1.</param>
        ''' <param name="iban2">The iban2.</param>
        ''' <returns>The result of the operator.</returns>
        Public Shared Operator <>(ByVal iban1 As Iban, ByVal iban2 As Iban) As Boolean
            If iban1 Is Nothing AndAlso iban2 Is Nothing Then
                Return False
            ElseIf iban1 Is Nothing OrElse iban2 Is Nothing Then
                Return True
            Else
                Return Not iban1.Equals(iban2)
            End If
        End Operator
    End Class

    Friend Class BankverbindungEqualityComparerSimple
        Inherits EqualityComparer(Of clsBankverbindung)

        Public Overrides Function Equals(x As clsBankverbindung, y As clsBankverbindung) As Boolean

            ' The bank name is compared exactly, including case and blanks. The other fields
            ' ignore blanks only.
            Return String.Equals(x.sBankname, y.sBankname) AndAlso
            String.Equals(x.sBankleitzahl.Replace(" ", ""), y.sBankleitzahl.Replace(" ", "")) AndAlso
            String.Equals(x.sKontonummer.Replace(" ", ""), y.sKontonummer.Replace(" ", "")) AndAlso
            String.Equals(x.sIBAN.Replace(" ", ""), y.sIBAN.Replace(" ", ""))

        End Function

        Public Overrides Function GetHashCode(obj As clsBankverbindung) As Integer
            ' The hash uses the same blank-stripped fields as Equals, so objects that compare
            ' equal also hash equally.
            Return (obj.sBankname, obj.sBankleitzahl.Replace(" ", ""), obj.sKontonummer.Replace(" ", ""), obj.sIBAN.Replace(" ", "")).GetHashCode
        End Function
    End Class

End Namespace
