' Publishes fixed groups of BerechnungsartEnum values per fee kind, so callers can test membership
' instead of listing enum values themselves. Four groups each collect one fee kind across its
' Brago, Rvg, Rvg2013 and Rvg2021 variants. BragoGebuehren cuts across them by collecting the
' Brago variant of each kind, so every Brago value belongs to two groups.
Namespace Core
Public Module BerechnungsartHelper

    ''' <summary>
    ''' One entry per fee kind (Ra, Mahn, Mb and Vb), each in its Brago variant only.
    ''' </summary>
    Private _BragoGebuehren As IEnumerable(Of ZvTypes.BerechnungsartEnum) =
            {
                ZvTypes.BerechnungsartEnum.RaGebührBrago,
                ZvTypes.BerechnungsartEnum.MahngebührBrago,
                ZvTypes.BerechnungsartEnum.MbGebührBrago,
                ZvTypes.BerechnungsartEnum.VbGebührBrago
            }

    ''' <summary>
    ''' Mahngebühr in all four variants; MahngebührBrago also sits in _BragoGebuehren, and the Mb,
    ''' Ra and Vb groups below overlap with it in the same way.
    ''' </summary>
    Private _MahnschreibenGebuehren As IEnumerable(Of ZvTypes.BerechnungsartEnum) =
            {
                ZvTypes.BerechnungsartEnum.MahngebührBrago,
                ZvTypes.BerechnungsartEnum.MahngebührRvg,
                ZvTypes.BerechnungsartEnum.MahngebührRvg2013,
                ZvTypes.BerechnungsartEnum.MahngebührRvg2021
            }

    Private _MahnbescheidGebuehren As IEnumerable(Of ZvTypes.BerechnungsartEnum) =
            {
                ZvTypes.BerechnungsartEnum.MbGebührBrago,
                ZvTypes.BerechnungsartEnum.MbGebührRvg,
                ZvTypes.BerechnungsartEnum.MbGebührRvg2013,
                ZvTypes.BerechnungsartEnum.MbGebührRvg2021
            }

    Private _RaGebuehren As IEnumerable(Of ZvTypes.BerechnungsartEnum) =
            {
                ZvTypes.BerechnungsartEnum.RaGebührBrago,
                ZvTypes.BerechnungsartEnum.RaGebührRvg,
                ZvTypes.BerechnungsartEnum.RaGebührRvg2013,
                ZvTypes.BerechnungsartEnum.RaGebührRvg2021
            }

    Private _VollstreckungsbescheidGebuehren As IEnumerable(Of ZvTypes.BerechnungsartEnum) =
            {
                ZvTypes.BerechnungsartEnum.VbGebührBrago,
                ZvTypes.BerechnungsartEnum.VbGebührRvg,
                ZvTypes.BerechnungsartEnum.VbGebührRvg2013,
                ZvTypes.BerechnungsartEnum.VbGebührRvg2021
        }

    ''' <summary>
    ''' Each property hands out the array built once in its field, so every call sees the same
    ''' instance.
    ''' </summary>
    Public ReadOnly Property BragoGebuehren As IEnumerable(Of ZvTypes.BerechnungsartEnum)
        Get
            Return _BragoGebuehren
        End Get
    End Property

    Public ReadOnly Property MahnschreibenGebuehren As IEnumerable(Of ZvTypes.BerechnungsartEnum)
        Get
            Return _MahnschreibenGebuehren
        End Get
    End Property

    Public ReadOnly Property MahnbescheidGebuehren As IEnumerable(Of ZvTypes.BerechnungsartEnum)
        Get
            Return _MahnbescheidGebuehren
        End Get
    End Property

    Public ReadOnly Property RaGebuehren As IEnumerable(Of ZvTypes.BerechnungsartEnum)
        Get
            Return _RaGebuehren
        End Get
    End Property

    Public ReadOnly Property VollstreckungsbescheidGebuehren As IEnumerable(Of ZvTypes.BerechnungsartEnum)
        Get
            Return _VollstreckungsbescheidGebuehren
        End Get
    End Property

End Module
End Namespace
