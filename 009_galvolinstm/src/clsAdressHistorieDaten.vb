''' <summary>
''' Holds one address history entry as plain properties with no logic: address number, street,
''' country code, postal code and town, PO box number with its postal code and town, a remark, a
''' change date and a dictation mark. Each property only reads or writes its own backing field, so
''' nothing is validated or defaulted. String properties start as Nothing, and dtDatum starts as
''' Date's default value.
''' </summary>
Friend Class clsAdressHistorieDaten

    Private _sAdressnummer As String
    ''' <summary>
    ''' The names from sStrasse to sDiktatzeichen match the columns SaveAdressHistorieMSSQL reads
    ''' from its history recordset, where dtDatum is written to dtÄnderung and sLKZ to
    ''' sLänderkennzeichen.
    ''' </summary>
    Private _sStrasse As String
    Private _sLKZ As String
    Private _sPLZ As String
    Private _sOrt As String
    Private _sPostfachNr As String
    Private _sPostfachPLZ As String
    Private _sPostfachOrt As String
    Private _sBemerkung As String
    Private _dtDatum As Date
    Private _sDiktatzeichen As String

    Friend Property sAdressnummer() As String
        Get
            Return _sAdressnummer
        End Get
        Set(ByVal value As String)
            _sAdressnummer = value
        End Set
    End Property

    Friend Property sStrasse() As String
        Get
            Return _sStrasse
        End Get
        Set(ByVal value As String)
            _sStrasse = value
        End Set
    End Property

    Friend Property sLKZ() As String
        Get
            Return _sLKZ
        End Get
        Set(ByVal value As String)
            _sLKZ = value
        End Set
    End Property

    Friend Property sPLZ() As String
        Get
            Return _sPLZ
        End Get
        Set(ByVal value As String)
            _sPLZ = value
        End Set
    End Property

    Friend Property sOrt() As String
        Get
            Return _sOrt
        End Get
        Set(ByVal value As String)
            _sOrt = value
        End Set
    End Property

    Friend Property sPostfachNr() As String
        Get
            Return _sPostfachNr
        End Get
        Set(ByVal value As String)
            _sPostfachNr = value
        End Set
    End Property

    Friend Property sPostfachPLZ() As String
        Get
            Return _sPostfachPLZ
        End Get
        Set(ByVal value As String)
            _sPostfachPLZ = value
        End Set
    End Property

    Friend Property sPostfachOrt() As String
        Get
            Return _sPostfachOrt
        End Get
        Set(ByVal value As String)
            _sPostfachOrt = value
        End Set
    End Property

    Friend Property sBemerkung() As String
        Get
            Return _sBemerkung
        End Get
        Set(ByVal value As String)
            _sBemerkung = value
        End Set
    End Property

    Friend Property dtDatum() As Date
        Get
            Return _dtDatum
        End Get
        Set(ByVal value As Date)
            _dtDatum = value
        End Set
    End Property

    Friend Property sDiktatzeichen() As String
        Get
            Return _sDiktatzeichen
        End Get
        Set(ByVal value As String)
            _sDiktatzeichen = value
        End Set
    End Property

End Class
