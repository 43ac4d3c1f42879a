' Shared helpers for rights and user data, covering three areas. They convert strings between the
' default code page and code page 850, optionally encrypt and decrypt rights strings, and resolve
' and check the Dat and pool directories. Each DecryptString and EncryptString overload passes the
' value through unchanged unless encryption is on, the value is non-empty, rights encryption
' applies, a password or transform is given, and the value is not the sentinel "Linke". Every such
' call is traced in and out through the runtime. The path helpers compare requested directories
' with the workstation settings in RARuntime and switch the runtime to a new pool; VerifyPath
' guards both TryGet functions and throws rather than returning False.
#Region "Imports"

Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports galvolin.common.contracts

#End Region


''' <summary>
''' Diese Datei dient zum Auslagern von Prozeduren, die in RARoutinen.vb keinen Platz (bzgl. Lesbarkeit und Übsichtlichkeit) haben.
''' </summary>
''' <remarks>
''' </remarks>
Friend Module Utils

    ''' <summary>
    ''' Module-level reader; GetRechteIniReader declares a local of the same name and does not
    ''' assign this field.
    ''' </summary>
    Friend RechteIni As IniReader

    Friend ReadOnly Property IsRAEncrypted() As Boolean
        Get
            ' Mirrors a global flag that callers can pass as the isRAEncrypted argument of the
            ' encrypt and decrypt overloads.
            Return gbUseRACrypto
        End Get
    End Property


    Friend Function ConvertToAnsi(ByVal Value As String) As String
        If Not Value Is Nothing Then
            ' Takes the default-code-page bytes of the string and reinterprets them as code page
            ' 850; ConvertTo850 does the reverse. Nothing yields an empty string.
            Return Encoding.GetEncoding(850).GetString(Encoding.Default.GetBytes(Value))
        Else
            Return ""
        End If
    End Function


    Friend Function ConvertTo850(ByVal Value As String) As String
        If Not Value Is Nothing Then
            Return Encoding.Default.GetString(Encoding.GetEncoding(850).GetBytes(Value))
        Else
            Return ""
        End If
    End Function


    Friend Sub CreateRADirectories(ByVal ordner As String)
        ' Subfolders are created only under an existing folder; a missing base folder stays
        ' missing.
        If Directory.Exists(ordner) Then
            If Not Directory.Exists(Path.Combine(ordner, "Benutzer")) Then Directory.CreateDirectory(Path.Combine(ordner, "Benutzer"))
            If Not Directory.Exists(Path.Combine(ordner, "Standard")) Then Directory.CreateDirectory(Path.Combine(ordner, "Standard"))
        End If
    End Sub


    ''' <summary>
    ''' The caller supplies both flags and the password, so nothing is read from the INI files here.
    ''' </summary>
    Friend Function DecryptString(ByVal sValue As String, ByVal isRAEncrypted As Boolean, ByVal userRightsEncrypted As Boolean, ByVal userPassword As String) As String
        RARuntime.Instance.Trace(XPtraceSysDebug.SpecialRoutineMethodsIn, "DecryptString")

        If isRAEncrypted Then
            If Not String.IsNullOrEmpty(sValue) Then
                If userRightsEncrypted Then
                    Dim crypt As RAclsCrypto = New RAclsCrypto()
                    Dim sPasswort As String = userPassword
                    Dim sDefault As String = "Linke"
                    ' An empty or missing password leaves the value as given.
                    If Not Len(sPasswort) <= 0 Then
                        ' The sentinel "Linke" is compared case-insensitively and is never
                        ' decrypted.
                        If Not LCase(sValue) = LCase(sDefault) Then
                            If Not crypt Is Nothing Then
                                sValue = crypt.DecryptString(sValue, sPasswort, False)
                                ' A Nothing result from the crypto class becomes an empty string,
                                ' so callers get a non-null value once decryption ran.
                                If sValue Is Nothing Then sValue = ""
                            End If
                        End If
                    End If
                End If
            End If
        End If

        RARuntime.Instance.Trace(XPtraceSysDebug.SpecialRoutineMethodsOut, "DecryptString")
        Return sValue
    End Function


    Friend Function DecryptString(ByVal sValue As String, ByVal isRAEncrypted As Boolean) As String
        RARuntime.Instance.Trace(XPtraceSysDebug.SpecialRoutineMethodsIn, "DecryptString")

        If isRAEncrypted Then
            If Not String.IsNullOrEmpty(sValue) Then
                ' Takes the current user's number, looks up "RechteChiffriert" for it in 32PA.INI,
                ' and reads the stored password from BENUTZER.INI, decoding it with RADecodier
                ' before use.
                Dim sBenutzerNummer As String = RARuntime.Instance.RABenutzer.lNummer
                If RARuntime.Instance.RAGetProfileBoolean(sBenutzerNummer, "RechteChiffriert", False, "32PA.INI") Then
                    Dim crypt As RAclsCrypto = New RAclsCrypto()
                    Dim sPasswort As String = RARuntime.Instance.RADecodier(RARuntime.Instance.RAGetProfile(sBenutzerNummer, "Passwort", vbNullString, "BENUTZER.INI"))
                    Dim sDefault As String = "Linke"
                    If Not Len(sPasswort) <= 0 Then
                        If Not LCase(sValue) = LCase(sDefault) Then
                            If Not crypt Is Nothing Then
                                sValue = crypt.DecryptString(sValue, sPasswort, False)
                                If sValue Is Nothing Then sValue = ""
                            End If
                        End If
                    End If
                End If
            End If
        End If

        RARuntime.Instance.Trace(XPtraceSysDebug.SpecialRoutineMethodsOut, "DecryptString")
        Return sValue
    End Function



    ''' <summary>
    ''' In this transform-based variant, unlike the password overloads, a failed decryption is
    ''' traced as an error and yields an empty string instead of propagating.
    ''' </summary>
    Friend Function DecryptString(ByVal sValue As String, ByVal isRAEncrypted As Boolean, ByVal userRightsEncrypted As Boolean, ByVal decryptor As ICryptoTransform) As String
        RARuntime.Instance.Trace(XPtraceSysDebug.SpecialRoutineMethodsIn, "DecryptString")

        If isRAEncrypted Then
            If userRightsEncrypted Then
                If Not String.IsNullOrEmpty(sValue) Then
                    Dim crypt As New RAclsCrypto()
                    If IsNoLinke(sValue) Then
                        If crypt IsNot Nothing Then
                            Try
                                sValue = crypt.DecryptString(sValue, decryptor, False)
                            Catch ex As Exception
                                RARuntime.Instance.Trace(XPtraceSysDebug.Error, "DecryptString", ex.Message, "RESET")
                                sValue = String.Empty
                            End Try
                            If sValue Is Nothing Then sValue = String.Empty
                        End If
                    End If
                End If
            End If
        End If

        RARuntime.Instance.Trace(XPtraceSysDebug.SpecialRoutineMethodsOut, "DecryptString")
        Return sValue
    End Function


    ''' <summary>
    ''' Encryption counterpart of the password-based DecryptString; the rights flag is read for the
    ''' given user number rather than for the current user.
    ''' </summary>
    Friend Function EncryptString(ByVal sValue As String, ByVal isRAEncrypted As Boolean, ByVal sBenutzerNummer As String, ByVal sPasswort As String) As String
        RARuntime.Instance.Trace(XPtraceSysDebug.SpecialRoutineMethodsIn, "EncryptString")

        If isRAEncrypted Then
            If Not String.IsNullOrEmpty(sValue) Then
                If RARuntime.Instance.RAGetProfileBoolean(sBenutzerNummer, "RechteChiffriert", False, "32PA.INI") Then
                    Dim crypt As RAclsCrypto = New RAclsCrypto()
                    Dim sDefault As String = "Linke"
                    If Not String.IsNullOrEmpty(sPasswort) Then
                        ' OrdinalIgnoreCase gives the same sentinel check as LCase in
                        ' DecryptString, so "LINKE" or "linke" is also left as plain text.
                        If Not sValue.Equals(sDefault, StringComparison.OrdinalIgnoreCase) Then
                            If Not crypt Is Nothing Then
                                sValue = crypt.EncryptString(sValue, sPasswort, False)
                                If sValue Is Nothing Then sValue = ""
                            End If
                        End If
                    End If
                End If
            End If
        End If

        RARuntime.Instance.Trace(XPtraceSysDebug.SpecialRoutineMethodsOut, "EncryptString")
        Return sValue
    End Function


    ''' <summary>
    ''' Same guards as the password variant, with the sentinel check delegated to IsNoLinke;
    ''' exceptions from the transform are not caught here.
    ''' </summary>
    Friend Function EncryptString(ByVal sValue As String, ByVal isRAEncrypted As Boolean, ByVal sBenutzerNummer As String, ByVal encryptor As ICryptoTransform) As String
        RARuntime.Instance.Trace(XPtraceSysDebug.SpecialRoutineMethodsIn, "EncryptString")

        If isRAEncrypted Then
            If Not String.IsNullOrEmpty(sValue) Then
                If RARuntime.Instance.RAGetProfileBoolean(sBenutzerNummer, "RechteChiffriert", False, "32PA.INI") Then
                    Dim crypt As New RAclsCrypto()
                    If IsNoLinke(sValue) Then
                        If crypt IsNot Nothing Then
                            sValue = crypt.EncryptString(sValue, encryptor, False)
                            If sValue Is Nothing Then sValue = ""
                        End If
                    End If
                End If
            End If
        End If

        RARuntime.Instance.Trace(XPtraceSysDebug.SpecialRoutineMethodsOut, "EncryptString")
        Return sValue
    End Function


    ''' <summary>
    ''' True for anything but the sentinel in any casing; sValue must not be Nothing, which the
    ''' callers ensure with IsNullOrEmpty first.
    ''' </summary>
    Private Function IsNoLinke(ByVal sValue As String) As Boolean
        Dim sDefault As String = "Linke"
        Return Not sValue.Equals(sDefault, StringComparison.OrdinalIgnoreCase)
    End Function


    ''' <summary>
    ''' Liest die ini-Datei (falls vorhanden) und gibt sie als Objekt der Klasse IniReader zurück. 
    ''' Ansonsten wird ein leerer Kopfzeileneintrag zurückgegeben.
    ''' </summary>
    ''' <param name="datPath"></param>
    ''' <param name="poolPath"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function GetRechteIniReader(ByVal datPath As String, ByVal poolPath As String) As IniReader
        Dim RechteIni As IniReader = New IniReader
        Dim RechteDatei As String = "Rechte.ini"
        ' In either branch the file is looked up in the pool directory.
        If datPath.CompareTo(poolPath) <> 0 Then
            RechteDatei = Path.Combine(poolPath, RechteDatei)
        Else
            RechteDatei = Path.Combine(poolPath, RechteDatei)
        End If
        ' Without the file, the freshly constructed empty reader is returned.
        If System.IO.File.Exists(RechteDatei) Then
            Using ini As IniReader = New IniReader(RechteDatei, False, False)
                RechteIni = ini
            End Using
        End If

        Return RechteIni
    End Function


    ''' <summary>
    ''' Liefert True, wenn die übergebenen Pfade von datPath und poolPath(des rapl) abweichen.
    ''' </summary>
    ''' <param name="datPath"></param>
    ''' <param name="poolPath"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function PathesDifferFromSettings(ByVal datPath As String, ByVal poolPath As String) As Boolean

        ' Missing input counts as no difference, so callers keep the current settings.
        If String.IsNullOrEmpty(datPath) OrElse String.IsNullOrEmpty(poolPath) Then
            Return False
        Else

            ' The trailing backslash is stripped and full paths are compared case-insensitively,
            ' so "C:\Dat\" and a configured "c:\dat" count as equal.
            Dim di_datPath As New DirectoryInfo(RemoveEndingBackslash(datPath))
            Dim di_poolPath As New DirectoryInfo(RemoveEndingBackslash(poolPath))

            If Not (New DirectoryInfo(RARuntime.Instance.RAPlatz.sDatPath).FullName.Equals(di_datPath.FullName, StringComparison.OrdinalIgnoreCase)) Then
                Return True
            End If
            If Not (New DirectoryInfo(RARuntime.Instance.RAPlatz.sPoolPath).FullName.Equals(di_poolPath.FullName, StringComparison.OrdinalIgnoreCase)) Then
                Return True
            End If
            Return False
        End If
    End Function

    Private Function RemoveEndingBackslash(ByVal path As String) As String
        If String.IsNullOrEmpty(path) Then
            Return path
        Else
            If path.EndsWith("\") Then path = path.Substring(0, path.Length - 1)
            Return path
        End If
    End Function


    ''' <summary>
    ''' Nur übergebenen Pfad verwenden
    ''' </summary>
    ''' <param name="datPath">Dat-Pfad</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function TryGetDatPath(ByRef datPath As String) As String
        Dim dat As String = String.Empty
        ' VerifyPath throws DirectoryNotFoundException for any non-null path that does not exist,
        ' an empty string included, so the fallback below is reached only when datPath is Nothing.
        If Not VerifyPath(datPath) Then Return dat
        dat = datPath
        If Not String.IsNullOrEmpty(datPath) Then
            ' The comparison is case-insensitive; only a directory other than the configured one
            ' gets its Benutzer and Standard subfolders created.
            If RARuntime.Instance.RAPlatz.sDatPath.ToUpper.CompareTo(datPath.ToUpper) <> 0 Then
                'Verzeichnisse deklarieren, falls diese noch nicht platziert sind!
                CreateRADirectories(datPath)
            End If
        Else
            ' Nothing falls back to the Dat path from the workstation settings.
            dat = RARuntime.Instance.RAPlatz.sDatPath
        End If
        Return dat
    End Function


    ''' <summary>
    ''' Nur den gewünschten Pool-Pfad verwenden.
    ''' </summary>
    ''' <param name="poolPath">Pool-Pfad</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function TryGetPoolPath(ByRef poolPath As String) As String
        Dim pool As String = String.Empty
        If Not VerifyPath(poolPath) Then Return pool
        pool = poolPath
        If Not String.IsNullOrEmpty(poolPath) Then
            ' A different pool first reloads the runtime and user settings, then stores the new
            ' pool path with property change handling switched off around the assignment and on
            ' again after it.
            If RARuntime.Instance.RAPlatz.sPoolPath.ToUpper.CompareTo(poolPath.ToUpper) <> 0 Then
                'Pfade müssen umgesetzt werden und die rapl neu gelesen!
                RARuntime.Instance.RARefresh()
                RARuntime.Instance.RAReadPlatz_Benutzerini()
                RARuntime.Instance.RAChangeProperties = RAChangeProperties.ChangeOff
                RARuntime.Instance.RAPlatz.sPoolPath = poolPath
                RARuntime.Instance.RAChangeProperties = RAChangeProperties.ChangeOn
            End If
        Else
            'rapl neu lesen, damit alter Stand verwendet wird! 
            RARuntime.Instance.RARefresh()
            ' The pool path is read only after the reload, so the returned value is the one held
            ' by the refreshed settings.
            RARuntime.Instance.RAReadPlatz_Benutzerini()
            pool = RARuntime.Instance.RAPlatz.sPoolPath
        End If
        Return pool
    End Function


    ''' <summary>
    ''' Liefert True, wenn der Pfad vorhanden ist.
    ''' Ansonsten wird ein System.IO.DirectoryNotFoundException geworfen.
    ''' </summary>
    ''' <param name="path">Der zu testende Pfad</param>
    ''' <returns>True, falls der Pfad vorhanden ist</returns>
    ''' <remarks></remarks>
    Friend Function VerifyPath(path As String) As Boolean
        ' Nothing passes the check; the function never returns False, it returns True or throws.
        If path IsNot Nothing AndAlso Not Directory.Exists(path) Then Throw New DirectoryNotFoundException("Der übergebene Pfad """ & path & """ existiert nicht.")
        Return True
    End Function


    ''' <summary>
    ''' Überprüft, ob auf den übergebenen Flags nach der Syntax der RAT verfahren wurde.
    ''' </summary>
    ''' <param name="flags">Zu überprüfende Flags</param>
    ''' <returns>True, wenn die Flags ok sind, ansonsten false.</returns>
    ''' <remarks></remarks>
    Public Function VerifyRights(ByVal flags As String) As Boolean

        ' Nothing throws ArgumentNullException here, and an empty string yields True; characters
        ' outside ASCII become '?' and so fail the check below.
        Dim b() As Byte = Encoding.ASCII.GetBytes(flags)

        Dim result As Boolean = True

        For Each e As Byte In b
            'Byte ok ?
            If e < 48 OrElse e > 57 Then
                'Byte ok ?
                If e < 65 OrElse e > 70 Then
                    result = False
                    Exit For
                End If
            End If
        Next
        Return result

    End Function


End Module
