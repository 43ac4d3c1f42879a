Imports selvolio.math.Financial

''' <summary>
''' The assembly's only way out to its engines: Zinsrechner, ZinsrechnerSelvoLio,
''' ZinsrechnerAlternative and the rounding are Friend classes, handed out here by their interfaces.
''' </summary>
Public NotInheritable Class Factory

    Private Sub New()
    End Sub

    Public Shared Function GetRundungsrechner() As IRundung
        Return New Rundungsrechner()
    End Function

    ''' <summary>Per-method engine (Effektiv, Deutsch, Euro, Englisch, Amerikanisch).</summary>
    Public Shared Function GetZinsberechner() As IZinsengine
        Return New Zinsrechner()
    End Function

    Public Shared Function GetZinsberechnerSelvoLio(febMit30Tagen As Boolean, zinstagZusätzlich As Boolean) As IZinsengine
        Return New ZinsrechnerSelvoLio(febMit30Tagen, zinstagZusätzlich)
    End Function

    Public Shared Function GetZinsberechnerAlternative() As IZinsengineAlternative
        Return New ZinsrechnerAlternative()
    End Function

End Class
