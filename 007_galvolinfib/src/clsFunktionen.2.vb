''' <summary>
''' Defines three plain data holders for tax and bookkeeping lists: a report row (clsZMDaten), a
''' numbered tax figure (ListUStVA_Kennzahl) and a journal line (JournalZeile). None of them share
''' state or call each other, and each constructor only fills fields without checking anything. In
''' clsZMDaten the amount is kept twice, as a Decimal and as preformatted text. ListUStVA_Kennzahl
''' has overloads that decide whether a value is stored as turnover or as tax. JournalZeile wraps
''' private fields in simple get/set properties.
''' </summary>
Public Class clsZMDaten
    ''' <summary>
    ''' Kept as text rather than a Boolean; the one-argument constructor stores whatever string it
    ''' is given, without parsing.
    ''' </summary>
    Public Property bMelden As String = "True"
    Public Property Rechnungsnummer As String = String.Empty
    Public Property sVom As String = String.Empty
    Public Property Adressnummer As String = String.Empty
    Public Property Adressangaben As String = String.Empty
    ''' <summary>
    ''' Components that read System.ComponentModel metadata, such as bound grids, show this caption
    ''' instead of the property name.
    ''' </summary>
    <System.ComponentModel.DisplayName("USt-IdNr.")>
    Public Property SteuerID As String = String.Empty
    Public Property Art As String = String.Empty
    <System.ComponentModel.DisplayName("Betrag €")>
    Public Property sBetrag As String = String.Empty
    ''' <summary>
    ''' Only the (Integer, Decimal) constructor sets both Betrag and sBetrag, so assigning one of
    ''' them later does not update the other.
    ''' </summary>
    Public Property Betrag As Decimal

    Public Sub New()
        Adressangaben = String.Empty
    End Sub

    Public Sub New(ByVal melden As String)
        bMelden = melden
        Adressangaben = String.Empty
    End Sub

    ''' <summary>
    ''' For invoice 42 and amount 1500.5, Rechnungsnummer becomes "42" and sBetrag gets two decimals
    ''' with the current culture's group separator, e.g. "1,500.50" or "1.500,50".
    ''' </summary>
    Public Sub New(iRechnungsnummer As Integer, ByVal cBetrag As Decimal)
        Rechnungsnummer = iRechnungsnummer.ToString()
        sBetrag = cBetrag.ToString("N2")
        Betrag = cBetrag
        Adressangaben = String.Empty
    End Sub

End Class

