Namespace Data

    ''' <summary>The user number filters of the document queries read as names in the trace: a negative number stands for all users.</summary>
    Public Enum DMSUserNumbers
        AlleBenutzer = -1
    End Enum

    ''' <summary>Compares file names and other texts without regard to case (as the file system does).</summary>
    Public Class StringCaseInsensetiveEqualityComparer
        Implements IEqualityComparer(Of String)

        Public Overloads Function Equals(x As String, y As String) As Boolean Implements IEqualityComparer(Of String).Equals
            Return String.Equals(x, y, StringComparison.OrdinalIgnoreCase)
        End Function

        Public Overloads Function GetHashCode(obj As String) As Integer Implements IEqualityComparer(Of String).GetHashCode
            Return If(obj Is Nothing, 0, StringComparer.OrdinalIgnoreCase.GetHashCode(obj))
        End Function
    End Class

End Namespace
