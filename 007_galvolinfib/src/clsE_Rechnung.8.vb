' Declares four callback signatures on the partial class for status text and progress (start with
' range and value, update, end), plus the small Eigenverbrauch holder that keeps an account number
' and two decimal values. Eigenverbrauch takes all three values in its constructor and offers them
' only through read-only properties.
Imports talrevik.business.windowsdatamanager
Imports talrevik.business.math.financial
Imports talrevik.dataaccess.ZugriffUtility
Imports talrevik.selvolio.di
Imports talrevik.central.Routines
Imports talrevik.central.global.definitions
Imports talrevik.business.fib.Rechnungen


Partial Public Class clsEÜRechnung

#Region "Delegates"
    Public Delegate Sub zeigeStatustextEventHandler(ByVal wasWirdbearbeitet As System.String)        'Neuer Statustext = Gerade bearbeitete Kontonummer (Variable wasWIrdBearbeitet)
    Public Delegate Sub ZeigeProgressEventHandler(ByVal progValue As Integer)
    ''' <summary>
    ''' The minimum, maximum and starting value arrive in one call; nothing here checks that
    ''' progValue lies between progMin and progMax.
    ''' </summary>
    Public Delegate Sub starteProgressEventHandler(ByVal progMin As Integer, ByVal progMax As Integer, ByVal progValue As Integer)
    Public Delegate Sub beendeProgressEventHandler()
#End Region

End Class


#Region "Eigenverbrauch-Klasse"


''' <summary>
''' The fields are assigned only in the constructor and there are no setters, so an instance keeps
''' the values it was created with.
''' </summary>
Class Eigenverbrauch
    Private m_iKonto As Integer
    Private m_dAnteil, m_dMwSt As Decimal

    Public ReadOnly Property iKonto() As Integer
        Get
            Return Me.m_iKonto
        End Get
    End Property

    Public ReadOnly Property dAnteil() As Decimal
        Get
            Return Me.m_dAnteil
        End Get
    End Property

    Public ReadOnly Property dMwSt() As Decimal
        Get
            Return Me.m_dMwSt
        End Get
    End Property

    ''' <summary>
    ''' Stores the arguments as given; zero, negative or out-of-range Anteil and MwSt values are
    ''' accepted without a check.
    ''' </summary>
    Public Sub New(ByVal Konto As Integer, ByVal Anteil As Decimal, ByVal MwSt As Decimal)
        Me.m_iKonto = Konto
        Me.m_dAnteil = Anteil
        Me.m_dMwSt = MwSt
    End Sub
End Class
#End Region
