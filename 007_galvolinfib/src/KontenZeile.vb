' Holds one account line for display: account number, description, tax code, sort key and three
' amounts (opening, additions, disposals). Each amount is kept both as a Decimal and as text
' produced by toStringN2. The Decimal properties are hidden by Browsable(False), so views that
' honour it show the text mirrors. Setting dAnfang, dZugang or dAbgang refreshes that amount's
' text and the saldo text, while dSaldo is computed on every read. The constructors differ in
' which fields they fill and in how they format the saldo.
Imports System.Drawing

Public Class KontenZeile
	Private m_skontonummer As String
	Private m_sBezeichnung As String
	Private m_dAnfang As Decimal
	Private m_dZugang As Decimal
	Private m_dAbgang As Decimal
	Private m_dSaldo As Decimal
	Private m_sSort As String
	Private m_sMwSt As String
	Private m_sAnfang As String
	Private m_sZugang As String
	Private m_sAbgang As String
	Private m_sSaldo As String
	Private m_sZuordnung As String
	Private m_sZuordnungBWA As String
	Private m_dMwSt_Betrag As Decimal
	Private m_iAuszugsnummer As Integer
	Private m_bMitBlatt As Boolean
	Private m_bLoeschen As Boolean
	Private m_bIstKontoImportKonto As Boolean

	Private m_iArt As Integer

	Public Property sKontonummer() As String
		Get
			Return m_skontonummer
		End Get
		Set(ByVal Value As String)
			m_skontonummer = Value
		End Set
	End Property

	Public Property sBezeichnung() As String
		Get
			Return m_sBezeichnung
		End Get
		Set(ByVal Value As String)
			m_sBezeichnung = Value
		End Set
	End Property

	Public Property sMwSt() As String
		Get
			Return m_sMwSt
		End Get
		Set(ByVal Value As String)
			m_sMwSt = Value
		End Set
	End Property


	''' <summary>
	''' Hidden from property grids and bound views that honour Browsable; the text form sAnfang is
	''' shown instead.
	''' </summary>
	<System.ComponentModel.Browsable(False)> _
	Public Property dAnfang() As Decimal
		Get
			Return m_dAnfang
		End Get
		Set(ByVal Value As Decimal)
			' Each amount setter rewrites its own text and the saldo text: with Zugang 50 and
			' Abgang 30, setting 100 stores toStringN2(120) as sSaldo.
			m_dAnfang = Value
			m_sAnfang = toStringN2(Value)
			m_sSaldo = toStringN2(m_dAnfang + m_dZugang - m_dAbgang)
		End Set
	End Property

	<System.ComponentModel.Browsable(False)> _
	Public Property dZugang() As Decimal
		Get
			Return m_dZugang
		End Get
		Set(ByVal Value As Decimal)
			m_dZugang = Value
			m_sZugang = toStringN2(Value)
			m_sSaldo = toStringN2(m_dAnfang + m_dZugang - m_dAbgang)
		End Set
	End Property

	<System.ComponentModel.Browsable(False)> _
	Public Property dAbgang() As Decimal
		Get
			Return m_dAbgang
		End Get
		Set(ByVal Value As Decimal)
			m_dAbgang = Value
			m_sAbgang = toStringN2(Value)
			m_sSaldo = toStringN2(m_dAnfang + m_dZugang - m_dAbgang)

		End Set
	End Property

	<System.ComponentModel.Browsable(False)> _
	Public ReadOnly Property dSaldo() As Decimal
		Get
			' Computed on each read from the three amounts, e.g. 100 + 50 − 30 = 120, independent
			' of any saldo stored by a constructor.
			Return m_dAnfang + m_dZugang - m_dAbgang
		End Get
	End Property


	Public Property sAnfang() As String
		Get
			Return m_sAnfang
		End Get
		Set(ByVal Value As String)
			m_sAnfang = Value
			' Parses German-style text: thousands dots are removed and the decimal comma becomes a
			' dot, so "1.234,56" becomes 1234.56 via Val.
			m_dAnfang = Val(Value.Replace(".", String.Empty).Replace(",", "."))

		End Set
	End Property

	Public ReadOnly Property sZugang() As String
		Get
			Return m_sZugang
		End Get
	End Property

	Public ReadOnly Property sAbgang() As String
		Get
			Return m_sAbgang
		End Get
	End Property

	''' <summary>
	''' Shown under the name Saldo in views that honour DisplayName.
	''' </summary>
	<System.ComponentModel.DisplayName("Saldo")> _
	Public ReadOnly Property sSaldo() As String
		Get
			Return m_sSaldo
		End Get
	End Property

	Public Property sSortier() As String
		Get
			Return m_sSort
		End Get
		Set(ByVal Value As String)
			m_sSort = Value
		End Set
	End Property

	<System.ComponentModel.Browsable(False)> _
	Public Property dMwSt_Betrag() As Decimal
		Get
			Return m_dMwSt_Betrag
		End Get
		Set(ByVal Value As Decimal)
			m_dMwSt_Betrag = Value
		End Set
	End Property
	Public Property sZuordnung() As String
		Get
			Return m_sZuordnung
		End Get
		Set(ByVal Value As String)
			m_sZuordnung = Value
		End Set
	End Property

	<System.ComponentModel.Browsable(False)> _
	Public Property sZuordnungBWA() As String
		Get
			Return m_sZuordnungBWA
		End Get
		Set(ByVal Value As String)
			m_sZuordnungBWA = Value
		End Set
	End Property

	<System.ComponentModel.Browsable(False)> _
Public ReadOnly Property sKontonummerUndBezeichung() As String
		Get
			' Number and description joined by one space, e.g. "4400 Erlöse".
			Return m_skontonummer & " " & m_sBezeichnung
		End Get
	End Property

	<System.ComponentModel.Browsable(False)>
	Public Property iAuszugsnummer As Integer
		Get
			Return m_iAuszugsnummer
		End Get
		Set(value As Integer)
			m_iAuszugsnummer = value
		End Set
	End Property

	<System.ComponentModel.Browsable(False)>
	Public Property bMitBlatt As Boolean
		Get
			Return m_bMitBlatt
		End Get
		Set(value As Boolean)
			m_bMitBlatt = value
		End Set
	End Property


	<System.ComponentModel.Browsable(False)>
	Public Property bIstKontoImportKonto As Boolean
		Get
			Return m_bIstKontoImportKonto
		End Get
		Set(value As Boolean)
			m_bIstKontoImportKonto = value
		End Set
	End Property

	<System.ComponentModel.Browsable(False)>
	Public Property iArt As Integer
		Get
			Return m_iArt
		End Get
		Set(value As Integer)
			m_iArt = value
		End Set
	End Property

	Public Property Löschen() As Boolean
		Get
			Return m_bLoeschen
		End Get
		Set(ByVal Value As Boolean)
			m_bLoeschen = Value
		End Set
	End Property

	<System.ComponentModel.DisplayName("Farbe")>
	Public Property Farbe As Color

	''' <summary>
	''' Only the sort key is set; amounts are zero, their texts are empty, and sMwSt stays Nothing.
	''' </summary>
	Public Sub New(ByVal sortier As String)
		MyBase.new()
		m_skontonummer = String.Empty
		m_sBezeichnung = String.Empty
		m_dAnfang = 0
		m_dZugang = 0
		m_dAbgang = 0
		m_dSaldo = 0
		m_sSort = sortier
		m_sAbgang = String.Empty
		m_sAnfang = String.Empty
		m_sSaldo = String.Empty
		m_sZugang = String.Empty
	End Sub

	Public Sub New(ByVal sKontonummer As String, _
				ByVal sBezeichnung As String, _
				ByVal dAnfang As Decimal, _
				ByVal dZugang As Decimal, _
				ByVal dAbgang As Decimal, _
				ByVal sSortier As String)
		MyBase.new()
		m_skontonummer = sKontonummer
		' Descriptions are trimmed, and the saldo text derives from the computed dSaldo.
		m_sBezeichnung = sBezeichnung.Trim
		m_dAnfang = dAnfang
		m_dZugang = dZugang
		m_dAbgang = dAbgang
		m_dSaldo = m_dAnfang + m_dZugang - m_dAbgang
		m_sSort = sSortier
		m_sAbgang = toStringN2(dAbgang)
		m_sAnfang = toStringN2(dAnfang)
		m_sSaldo = toStringN2(dSaldo)
		m_sZugang = toStringN2(dZugang)
	End Sub

	Public Sub New(ByVal sKontonummer As String, _
				   ByVal sBezeichnung As String, _
				   ByVal dAnfang As Decimal, _
				   ByVal dZugang As Decimal, _
				   ByVal dAbgang As Decimal)
		MyBase.new()
		m_skontonummer = sKontonummer
		m_sBezeichnung = sBezeichnung.Trim
		m_dAnfang = dAnfang
		m_dZugang = dZugang
		m_dAbgang = dAbgang
		m_dSaldo = dAnfang + dZugang - dAbgang
		' The account number also serves as the sort key.
		m_sSort = m_skontonummer
		m_sAbgang = toStringN2(dAbgang)
		m_sAnfang = toStringN2(dAnfang)
		m_sSaldo = toStringN2(dSaldo)
		m_sZugang = toStringN2(dZugang)
	End Sub

	''' <summary>
	''' The Boolean's value is not read; passing it only selects this overload, which adds S or H
	''' markers. Numbers 1000–1300 show a negative opening as H and take opening plus additions
	''' minus disposals as saldo. All others use the reverse letters and take opening minus
	''' additions plus disposals. For example, account 4400 with 0, 100, 30 gives −70, shown as
	''' toStringN2(70) &amp; " S".
	''' </summary>
	Public Sub New(ByVal bSollHabenListe As Boolean, _
				   ByVal sKontonummer As String, _
				   ByVal sBezeichnung As String, _
				   ByVal dAnfang As Decimal, _
				   ByVal dZugang As Decimal, _
				   ByVal dAbgang As Decimal)
		MyBase.new()
		m_skontonummer = sKontonummer
		m_sBezeichnung = sBezeichnung.Trim
		m_dAnfang = dAnfang
		m_dZugang = dZugang
		m_dAbgang = dAbgang
		m_sSort = m_skontonummer

		If Val(sKontonummer) >= 1000 And Val(sKontonummer) <= 1300 Then
			If dAnfang < 0 Then
				m_sAnfang = toStringN2(Math.Abs(dAnfang)) & " H"
			Else
				m_sAnfang = toStringN2(dAnfang) & " S"
			End If
		Else
			If dAnfang < 0 Then
				m_sAnfang = toStringN2(Math.Abs(dAnfang)) & " S"
			Else
				m_sAnfang = toStringN2(dAnfang) & " H"
			End If
		End If
		' sSaldo takes this formula, but dSaldo still returns dAnfang + dZugang − dAbgang.
		If Val(sKontonummer) >= 1000 And Val(sKontonummer) <= 1300 Then
			m_dSaldo = m_dAnfang + m_dZugang - m_dAbgang
			If m_dSaldo < 0 Then
				m_sSaldo = toStringN2(Math.Abs(m_dSaldo)) & " H"
			Else
				m_sSaldo = toStringN2(m_dSaldo) & " S"
			End If
		Else
			m_dSaldo = m_dAnfang - m_dZugang + m_dAbgang
			If m_dSaldo < 0 Then
				m_sSaldo = toStringN2(Math.Abs(m_dSaldo)) & " S"
			Else
				m_sSaldo = toStringN2(m_dSaldo) & " H"
			End If
		End If

		m_sAbgang = toStringN2(dAbgang)
		m_sZugang = toStringN2(dZugang)

	End Sub

	Public Sub New(ByVal sKontonummer As String, _
				  ByVal sBezeichnung As String, _
				  ByVal dAnfang As Decimal, _
				  ByVal dZugang As Decimal, _
				  ByVal dAbgang As Decimal, _
				  ByVal sSortier As String, _
				  ByVal sMwSt As String, _
				  ByVal Auszugnummer As Integer, _
				  ByVal MitBlatt As Boolean, _
				  ByVal Art As String)
		MyBase.New()
		m_skontonummer = sKontonummer
		m_sBezeichnung = sBezeichnung.Trim
		m_dAnfang = dAnfang
		m_dZugang = dZugang
		m_dAbgang = dAbgang
		m_dSaldo = dAnfang + dZugang - dAbgang
		m_sSort = sSortier
		m_sMwSt = sMwSt
		m_sAbgang = toStringN2(dAbgang)
		m_sAnfang = toStringN2(dAnfang)
		m_sSaldo = toStringN2(dSaldo)
		m_sZugang = toStringN2(dZugang)
		m_iAuszugsnummer = Auszugnummer
		m_bMitBlatt = MitBlatt
		' CInt throws if Art is not a numeric string such as "2".
		m_iArt = CInt(Art)

	End Sub

	''' <summary>
	''' Line without account number or opening amount: the sort key "ZZ" places it after digit-led
	''' keys when lines are ordered by sSortier as text, and the opening and saldo texts stay empty.
	''' </summary>
	Public Sub New(ByVal sBezeichnung As String, _
		   ByVal dZugang As Decimal, _
		   ByVal dAbgang As Decimal)
		MyBase.New()
		m_skontonummer = System.String.Empty
		m_sBezeichnung = sBezeichnung.Trim
		m_dAnfang = 0
		m_dZugang = dZugang
		m_dAbgang = dAbgang
		m_dSaldo = 0
		m_sSort = "ZZ"
		m_sMwSt = System.String.Empty

		m_sAbgang = toStringN2(dAbgang)
		m_sAnfang = String.Empty
		m_sSaldo = String.Empty
		m_sZugang = toStringN2(dZugang)
	End Sub

	''' <summary>
	''' Also stores a tax amount; unlike the other overloads, the description is kept untrimmed.
	''' </summary>
	Public Sub New(
	ByVal sKontonummer As String, _
	ByVal sBezeichnung As String, _
	ByVal dAnfang As Decimal, _
	ByVal dZugang As Decimal, _
	ByVal dAbgang As Decimal, _
	ByVal sSortier As String, _
	ByVal sMwSt As String, _
	ByVal dMwSt_Betrag As Decimal)
		MyBase.New()
		m_skontonummer = sKontonummer
		m_sBezeichnung = sBezeichnung
		m_dAnfang = dAnfang
		m_dZugang = dZugang
		m_dAbgang = dAbgang
		m_dSaldo = dAnfang + dZugang - dAbgang
		m_sSort = sSortier
		m_sMwSt = sMwSt
		m_dMwSt_Betrag = dMwSt_Betrag
		m_sAbgang = toStringN2(dAbgang)
		m_sAnfang = toStringN2(dAnfang)
		m_sSaldo = toStringN2(dSaldo)
		m_sZugang = toStringN2(dZugang)
	End Sub
End Class
