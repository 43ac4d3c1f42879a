' Detects a fax driver through its vendor keys under the current user's registry Software branch
' and stores the number it should dial. The check and the writer walk the same three-level key
' path, and only the last key is opened writable, only for writing.
Imports Microsoft.Win32

Public Class clsFritzFax

#Region "Public Properties"

    Public Shared ReadOnly Property IsFaxdriverInstalled() As Boolean
        Get
            Return _FaxDriverInstalled()
        End Get
    End Property

    ''' <summary>
    ''' Returns False without writing when the driver keys are absent, the number is null or empty,
    ''' or the key cannot be opened or written; an exception from SetValue also just yields False.
    ''' </summary>
    Public Shared Function SetFaxNummer(ByVal Nummer As String) As Boolean
        Dim retval As Boolean = False
        If _FaxDriverInstalled() AndAlso Not String.IsNullOrEmpty(Nummer) Then
            Dim fritzfaxRegKey As RegistryKey = _GetRegKeyFritzFax()
            If fritzfaxRegKey IsNot Nothing Then
                Try
                    fritzfaxRegKey.SetValue("Rufnummer", Nummer)
                    retval = True
                Catch ex As Exception
                End Try
            End If
        End If
        Return retval
    End Function

#End Region

#Region "Private subs"

    ''' <summary>
    ''' True only when all three nested keys exist; a missing level at any depth gives False.
    ''' </summary>
    Private Shared Function _FaxDriverInstalled() As Boolean
        Dim retval As Boolean = False
        Dim FritzFaxDriverRegKey As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\AVM\", False)
        If FritzFaxDriverRegKey IsNot Nothing Then
            FritzFaxDriverRegKey = FritzFaxDriverRegKey.OpenSubKey("FRITZ! 2.0")
            If FritzFaxDriverRegKey IsNot Nothing Then
                FritzFaxDriverRegKey = FritzFaxDriverRegKey.OpenSubKey("Fax")
                retval = Not IsNothing(FritzFaxDriverRegKey)
            End If
        End If
        Return retval
    End Function

    Private Shared Function _GetRegKeyFritzFax() As RegistryKey
        Dim retval As RegistryKey = Nothing
        retval = Registry.CurrentUser.OpenSubKey("Software\AVM\", False)
        If retval IsNot Nothing Then
            retval = retval.OpenSubKey("FRITZ! 2.0")
            If retval IsNot Nothing Then
                retval = retval.OpenSubKey("Fax", True)
            End If
        End If
        Return retval
    End Function

#End Region
End Class
