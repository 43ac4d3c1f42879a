' Pairs a source file type with a target file type and gives the pair value equality, so two pairs
' with equal input and output types count as the same conversion.
Imports galvolin.common.ramain

Namespace FileConversionTypes

    Public Class FileTypePair
        Implements IEquatable(Of FileTypePair)

        Public ReadOnly Property InputFileType As FileType
        Public ReadOnly Property OutputFileType As FileType

        Public Sub New(inputFileType As FileType, outputFileType As FileType)
            Me._InputFileType = inputFileType
            Me._OutputFileType = outputFileType
        End Sub

        Public Function Equals1(other As FileTypePair) As Boolean Implements IEquatable(Of FileTypePair).Equals
            Return Me.InputFileType.Equals(other.InputFileType) And Me.OutputFileType.Equals(other.OutputFileType)
        End Function

        ''' <summary>
        ''' Any object that is not a FileTypePair, including Nothing, falls through to the base
        ''' reference comparison and so compares unequal.
        ''' </summary>
        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Dim p As FileTypePair = TryCast(obj, FileTypePair)
            If p IsNot Nothing Then
                Return Me.InputFileType.Equals(p.InputFileType) And Me.OutputFileType.Equals(p.OutputFileType)
            Else
                Return MyBase.Equals(obj)
            End If
        End Function
    End Class

End Namespace
