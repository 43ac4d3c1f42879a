' Declares a minimum/maximum marker enum that is visible only inside this assembly.
Namespace Financial

    Friend Module Types

        Public Enum TMinMax
            ''' <summary>
            ''' Has value 0, so an unassigned TMinMax reads as Unbekannt.
            ''' </summary>
            Unbekannt
            Minimum
            Maximum
        End Enum

    End Module

End Namespace
