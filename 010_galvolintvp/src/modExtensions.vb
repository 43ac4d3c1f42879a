' Extension methods that find buttons in an XPSAbschluss and read items and their attached data
' from XPCombo and XPComfo lists by index. The combo helpers do not pass exceptions to the caller:
' a bad index or an item of the wrong type yields Nothing, or, for SelectedItems, a shorter list.
Imports galvolin.ui
Module modExtensions

    ''' <summary>
    ''' Searches only the direct child controls and compares the exact type, so nested buttons and
    ''' subclasses of XPButton are not found. It returns the first button whose Text equals sText,
    ''' or Nothing.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function GetXPButton(ByVal XPsAbschluss1 As XPSAbschluss, ByVal sText As String) As XPButton
        GetXPButton = Nothing
        For Each ctrl As Control In XPsAbschluss1.Controls
            If ctrl.GetType Is GetType(XPButton) Then
                If DirectCast(ctrl, XPButton).Text = sText Then
                    GetXPButton = DirectCast(ctrl, XPButton)
                    Return GetXPButton
                End If
            End If
        Next
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function ItemData(ByVal XPCombo1 As XPCombo, ByVal iIdx As Integer) As Object
        ItemData = Nothing
        Try
            ItemData = XPCombo1.Items.Item(iIdx)
            If Not (ItemData) Is Nothing Then
                ItemData = DirectCast(ItemData, CboItem).ItemData
            End If
        Catch ex As Exception
            ItemData = Nothing
        End Try
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function ItemData(ByVal XPCombo1 As XPComfo, ByVal iIdx As Integer) As Object
        ItemData = Nothing
        Try
            ItemData = XPCombo1.Items(iIdx)
            If Not (ItemData) Is Nothing Then
                ItemData = DirectCast(ItemData, XPComfoItem).ItemData
            End If
        Catch ex As Exception
            ItemData = Nothing
        End Try
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function CboItem(ByVal XPCombo1 As XPCombo, ByVal iIdx As Integer) As CboItem
        CboItem = Nothing
        Try
            Dim objItem = XPCombo1.Items.Item(iIdx)
            If (objItem) Is Nothing = False Then
                CboItem = DirectCast(objItem, CboItem)
            End If
        Catch ex As Exception
            CboItem = Nothing
        End Try
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function List(ByVal XPComfo As XPComfo, ByVal iIdx As Integer) As XPComfoItem
        List = Nothing
        Try
            ' A negative index passes this check, but then Items throws and the exception is
            ' swallowed, so the result is Nothing as for a too-large index.
            If iIdx < XPComfo.Items.Count Then
                List = DirectCast(XPComfo.Items(iIdx), XPComfoItem)
            End If
        Catch ex As Exception
        End Try
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function CboItem(ByVal XPCombo1 As XPComfo, ByVal iIdx As Integer) As XPComfoItem
        CboItem = Nothing
        Try
            Dim objItem = XPCombo1.Items.Item(iIdx)
            If (objItem) Is Nothing = False Then
                CboItem = DirectCast(objItem, XPComfoItem)
            End If
        Catch ex As Exception
            CboItem = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Collects every CboItem whose ItemSelected is set, in list order. If an item cannot be cast,
    ''' the loop stops and the items gathered so far are returned.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function SelectedItems(ByVal XPCombo1 As XPCombo) As List(Of CboItem)
        Dim objItem As CboItem
        Dim lstRet As New List(Of CboItem)
        Try
            For i As Integer = 0 To XPCombo1.ListCount - 1
                objItem = DirectCast((XPCombo1.Items.Item(i)), CboItem)
                If (objItem.ItemSelected) Then lstRet.Add(objItem)
            Next
        Catch ex As Exception

        End Try
        Return lstRet
    End Function

    ''' <summary>
    ''' Gives XPComfo the same ListCount name that SelectedItems uses on XPCombo.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function ListCount(ByVal XPComfo As XPComfo) As Integer
        ListCount = XPComfo.Items.Count
    End Function

End Module