''' <summary>
''' One figure under a code (sKennzahl), holding a turnover amount, a tax amount or just a
''' description, depending on the constructor used.
''' </summary>
Public Class ListUStVA_Kennzahl
    Public Property iArt As clsFunktionen.eArtSteuer
    Public Property sKennzahl As String
    Public Property sBeschreibung As String
    Public Property dUmsatz As Decimal
    Public Property sSteuersatz As String
    Public Property dSteuer As Decimal
    Public Property sSort As String

    ''' <summary>
    ''' Fills only the descriptive fields; dUmsatz and dSteuer keep their default of zero.
    ''' </summary>
    Public Sub New(ByVal Beschreibung As String, ByVal Steuersatz As String, ByVal Sort As String, ByVal Art As clsFunktionen.eArtSteuer, ByVal Kennzahl As String)
        Me.sBeschreibung = Beschreibung
        Me.sSteuersatz = Steuersatz
        Me.sSort = Sort
        Me.iArt = Art
        Me.sKennzahl = Kennzahl
    End Sub

    ''' <summary>
    ''' Sets the text fields to empty and iArt to the enum's zero value, and puts Wert into dSteuer;
    ''' dUmsatz stays zero.
    ''' </summary>
    Public Sub New(ByVal Wert As Decimal, ByVal Kennzahl As Integer)
        'Steuerwerte
        sBeschreibung = String.Empty
        sSteuersatz = ""
        sSort = String.Empty
        iArt = 0
        sKennzahl = Kennzahl.ToString()
        dSteuer = Wert
    End Sub

    ''' <summary>
    ''' bUmsatz is never read and only makes this signature differ from the two-argument one:
    ''' New(100D, 81, True) stores 100 in dUmsatz, while New(100D, 81) stores it in dSteuer.
    ''' </summary>
    Public Sub New(ByVal Wert As Decimal, ByVal Kennzahl As Integer, ByVal bUmsatz As Boolean)
        'Umsatzwerte
        sBeschreibung = String.Empty
        sSteuersatz = ""
        sSort = String.Empty
        iArt = 0
        sKennzahl = Kennzahl.ToString()
        dSteuer = Decimal.Zero
        dUmsatz = Wert
    End Sub
End Class


''' <summary>
''' One journal row; incoming and outgoing amounts sit in separate fields, and each property reads
''' or writes its backing field directly.
''' </summary>
Public Class JournalZeile
    Private m_Datum As DateTime
    Private m_buchText As String
    Private m_fiKo As String
    Private m_ein As Decimal
    Private m_aus As Decimal
    Private m_saKo As String
    Private m_aktennummer As String
    Private m_beleg As String
    Private m_SB As String
    Private m_MwSTSatz As String
    Private m_MwStBetrag As Decimal
    Private m_Diktatzeichen As String

    Public Property Datum As DateTime
        Get
            Return m_Datum
        End Get
        Set(ByVal value As DateTime)
            m_Datum = value
        End Set
    End Property

    Public Property Buchtext As String
        Get
            Return m_buchText
        End Get
        Set(ByVal value As String)
            m_buchText = value
        End Set
    End Property

    Public Property Fiko As String
        Get
            Return m_fiKo
        End Get
        Set(ByVal value As String)
            m_fiKo = value
        End Set
    End Property

    Public Property Einnahme As Decimal
        Get
            Return m_ein
        End Get
        Set(ByVal value As Decimal)
            m_ein = value
        End Set
    End Property

    Public Property Ausgabe As Decimal
        Get
            Return m_aus
        End Get
        Set(ByVal value As Decimal)
            m_aus = value
        End Set
    End Property

    Public Property Sako As String
        Get
            Return m_saKo
        End Get
        Set(ByVal value As String)
            m_saKo = value
        End Set
    End Property

    Public Property Aktennummer As String
        Get
            Return m_aktennummer
        End Get
        Set(ByVal value As String)
            m_aktennummer = value
        End Set
    End Property

    Public Property Beleg As String
        Get
            Return m_beleg
        End Get
        Set(ByVal value As String)
            m_beleg = value
        End Set
    End Property

    Public Property SB As String
        Get
            Return m_SB
        End Get
        Set(ByVal value As String)
            m_SB = value
        End Set
    End Property

    Public Property diktatzeichen As String
        Get
            Return m_Diktatzeichen
        End Get
        Set(ByVal value As String)
            m_Diktatzeichen = value
        End Set
    End Property

    Public Property MwSTSatz As String
        Get
            Return m_MwSTSatz
        End Get
        Set(ByVal value As String)
            m_MwSTSatz = value
        End Set
    End Property

    ''' <summary>
    ''' Arguments map by position; the last three follow the order amount, dictation mark, rate,
    ''' which differs from the field order, so callers must follow this signature.
    ''' </summary>
    Public Sub New(ByVal datum As DateTime, ByVal text As String, ByVal fiko As String, ByVal eing As Decimal, ByVal ausg As Decimal, ByVal sako As String, ByVal akte As String, ByVal beleg As String, ByVal sb As String, mwstbetrag As Decimal, diktatzeichen As String, mwstsatz As String)
        m_Datum = datum
        m_buchText = text
        m_fiKo = fiko
        m_ein = eing
        m_aus = ausg
        m_saKo = sako
        m_aktennummer = akte
        m_beleg = beleg
        m_SB = sb
        m_Diktatzeichen = diktatzeichen
        m_MwStBetrag = mwstbetrag
        m_MwSTSatz = mwstsatz
    End Sub
End Class
