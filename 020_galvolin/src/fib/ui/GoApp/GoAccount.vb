' galvolin.fib.ui.GoApp: a GO app recipient (user, web user or guest) with its devices; filled by
' 027's GoAppManager and the address data, written into the GO export description by SendToGO.
Namespace fib.ui.GoApp

    Public Class GoAccount

        Public Enum AccountType
            WebUser
            Ra7User
            GuestUser
            KonzernAdmin
            GO_ADD
            GO_Connect
            SelvolioCentral
        End Enum

        Public Class Device
            Public Property Id As String
            Public Property Name As String
        End Class

        Public Property Id As Integer
        Public Property Account As AccountType
        Public Property EMail As String = String.Empty
        Public Property Name As String = String.Empty
        Public Property Password As String = String.Empty
        Public Property Device1 As Device
        Public Property Device2 As Device
        ''' <summary>0 = both devices, 1 or 2 = only that device.</summary>
        Public Property SelectedDevice As Integer

        Public Overrides Function ToString() As String
            Return If(String.IsNullOrEmpty(EMail), Name, $"{Name} <{EMail}>")
        End Function
    End Class

    Public Interface IGoAppManager
        Property DefaultAccount As GoAccount
        Function GetValidAccounts() As IList(Of GoAccount)
    End Interface

End Namespace
