''' <summary>
''' Holds the criteria for listing address records from tblAdressen and turns them into a SQL
''' condition in CreateWhereClause. Callers fill ranges, lists, single values and eOhneMitNur
''' switches through the properties. The list getters create empty ArrayLists on first read so items
''' can be added directly, while CreateWhereClause reads the backing fields, so an untouched list
''' stays Nothing and is skipped. Clone uses MemberwiseClone, so a clone shares its lists, range
''' objects and Kommunikation with the original. clsListenFilterKommunikation adds the phone, fax,
''' mail and homepage criteria, and iVonBis and dtVonBis carry number and date ranges whose defaults
''' count as open bounds.
''' </summary>
Public Class clsListenFilter
	Implements ICloneable

#Region "Felder"

#Region "Private"

	''' <summary>
	''' Typ für Listenuntegruppe 
	''' </summary>
	''' <remarks></remarks>
	Public Enum eOhneMitNur
		''' <summary>
		''' CreateWhereClause compares these by value; 0 is also the default of an unset field of
		''' this type, so the Kommunikation switches start as Ohne.
		''' </summary>
		Ohne = 0
		Mit = 1
		Nur = 2
	End Enum

#End Region
#Region "Scoped"

	''' <summary>
	''' Defaults to Von 0 and Bis Int32.MaxValue - 1, which CreateWhereClause treats as no range and
	''' turns into iAdressNummer &gt; 0.
	''' </summary>
	Private _AdrNr As New galvolin.stm.iVonBis

	''' <summary>
	''' When it has items it takes precedence over _AdrNr; ListeToString formats every item as the
	''' type of the first item, so items must share one type.
	''' </summary>
	Private _AdrNrListe As ArrayList

	Private _AnrSchlListe As ArrayList

	Private _NameAnfang As String = String.Empty

	''' <summary>
	''' Plays two roles: the entries Vorname, Nachname, Ort or Telefon switch CreateWhereClause into
	''' duplicate search, otherwise its entries are compared with the first letter of sNachname.
	''' </summary>
	Private _NameAnfangListe As ArrayList

	''' <summary>
	''' Grown on demand by the Kennzeichen indexer; CreateWhereClause uses only element 0, and only
	''' when _KennzeichenListe is Nothing or empty.
	''' </summary>
	Private _Kennzeichen() As String

	''' <summary>
	''' Array of lists indexed like _Kennzeichen; CreateWhereClause turns only the list at index 0
	''' into a condition.
	''' </summary>
	Private _KennzeichenListe() As ArrayList

	Private _PLZ As New galvolin.stm.iVonBis

	Private _PLZListe As ArrayList

	Private _LKZ As String = String.Empty

	Private _LKZListe As ArrayList

	Private _Bemerkung As String = String.Empty

	''' <summary>
	''' Stays Nothing until the Kommunikation getter or setter runs, and only then does
	''' CreateWhereClause add communication criteria.
	''' </summary>
	Private _Kommunikation As clsListenFilterKommunikation

	Private _Vertreter As clsListenFilter.eOhneMitNur = clsListenFilter.eOhneMitNur.Ohne

	Private _Ansprechpartner As clsListenFilter.eOhneMitNur = clsListenFilter.eOhneMitNur.Ohne

	Private _Bankverbindung As clsListenFilter.eOhneMitNur = clsListenFilter.eOhneMitNur.Ohne

	Private _Geburtstag As New galvolin.stm.dtVonBis

	''' <summary>
	''' Filter per Bezug (klassisch nur adressen die zu akten gehören).
	''' </summary>
	''' <remarks></remarks>
	Private _AktenBezug As clsListenFilter.eOhneMitNur = clsListenFilter.eOhneMitNur.Mit

	''' <summary>
	''' Ohne excludes the fixed address number range 89001 to 199999, Nur restricts to it, and Mit
	''' adds no condition.
	''' </summary>
	Private _Gerichtsorteadressen As clsListenFilter.eOhneMitNur = clsListenFilter.eOhneMitNur.Ohne

#End Region

#End Region

#Region "Eigenschaften"

