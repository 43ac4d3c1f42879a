' Builds the list of GoAccount entries for users who may use the Go app by combining three
' sources: the RABenutzerListe users, each user's rabox.ini, and the encrypted "!!*" export files
' in go\exp. A user is kept only if DeSync is active, an export file names their user number, and
' at least one device entry is configured. The export files and go-app.enc are decrypted with a
' key built from the customer number written twice. Each user's rabox.ini is read twice, once per
' check.
Imports galvolin.fib.ui.GoApp
Imports galvolin.common.ramain
Imports talrevik.business.datenexport.crypt
Imports System.IO
Imports System.Text

Namespace GoApp

    Friend Class GoAppManager
        Implements IGoAppManager

        Public Property DefaultAccount As GoAccount Implements IGoAppManager.DefaultAccount

        Public Function GetValidAccounts() As IList(Of GoAccount) Implements IGoAppManager.GetValidAccounts

            Dim raUser = New RABenutzerListe(True, True)
            ' The LINQ query is deferred, so the user list is projected, and each password decoded
            ' with RADecodier, only when the loop enumerates it.
            Dim benutzerGoAccounts = From b In raUser Select New GoAccount With {.Id = b.Benutzernummer, .Account = GoAccount.AccountType.SelvolioCentral, .EMail = b.EMail, .Name = b.SName, .Password = RARuntime.Instance.RADecodier(b.OCP101PCP)}

            ' Its return value is not used here; if go-app.enc exists and its decrypted text has
            ' fewer than two whitespace-separated parts, this call throws and no list is returned.
            GetPassword()

            ' These ByRef buffers are reused for every user; GetGoDevices clears both devices
            ' itself before each read.
            Dim goAccounts = New List(Of GoAccount)
            Dim goDev1 As GoAccount.Device = Nothing
            Dim goDev2 As GoAccount.Device = Nothing
            Dim goAccPw As String = String.Empty
            Dim goAccEmail As String = String.Empty

            For Each account As GoAccount In benutzerGoAccounts

                ' AndAlso short-circuits in this order, so the cheap ini check runs before the
                ' export files are scanned and decrypted for that user.
                If IsActiveUser(account.Id) AndAlso
                    HasGoAccount(account.Id, goAccPw, goAccEmail) AndAlso
                    GetGoDevices(account.Id, goDev1, goDev2) Then

                    ' The e-mail from the export file replaces the one from the user list.
                    account.EMail = goAccEmail
                    account.Device1 = goDev1
                    account.Device2 = goDev2
                    goAccounts.Add(account)
                End If
            Next

            Return goAccounts
        End Function


        Private Function IsActiveUser(id As Integer) As Boolean
            ' For id 12 this reads <sDatPath>\Benutzer\12\rabox.ini; a missing file or missing key
            ' means inactive.
            Dim path = Io.Path.Combine(RARuntime.Instance.RAPlatz.sDatPath, "Benutzer", id.ToString, "rabox.ini")
            If Not Io.File.Exists(path) Then Return False

            Dim value = ""
            Dim ini = New IniReader
            ini.ReadIni(path)
            If Not ini.GetEntries("DeSync").TryGetValue("aktiv", value) Then Return False
            ' Compared after ToUpper, so both "j" and "J" count as active.
            Return value.ToUpper = "J"
        End Function

        Private Function GetGoDevices(id As Integer, ByRef dev1 As GoAccount.Device, ByRef dev2 As GoAccount.Device) As Boolean
            dev1 = Nothing
            dev2 = Nothing

            Dim path = Io.Path.Combine(RARuntime.Instance.RAPlatz.sDatPath, "Benutzer", id.ToString, "rabox.ini")
            If Not File.Exists(path) Then Return False

            Dim value = ""
            Dim ini = New IniReader
            ini.ReadIni(path)
            If Not ini.GetEntries("RMO-Dienste").TryGetValue("RmoDevices", value) Then Return False
            If String.IsNullOrEmpty(value) Then Return False

            ' Only the first two ";"-separated entries are used, e.g. "A|Phone;B|Tablet;C|Pad"
            ' gives Phone and Tablet. The result is still True if the first entry is malformed and
            ' dev1 stays Nothing.
            Dim devices = value.Split(";")
            dev1 = CreateDevice(devices(0))
            If devices.Length > 1 Then dev2 = CreateDevice(devices(1))

            Return True
        End Function

        Public Function HasGoAccount(id As Integer, ByRef pw As String, ByRef email As String) As Boolean
            Dim kdNr = RaMainExtensions.GetKundennummer(RARuntime.Instance)
            ' For customer number "1234/5" the key text is "1234/51234/5".
            Dim decryptionPassword = $"{kdNr}{kdNr}"

            Dim result = False
            Dim goAppPath = Io.Path.Combine(RARuntime.Instance.RAPlatz.sDatPath, "go\exp")

            ' Directory.GetFiles throws if go\exp does not exist; files are tried in the order it
            ' returns them.
            For Each file In Directory.GetFiles(goAppPath, "!!*")
                Dim err As New Exception
                Using inputStream = New FileStream(file, FileMode.Open, FileAccess.Read)
                    Using memoryStream = New MemoryStream
                        If (RMDESyncCryptor.DESyncDecrypt(inputStream, memoryStream, decryptionPassword, err)) Then
                            memoryStream.Position = 0

                            Dim result2 = New StreamReader(memoryStream, Encoding.UTF8).ReadToEnd
                            ' Splitting on both CR and LF with empty entries removed handles CRLF
                            ' and LF line endings alike.
                            Dim data = result2.Split(vbNewLine.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                            ' The whole line must match, ignoring case: for id 12,
                            ' "rmusernumber=12" matches but "RMUserNumber=123" does not.
                            result = data.Where(Function(x) x.Equals($"RMUserNumber={id}", StringComparison.OrdinalIgnoreCase)).Count > 0

                            If result Then
                                pw = data.Where(Function(x) x.StartsWith("GoPW=", StringComparison.OrdinalIgnoreCase)).FirstOrDefault
                                ' Keeps everything after the first "=", so "GoPW=a=b" yields
                                ' "a=b"; with no GoPW line pw becomes Nothing.
                                If Not String.IsNullOrEmpty(pw) Then pw = pw.Substring(pw.IndexOf("=") + 1)

                                email = data.Where(Function(x) x.StartsWith("Address=", StringComparison.OrdinalIgnoreCase)).FirstOrDefault
                                If Not String.IsNullOrEmpty(email) Then email = email.Substring(email.IndexOf("=") + 1)
                            End If
                        End If
                    End Using
                End Using
                ' The first file that names the user wins; later files are not opened.
                If result Then Exit For
            Next
            Return result
        End Function

        ''' <summary>Liefert das Go-App Passwort (aus den bestehenden Einstellungen - Selvolio Zugangsdaten)</summary>
        Public Function GetPassword() As String
            Dim rtm = RARuntime.Instance

            'Go-App Passwort laden und entschlüsseln
            Dim sPath = Io.Path.Combine(rtm.RAPlatz.sDatPath, "go\go-app.enc")
            If Not Io.File.Exists(sPath) Then Return Nothing

            ' Latin-1 is the default; a marker file prot\_go-app.enc.utf8 beside the go folder
            ' switches decoding to UTF-8.
            Dim defEnc = Encoding.GetEncoding("ISO-8859-1")
            If Io.File.Exists(Io.Path.Combine(Io.Path.GetDirectoryName(sPath), "prot\_go-app.enc.utf8")) Then
                defEnc = Encoding.UTF8
            End If

            Dim ka = RaMainExtensions.GetKundennummer(rtm)
            Dim _SOURCEPASSWORD As String = String.Concat(ka, ka)
            Dim _GOAPP_PULLDOWN As String
            Dim _CRYPTEXCEPTION As Exception = Nothing
            Dim _cryptor = New Cryptor
            Dim _CRYPT_DATA = New MemoryStream
            Dim _istream = New StreamReader(sPath, defEnc)
            Try

                'Schritt 1: Entschlüsseln mit der Kundennummern-Kombi.
                _cryptor.DecryptUnclosedStream(_istream.BaseStream,
                                               _CRYPT_DATA,
                                               PasswordHelper.GetNewKey(_SOURCEPASSWORD),
                                               _CRYPTEXCEPTION)

                'Schritt 2: Entschlüsselten Inhalt holen
                _CRYPT_DATA.Position = 0

                'Schritt 3: Holen des eigentlichen (verschlüsselten = Sernummer 1. Auswahl) echten Werts.
                _GOAPP_PULLDOWN = PasswordHelper.GetNewKey(defEnc.GetString(_CRYPT_DATA.ToArray()).Split(Nothing)(1))
            Finally
                ' Both streams are closed even when decryption or the token lookup throws.
                _istream.Close()
                _CRYPT_DATA.Close()
            End Try
            ' The value is the second whitespace-separated token of the decrypted text, passed
            ' through PasswordHelper.GetNewKey, not the raw token.
            Return _GOAPP_PULLDOWN
        End Function

        Private Function CreateDevice(deviceString As String) As GoAccount.Device
            If String.IsNullOrEmpty(deviceString) Then Return Nothing
            ' Entries without "|" yield Nothing; "id|name|extra" keeps only the first two parts.
            If Not deviceString.Contains("|") Then Return Nothing
            Dim tmp = deviceString.Split("|")
            Return New GoAccount.Device With {.Id = tmp(0), .Name = tmp(1)}
        End Function
    End Class
End Namespace
