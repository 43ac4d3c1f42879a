''' <summary>
''' Quarter turns of a preview page as the renderers keep them per page (0 to 3, clockwise).
''' </summary>
Public Enum EnumPageRotation
    RotationNone = 0
    RotationCW = 1
    RotationUpsideDown = 2
    RotationCCW = 3
End Enum
