' Event payload in selvolio.tvp with five string values held in private fields. The constructor
' sets all of them to String.Empty, so despite the NULL in the summaries, a property returns
' Nothing only after a caller assigns Nothing. Every property stores and returns its own field
' with no checks, and none depends on another.
Imports galvolin.tvp
Namespace Global.selvolio.tvp
    Public Class KonkretEventArgs
        Inherits System.EventArgs

#Region "Eigenschaften der Klasse..."
        Private _leistungsPartNr As String
        Private _stundenplanPartNr As String
        Private _hilfsprogrammPartNr As String
        Private _aktNr As String
        Private _aktTempPfad As String

        ''' <summary>
        ''' The defaults are empty strings, so a caller checking for a missing value must test for
        ''' String.Empty as well as Nothing.
        ''' </summary>
        Public Sub New()
            _leistungsPartNr = String.Empty
            _stundenplanPartNr = String.Empty
            _hilfsprogrammPartNr = String.Empty
            _aktNr = String.Empty
            _aktTempPfad = String.Empty
        End Sub

        ''' <summary>
        ''' Leistungsprogramm ParameterNrein
        ''' </summary>
        Public Property LeistungsPartNr() As String
            Get
                Return _leistungsPartNr
            End Get
            Set(ByVal value As String)
                _leistungsPartNr = value
            End Set
        End Property

        ''' <summary>
        ''' Setzt den PropertyContainerHilfsprogramm 
        ''' </summary>
        Public Property StundenPlanPartNr() As String
            Get
                ' Whatever its summary says, this property reads and writes only
                ' _stundenplanPartNr, separate from HilfsprogrammPartNr.
                Return _stundenplanPartNr
            End Get
            Set(ByVal value As String)
                _stundenplanPartNr = value
            End Set
        End Property

        ''' <summary>
        ''' Setzt den PropertyContainerHilfsprogramm 
        ''' </summary>
        Public Property HilfsprogrammPartNr() As String
            Get
                Return _hilfsprogrammPartNr
            End Get
            Set(ByVal value As String)
                _hilfsprogrammPartNr = value
            End Set
        End Property

        ''' <summary>
        ''' AktNr, (NULL wenn nicht vorhanden)
        ''' </summary>
        Public Property AktNr() As String
            Get
                ' AktNr here is independent of the AktNr on TVP_StartupEventArgs, and nothing
                ' copies one to the other.
                Return _aktNr
            End Get
            Set(ByVal value As String)
                _aktNr = value
            End Set
        End Property

        ''' <summary>
        ''' Akten-Temp-Pfad, (NULL wenn nicht vorhandne)
        ''' </summary>
        Public Property AktTempPfad() As String
            Get
                Return _aktTempPfad
            End Get
            Set(ByVal value As String)
                _aktTempPfad = value
            End Set
        End Property

#End Region
    End Class
End Namespace
