Imports System.Runtime.CompilerServices

''' <summary>
''' Extensions of the case classes for other parts.
''' </summary>
Public Module PublicExtensionMethods
    ''' <summary>
    ''' The text of the info's kind from the info texts of the pool (Nothing or blank: the current pool).
    ''' </summary>
    <Extension()>
    Public Function InfoText(info As clsInfo, poolPath As String) As String
        Return InfoTextsReposByPool.Instance.GetRepo(poolPath)(info.lInfoTyp)
    End Function
End Module
