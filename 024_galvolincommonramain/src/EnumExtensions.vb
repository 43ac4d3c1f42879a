Public Module EnumExtensions
    ''' <summary>
    ''' Contains
    ''' </summary>
    ''' <returns>Gibt feststellen ob die mitgegebene Eigenschaft dabei ist</returns>
    <Runtime.CompilerServices.Extension>
    Function Contains(en1 As System.Enum, en2 As System.Enum) As Boolean
        ' True when every bit of en2 is set in en1, so an en2 of 0 is always contained. Values
        ' outside the Int32 range throw OverflowException.
        Return (Convert.ToInt32(en1) And Convert.ToInt32(en2)) = Convert.ToInt32(en2)
    End Function

    ''' <summary>
    ''' Contains
    ''' </summary>
    ''' <returns>Gibt feststellen ob die mitgegebene Eigenschaft dabei ist</returns>
    Function Contains(Of TFlaggedEnum)(en1 As System.Enum, en2 As System.Enum) As Boolean
        ' Returns False unless TFlaggedEnum has the Flags attribute and both arguments are of
        ' exactly that type.
        If Not [Attribute].IsDefined(GetType(TFlaggedEnum), GetType(System.FlagsAttribute)) Then Return False
        If Not en1.GetType.ToString = en2.GetType.ToString Then Return False
        If Not en1.GetType.ToString = GetType(TFlaggedEnum).ToString Then Return False
        Return (Convert.ToInt32(en1) And Convert.ToInt32(en2)) = Convert.ToInt32(en2)
    End Function
End Module
