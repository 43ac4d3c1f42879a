' Attribute that gives a job class the name InitJobs uses as the key for a placeholder job when
' the class fails to construct. It has no AttributeUsage, so the .NET defaults apply: one per
' target and any target kind.
Namespace Data.Maintainance

    Friend Class JobNameAttribute
        Inherits Attribute

#Region "Konstruktor"

        Public Sub New(ByVal name As String)
            Me.Name = name
        End Sub

#End Region

#Region "Properties"

        Public Property Name() As [String]
            Get
                Return m_Name
            End Get
            Set(ByVal value As [String])
                m_Name = value
            End Set
        End Property
        Private m_Name As [String]

#End Region

    End Class

End Namespace