#Region "Scoped"

	Public Property AdrNr As galvolin.stm.iVonBis
		Get
			Return _AdrNr
		End Get
		Set(ByVal Wert As galvolin.stm.iVonBis)
			_AdrNr = Wert
		End Set
	End Property

	Public Property AdrNrListe As IList
		Get
			' Created lazily so callers can Add to the returned list without a Nothing check.
			If _AdrNrListe Is Nothing Then _AdrNrListe = New ArrayList
			Return _AdrNrListe
		End Get
		Set(ByVal Wert As IList)
			_AdrNrListe = Wert
		End Set
	End Property

	Public Property AnredeSchluesselListe() As IList
		Get
			If _AnrSchlListe Is Nothing Then _AnrSchlListe = New ArrayList
			Return _AnrSchlListe
		End Get
		Set(ByVal Value As IList)
			_AnrSchlListe = Value
		End Set
	End Property

	Public Property NameAnfang As String
		Get
			Return _NameAnfang
		End Get
		Set(ByVal Wert As String)
			' Appending String.Empty turns Nothing into "", so NameAnfang.Trim in
			' CreateWhereClause always has a string to work on.
			_NameAnfang = Wert & String.Empty
		End Set
	End Property

	Public Property NameAnfangListe As IList
		Get
			If _NameAnfangListe Is Nothing Then _NameAnfangListe = New ArrayList
			Return _NameAnfangListe
		End Get
		Set(ByVal Wert As IList)
			_NameAnfangListe = Wert
		End Set
	End Property

	Default Public Property Kennzeichen(ByVal yIndex As Byte) As String
		Get
			' Reading or writing index n past the end grows the array to n + 1 slots with ReDim
			' Preserve, keeping earlier values; new slots hold Nothing, so reading index 3 of a
			' fresh filter returns Nothing and leaves four slots.
			If _Kennzeichen Is Nothing OrElse yIndex >= _Kennzeichen.Length Then
				ReDim Preserve _Kennzeichen(yIndex)
			End If
			Return _Kennzeichen(yIndex)
		End Get
		Set(ByVal Wert As String)
			If _Kennzeichen Is Nothing OrElse yIndex >= _Kennzeichen.Length Then
				ReDim Preserve _Kennzeichen(yIndex)
			End If
			' The & String.Empty stores "" instead of Nothing.
			_Kennzeichen(yIndex) = Wert & String.Empty
		End Set
	End Property

	Public Property KennzeichenListe(ByVal yIndex As Byte) As IList
		Get
			If _KennzeichenListe Is Nothing OrElse yIndex >= _KennzeichenListe.Length Then
				ReDim Preserve _KennzeichenListe(yIndex)
				' A new list is created only for the requested slot while growing; slots skipped
				' by the growth stay Nothing and the getter later returns Nothing for them.
				_KennzeichenListe(yIndex) = New ArrayList
			End If
			Return _KennzeichenListe(yIndex)
		End Get
		Set(ByVal Wert As IList)
			If _KennzeichenListe Is Nothing OrElse yIndex >= _KennzeichenListe.Length Then
				' The setter grows the array the same way but stores the given list as is, which
				' may be Nothing.
				ReDim Preserve _KennzeichenListe(yIndex)
			End If
			_KennzeichenListe(yIndex) = Wert
		End Set
	End Property

	Public Property PLZ As galvolin.stm.iVonBis
		Get
			Return _PLZ
		End Get
		Set(ByVal Wert As galvolin.stm.iVonBis)
			_PLZ = Wert
		End Set
	End Property

	Public Property PLZListe As IList
		Get
			If _PLZListe Is Nothing Then _PLZListe = New ArrayList
			Return _PLZListe
		End Get
		Set(ByVal Wert As IList)
			_PLZListe = Wert
		End Set
	End Property

	Public Property LKZ As String
		Get
			Return _LKZ
		End Get
		Set(ByVal Wert As String)
			_LKZ = Wert
		End Set
	End Property

	Public Property LKZListe As IList
		Get
			If _LKZListe Is Nothing Then _LKZListe = New ArrayList
			Return _LKZListe
		End Get
		Set(ByVal Wert As IList)
			_LKZListe = Wert
		End Set
	End Property

	Public Property Bemerkung As String
		Get
			Return _Bemerkung
		End Get
		Set(ByVal Wert As String)
			_Bemerkung = Wert
		End Set
	End Property

	Public Property Kommunikation As clsListenFilterKommunikation
		Get
			If _Kommunikation Is Nothing Then _Kommunikation = New clsListenFilterKommunikation
			Return _Kommunikation
		End Get
		Set(ByVal Wert As clsListenFilterKommunikation)
			_Kommunikation = Wert
		End Set
	End Property

	Public Property Vertreter As clsListenFilter.eOhneMitNur
		Get
			Return _Vertreter
		End Get
		Set(ByVal Wert As clsListenFilter.eOhneMitNur)
			_Vertreter = Wert
		End Set
	End Property

	Public Property Ansprechpartner As clsListenFilter.eOhneMitNur
		Get
			Return _Ansprechpartner
		End Get
		Set(ByVal Wert As clsListenFilter.eOhneMitNur)
			_Ansprechpartner = Wert
		End Set
	End Property

	Public Property Bankverbindung As clsListenFilter.eOhneMitNur
		Get
			Return _Bankverbindung
		End Get
		Set(ByVal Wert As clsListenFilter.eOhneMitNur)
			_Bankverbindung = Wert
		End Set
	End Property

	Public Property Geburtstag As galvolin.stm.dtVonBis
		Get
			Return _Geburtstag
		End Get
		Set(ByVal Wert As galvolin.stm.dtVonBis)
			_Geburtstag = Wert
		End Set
	End Property

	Public Property AktenBezug As eOhneMitNur
		Get
			Return _AktenBezug
		End Get
		Set(ByVal Wert As eOhneMitNur)
			_AktenBezug = Wert
		End Set
	End Property

	Public Property Gerichtsorteadressen As eOhneMitNur
		Get
			Return _Gerichtsorteadressen
		End Get
		Set(ByVal Wert As eOhneMitNur)
			_Gerichtsorteadressen = Wert
		End Set
	End Property

