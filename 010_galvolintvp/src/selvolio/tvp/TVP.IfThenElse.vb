Imports galvolin.tvp
Namespace Global.selvolio.tvp

    ''' <summary>
    ''' Enumerationsklasse zum Erstellen und interpretieren der Vergleichsanweisungen
    ''' </summary>
    Public Class IfThenElse
#Region "Member"
        ''' <summary>
        ''' Vergleichsoperatoren
        ''' </summary>
        Enum VergleichsOperatoren
            ''' <summary>
            ''' Vergleiche Gleichheit
            ''' </summary>
            Gleich = 10
            ''' <summary>
            ''' Vergleiche Ungleichheit
            ''' </summary>
            Ungleich = 11
            ''' <summary>
            ''' Prüfe ob A & B WAHR sind
            ''' </summary>
            [And] = 12
            ''' <summary>
            ''' Prüfe ob A ODER B WAHR ist
            ''' </summary>
            [Or] = 13
            ''' <summary>
            ''' Prüfe ob A JA ist oder ob B JA ist
            ''' </summary>
            [Xor] = 14
            ''' <summary>
            ''' Prüfe ob A kleiner ist als B
            ''' </summary>
            Kleiner = 15
            ''' <summary>
            ''' Prüfe ob A grösser ist als B
            ''' </summary>
            Groesser = 16
            ''' <summary>
            ''' Prüfe ob A kleiner oder Gleich als B 
            ''' </summary>
            KleinerGleich = 17
            ''' <summary>
            ''' Prüfe ob A grösser oder Gleich als B
            ''' </summary>
            GroesserGleich = 18
            ''' <summary>
            ''' Prüfe ob Ergemis wahr ist (BOOL(x) = TRUE)
            ''' </summary>
            T = 19
            ''' <summary>
            ''' Prüfe ob Ergemis wahr ist (BOOL(x) = FALSE)
            ''' </summary>
            f = 20
        End Enum
        ''' <summary>
        ''' Anzahl der IfThenELse-Elemente
        ''' </summary>
        Private _length As Integer = 2
#End Region

#Region "Properties"
        ''' <summary>
        ''' Länge des IfThenElse-Blocks
        ''' </summary>
        ''' <remarks>Grundsätzlich Fix auf 2 da nur eine Prüfung vorgenommen wird (If Condition Then X Else Y -> IF(A = B; X; Y); Die Länge braucht man anderweils für das setzen der Condition (Immer eine mehr))</remarks>
        Public Property Blocklength() As Integer
            Get
                Return Me._length
            End Get
            Set(ByVal value As Integer)
                Me._length = value
            End Set
        End Property

#End Region

#Region "Public Sub/Functions"
#End Region

    End Class
End Namespace
