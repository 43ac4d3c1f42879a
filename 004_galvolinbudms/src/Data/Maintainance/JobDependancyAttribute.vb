' Attribute that a job class uses to declare the keys of other jobs it depends on. Several can be
' stacked on one class, and the JobDependencyKeys extension reads them back as strings.
Namespace Data.Maintainance

    <AttributeUsage(AttributeTargets.[Class], AllowMultiple:=True)>
    Friend Class JobDependancyAttribute
        Inherits Attribute

#Region "Konstruktor"

        Public Sub New(ByVal dependsOnJobKey As String)
            Me.DependsOnJobKey = dependsOnJobKey
        End Sub

#End Region

#Region "Properties"

        Public Property DependsOnJobKey() As [String]
            Get
                Return m_DependsOnJobKey
            End Get
            Set(ByVal value As [String])
                m_DependsOnJobKey = value
            End Set
        End Property
        Private m_DependsOnJobKey As [String]

#End Region

    End Class

End Namespace
