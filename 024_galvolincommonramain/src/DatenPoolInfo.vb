' Holds one data pool: its display name, its directory path and whether it is active. The path is
' kept in trimmed upper case, so lookups by path in DatenPoolCollection can compare it directly.
Imports System.ComponentModel.Composition
Imports galvolin.common.contracts

Public Class DatenPoolInfo
    Implements IDatenPoolInfo

    Private mvarsDatenPoolName As String = ""
    Private mvarsPath As String = ""
    Private mvarbAktiv As Boolean = False

    Public Property bAktiv As Boolean Implements IDatenPoolInfo.bAktiv
        Get
            Return mvarbAktiv
        End Get
        Set(value As Boolean)
            mvarbAktiv = value
        End Set
    End Property

    Public Property sPath As String Implements IDatenPoolInfo.sPath
        Get
            Return mvarsPath
        End Get
        Set(value As String)
            ' The value is upper-cased and trimmed on every assignment, and Nothing throws. The
            ' collection's duplicate check and its lookup by path rely on this.
            mvarsPath = value.ToUpper.Trim()
        End Set
    End Property

    Public Property sDatenPoolName As String Implements IDatenPoolInfo.sDatenPoolName
        Get
            Return mvarsDatenPoolName
        End Get
        Set(value As String)
            mvarsDatenPoolName = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the pool name in upper case, or throws when the name is Nothing.
    ''' </summary>
    Public Overrides Function ToString() As String Implements IDatenPoolInfo.ToString
        Return sDatenPoolName.ToUpper
    End Function
End Class
