Imports Microsoft.VisualBasic
Imports System
Imports System.Drawing
Imports Microsoft.Win32
Imports System.Globalization

Imports galvolin.common.contracts.Exceptions

''' <summary>
''' Provides useful methods for retrieving values from system registry.
''' </summary>
''' <remarks>
''' We decided not to use System.Configuration.ConfigurationManager 
''' class as it was overkill for our needs, not to mention it's flaky tendencies to break when
''' dealing with user hives (%USER%/configuration path is not created and then an exception is
''' thrown when trying to write to the user hive).
'''
''' What we need is a simple class that provides the following:
'''   - Allows us to read or write an arbitrary value in HKCU.
'''   - Does not require administrative permissions to use (for reading or writing).
'''   - When writing values, any required subkeys in HKCU will be created automatically
'''     (if necessary).
'''   - Provides strongly typed, Image, Int32, String methods as well as a generic
'''     object-based method.
'''   - Basic exception handling with exceptions specifically typed to this class.
'''   - Default values supported. That is, we can specify a default value and that
'''     value will be returned IF our primary request yields a null value (if the registry does not
'''     exist for instance).
''' </remarks>
Public NotInheritable Class RARegistry

 ''' <summary>
 ''' Value reads and writes without a path use this key. The path-less delete overloads work one
 ''' level up in hkcuKeyNoGlobal, so the names they take are relative to that parent, not to Global.
 ''' </summary>
 Private Const hkcuKey As String = "SOFTWARE\SELVOLIO\SELVOLIO\Global"

 Private Const hkcuKeyNoGlobal As String = "SOFTWARE\SELVOLIO\SELVOLIO"

 Private Const ERROR_SUCCESS As Short = 0
 Private Const ERROR_FILE_NOT_FOUND As Short = 2
 Private Const ERROR_MORE_DATA As Short = 234

 ''' <summary>
 ''' All three instances use the same relative paths; only the root hive differs. The private
 ''' constructor makes these the only instances.
 ''' </summary>
 Public Shared ReadOnly LocalMachine As New RARegistry(Registry.LocalMachine)
 Public Shared ReadOnly CurrentUser As New RARegistry(Registry.CurrentUser)
 Public Shared ReadOnly ClassesRoot As New RARegistry(Registry.ClassesRoot)

 ''' <summary>
 ''' The Using blocks below dispose only the opened subkeys. This root handle stays open for the
 ''' lifetime of the instance.
 ''' </summary>
 Private rootKey As RegistryKey

 Private Sub New(ByVal rootKey As RegistryKey)
  Me.rootKey = rootKey
 End Sub

 ''' <summary>
 ''' Never hands back a missing key silently: it opens, creates or raises. Open failures raise the
 ''' str154 error and creation failures the str153 error.
 ''' </summary>
 Private Function CreateApplicationSettingsKey(ByVal writable As Boolean) As RegistryKey
  ' Try to open the SubKey without checking key ownership so we can avoid throwing exceptions when reading
  ' values from subkeys that we have no permissions for. We only check permissions when are attempting to
  ' modify values.
  Dim subKey As RegistryKey = Nothing
  Try
   ' With writable True, opening a key the caller may not modify throws. That failure is wrapped
   ' here instead of falling through to creation.
   subKey = Me.rootKey.OpenSubKey(hkcuKey, writable)
  Catch ex As Exception
   Throw New RARegistryException(My.Resources.Resources.str154, ex)
  End Try

  ' When writing values, we want to create the SubKey if it doesn't exist.
  If subKey Is Nothing Then
   Try
    ' This also runs for reads, so a first read creates the empty Global key. The read then
    ' returns the default or Nothing instead of an error. A key created here is writable even when
    ' writable was False.
    subKey = Me.rootKey.CreateSubKey(hkcuKey)
   Catch ex As Exception
    Throw New RARegistryException(My.Resources.Resources.str153, ex)
   End Try
  End If

  Return subKey
 End Function

 ''' <summary>
 ''' Same open-or-create rule as CreateApplicationSettingsKey, but on the parent key. It backs the
 ''' path-less DeleteKey and DeleteValue overloads.
 ''' </summary>
 Private Function CreateApplicationSettingsKeyForDeleteKey(ByVal writable As Boolean) As RegistryKey
  ' Try to open the SubKey without checking key ownership so we can avoid throwing exceptions when reading
  ' values from subkeys that we have no permissions for. We only check permissions when are attempting to
  ' modify values.
  Dim subKey As RegistryKey = Nothing
  Try
   subKey = Me.rootKey.OpenSubKey(hkcuKeyNoGlobal, writable)
  Catch ex As Exception
   Throw New RARegistryException(My.Resources.Resources.str154, ex)
  End Try

  ' When writing values, we want to create the SubKey if it doesn't exist.
  If subKey Is Nothing Then
   Try
    subKey = Me.rootKey.CreateSubKey(hkcuKeyNoGlobal)
   Catch ex As Exception
    Throw New RARegistryException(My.Resources.Resources.str153, ex)
   End Try
  End If

  Return subKey
 End Function

 ''' <summary>
 ''' Unlike the two methods above, open failures are swallowed and treated as a missing key. With
 ''' createIfNotExists False the result may be Nothing, and each caller raises its own error.
 ''' </summary>
 Private Function CreateSettingsKey(ByVal writable As Boolean, ByVal rootPath As String, ByVal createIfNotExists As Boolean) As RegistryKey
  Dim subKey As RegistryKey = Nothing

  Try
   subKey = Me.rootKey.OpenSubKey(rootPath, writable)
  Catch ex As Exception
   ' When createIfNotExists is True, a failed writable open, for example through missing rights,
   ' still falls through to CreateSubKey.
   subKey = Nothing
  End Try

  ' can't open the subkey and we need it created if not available
  If subKey Is Nothing AndAlso createIfNotExists Then
   Try
    subKey = Me.rootKey.CreateSubKey(rootPath)
   Catch ex As Exception
    Throw New RARegistryException(My.Resources.Resources.str153, ex)
   End Try
  End If

  Return subKey
 End Function

 ''' <summary>
 ''' Deletes a register key.
 ''' </summary>
 ''' <param name="key">Key name to delete.</param>
 ''' <remarks>All values within the key are deleted.</remarks>
 Public Sub DeleteKey(ByVal key As String)
  Try
   Using subKey As RegistryKey = Me.CreateApplicationSettingsKeyForDeleteKey(True)
    If subKey IsNot Nothing Then
     ' DeleteSubKey throws when the subkey is missing or still has subkeys of its own. Either case
     ' reaches HandleException.
     subKey.DeleteSubKey(key)
    Else
     Throw New RARegistryException(My.Resources.Resources.str155 & Environment.NewLine & "Key: " & key)
    End If
   End Using
  Catch ex As Exception
   ' HandleException always throws, so this method never ends quietly after a failure.
   Me.HandleException(ex)
  End Try
 End Sub

 ''' <summary>
 ''' Deletes a register key.
 ''' </summary>
 ''' <param name="keys">Keys name to delete.</param>
 ''' <remarks>All values within the key are deleted.</remarks>
 Public Sub DeleteKey(ByVal keys As String())
  Try
   Using subKey As RegistryKey = Me.CreateApplicationSettingsKeyForDeleteKey(True)
    If subKey IsNot Nothing Then
     ' Deletion stops at the first failing name. Keys deleted before it stay deleted.
     For Each key As String In keys
      subKey.DeleteSubKey(key)
     Next
    Else
     Throw New RARegistryException(My.Resources.Resources.str155)
    End If
   End Using
  Catch ex As Exception
   Me.HandleException(ex)
  End Try
 End Sub

 ''' <summary>
 ''' Attempts to delete a register key.
 ''' </summary>
 ''' <param name="key">Key to delete.</param>
 ''' <returns>True to indicate the key was deleted.</returns>
 ''' <remarks>All values within the key are deleted.</remarks>
 Public Function TryDeleteKey(ByVal key As String) As Boolean
  ' Any failure, including a missing key, gives False and the exception is dropped.
  Try
   Me.DeleteKey(key)
   Return True
  Catch ex As Exception
   Return False
  End Try
 End Function

 ''' <summary>
 ''' Attempts to delete a register key.
 ''' </summary>
 ''' <param name="path">Defines the path of the key.</param>
 ''' <param name="key">Key name to delete.</param>
 ''' <returns>True to indicate the value was deleted.</returns>
 ''' <remarks>All values within the key are deleted.</remarks>
 Public Function TryDeleteKey(ByVal path As String, ByVal key As String) As Boolean
  Try
   Me.DeleteKey(path, key)
   Return True
  Catch ex As Exception
   Return False
  End Try
 End Function

 ''' <summary>
 ''' Deletes a register key.
 ''' </summary>
 ''' <param name="path">Defines the path of the keys.</param>
 ''' <param name="key">Key name to delete.</param>
 ''' <remarks>All values within the key are deleted.</remarks>
 Public Sub DeleteKey(ByVal path As String, ByVal key As String)
  Try
   ' The path is not created here; a missing path raises the str155 error.
   Using subKey As RegistryKey = Me.CreateSettingsKey(True, path, False)
    If subKey IsNot Nothing Then
     subKey.DeleteSubKey(key)
    Else
     Throw New RARegistryException(My.Resources.Resources.str155 & Environment.NewLine & "Key: " & path & "\" & key)
    End If
   End Using
  Catch ex As Exception
   Me.HandleException(ex)
  End Try
 End Sub

 ''' <summary>
 ''' Deletes a register key.
 ''' </summary>
 ''' <param name="path">Defines the path of the keys.</param>
 ''' <param name="keys">Keys name to delete.</param>
 ''' <remarks>All values within the key are deleted.</remarks>
 Public Sub DeleteKey(ByVal path As String, ByVal keys As String())
  Try
   Using subKey As RegistryKey = Me.CreateSettingsKey(True, path, False)
    If subKey IsNot Nothing Then
     For Each key As String In keys
      subKey.DeleteSubKey(key)
     Next
    Else
     Throw New RARegistryException(My.Resources.Resources.str155)
    End If
   End Using
  Catch ex As Exception
   Me.HandleException(ex)
  End Try
 End Sub

 ''' <summary>
 ''' Deletes a register value.
 ''' </summary>
 ''' <param name="key">Value name to delete.</param>
 Public Sub DeleteValue(ByVal key As String)
  Try
   Using subKey As RegistryKey = Me.CreateApplicationSettingsKeyForDeleteKey(True)
    If subKey IsNot Nothing Then
     ' Passing False means a missing value is not an error, so TryDeleteValue returns True even
     ' when nothing was deleted.
     subKey.DeleteValue(key, False)
    Else
     Throw New RARegistryException(My.Resources.Resources.str156 & Environment.NewLine & "Value: " & key)
    End If
   End Using
  Catch ex As Exception
   Me.HandleException(ex)
  End Try
 End Sub

 ''' <summary>
 ''' Deletes a register value.
 ''' </summary>
 ''' <param name="keys">Value names to delete.</param>
 Public Sub DeleteValue(ByVal keys As String())
  Try
   Using subKey As RegistryKey = Me.CreateApplicationSettingsKeyForDeleteKey(True)
    If subKey IsNot Nothing Then
     For Each key As String In keys
      subKey.DeleteValue(key, False)
     Next
    Else
     Throw New RARegistryException(My.Resources.Resources.str156)
    End If
   End Using
  Catch ex As Exception
   Me.HandleException(ex)
  End Try
 End Sub

 ''' <summary>
 ''' Attempts to delete a register value.
 ''' </summary>
 ''' <param name="key">Value name to delete.</param>
 ''' <returns>True to indicate the value was deleted.</returns>
 ''' <remarks>
 ''' If the key specified is <c>String.Empty</c> then the default value of the 
 ''' given key is deleted.
 ''' </remarks>
 Public Function TryDeleteValue(ByVal key As String) As Boolean
  Try
   Me.DeleteValue(key)
   Return True
  Catch ex As Exception
   Return False
  End Try
 End Function

 ''' <summary>
 ''' Deletes a register value.
 ''' </summary>
 ''' <param name="path">Defines the path of the value.</param>
 ''' <param name="key">Value name to delete.</param>
 Public Sub DeleteValue(ByVal path As String, ByVal key As String)
  Try
   ' Unlike DeleteKey with a path, a missing path is created here. Deleting from it therefore
   ' leaves an empty key behind and succeeds.
   Using subKey As RegistryKey = Me.CreateSettingsKey(True, path, True)
    If subKey IsNot Nothing Then
     subKey.DeleteValue(key, False)
    Else
     Throw New RARegistryException(My.Resources.Resources.str156 & Environment.NewLine & "Value: " & path & "\" & key)
    End If
   End Using
  Catch ex As Exception
   Me.HandleException(ex)
  End Try
 End Sub

 ''' <summary>
 ''' Deletes a register value.
 ''' </summary>
 ''' <param name="path">Defines the path of the value.</param>
 ''' <param name="keys">Value names to delete.</param>
 Public Sub DeleteValue(ByVal path As String, ByVal keys As String())
  Try
   Using subKey As RegistryKey = Me.CreateSettingsKey(True, path, True)
    If subKey IsNot Nothing Then
     For Each key As String In keys
      subKey.DeleteValue(key, False)
     Next
    Else
     Throw New RARegistryException(My.Resources.Resources.str156 & Environment.NewLine & "Path: " & path)
    End If
   End Using
  Catch ex As Exception
   Me.HandleException(ex)
  End Try
 End Sub

 ''' <summary>
 ''' Attempts to delete a register value.
 ''' </summary>
 ''' <param name="path">Defines the path of the value.</param>
 ''' <param name="key">Value name to delete.</param>
 ''' <returns>True to indicate the value was deleted.</returns>
 ''' <remarks>
 ''' If the key specified is <c>String.Empty</c> then the default value of the 
 ''' given key is deleted.
 ''' </remarks>
 Public Function TryDeleteValue(ByVal path As String, ByVal key As String) As Boolean
  Try
   Me.DeleteValue(path, key)
   Return True
  Catch ex As Exception
   Return False
  End Try
 End Function

 ''' <summary>
 ''' Attempts to retrieve the specified value.
 ''' </summary>
 ''' <typeparam name="T">Specifies the type of value to retrieve.</typeparam>
 ''' <param name="key">Specifies the value name to retrieve.</param>
 ''' <returns>Returns the value identified by the given key.</returns>
 Public Overloads Function GetValue(Of T)(ByVal key As String) As T
  Try
   Using subKey As RegistryKey = Me.CreateApplicationSettingsKey(False)
    If subKey IsNot Nothing Then
     ' A missing value reaches the conversion as Nothing. A stored value that can't be converted
     ' to T is reported through HandleException.
     Return CType(subKey.GetValue(key), T)
    Else
     Throw New RARegistryException(My.Resources.Resources.str154 & Environment.NewLine & "Key: " & key)
    End If
   End Using
  Catch ex As Exception
   ' HandleException always throws, so the end of this function is never reached without a return
   ' value.
   Me.HandleException(ex)
  End Try
 End Function

 ''' <summary>
 ''' On False, value keeps whatever the caller passed in. The settings key is opened here and again
 ''' inside GetValue.
 ''' </summary>
 Public Overloads Function TryGetValue(Of T)(ByVal key As String, ByRef value As T) As Boolean
  Try
   Using subKey As RegistryKey = Me.CreateApplicationSettingsKey(False)
    If subKey IsNot Nothing Then
     value = Me.GetValue(Of T)(key)
     Return True
    Else
     Return False
    End If
   End Using
  Catch
   Return False
  End Try
 End Function

 ''' <summary>
 ''' Attempts to retrieve the specified value.
 ''' </summary>
 ''' <typeparam name="T">Specifies the type of value to retrieve.</typeparam>
 ''' <param name="key">Specifies the value name to retrieve.</param>
 ''' <param name="defaultValue">
 ''' Specifies the default type of value when there is no registry key or when that key
 ''' doesn't contain a value.
 ''' </param>
 ''' <returns>Returns the value identified by the given key.</returns>
 Public Overloads Function GetValue(Of T)(ByVal key As String, ByVal defaultValue As T) As T
  Try
   Using subKey As RegistryKey = Me.CreateApplicationSettingsKey(False)
    If subKey IsNot Nothing Then
     ' The default covers only a missing value name; the key itself is always opened or created
     ' above.
     Return CType(subKey.GetValue(key, defaultValue), T)
    Else
     Throw New RARegistryException(My.Resources.Resources.str154 & Environment.NewLine & "Key: " & key)
    End If
   End Using
  Catch ex As Exception
   Me.HandleException(ex)
  End Try
 End Function

 Public Overloads Function TryGetValue(Of T)(ByVal key As String, ByVal defaultValue As T, ByRef value As T) As Boolean
  Try
   Using subKey As RegistryKey = Me.CreateApplicationSettingsKey(False)
    If subKey IsNot Nothing Then
     ' The default is passed through as Object and converted back to T the same way as a stored
     ' value.
     Dim regValue As Object = subKey.GetValue(key, defaultValue)
     value = CType(regValue, T)
     Return True
    Else
     Return False
    End If
   End Using
  Catch ex As Exception
   Return False
  End Try
 End Function

 ''' <summary>
 ''' Attempts to retrieve the specified value.
 ''' </summary>
 ''' <typeparam name="T">Specifies the type of value to retrieve.</typeparam>
 ''' <param name="path">Specifies the path of the key.</param>
 ''' <param name="key">Specifies the value name to retrieve.</param>
 ''' <returns>Returns the value identified by the given key.</returns>
 Public Overloads Function GetValue(Of T)(ByVal path As String, ByVal key As String) As T
  Try
   ' The path overloads never create the path. A missing path raises an error here and makes
   ' TryGetValue return False.
   Using subKey As RegistryKey = Me.CreateSettingsKey(False, path, False)
    If subKey IsNot Nothing Then
     Return CType(subKey.GetValue(key), T)
    Else
     Throw New RARegistryException(My.Resources.Resources.str154 & Environment.NewLine & "Key: " & path & "\" & key)
    End If
   End Using
  Catch ex As Exception
   Me.HandleException(ex)
  End Try
 End Function

 Public Overloads Function TryGetValue(Of T)(ByVal path As String, ByVal key As String, ByRef value As T) As Boolean
  Try
   Using subKey As RegistryKey = Me.CreateSettingsKey(False, path, False)
    If subKey IsNot Nothing Then
     Dim regValue As Object = subKey.GetValue(key)
     value = CType(regValue, T)
     Return True
    Else
     Return False
    End If
   End Using
  Catch ex As Exception
   Return False
  End Try
 End Function

 ''' <summary>
 ''' Attempts to retrieve the specified value.
 ''' </summary>
 ''' <typeparam name="T">Specifies the type of value to retrieve.</typeparam>
 ''' <param name="path">Specifies the path of the key.</param>
 ''' <param name="key">Specifies the value name to retrieve.</param>
 ''' <param name="defaultValue">
 ''' Specifies the default type of value when there is no registry key or when that key
 ''' doesn't contain a value.
 ''' </param>
 ''' <returns>Returns the value identified by the given key.</returns>
 Public Overloads Function GetValue(Of T)(ByVal path As String, ByVal key As String, ByVal defaultValue As T) As T
  Try
   ' A missing path raises an error even though defaultValue is given. The default only replaces a
   ' missing value name.
   Using subKey As RegistryKey = Me.CreateSettingsKey(False, path, False)
    If subKey IsNot Nothing Then
     Return CType(subKey.GetValue(key, defaultValue), T)
    Else
     Throw New RARegistryException(My.Resources.Resources.str154 & Environment.NewLine & "Key: " & path & "\" & key)
    End If
   End Using
  Catch ex As Exception
   Me.HandleException(ex)
  End Try
 End Function

 ''' <summary>
 ''' Gets the specified value.
 ''' </summary>
 ''' <param name="key">Specifies the value name to get.</param>
 ''' <returns>Returns the value identified by the given key.</returns>
 Public Function GetObject(ByVal key As String) As Object
  Try
   Using subKey As RegistryKey = Me.CreateApplicationSettingsKey(False)
    If subKey IsNot Nothing Then
     ' Returns the raw registry object: String, Int32, Int64, String() or Byte(), depending on how
     ' the value was stored.
     Return subKey.GetValue(key)
    Else
     Throw New RARegistryException(My.Resources.Resources.str154 & Environment.NewLine & "Key: " & key)
    End If
   End Using
  Catch ex As Exception
   Me.HandleException(ex)
   Return Nothing
  End Try
 End Function

 ''' <summary>
 ''' Gets the specified value.
 ''' </summary>
 ''' <param name="key">Specifies the value name to get.</param>
 ''' <param name="defaultValue">
 ''' Specifies the default type of value when there is no registry key or when that key
 ''' doesn't contain a value.
 ''' </param>
 ''' <returns>Returns the value identified by the given key.</returns>
 Public Function GetObject(ByVal key As String, ByVal defaultValue As Object) As Object
  Try
   Using subKey As RegistryKey = Me.CreateApplicationSettingsKey(False)
    If subKey IsNot Nothing Then
     Return subKey.GetValue(key, defaultValue)
    Else
     Throw New RARegistryException(My.Resources.Resources.str154 & Environment.NewLine & "Key: " & key)
    End If
   End Using
  Catch ex As Exception
   Me.HandleException(ex)
   Return Nothing
  End Try
 End Function

 ''' <summary>
 ''' Gets the specified value.
 ''' </summary>
 ''' <param name="path">Specifies the path of the key.</param>
 ''' <param name="key">Specifies the value name to get.</param>
 ''' <param name="defaultValue">
 ''' Specifies the default type of value when there is no registry key or when that key
 ''' doesn't contain a value.
 ''' </param>
 ''' <returns>Returns the value identified by the given key.</returns>
 Public Function GetObject(ByVal path As String, ByVal key As String, ByVal defaultValue As Object) As Object
  Try
   Using subKey As RegistryKey = Me.CreateSettingsKey(False, path, False)
    If subKey IsNot Nothing Then
     Return subKey.GetValue(key, defaultValue)
    Else
     Throw New RARegistryException(My.Resources.Resources.str154 & Environment.NewLine & "Key: " & path & "\" & key)
    End If
   End Using
  Catch ex As Exception
   Me.HandleException(ex)
   Return Nothing
  End Try
 End Function

 ''' <summary>
 ''' Sets the specified value.
 ''' </summary>
 ''' <param name="key">Specifies the value name to set.</param>
 ''' <param name="value">Specifies the value to store.</param>
 ''' <remarks>Values dated String.Empty sets the default value of the given key.</remarks>
 Public Sub SetObject(ByVal key As String, ByVal value As Object)
  Try
   Using subKey As RegistryKey = Me.CreateApplicationSettingsKey(True)
    If subKey IsNot Nothing Then
     ' SetValue picks the registry kind from the runtime type: Int32 as DWORD, String() as
     ' multi-string, Byte() as binary, anything else as its ToString text. A Nothing value throws
     ' and is wrapped.
     subKey.SetValue(key, value)
    Else
     Throw New RARegistryException(My.Resources.Resources.str153 & Environment.NewLine & "Key: " & key)
    End If
   End Using
  Catch ex As Exception
   Me.HandleException(ex)
  End Try
 End Sub

 ''' <summary>
 ''' Sets the specified value.
 ''' </summary>
 ''' <param name="path">Specifies the path of the key.</param>
 ''' <param name="key">Specifies the value name to set.</param>
 ''' <param name="value">Specifies the value to store.</param>
 ''' <remarks>Values dated String.Empty sets the default value of the given key.</remarks>
 Public Sub SetObject(ByVal path As String, ByVal key As String, ByVal value As Object)
  Try
   Using subKey As RegistryKey = Me.CreateSettingsKey(True, path, True)
    If subKey IsNot Nothing Then
     ' The whole path is created if missing before the value is written.
     subKey.SetValue(key, value)
    Else
     Throw New RARegistryException(My.Resources.Resources.str153 & Environment.NewLine & "Key: " & path & "\" & key)
    End If
   End Using
  Catch ex As Exception
   Me.HandleException(ex)
  End Try
 End Sub

 ''' <summary>
 ''' Attempts to retrieve the specified value.
 ''' </summary>
 ''' <param name="key">Specifies the value name to get.</param>
 Public Function GetString(ByVal key As String) As String
  ' DirectCast fails for a value stored as anything but a string, such as an Int32 written through
  ' SetObject. That InvalidCastException is not wrapped.
  Return DirectCast(Me.GetObject(key), String)
 End Function

 ''' <summary>
 ''' Attempts to retrieve the specified value.
 ''' </summary>
 ''' <param name="key">Specifies the value name to get.</param>
 ''' <param name="defaultValue">
 ''' Specifies the default value of the key if it cannot be retrieved.
 ''' </param>
 ''' <returns>Returns the value identified by the given key.</returns>
 Public Function GetString(ByVal key As String, ByVal defaultValue As String) As String
  ' The default applies only when the value name is absent; an existing empty string is returned
  ' as is.
  Return DirectCast(Me.GetObject(key, defaultValue), String)
 End Function

 ''' <summary>
 ''' Attempts to retrieve the specified value.
 ''' </summary>
 ''' <param name="path">Specifies the path of the value.</param>
 ''' <param name="key">Specifies the value name to get.</param>
 ''' <param name="defaultValue">
 ''' Specifies the default value of the key if it cannot be retrieved.
 ''' </param>
 ''' <returns>Returns the value identified by the given key.</returns>
 Public Function GetString(ByVal path As String, ByVal key As String, ByVal defaultValue As String) As String
  Return DirectCast(Me.GetObject(path, key, defaultValue), String)
 End Function

 ''' <summary>
 ''' Sets the specified value.
 ''' </summary>
 ''' <param name="key">Specifies the value name to set.</param>
 ''' <param name="value">Specifies the value to store.</param>
 ''' <remarks>Values dated String.Empty sets the default value of the given key.</remarks>
 Public Sub SetString(ByVal key As String, ByVal value As String)
  Me.SetObject(key, value)
 End Sub

 ''' <summary>
 ''' Sets the specified value.
 ''' </summary>
 ''' <param name="nvc">Specifies the value name/value pairs to set.</param>
 ''' <remarks>Values dated String.Empty sets the default value of the given key.</remarks>
 Public Sub SetStrings(ByVal nvc As Specialized.NameValueCollection)
  For Each k As String In nvc.Keys
   Dim v As String = nvc.Item(k)
   Me.SetString("Test\" & k, v)
  Next
 End Sub

 ''' <summary>
 ''' Attempts to retrieve the specified value.
 ''' </summary>
 ''' <param name="key">Specifies the value name to get.</param>
 ''' <returns>Returns the value identified by the given key.</returns>
 Public Function GetBoolean(ByVal key As String) As Boolean
  ' Boolean.Parse accepts "True" or "False" in any case, matching what SetBoolean stores. A
  ' missing value reaches Parse as Nothing and throws an ArgumentNullException that is not
  ' wrapped.
  Return Boolean.Parse(Me.GetString(key))
 End Function

 ''' <summary>
 ''' Attempts to retrieve the specified value.
 ''' </summary>
 ''' <param name="key">Specifies the value name to get.</param>
 ''' <param name="defaultValue">
 ''' Specifies the default value of the key if it cannot be retrieved.
 ''' </param>
 ''' <returns>Returns the value identified by the given key.</returns>
 Public Function GetBoolean(ByVal key As String, ByVal defaultValue As Boolean) As Boolean
  Return Boolean.Parse(Me.GetString(key, defaultValue.ToString))
 End Function

 ''' <summary>
 ''' Sets the specified value.
 ''' </summary>
 ''' <param name="key">Specifies the value name to set.</param>
 ''' <param name="value">Specifies the value to store. Values dated String.Empty sets the default value of the given key.</param>
 Public Sub SetBoolean(ByVal key As String, ByVal value As Boolean)
  Me.SetString(key, value.ToString)
 End Sub

 ''' <summary>
 ''' Attempts to retrieve the specified value.
 ''' </summary>
 ''' <param name="key">Specifies the value name to get.</param>
 ''' <returns>Returns the value identified by the given key.</returns>
 Public Function GetInt32(ByVal key As String) As Int32
  ' Parsing uses the current culture, the same one SetInt32 writes with, so 42 is stored as "42".
  ' A missing value throws unwrapped from Parse.
  Return Int32.Parse(Me.GetString(key), CultureInfo.CurrentCulture)
 End Function

 ''' <summary>
 ''' Attempts to retrieve the specified value.
 ''' </summary>
 ''' <param name="key">Specifies the value name to get.</param>
 ''' <param name="defaultValue">
 ''' Specifies the default value of the key if it cannot be retrieved.
 ''' </param>
 ''' <returns>Returns the value identified by the given key.</returns>
 Public Function GetInt32(ByVal key As String, ByVal defaultValue As Int32) As Int32
  Return Int32.Parse(Me.GetString(key, defaultValue.ToString(CultureInfo.CurrentCulture)), CultureInfo.CurrentCulture)
 End Function

 ''' <summary>
 ''' Attempts to retrieve the specified value.
 ''' </summary>
 ''' <param name="key">Specifies the value name to get.</param>
 ''' <param name="defaultValue">
 ''' Specifies the default value of the key if it cannot be retrieved.
 ''' </param>
 ''' <returns>Returns the value identified by the given key.</returns>
 Public Function GetSingle(ByVal key As String, ByVal defaultValue As Single) As Single
  ' Text written under one culture is parsed under the current one. 1.5 saved as "1,5" under a
  ' comma-decimal culture reads back as 15 under a dot-decimal culture, because the comma is then
  ' taken as a group separator.
  Return Single.Parse(Me.GetString(key, defaultValue.ToString(CultureInfo.CurrentCulture)), CultureInfo.CurrentCulture)
 End Function

 ''' <summary>
 ''' Attempts to retrieve the specified value.
 ''' </summary>
 ''' <param name="key">Specifies the value name to get.</param>
 ''' <returns>Returns the value identified by the given key.</returns>
 Public Function GetSingle(ByVal key As String) As Single
  Return Single.Parse(Me.GetString(key), CultureInfo.CurrentCulture)
 End Function

 ''' <summary>
 ''' Sets the specified value.
 ''' </summary>
 ''' <param name="key">Specifies the value name to set.</param>
 ''' <param name="value">Specifies the value to store.</param>
 ''' <remarks>Values dated String.Empty sets the default value of the given key.</remarks>
 Public Sub SetInt32(ByVal key As String, ByVal value As Int32)
  ' Numbers are stored as text, not as DWORD, so GetObject returns a String for them.
  Me.SetString(key, value.ToString(CultureInfo.CurrentCulture))
 End Sub

 ''' <summary>
 ''' Sets the specified value.
 ''' </summary>
 ''' <param name="key">Specifies the value name to set.</param>
 ''' <param name="value">Specifies the value to store.</param>
 ''' <remarks>Values dated String.Empty sets the default value of the given key.</remarks>
 Public Sub SetSingle(ByVal key As String, ByVal value As Single)
  Me.SetString(key, value.ToString(CultureInfo.CurrentCulture))
 End Sub

 ''' <summary>
 ''' Gets the specified value.
 ''' </summary>
 ''' <param name="key">Specifies the value name to get.</param>
 ''' <returns>Returns the value identified by the given key.</returns>
 Public Function GetImage(ByVal key As String) As Image
  Try
   Dim temp As Byte()
   ' A missing value or text that is not Base64 fails here. Like an unreadable picture, it is
   ' reported as the str154 error.
   temp = Convert.FromBase64String(Me.GetString(key))
   Using ms As New IO.MemoryStream(temp)
    Return Image.FromStream(ms)
   End Using
  Catch ex As Exception
   Throw New RARegistryException(My.Resources.Resources.str154 & Environment.NewLine & "Key: " & key, ex)
  End Try
 End Function

 ''' <summary>
 ''' Sets the specified value.
 ''' </summary>
 ''' <param name="key">Specifies the value name to set.</param>
 ''' <param name="value">Specifies the value to store.</param>
 ''' <remarks>Values dated String.Empty sets the default value of the given key.</remarks>
 Public Sub SetImage(ByVal key As String, ByVal value As Image)
  Try
   Using ms As New IO.MemoryStream
    ' Every picture is stored as PNG, whatever its source format. Base64 then adds a third, so
    ' 3,000 bytes become 4,000 characters.
    value.Save(ms, Imaging.ImageFormat.Png)
    Dim strIn As String = Convert.ToBase64String(ms.GetBuffer)
    Me.SetString(key, strIn)
   End Using
  Catch ex As Exception
   ' A Nothing image fails at Save and is reported as the str153 error, like any other write
   ' failure.
   Throw New RARegistryException(My.Resources.Resources.str153 & Environment.NewLine & "Key: " & key, ex)
  End Try
 End Sub

#Region "Deprecated methods"
 ''' <summary>
 ''' Attempts to retrieve the specified value.
 ''' </summary>
 ''' <param name="key">Specifies the value name to get.</param>
 ''' <obsolete>
 ''' Use "GetString" method instead.
 ''' </obsolete>
 Public Function [Get](ByVal key As String) As String
  Return Me.GetString(key)
 End Function

 ''' <summary>
 ''' Sets the specified value.
 ''' </summary>
 ''' <param name="key">Specifies the value name to set.</param>
 ''' <param name="value">Specifies the value to store.</param>
 ''' <remarks>Values dated String.Empty sets the default value of the given key.</remarks>
 ''' <obsolete>
 ''' Use "SetString" method instead.
 ''' </obsolete>
 Public Sub [Set](ByVal key As String, ByVal value As String)
  Me.SetString(key, value)
 End Sub
#End Region

 ''' <summary>
 ''' Only RARegistryException is caught. That covers every failure, since SetObject routes all
 ''' exceptions through HandleException.
 ''' </summary>
 Public Function TrySetValue(ByVal key As String, ByVal value As Object) As Boolean
  Try
   Me.SetObject(key, value)
   Return True

  Catch ex As RARegistryException
   Return False
  End Try
 End Function

 Public Function TrySetValue(ByVal path As String, ByVal key As String, ByVal value As Object) As Boolean
  Try
   Me.SetObject(path, key, value)
   Return True

  Catch ex As RARegistryException
   Return False
  End Try
 End Function

 ''' <summary>
 ''' Public and always throws. The methods above rely on that in place of a Return in their Catch
 ''' blocks.
 ''' </summary>
 Public Sub HandleException(ByVal ex As Exception)
  ' unconditionally rethrow any RegistryException instances.
  If TypeOf ex Is RARegistryException Then
   Throw ex
  Else
   ' Wrap every other exception with an RARegistryException instance.
   Throw New RARegistryException("RARegistry-Fehler", ex)
  End If
 End Sub

End Class
