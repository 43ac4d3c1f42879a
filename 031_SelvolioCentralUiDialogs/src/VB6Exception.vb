''' <summary>
''' Fehlerdialog für VB6-Aufrufe
''' </summary>
Friend Class VB6Exception
    Inherits Exception

    ''' <summary>
    ''' Backing values returned by the overridden Message, Source and StackTrace.
    ''' </summary>
    Private _description As String = String.Empty, _source As String = String.Empty, _stacktrace As String = String.Empty

    ''' <summary>
    ''' Konstuktor schnelle Berichterstellung
    ''' </summary>
    ''' <param name="details">Fehlerdetails</param>
    ''' <remarks>Die Details eines Basisframework-Fehlers sind immer nur eine Zeichenfolge. Für tiefergehende VB6-Fehlerberichte sollten die Details explizit angegeben werden.</remarks>
    Public Sub New(ByVal details As String)
        _description = details
        ' Source here reads the override, which returns _source, still empty, so the stack text
        ' ends with a tab.
        _source = Source
        _stacktrace = "ErrorObject: " & details & vbTab & Source
        HelpLink = "http://www.novadesk.example"
    End Sub

    ''' <summary>
    ''' Konstuktor für Fehler außerhalb der Geschäftslogik
    ''' </summary>
    ''' <param name="description">Fehlerbeschreibung</param>
    ''' <param name="source">Ursprüngliches Modul</param>
    ''' <param name="module">Das BAS-Modul</param>
    ''' <param name="function">Die Funktion im BAS-Modul</param>
    ''' <param name="line">Die enstsprechende Zeile</param>
    Public Sub New(ByVal description As String, ByVal source As String, ByVal [module] As String, ByVal [function] As String, ByVal line As Integer)
        _description = description
        _source = source
        ' Example: "ErrorObject: Overflow", then tab-separated "Form1", "Mod1", "Calc", "42".
        _stacktrace = "ErrorObject: " & description & vbTab & source & vbTab & [module] & vbTab & [function] & vbTab & line
        HelpLink = "http://www.novadesk.example"
    End Sub

    ''' <summary>
    ''' Übergabe der Beschreibung
    ''' </summary>
    Public Overrides ReadOnly Property Message() As String
        Get
            ' The report text comes from the VB6 description, not from a thrown exception.
            Return _description
        End Get
    End Property

    ''' <summary>
    ''' Übergabe der Quelle
    ''' </summary>
    Public Overrides Property Source() As String
        Get
            Return _source
        End Get
        Set(ByVal value As String)
            ' The setter writes the base value while the getter returns _source, so an assigned
            ' value is not visible through Source.
            MyBase.Source = value
        End Set
    End Property

    ''' <summary>
    ''' Übergabe des Stacktrace
    ''' </summary>
    Public Overrides ReadOnly Property StackTrace() As String
        Get
            ' The exception is never thrown, so the VB6 location text built in the constructor
            ' stands in for the stack trace.
            Return _stacktrace
        End Get
    End Property
End Class
