' Decides whether the current Windows user holds a given file system right on one file or
' directory. A constructor captures the current principal and the item's access rules, explicit
' and inherited, keyed by security identifier. HasAccess then scans that snapshot, so ACL changes
' made afterwards are not seen.
Imports System.Security.AccessControl
Imports System.Security.Principal

'https://stackoverflow.com/questions/1410127/c-sharp-test-if-user-has-write-access-to-a-folder

Namespace General
''' <summary>
''' determine current user security access 
''' </summary>
''' <remarks></remarks>
<Obsolete("Funktioniert scheinbar nicht korrekt unetr Win10?")>
Public Class CurrentUserSecurity
    Private Shared _currentUser As WindowsIdentity
    Private _currentPrincipal As WindowsPrincipal
    Private _authorizationRuleCollection As AuthorizationRuleCollection

    Shared Sub New()
        _currentUser = System.Security.Principal.WindowsIdentity.GetCurrent
    End Sub
    ''' <summary>
    ''' assign user directory for security access evaluation 
    ''' </summary>
    ''' <param name="directory"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal directory As IO.DirectoryInfo)
        _currentPrincipal = New WindowsPrincipal(WindowsIdentity.GetCurrent)
        _authorizationRuleCollection = directory.GetAccessControl.GetAccessRules(True, True, GetType(System.Security.Principal.SecurityIdentifier))
    End Sub

    ''' <summary>
    ''' assign file security access
    ''' </summary>
    ''' <param name="file"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal file As IO.FileInfo)
        _currentPrincipal = New WindowsPrincipal(WindowsIdentity.GetCurrent)
        _authorizationRuleCollection = file.GetAccessControl.GetAccessRules(True, True, GetType(System.Security.Principal.SecurityIdentifier))
    End Sub

    ''' <summary>
    ''' evaluate right for assigned file object or directory object
    ''' </summary>
    ''' <param name="right"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function HasAccess(ByVal right As FileSystemRights) As Boolean
        Return HasFileOrDirectoryAccess(right, _authorizationRuleCollection)
    End Function

    Private Function HasFileOrDirectoryAccess(ByVal right As FileSystemRights, ByVal acl As AuthorizationRuleCollection) As Boolean
        Dim allow As Boolean = False
        Dim inheritedAllow As Boolean = False
        Dim inheritedDeny As Boolean = False
        For i As Integer = 0 To acl.Count - 1
            Dim currentRule = DirectCast(acl(i), FileSystemAccessRule)
            ' A rule applies when it names the user's own SID or a group the principal belongs to.
            If _currentUser.User.Equals(currentRule.IdentityReference) OrElse _currentPrincipal.IsInRole(DirectCast(currentRule.IdentityReference, SecurityIdentifier)) Then
                If currentRule.AccessControlType.Equals(AccessControlType.Deny) Then
                    ' A deny rule counts only if it covers every requested bit. For a request of
                    ' Read and Write against a deny of Write alone, the masked value is Write,
                    ' which differs from the request, so the rule is skipped.
                    If (currentRule.FileSystemRights And right) <> right Then Continue For
                    If currentRule.IsInherited Then
                        inheritedDeny = True
                    Else
                        ' An explicit deny ends the scan at once, so it outranks any explicit
                        ' allow, whatever the rule order.
                        Return False
                    End If
                ElseIf currentRule.AccessControlType.Equals(AccessControlType.Allow) Then
                    ' An allow rule must likewise grant all requested bits; one granting only Read
                    ' does not satisfy a Read and Write request.
                    If (currentRule.FileSystemRights And right) = right Then
                        If currentRule.IsInherited Then
                            inheritedAllow = True
                        Else
                            allow = True
                        End If
                    End If
                End If
            End If
        Next
        ' An explicit allow outranks inherited denies. Otherwise an inherited allow counts only
        ' when no inherited deny matched, and no matching rule yields False.
        If allow Then Return True
        Return inheritedAllow AndAlso Not inheritedDeny
    End Function

End Class
End Namespace
