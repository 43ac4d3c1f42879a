Imports System.Runtime.InteropServices

''' <summary>
''' com-exposed, should not be changed
''' </summary>
<ComVisible(True)>
<ProgId("galvolin.common.ramain.TempData")>
Public Class TempData
    ''' <summary>
    ''' The DispIds form the COM contract, so keep them stable when adding members.
    ''' </summary>
    <DispId(1)>
    Public Property UserNr As Integer
    <DispId(2)>
    Public Property UserName As String
    <DispId(3)>
    Public Property HasAllRights As Boolean

End Class
