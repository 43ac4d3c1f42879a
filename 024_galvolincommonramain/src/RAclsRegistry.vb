Imports talrevik.central.global.definitions

''' <summary>
''' class to work with registry entries, always specify subkey
''' </summary>
Public Class RAclsRegistry


    ''' <summary>
    ''' Every value read, write and delete passes this prefix and this instance to
    ''' BuildRegistryPath; the key delete methods do not.
    ''' </summary>
    Private Const M_CSKEY_SOFTWARE As String = "SOFTWARE"
    Private Const M_CSEMPTY As String = ""

    ''' <summary>
    ''' These match the Win32 status numbers; every public method here returns only 0 or 2, and any
    ''' false result from a registry call is reported as 2 whatever its cause.
    ''' </summary>
    Private Const ERROR_SUCCESS As Short = 0
    Private Const ERROR_FILE_NOT_FOUND As Short = 2
    Private Const ERROR_MORE_DATA As Short = 234
    Private Const ERROR_NO_MORE_ITEMS As Short = 259

    ''' <summary>
    ''' Both fields are public and can be reassigned after construction.
    ''' </summary>
    Public ProductName As String
    Public Company As String
    ''' <summary>
    ''' set values for ProductName and Company
    ''' </summary>
    Public Sub New()
        ' Both fields start with the same text.
        Company = "SELVOLIO"
        ProductName = "SELVOLIO"
    End Sub

    ''' <summary>
    ''' Set the valueData of the valueName from LOCAL_MACHINE subKey
    ''' </summary>
    ''' <param name="sSubKey">sub key</param>
    ''' <param name="sValueName">value Name</param>
    ''' <param name="lValue">Long value</param>
    ''' <returns>Integer 0 = success, others = error</returns>
    Public Function WriteMachineInformationLong(ByVal sSubKey As String, ByVal sValueName As String, ByVal lValue As Integer) As Integer
        ' The Integer is passed on unchanged; 0 means TrySetValue returned true, 2 means it
        ' returned false.
        WriteMachineInformationLong = IIf(RARegistry.LocalMachine.TrySetValue(sSubKey.BuildRegistryPath(M_CSKEY_SOFTWARE, Me), sValueName, lValue), ERROR_SUCCESS, ERROR_FILE_NOT_FOUND)
    End Function

    ''' <summary>
    ''' Set the valueData of the valueName from LOCAL_MACHINE subKey
    ''' </summary>
    ''' <param name="sSubKey">sub key</param>
    ''' <param name="sValueName">value Name</param>
    ''' <param name="sValue">string value</param>
    ''' <returns>Integer 0 = success, others = error</returns>
    Public Function WriteMachineInformationString(ByVal sSubKey As String, ByVal sValueName As String, ByVal sValue As String) As Integer
        WriteMachineInformationString = IIf(RARegistry.LocalMachine.TrySetValue(sSubKey.BuildRegistryPath(M_CSKEY_SOFTWARE, Me), sValueName, sValue), ERROR_SUCCESS, ERROR_FILE_NOT_FOUND)
    End Function

    ''' <summary>
    ''' Query a long valueData of the valueName from LOCAL_MACHINE subKey
    ''' </summary>
    ''' <param name="sSubKey">sub key</param>
    ''' <param name="sValueName">value Name to include</param>
    ''' <param name="lValue">Long valueData</param>
    ''' <returns>Integer 0 = success, others = error</returns>
    Public Function QueryMachineInformationLong(ByVal sSubKey As String, ByVal sValueName As String, ByRef lValue As Integer) As Integer
        ' On a false result the status is 2; lValue is whatever TryGetValue left in it.
        QueryMachineInformationLong = IIf(RARegistry.LocalMachine.TryGetValue(sSubKey.BuildRegistryPath(M_CSKEY_SOFTWARE, Me), sValueName, lValue), ERROR_SUCCESS, ERROR_FILE_NOT_FOUND)
    End Function

    ''' <summary>
    ''' Query a string valueData of the valueName from LOCAL_MACHINE subKey
    ''' </summary>
    ''' <param name="sSubKey">sub key</param>
    ''' <param name="sValueName">value Name to include</param>
    ''' <param name="sValue">String valueData</param>
    ''' <returns>Integer 0 = success, others = error</returns>
    ''' <remarks>\0 characters are removed from the return string.</remarks>
    Public Function QueryMachineInformationString(ByVal sSubKey As String, ByVal sValueName As String, ByRef sValue As String) As Integer
        Dim lReturnValue As Integer

        ' The status is taken from the read alone, so the cleanup below cannot change what is
        ' returned.
        lReturnValue = IIf(RARegistry.LocalMachine.TryGetValue(sSubKey.BuildRegistryPath(M_CSKEY_SOFTWARE, Me), sValueName, sValue), ERROR_SUCCESS, ERROR_FILE_NOT_FOUND)

        ' Len of Nothing is 0, so an unset value is left as it is. The cleanup runs whether or not
        ' the read succeeded, so on failure any text left in sValue is also changed.
        If Len(sValue) > 0 Then
            ' Removes every null character, inner ones too, then surrounding spaces, e.g. "
            ' ab\0c\0\0" becomes "abc".
            sValue = Trim(Replace(sValue, vbNullChar, M_CSEMPTY))
        End If

        QueryMachineInformationString = lReturnValue
    End Function

    ''' <summary>
    ''' Unlike QueryMachineInformationString, the value is returned exactly as read, with null
    ''' characters and spaces kept.
    ''' </summary>
    Public Function QueryMachineInformationStringEx(ByVal sSubKey As String, ByVal sValueName As String, ByRef sValue As String) As Integer
        QueryMachineInformationStringEx = IIf(RARegistry.LocalMachine.TryGetValue(sSubKey.BuildRegistryPath(M_CSKEY_SOFTWARE, Me), sValueName, sValue), ERROR_SUCCESS, ERROR_FILE_NOT_FOUND)
    End Function

    ''' <summary>
    ''' Query a long valueData of the valueName from CURRENT_USER subKey
    ''' </summary>
    ''' <param name="sSubKey">sub key</param>
    ''' <param name="sValueName">value Name to include</param>
    ''' <param name="lValue">Long valueData</param>
    ''' <returns>Integer 0 = success, others = error</returns>
    Public Function QueryUserInformationLong(ByVal sSubKey As String, ByVal sValueName As String, ByRef lValue As Integer) As Integer
        QueryUserInformationLong = IIf(RARegistry.CurrentUser.TryGetValue(sSubKey.BuildRegistryPath(M_CSKEY_SOFTWARE, Me), sValueName, lValue), ERROR_SUCCESS, ERROR_FILE_NOT_FOUND)
    End Function

    ''' <summary>
    ''' Query a string valueData of the valueName from CURRENT_USER subKey
    ''' </summary>
    ''' <param name="sSubKey">sub key</param>
    ''' <param name="sValueName">value Name to include</param>
    ''' <param name="sValue">String valueData</param>
    ''' <returns>Integer 0 = success, others = error</returns>
    ''' <remarks>\0 characters are removed from the return string.</remarks>
    Public Function QueryUserInformationString(ByVal sSubKey As String, ByVal sValueName As String, ByRef sValue As String) As Integer
        Dim lReturnValue As Integer

        ' The status is taken from the read alone, before the cleanup.
        lReturnValue = IIf(RARegistry.CurrentUser.TryGetValue(sSubKey.BuildRegistryPath(M_CSKEY_SOFTWARE, Me), sValueName, sValue), ERROR_SUCCESS, ERROR_FILE_NOT_FOUND)

        ' Len of Nothing is 0, so an unset value is left as it is; otherwise nulls and surrounding
        ' spaces are removed even after a failed read.
        If Len(sValue) > 0 Then
            sValue = Trim(Replace(sValue, vbNullChar, M_CSEMPTY))
        End If

        QueryUserInformationString = lReturnValue
    End Function

    ''' <summary>
    ''' Returns the value exactly as read, with null characters and spaces kept.
    ''' </summary>
    Public Function QueryUserInformationStringEx(ByVal sSubKey As String, ByVal sValueName As String, ByRef sValue As String) As Integer
        QueryUserInformationStringEx = IIf(RARegistry.CurrentUser.TryGetValue(sSubKey.BuildRegistryPath(M_CSKEY_SOFTWARE, Me), sValueName, sValue), ERROR_SUCCESS, ERROR_FILE_NOT_FOUND)
    End Function

    Public Function QueryRootInformationLong(ByVal sSubKey As String, ByVal sValueName As String, ByRef lValue As Integer) As Integer
        ' The path is built with the same SOFTWARE prefix as for the machine and user hives.
        QueryRootInformationLong = IIf(RARegistry.ClassesRoot.TryGetValue(sSubKey.BuildRegistryPath(M_CSKEY_SOFTWARE, Me), sValueName, lValue), ERROR_SUCCESS, ERROR_FILE_NOT_FOUND)
    End Function

    Public Function QueryRootInformationString(ByVal sSubKey As String, ByVal sValueName As String, ByRef sValue As String) As Integer
        Dim lReturnValue As Integer

        ' The status is taken from the read alone, before the cleanup.
        lReturnValue = IIf(RARegistry.ClassesRoot.TryGetValue(sSubKey.BuildRegistryPath(M_CSKEY_SOFTWARE, Me), sValueName, sValue), ERROR_SUCCESS, ERROR_FILE_NOT_FOUND)

        ' Same cleanup rule as the machine and user string queries, e.g. "x\0y " becomes "xy".
        If Len(sValue) > 0 Then
            sValue = Trim(Replace(sValue, vbNullChar, M_CSEMPTY))
        End If

        QueryRootInformationString = lReturnValue
    End Function

    ''' <summary>
    ''' Returns the value exactly as read, with null characters and spaces kept.
    ''' </summary>
    Public Function QueryRootInformationStringEx(ByVal sSubKey As String, ByVal sValueName As String, ByRef sValue As String) As Integer
        QueryRootInformationStringEx = IIf(RARegistry.ClassesRoot.TryGetValue(sSubKey.BuildRegistryPath(M_CSKEY_SOFTWARE, Me), sValueName, sValue), ERROR_SUCCESS, ERROR_FILE_NOT_FOUND)
    End Function


    ''' <summary>
    ''' Set the valueData of the valueName from CURRENT_USER subKey
    ''' </summary>
    ''' <param name="sSubKey">sub key</param>
    ''' <param name="sValueName">value Name to include</param>
    ''' <param name="lValue">Long valueData</param>
    ''' <returns>Integer 0 = success, others = error</returns>
    Public Function WriteUserInformationLong(ByVal sSubKey As String, ByVal sValueName As String, ByVal lValue As Integer) As Integer
        ' Same status rule as the machine write: 0 for true, 2 for false.
        WriteUserInformationLong = IIf(RARegistry.CurrentUser.TrySetValue(sSubKey.BuildRegistryPath(M_CSKEY_SOFTWARE, Me), sValueName, lValue), ERROR_SUCCESS, ERROR_FILE_NOT_FOUND)
    End Function

    ''' <summary>
    ''' Set the valueData of the valueName from CURRENT_USER subKey
    ''' </summary>
    ''' <param name="sSubKey">sub key</param>
    ''' <param name="sValueName">value Name to include</param>
    ''' <param name="sValue">String valueData</param>
    ''' <returns>Integer 0 = success, others = error</returns>
    Public Function WriteUserInformationString(ByVal sSubKey As String, ByVal sValueName As String, ByVal sValue As String) As Integer
        WriteUserInformationString = IIf(RARegistry.CurrentUser.TrySetValue(sSubKey.BuildRegistryPath(M_CSKEY_SOFTWARE, Me), sValueName, sValue), ERROR_SUCCESS, ERROR_FILE_NOT_FOUND)
    End Function

    ''' <summary>
    ''' Deletes the valueName under the LOCAL_MACHINE sSubKey
    ''' </summary>
    ''' <param name="sSubKey">sub key</param>
    ''' <param name="sValueName">value Name to delete</param>
    ''' <returns>Integer 0 = success, others = error</returns>
    Public Function DeleteMachineInformationValue(ByVal sSubKey As String, ByVal sValueName As String) As Integer

        ' A false result from TryDeleteValue, for any cause, is reported as 2.
        DeleteMachineInformationValue = IIf(RARegistry.LocalMachine.TryDeleteValue(sSubKey.BuildRegistryPath(M_CSKEY_SOFTWARE, Me), sValueName), ERROR_SUCCESS, ERROR_FILE_NOT_FOUND)
    End Function

    ''' <summary>
    ''' Deletes the valueName under the CURRENT_USER sSubKey
    ''' </summary>
    ''' <param name="sSubKey">sub key</param>
    ''' <param name="sValueName">value Name to delete</param>
    ''' <returns>Integer 0 = success, others = error</returns>
    Public Function DeleteUserInformationValue(ByVal sSubKey As String, ByVal sValueName As String) As Integer
        DeleteUserInformationValue = IIf(RARegistry.CurrentUser.TryDeleteValue(sSubKey.BuildRegistryPath(M_CSKEY_SOFTWARE, Me), sValueName), ERROR_SUCCESS, ERROR_FILE_NOT_FOUND)
    End Function

    ''' <summary>
    ''' This method never calls BuildRegistryPath, so sSubKey is taken relative to the root of the
    ''' machine hive as given, without the SOFTWARE prefix the value methods use. A Nothing sSubKey
    ''' throws at IndexOf.
    ''' </summary>
    Public Function DeleteMachineInformationKey(ByVal sSubKey As String) As Integer
        Dim sKey As String = String.Empty
        ' Splits at the last backslash into parent path and leaf, e.g. "A\B\C" gives parent "A\B"
        ' and leaf "C". A trailing backslash leaves an empty leaf, e.g. "A\B\" gives parent "A\B"
        ' and leaf "".
        If sSubKey.IndexOf("\") > -1 Then
            sKey = sSubKey.Substring(0, sSubKey.LastIndexOf("\"))
            sSubKey = sSubKey.Substring(sSubKey.LastIndexOf("\") + 1)
        End If
        ' A leading backslash with no other one, e.g. "\A", leaves the parent empty, so the
        ' one-argument delete is called with "A".
        If sKey <> String.Empty Then
            DeleteMachineInformationKey = IIf(RARegistry.LocalMachine.TryDeleteKey(sKey, sSubKey), ERROR_SUCCESS, ERROR_FILE_NOT_FOUND)
        Else
            DeleteMachineInformationKey = IIf(RARegistry.LocalMachine.TryDeleteKey(sSubKey), ERROR_SUCCESS, ERROR_FILE_NOT_FOUND)
        End If
    End Function

    ''' <summary>
    ''' Same split and rules as DeleteMachineInformationKey, applied to the current user hive; no
    ''' SOFTWARE prefix is added.
    ''' </summary>
    Public Function DeleteUserInformationKey(ByVal sSubKey As String) As Integer
        Dim sKey As String = String.Empty
        If sSubKey.IndexOf("\") > -1 Then
            sKey = sSubKey.Substring(0, sSubKey.LastIndexOf("\"))
            sSubKey = sSubKey.Substring(sSubKey.LastIndexOf("\") + 1)
        End If
        If sKey <> String.Empty Then
            DeleteUserInformationKey = IIf(RARegistry.CurrentUser.TryDeleteKey(sKey, sSubKey), ERROR_SUCCESS, ERROR_FILE_NOT_FOUND)
        Else
            DeleteUserInformationKey = IIf(RARegistry.CurrentUser.TryDeleteKey(sSubKey), ERROR_SUCCESS, ERROR_FILE_NOT_FOUND)
        End If

    End Function

    ''' <summary>
    ''' True only for the ASCII digits 0 to 9; other Unicode digits return false.
    ''' </summary>
    Private Function isZiffer(ByVal tchar As Char) As Boolean
        Dim bZiffer As Boolean = False

        If tchar = "0" Then
            bZiffer = True
        ElseIf tchar = "1" Then
            bZiffer = True
        ElseIf tchar = "2" Then
            bZiffer = True
        ElseIf tchar = "3" Then
            bZiffer = True
        ElseIf tchar = "4" Then
            bZiffer = True
        ElseIf tchar = "5" Then
            bZiffer = True
        ElseIf tchar = "6" Then
            bZiffer = True
        ElseIf tchar = "7" Then
            bZiffer = True
        ElseIf tchar = "8" Then
            bZiffer = True
        ElseIf tchar = "9" Then
            bZiffer = True
        End If

        isZiffer = bZiffer
    End Function

    ''' <summary>
    ''' True only for ASCII letters, ASCII digits, colon and backslash, so "C:\Temp1" passes every
    ''' character while space, dot, underscore and hyphen return false, e.g. "C:\My Files".
    ''' </summary>
    Private Function isZeichen(ByVal tchar As Char) As Boolean
        Dim bZeichen As Boolean = False

        If tchar = "a" Then
            bZeichen = True
        ElseIf tchar = "b" Then
            bZeichen = True
        ElseIf tchar = "c" Then
            bZeichen = True
        ElseIf tchar = "d" Then
            bZeichen = True
        ElseIf tchar = "e" Then
            bZeichen = True
        ElseIf tchar = "f" Then
            bZeichen = True
        ElseIf tchar = "g" Then
            bZeichen = True
        ElseIf tchar = "h" Then
            bZeichen = True
        ElseIf tchar = "i" Then
            bZeichen = True
        ElseIf tchar = "j" Then
            bZeichen = True
        ElseIf tchar = "k" Then
            bZeichen = True
        ElseIf tchar = "l" Then
            bZeichen = True
        ElseIf tchar = "m" Then
            bZeichen = True
        ElseIf tchar = "n" Then
            bZeichen = True
        ElseIf tchar = "o" Then
            bZeichen = True
        ElseIf tchar = "p" Then
            bZeichen = True
        ElseIf tchar = "q" Then
            bZeichen = True
        ElseIf tchar = "r" Then
            bZeichen = True
        ElseIf tchar = "s" Then
            bZeichen = True
        ElseIf tchar = "t" Then
            bZeichen = True
        ElseIf tchar = "u" Then
            bZeichen = True
        ElseIf tchar = "v" Then
            bZeichen = True
        ElseIf tchar = "w" Then
            bZeichen = True
        ElseIf tchar = "x" Then
            bZeichen = True
        ElseIf tchar = "y" Then
            bZeichen = True
        ElseIf tchar = "z" Then
            bZeichen = True
        ElseIf tchar = "A" Then
            bZeichen = True
        ElseIf tchar = "B" Then
            bZeichen = True
        ElseIf tchar = "C" Then
            bZeichen = True
        ElseIf tchar = "D" Then
            bZeichen = True
        ElseIf tchar = "E" Then
            bZeichen = True
        ElseIf tchar = "F" Then
            bZeichen = True
        ElseIf tchar = "G" Then
            bZeichen = True
        ElseIf tchar = "H" Then
            bZeichen = True
        ElseIf tchar = "I" Then
            bZeichen = True
        ElseIf tchar = "J" Then
            bZeichen = True
        ElseIf tchar = "K" Then
            bZeichen = True
        ElseIf tchar = "L" Then
            bZeichen = True
        ElseIf tchar = "M" Then
            bZeichen = True
        ElseIf tchar = "N" Then
            bZeichen = True
        ElseIf tchar = "O" Then
            bZeichen = True
        ElseIf tchar = "P" Then
            bZeichen = True
        ElseIf tchar = "Q" Then
            bZeichen = True
        ElseIf tchar = "R" Then
            bZeichen = True
        ElseIf tchar = "S" Then
            bZeichen = True
        ElseIf tchar = "T" Then
            bZeichen = True
        ElseIf tchar = "U" Then
            bZeichen = True
        ElseIf tchar = "V" Then
            bZeichen = True
        ElseIf tchar = "W" Then
            bZeichen = True
        ElseIf tchar = "X" Then
            bZeichen = True
        ElseIf tchar = "Y" Then
            bZeichen = True
        ElseIf tchar = "Z" Then
            bZeichen = True
        ElseIf tchar = ":" Then
            bZeichen = True
        ElseIf tchar = "\" Then
            bZeichen = True
        ElseIf tchar = "0" Then
            bZeichen = True
        ElseIf tchar = "1" Then
            bZeichen = True
        ElseIf tchar = "2" Then
            bZeichen = True
        ElseIf tchar = "3" Then
            bZeichen = True
        ElseIf tchar = "4" Then
            bZeichen = True
        ElseIf tchar = "5" Then
            bZeichen = True
        ElseIf tchar = "6" Then
            bZeichen = True
        ElseIf tchar = "7" Then
            bZeichen = True
        ElseIf tchar = "8" Then
            bZeichen = True
        ElseIf tchar = "9" Then
            bZeichen = True
        End If


        isZeichen = bZeichen
    End Function


End Class
