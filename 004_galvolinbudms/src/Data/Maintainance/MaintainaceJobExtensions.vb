' Reads the JobDependancyAttribute keys declared directly on a job's concrete class, not inherited
' ones. It matches that attribute type exactly and returns an empty sequence when none are
' declared.
Namespace Data.Maintainance
Public Module MaintainaceJobExtensions

    <System.Runtime.CompilerServices.Extension()> _
    Public Function JobDependencyKeys(ByVal job As IMaintainanceJob) As IEnumerable(Of String)
        Return job.[GetType]().GetCustomAttributes(False).Where(Function(a) a.[GetType]() Is GetType(JobDependancyAttribute)).[Select](Of String)(Function(a) DirectCast(a, JobDependancyAttribute).DependsOnJobKey)

    End Function

End Module
End Namespace