#End Region

#End Region

#Region "Methoden"

#Region "Scoped"

	Public Function Clone() As Object Implements System.ICloneable.Clone
		' MemberwiseClone copies fields shallowly: the clone's lists, range objects, arrays and
		' Kommunikation are the same instances as the original's, so changing one changes both;
		' only enum and string fields are independent.
		Return MemberwiseClone()
	End Function

#End Region

  ''' <summary>
  ''' WHere clause nach filter
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
	Friend Function CreateWhereClause() As String
		' Builds either a duplicate search or a chain of filters; in filter mode it starts with
		' one parenthesized address number term so each later criterion can be appended with " AND
		' ". The result carries no WHERE keyword.
		Dim sWhereClause As String = String.Empty
		Dim sDuplSearchStr As String = String.Empty

		If _NameAnfangListe IsNot Nothing AndAlso _NameAnfangListe.Count > 0 Then
			' Each matching entry appends a column expression with a leading " + ";
			' ["Nachname","Ort"] gives " + sNachname + sPLZ + sOrt + [sStraße]".
			If _NameAnfangListe.Contains("Vorname") Then sDuplSearchStr &= " + sVorname"
			If _NameAnfangListe.Contains("Nachname") Then sDuplSearchStr &= " + sNachname"
			If _NameAnfangListe.Contains("Ort") Then sDuplSearchStr &= " + sPLZ + sOrt + [sStraße]"
			If _NameAnfangListe.Contains("Telefon") Then sDuplSearchStr &= " + sTelefon"
		End If

		' A leading " + " exists only if at least one keyword matched; stripping it leaves a SQL
		' string concatenation used as the grouping key.
		If sDuplSearchStr.StartsWith(" + ") Then

			sDuplSearchStr = sDuplSearchStr.Substring(" + ".Length)
			' Matches rows whose concatenated key occurs more than once in tblAdressen and is not
			' empty; every other criterion is ignored in this mode.
			sWhereClause = "(@Fields IN (SELECT @Fields FROM tblAdressen GROUP BY @Fields HAVING COUNT(@Fields)>1) AND @Fields <> '')"
			sWhereClause = sWhereClause.Replace("@Fields", sDuplSearchStr)
		Else

			' An explicit number list wins over the Von/Bis range.
			If _AdrNrListe IsNot Nothing AndAlso _AdrNrListe.Count > 0 Then
				sWhereClause = "(tblAdressen.iAdressNummer IN (" & ListeToString(_AdrNrListe) & "))"
			ElseIf _AdrNr.Von > 0 And _AdrNr.Bis > 0 Then
				' With the default Bis, any Von > 0 lands here, e.g. Von 100 gives BETWEEN 100 AND
				' 2147483646; the Von-only branch below is reached only when Bis is 0 or less.
				sWhereClause = "(tblAdressen.iAdressNummer BETWEEN " & _AdrNr.Von & " AND " & _AdrNr.Bis & ")"
			ElseIf _AdrNr.Von > 0 Then
				' Von 100 gives "> 99", which includes 100 itself.
				sWhereClause = "(tblAdressen.iAdressNummer > " & _AdrNr.Von - 1 & ")"
			ElseIf _AdrNr.Bis > 0 And _AdrNr.Bis < Int32.MaxValue - 1 Then
				' Bis must lie below the default Int32.MaxValue - 1, so the default counts as no
				' upper bound; Bis 500 gives "< 501".
				sWhereClause = "(tblAdressen.iAdressNummer < " & _AdrNr.Bis + 1 & ")"
			Else
				' The default iVonBis (Von 0, Bis Int32.MaxValue - 1) reaches this branch.
				sWhereClause = "(tblAdressen.iAdressNummer > 0)"
			End If

			If _Gerichtsorteadressen = eOhneMitNur.Ohne Then
				sWhereClause &= " AND NOT (tblAdressen.iAdressNummer BETWEEN 89001 AND 199999)"
			ElseIf _Gerichtsorteadressen = eOhneMitNur.Nur Then
				sWhereClause &= " AND (tblAdressen.iAdressNummer BETWEEN 89001 AND 199999)"
			End If

			If _AnrSchlListe IsNot Nothing AndAlso _AnrSchlListe.Count > 0 Then
				sWhereClause &= " AND (tblAdressen.sAnrede IN (" & ListeToString(_AnrSchlListe) & "))"
			End If

			If _NameAnfangListe IsNot Nothing AndAlso _NameAnfangListe.Count > 0 Then
				' Entries are compared with the first character of the last name, e.g. ["A","B"]
				' gives IN ('A','B'); the single NameAnfang prefix is used only without a list.
				sWhereClause &= " AND (LEFT(tblAdressen.sNachname, 1) IN (" & ListeToString(_NameAnfangListe) & "))"
			ElseIf _NameAnfang.Trim.Length > 0 Then
				' Prefix match: NameAnfang "Mü" gives LIKE 'Mü%'.
				sWhereClause &= " AND (tblAdressen.sNachname LIKE '" & SqlText(_NameAnfang.Trim) & "%')"
			End If

			If _KennzeichenListe IsNot Nothing AndAlso _KennzeichenListe.Length > 0 Then
				sWhereClause &= " AND (tblAdressen.sAdressKennzeichen IN (" & ListeToString(_KennzeichenListe(0)) & "))"
			ElseIf _Kennzeichen IsNot Nothing AndAlso _Kennzeichen.Length > 0 Then
				sWhereClause &= " AND (tblAdressen.sAdressKennzeichen = '" & SqlText(_Kennzeichen(0)) & "')"
			End If

			If _PLZListe IsNot Nothing AndAlso _PLZListe.Count > 0 Then
				' The CASE yields NULL where ISNUMERIC rejects sPLZ with "e0" appended, so
				' non-numeric postal codes never match; numeric ones are compared as FLOAT. The
				' range branches follow the same bound rules as _AdrNr, except that an open range
				' adds no condition.
				sWhereClause &= " AND (CASE WHEN ISNUMERIC(tblAdressen.sPLZ + 'e0') = 1 THEN CAST(tblAdressen.sPLZ AS FLOAT) END IN (" & ListeToString(_PLZListe) & "))"
			ElseIf _PLZ.Von > 0 And _PLZ.Bis > 0 Then
				sWhereClause &= " AND (CASE WHEN ISNUMERIC(tblAdressen.sPLZ + 'e0') = 1 THEN CAST(tblAdressen.sPLZ AS FLOAT) END BETWEEN " & _PLZ.Von & " AND " & _PLZ.Bis & ")"
			ElseIf _PLZ.Von > 0 Then
				sWhereClause &= " AND (CASE WHEN ISNUMERIC(tblAdressen.sPLZ + 'e0') = 1 THEN CAST(tblAdressen.sPLZ AS FLOAT) END > " & _PLZ.Von - 1 & ")"
			ElseIf _PLZ.Bis > 0 And _PLZ.Bis < Int32.MaxValue - 1 Then
				sWhereClause &= " AND (CASE WHEN ISNUMERIC(tblAdressen.sPLZ + 'e0') = 1 THEN CAST(tblAdressen.sPLZ AS FLOAT) END < " & _PLZ.Bis + 1 & ")"
			End If

			If _LKZListe IsNot Nothing AndAlso _LKZListe.Count > 0 Then
				sWhereClause &= " AND (tblAdressen.[sLänderkennzeichen] IN (" & ListeToString(_LKZListe) & "))"
			ElseIf _LKZ.Trim.Length > 0 Then
				sWhereClause &= " AND (tblAdressen.[sLänderkennzeichen] = '" & SqlText(_LKZ.Trim) & "')"
			End If

			If _Bemerkung.Trim.Length > 0 Then
				' Substring match anywhere in sBemerkung, with the trimmed text quoted by SqlText.
				sWhereClause &= " AND (tblAdressen.sBemerkung LIKE '%" & SqlText(_Bemerkung.Trim) & "%')"
			End If

			If _Kommunikation IsNot Nothing Then
				Dim kFilter As clsListenFilterKommunikation = _Kommunikation
				Dim kGruppe(-1) As String
				' Each channel not set to Ohne adds a non-empty test to kGruppe, growing the array
				' one slot at a time.
				If kFilter.EMail <> eOhneMitNur.Ohne Then
					ReDim Preserve kGruppe(kGruppe.Length)
					kGruppe(kGruppe.Length - 1) = "(tblAdressen.sEMail <> '')"
				End If
				If kFilter.Homepage <> eOhneMitNur.Ohne Then
					ReDim Preserve kGruppe(kGruppe.Length)
					kGruppe(kGruppe.Length - 1) = "(tblAdressen.sHomepage <> '')"
				End If
				If kFilter.Telefon <> eOhneMitNur.Ohne Then
					ReDim Preserve kGruppe(kGruppe.Length)
					kGruppe(kGruppe.Length - 1) = "(tblAdressen.sTelefon <> '')"
				End If
				If kFilter.Fax <> eOhneMitNur.Ohne Then
					ReDim Preserve kGruppe(kGruppe.Length)
					kGruppe(kGruppe.Length - 1) = "(tblAdressen.sTelefax <> '')"
				End If
				' Any Mit joins the collected tests with AND, so all chosen channels must be
				' filled; only when no channel is Mit and one is Nur are they joined with OR.
				' EMail Mit and Fax Nur gives (tblAdressen.sEMail <> '') AND (tblAdressen.sTelefax
				' <> '').
				If kFilter.EMail = eOhneMitNur.Mit Or kFilter.Homepage = eOhneMitNur.Mit Or kFilter.Telefon = eOhneMitNur.Mit Or kFilter.Fax = eOhneMitNur.Mit Then
					sWhereClause &= " AND (" & String.Join(" AND ", kGruppe) & ")"
				ElseIf kFilter.EMail = eOhneMitNur.Nur Or kFilter.Homepage = eOhneMitNur.Nur Or kFilter.Telefon = eOhneMitNur.Nur Or kFilter.Fax = eOhneMitNur.Nur Then
					sWhereClause &= " AND (" & String.Join(" OR ", kGruppe) & ")"
				End If

				' The exact number matches apply regardless of the Ohne/Mit/Nur switches.
				If kFilter.TelefonNummer(0).Length > 0 Then
					sWhereClause &= " AND (tblAdressen.sTelefon = '" & SqlText(kFilter.TelefonNummer(0)) & "')"
				End If
				If kFilter.TelefonNummer(1).Length > 0 Then
					sWhereClause &= " AND (tblAdressen.sTelefon2 = '" & SqlText(kFilter.TelefonNummer(1)) & "')"
				End If
				If kFilter.MobilNummer.Length > 0 Then
					sWhereClause &= " AND (tblAdressen.sMobiltelefon = '" & SqlText(kFilter.MobilNummer) & "')"
				End If
				If kFilter.FaxNummer.Length > 0 Then
					sWhereClause &= " AND (tblAdressen.sTelefax = '" & SqlText(kFilter.FaxNummer) & "')"
				End If
			End If

			' The default dtVonBis (MinValue to MaxValue) adds nothing; any other bound first
			' excludes null birthdays and the fixed date literal formatted as yyyyMMdd.
			If Geburtstag.Von > DateTime.MinValue Or Geburtstag.Bis < DateTime.MaxValue Then
				sWhereClause &= " AND (tblAdressen.dtGeburtstag IS NOT NULL) AND (tblAdressen.dtGeburtstag <> '" & #12/30/1899#.ToString("yyyyMMdd") & "')"
				' Years 1800 and 2200 select a yearly comparison with month and day checked
				' separately: Von 1800-03-01 and Bis 2200-05-15 give MONTH BETWEEN 3 AND 5 AND DAY
				' BETWEEN 1 AND 15, so 20 April does not match.
				If Geburtstag.Von.Year = 1800 And Geburtstag.Bis.Year = 2200 Then
					sWhereClause &= " AND (MONTH(tblAdressen.dtGeburtstag) BETWEEN " & DateAndTime.Month(Geburtstag.Von) &
					" AND " & DateAndTime.Month(Geburtstag.Bis) &
					") AND (DAY(tblAdressen.dtGeburtstag) BETWEEN " & DateAndTime.Day(Geburtstag.Von) &
					" AND " & DateAndTime.Day(Geburtstag.Bis) & ")"
				Else
					' Otherwise both bounds become yyyyMMdd literals; a bound left at its default,
					' e.g. Bis MaxValue, becomes 99991231.
					sWhereClause &= " AND (tblAdressen.dtGeburtstag BETWEEN '" & Geburtstag.Von.ToString("yyyyMMdd") &
					"' AND '" & Geburtstag.Bis.ToString("yyyyMMdd") & "')"
				End If
			End If
		End If

		Return sWhereClause
	End Function
	Private Function ListeToString(ByRef objListe As ArrayList) As String
		Dim sReturn As String = String.Empty
		' Reads item 0, so the list must not be empty; its type decides the format, so ["A","B"]
		' gives 'A','B' and [5,7] gives 5,7.
		If TypeOf objListe(0) Is String Then
			For Each sVal As String In objListe
				sReturn &= If(sReturn.Length > 0, ",", String.Empty) & "'" & SqlText(sVal) & "'"
			Next
		Else
			For Each iVal As Integer In objListe
				sReturn &= If(sReturn.Length > 0, ",", String.Empty) & iVal.ToString
			Next
		End If
		Return sReturn
	End Function

	''' <summary>
	''' Text für ein SQL-Literal in Hochkommas (Hochkommas verdoppelt)
	''' </summary>
	Private Shared Function SqlText(ByVal sWert As String) As String
		' Nothing becomes "" and each single quote is doubled, so a'b becomes a''b inside the
		' surrounding quotes.
		Return (sWert & String.Empty).Replace("'", "''")
	End Function

#End Region

End Class

''' <summary>
''' Friend hält es schöner in der Ordnung zu behalten als Public
''' </summary>
''' <remarks>Natur der Dinge ist hier aber public</remarks>
Public Class clsListenFilterKommunikation
	Public Sub New()
	End Sub

  Private _Telefon As clsListenFilter.eOhneMitNur
  Private _Fax As clsListenFilter.eOhneMitNur
  Private _EMail As clsListenFilter.eOhneMitNur
  Private _Homepage As clsListenFilter.eOhneMitNur

  ''' <summary>
  ''' Two slots for TelefonNummer(0) and (1), matched against sTelefon and sTelefon2; starting as ""
  ''' lets CreateWhereClause read Length without a Nothing check.
  ''' </summary>
  Private _TelefonNummer() As String = {"", ""}
  Private _MobilNummer As String = String.Empty
  Private _FaxNummer As String = String.Empty

#Region "Scoped"

  Public Property Telefon As clsListenFilter.eOhneMitNur
    Get
      Return _Telefon
    End Get
    Set(ByVal Wert As clsListenFilter.eOhneMitNur)
      _Telefon = Wert
    End Set
  End Property

  Public Property Fax As clsListenFilter.eOhneMitNur
    Get
      Return _Fax
    End Get
    Set(ByVal Wert As clsListenFilter.eOhneMitNur)
      _Fax = Wert
    End Set
  End Property

  Public Property EMail As clsListenFilter.eOhneMitNur
    Get
      Return _EMail
    End Get
    Set(ByVal Wert As clsListenFilter.eOhneMitNur)
      _EMail = Wert
    End Set
  End Property

  Public Property Homepage As clsListenFilter.eOhneMitNur
    Get
      Return _Homepage
    End Get
    Set(ByVal Wert As clsListenFilter.eOhneMitNur)
      _Homepage = Wert
    End Set
  End Property

  Default Public Property _
    TelefonNummer(ByVal yIndex As Byte) As String
    Get
      ' Indexes above 1 read as "" and writes to them are ignored, so the array keeps its two
      ' slots.
      If yIndex > 1 Then Return String.Empty
      Return _TelefonNummer(yIndex)
    End Get
    Set(ByVal Wert As String)
      If yIndex > 1 Then Exit Property
      _TelefonNummer(yIndex) = Wert & String.Empty
    End Set
  End Property

  Public Property MobilNummer As String
    Get
      Return _MobilNummer
    End Get
    Set(ByVal Wert As String)
      _MobilNummer = Wert
    End Set
  End Property

  Public Property FaxNummer As String
    Get
      Return _FaxNummer
    End Get
    Set(ByVal Wert As String)
      _FaxNummer = Wert
    End Set
  End Property

#End Region

End Class

#Region "Eigene Ranges"

Public Class iVonBis

#Region "Felder"

#Region "Scoped"

  ''' <summary>
  ''' Von 0 and Bis Int32.MaxValue - 1 are the values CreateWhereClause treats as open bounds.
  ''' </summary>
  Private _Von As Int32 = 0
  Private _Bis As Int32 = Int32.MaxValue - 1

#End Region

#End Region

#Region "Eigenschaften"

#Region "Scoped"

  Public Property Von As Int32
    Get
      Return _Von
    End Get
    Set(ByVal Wert As Int32)
      _Von = Wert
    End Set
  End Property

  Public Property Bis As Int32
    Get
      Return _Bis
    End Get
    Set(ByVal Wert As Int32)
      _Bis = Wert
    End Set
  End Property

#End Region

#End Region

End Class

Public Class dtVonBis

#Region "Felder"

#Region "Scoped"

  ''' <summary>
  ''' MinValue and MaxValue are the open bounds; the birthday filter applies only when either bound
  ''' differs from them.
  ''' </summary>
  Private _Von As Date = DateTime.MinValue
  Private _Bis As Date = DateTime.MaxValue

#End Region

#End Region

#Region "Eigenschaften"

#Region "Scoped"

  Public Property Von As Date
    Get
      Return _Von
    End Get
    Set(ByVal Wert As Date)
      _Von = Wert
    End Set
  End Property

  Public Property Bis As Date
    Get
      Return _Bis
    End Get
    Set(ByVal Wert As Date)
      _Bis = Wert
    End Set
  End Property

#End Region

#End Region

End Class

#End Region
