' Holds one data row as a set of independent properties. Most values are kept twice, once in a
' typed form (Integer, Date, Decimal) and once as a String, and nothing in the class converts
' between the two, so whoever fills an instance must set both sides consistently. The typed
' values, the flags, the lists and several strings carry Browsable(False), so property grids and
' bound views that honor BrowsableAttribute show only a subset of the String properties. The one
' computed member, lSortAkte, is derived from sAktennummer on every read.
Imports galvolin.ZV.GlobalDefinitions

Imports talrevik.central.User.Interface.Components

Namespace Elektronisch

  Public Class Eingangsrechnungsdaten

    ''' <summary>
    ''' Stored separately from m_sRechnungsnummer below, so changing one leaves the other as it was.
    ''' </summary>
    Dim m_lRechnungsnummer As Integer
    Dim m_sRechnungsnummer As String = String.Empty
    Dim m_sEingangsrechnung As String = String.Empty
    ''' <summary>
    ''' Date fields that are never assigned keep Date.MinValue, so an unset date cannot be told
    ''' apart from an explicit Date.MinValue.
    ''' </summary>
    Dim m_dtRechnungsdatum As Date
    Dim m_dtFällig As Date
    ''' <summary>
    ''' Unlike the other String fields, m_sRechnungsdatum and m_sFällig have no initializer, so
    ''' sRechnungsdatum and sFällig return Nothing until assigned, and callers must guard before
    ''' using string methods on them.
    ''' </summary>
    Dim m_sRechnungsdatum As String
    Dim m_sFällig As String

    Dim m_lAdressnummer As Integer
    Dim m_sAdressnummer As String = String.Empty
    ''' <summary>
    ''' Decimal amounts default to 0 when not set, and m_sRechnungsbetrag and m_sOffenerBetrag do
    ''' not follow them automatically.
    ''' </summary>
    Dim m_cRechnungsbetrag As Decimal
    Dim m_cOffenerBetrag As Decimal

    Dim m_sRechnungsbetrag As String = String.Empty
    Dim m_sOffenerBetrag As String = String.Empty

    Dim m_lKontonummer As Integer
    Dim m_sOrtLieferant As String = String.Empty
    Dim m_sNameLieferant As String = String.Empty
    Dim m_dtBezahltam As Date
    Dim m_sBIC As String = String.Empty
    Dim m_sIBAN As String = String.Empty
    Dim m_sBeleg As String = String.Empty
    Dim m_lID_Hauptbuchung As Integer
    Dim m_sDiktatzeichen As String = String.Empty
    Dim m_bSignaturgeprueft As Boolean
    Dim m_dtSignaturgeprueftam As Date
    Dim m_sPruefart As String = String.Empty
    Dim m_sAktennummer As String = String.Empty
    ''' <summary>
    ''' Backs the sDokumente property; there is no property named sDokument in this class.
    ''' </summary>
    Dim m_sDokument As String = String.Empty

    ''' <summary>
    ''' These Byte values are kept apart from the Boolean bSignaturgeprueft, and no code here keeps
    ''' ySigGeprueft and bSignaturgeprueft in agreement.
    ''' </summary>
    Dim m_yStorniert As Byte
    Dim m_ySigGeprueft As Byte
    Dim m_iSort As Integer
    ''' <summary>
    ''' Both lists start as Nothing and exist only after a caller assigns one.
    ''' </summary>
    Dim m_ListDokumente As List(Of String)
    Dim m_ListArtDokument As List(Of String)

    Public Property sRechnungsnummer As String
      Get
        Return m_sRechnungsnummer
      End Get
      Set(value As String)
        m_sRechnungsnummer = value
      End Set
    End Property

    ''' <summary>
    ''' Hidden from browsable views, while its String twin sRechnungsnummer stays visible.
    ''' </summary>
    <System.ComponentModel.Browsable(False)>
    Public Property lRechnungsnummer As Integer
      Get
        Return m_lRechnungsnummer
      End Get
      Set(value As Integer)
        m_lRechnungsnummer = value
      End Set
    End Property

    <System.ComponentModel.Browsable(False)>
    Public Property lAdressnummer As Integer
      Get
        Return m_lAdressnummer
      End Get
      Set(value As Integer)
        m_lAdressnummer = value
      End Set
    End Property

    Public Property sAdressnummer As String
      Get
        Return m_sAdressnummer
      End Get
      Set(value As String)
        m_sAdressnummer = value
      End Set
    End Property

    Public Property sNameLieferant As String
      Get
        Return m_sNameLieferant
      End Get
      Set(value As String)
        m_sNameLieferant = value
      End Set
    End Property

    Public Property sAktennummer As String
      Get
        Return m_sAktennummer
      End Get
      Set(value As String)
        m_sAktennummer = value
      End Set
    End Property

    <System.ComponentModel.Browsable(False)>
    Public Property dtRechnungsdatum As Date
      Get
        Return m_dtRechnungsdatum
      End Get
      Set(value As Date)
        m_dtRechnungsdatum = value
      End Set
    End Property

    ''' <summary>
    ''' Visible String twin of dtRechnungsdatum, which is hidden; it can be Nothing because its
    ''' field has no initializer.
    ''' </summary>
    Public Property sRechnungsdatum As String
      Get
        Return m_sRechnungsdatum
      End Get
      Set(value As String)
        m_sRechnungsdatum = value
      End Set
    End Property

    <System.ComponentModel.Browsable(False)>
    Public Property cRechnungsbetrag As Decimal
      Get
        Return m_cRechnungsbetrag
      End Get
      Set(value As Decimal)
        m_cRechnungsbetrag = value
      End Set
    End Property

    Public Property sRechnungsbetrag As String
      Get
        Return m_sRechnungsbetrag
      End Get
      Set(value As String)
        m_sRechnungsbetrag = value
      End Set
    End Property

    ''' <summary>
    ''' Reads and writes m_sDokument despite the plural property name.
    ''' </summary>
    Public Property sDokumente As String
      Get
        Return m_sDokument
      End Get
      Set(value As String)
        m_sDokument = value
      End Set
    End Property

    ''' <summary>
    ''' Visible String twin of dtFällig, and it may return Nothing until set.
    ''' </summary>
    Public Property sFällig() As String
      Get
        Return m_sFällig
      End Get
      Set(ByVal value As String)
        m_sFällig = value
      End Set
    End Property

    <System.ComponentModel.Browsable(False)>
    Public Property dtFällig() As Date
      Get
        Return m_dtFällig
      End Get
      Set(ByVal value As Date)
        m_dtFällig = value
      End Set
    End Property

    Public Property sEingangsrechnung As String
      Get
        Return m_sEingangsrechnung
      End Get
      Set(value As String)
        m_sEingangsrechnung = value
      End Set
    End Property

    <System.ComponentModel.Browsable(False)>
    Public Property cOffenerBetrag As Decimal
      Get
        Return m_cOffenerBetrag
      End Get
      Set(value As Decimal)
        m_cOffenerBetrag = value
      End Set
    End Property

    Public Property sOffenerBetrag As String
      Get
        Return m_sOffenerBetrag
      End Get
      Set(value As String)
        m_sOffenerBetrag = value
      End Set
    End Property

    <System.ComponentModel.Browsable(False)>
    Public Property lKontonummer As Integer
      Get
        Return m_lKontonummer
      End Get
      Set(value As Integer)
        m_lKontonummer = value
      End Set
    End Property

    ''' <summary>
    ''' Hidden even though it is a String, unlike sNameLieferant, which stays visible.
    ''' </summary>
    <System.ComponentModel.Browsable(False)>
    Public Property sOrtLieferant As String
      Get
        Return m_sOrtLieferant
      End Get
      Set(value As String)
        m_sOrtLieferant = value
      End Set
    End Property

    <System.ComponentModel.Browsable(False)>
    Public Property dtBezahltam As Date
      Get
        Return m_dtBezahltam
      End Get
      Set(value As Date)
        m_dtBezahltam = value
      End Set
    End Property

    <System.ComponentModel.Browsable(False)>
    Public Property sBIC As String
      Get
        Return m_sBIC
      End Get
      Set(value As String)
        m_sBIC = value
      End Set
    End Property

    <System.ComponentModel.Browsable(False)>
    Public Property sIBAN As String
      Get
        Return m_sIBAN
      End Get
      Set(value As String)
        m_sIBAN = value
      End Set
    End Property

    <System.ComponentModel.Browsable(False)>
    Public Property sBeleg As String
      Get
        Return m_sBeleg
      End Get
      Set(value As String)
        m_sBeleg = value
      End Set
    End Property

    <System.ComponentModel.Browsable(False)>
    Public Property sDiktatzeichen As String
      Get
        Return m_sDiktatzeichen
      End Get
      Set(value As String)
        m_sDiktatzeichen = value
      End Set
    End Property

    ''' <summary>
    ''' This Boolean is independent of ySigGeprueft, so readers should use the one the filling code
    ''' actually sets.
    ''' </summary>
    <System.ComponentModel.Browsable(False)>
    Public Property bSignaturgeprueft As Boolean
      Get
        Return m_bSignaturgeprueft
      End Get
      Set(value As Boolean)
        m_bSignaturgeprueft = value
      End Set
    End Property


    <System.ComponentModel.Browsable(False)>
    Public Property dtSignaturgeprueftam As Date
      Get
        Return m_dtSignaturgeprueftam
      End Get
      Set(value As Date)
        m_dtSignaturgeprueftam = value
      End Set
    End Property

    <System.ComponentModel.Browsable(False)>
    Public Property sPruefart As String
      Get
        Return m_sPruefart
      End Get
      Set(value As String)
        m_sPruefart = value
      End Set
    End Property

    <System.ComponentModel.Browsable(False)>
    Public Property yStorniert As Byte
      Get
        Return m_yStorniert
      End Get
      Set(value As Byte)
        m_yStorniert = value
      End Set
    End Property

    <System.ComponentModel.Browsable(False)>
    Public Property ySigGeprueft As Byte
      Get
        Return m_ySigGeprueft
      End Get
      Set(value As Byte)
        m_ySigGeprueft = value
      End Set
    End Property

    ''' <summary>
    ''' The getter hands out the stored reference itself, so a caller that adds to or removes from
    ''' the returned list changes this object's data.
    ''' </summary>
    <System.ComponentModel.Browsable(False)>
    Public Property listDokumente As List(Of String)
      Get
        Return m_ListDokumente
      End Get
      Set(value As List(Of String))
        m_ListDokumente = value
      End Set
    End Property

    <System.ComponentModel.Browsable(False)>
    Public Property ListArtDokument As List(Of String)
      Get
        Return m_ListArtDokument
      End Get
      Set(value As List(Of String))
        ' After the setter runs, the field holds exactly the assigned reference: assigning Nothing
        ' makes the getter return Nothing, and the caller's later edits to that list show through
        ' here.
        If IsNothing(m_ListArtDokument) Then
          m_ListArtDokument = New List(Of String)
        End If
        m_ListArtDokument = value
      End Set
    End Property

    ''' <summary>
    ''' Read-only and recomputed on each access from the current m_sAktennummer, so it always
    ''' follows the latest sAktennummer and caches nothing. It is hidden from browsable views like
    ''' the other typed members.
    ''' </summary>
    <System.ComponentModel.Browsable(False)>
    Public ReadOnly Property lSortAkte() As Double
      Get

        ' The two trailing arguments are passed as the constant 0 on every call, so the result
        ' depends only on the file number string.
        Return JournaldatenFile.lAkteToLng(m_sAktennummer, 0, 0)

      End Get
    End Property
  End Class

End Namespace
