''' <summary>The operating system the program runs on, with its marketing name.</summary>
Public NotInheritable Class OSVersion

    Public Shared ReadOnly Property Instance As New OSVersion()

    Private Sub New()
    End Sub

    ''' <summary>"Windows 7", "Windows 8", "Windows 8.1", "Windows 10" ... from the version number.</summary>
    Public ReadOnly Property Name As String
        Get
            Dim os = Environment.OSVersion
            If os.Platform <> PlatformID.Win32NT Then Return os.VersionString
            Select Case os.Version.Major * 10 + os.Version.Minor
                Case 51, 52 : Return "Windows XP"
                Case 60 : Return "Windows Vista"
                Case 61 : Return "Windows 7"
                Case 62 : Return "Windows 8"
                Case 63 : Return "Windows 8.1"
                Case Else : Return If(os.Version.Major >= 10, "Windows 10", os.VersionString)
            End Select
        End Get
    End Property

End Class
