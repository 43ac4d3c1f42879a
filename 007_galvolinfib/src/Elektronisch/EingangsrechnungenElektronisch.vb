' Holds one record of four values behind plain properties: lRechnungsnummer, the flag
' bSignaturgeprueft, the date dtSignaturgeprueftam and the string sPruefart. The four-argument
' constructor sets all of them through those properties.
Namespace Elektronisch
  Public Class EingangsrechnungenElektronisch
    Dim _lRechnungsnummer As Integer
    Dim _bSignaturgeprueft As Boolean
    ''' <summary>
    ''' With the parameterless constructor this stays at Date.MinValue, so an unset date reads back
    ''' as that minimum value.
    ''' </summary>
    Dim _dtSignaturgeprueftam As Date
    ''' <summary>
    ''' Starts empty rather than Nothing.
    ''' </summary>
    Dim _sPruefart As String = ""

    Public Property lRechnungsnummer As Integer
      Get
        Return _lRechnungsnummer
      End Get
      Set(value As Integer)
        _lRechnungsnummer = value
      End Set
    End Property
    Public Property bSignaturgeprueft As Boolean
      Get
        Return _bSignaturgeprueft
      End Get
      Set(value As Boolean)
        _bSignaturgeprueft = value
      End Set
    End Property
    Public Property dtSignaturgeprueftam As Date
      Get
        Return _dtSignaturgeprueftam
      End Get
      Set(value As Date)
        _dtSignaturgeprueftam = value
      End Set
    End Property
    Public Property sPruefart As String
      Get
        Return _sPruefart
      End Get
      Set(value As String)
        _sPruefart = value
      End Set
    End Property

    Public Sub New()

    End Sub
    ''' <summary>
    ''' Values are stored as given, with no check that the flag and the date agree, so False with a
    ''' real date is accepted.
    ''' </summary>
    Public Sub New(Rgnr As Integer, Signaturgeprueft As Boolean, Signaturgeprueftam As Date, Pruefart As String)
      lRechnungsnummer = Rgnr
      bSignaturgeprueft = Signaturgeprueft
      dtSignaturgeprueftam = Signaturgeprueftam
      sPruefart = Pruefart
    End Sub
  End Class

End Namespace
