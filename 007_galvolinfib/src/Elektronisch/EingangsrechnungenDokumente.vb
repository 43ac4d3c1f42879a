' Holds one record of three values behind plain properties: an Integer lRechnungsnummer, a String
' sDokument and an Integer iArtDokument. The values are filled either through the setters or all
' at once by the three-argument constructor.
Namespace Elektronisch
  Public Class EingangsrechnungenDokumente
    Dim _lRechnungsnummer As Integer
    ''' <summary>
    ''' Starts as an empty string, so sDokument is not Nothing on an instance built by the
    ''' parameterless constructor.
    ''' </summary>
    Dim _sDokument As String = ""
    Dim _iArtDokument As Integer

    Public Property lRechnungsnummer As Integer
      Get
        Return _lRechnungsnummer
      End Get
      Set(value As Integer)
        _lRechnungsnummer = value
      End Set
    End Property
    Public Property sDokument As String
      Get
        Return _sDokument
      End Get
      Set(value As String)
        _sDokument = value
      End Set
    End Property
    Public Property iArtDokument As Integer
      Get
        Return _iArtDokument
      End Get
      Set(value As Integer)
        _iArtDokument = value
      End Set
    End Property

    Public Sub New()

    End Sub

    Public Sub New(Rgnr As Integer, Dokument As String, ArtDokument As Integer)
      lRechnungsnummer = Rgnr
      sDokument = Dokument
      iArtDokument = ArtDokument
    End Sub
  End Class

End Namespace
