''' <summary>
''' Holds one named permission and its raw setting, and yields the numeric permission on demand. The
''' constructor reads the user's "RechteChiffriert" flag from 32PA.INI and the decoded password from
''' BENUTZER.INI. The Value getter uses both to decrypt and check RawValue each time it is read.
''' </summary>
Public Class RechtNew
    Private mBezeichnung As String = "" 'Bezeichnung der Berechtigung
    Private miValue As Int32 = 0 'Hex-Zahl der Berechtigung (numerisch)
    Private msValue As String = "" 'Wert der Berechtigung (Hex-String)
    Private mRawString As String = ""
    Private mRawValue As String = ""
    Private mDoDecryption As Boolean = False 'Ob die Berechtigung entschlüsselt werden soll, oder der Klartext des Config-Files genommen werden soll

    Private mUserPasswort As String 'das Passwort des Benutzers, das beim Entschlüsseln gebraucht wird
    Private mUserRightsEncrypted As Boolean 'Flag, ob die Rechte des Users chiffriert sind (siehe Profonf-Option)
    Private mRAEncrypted As Boolean 'Flag, ob die Anwendung verschlüsselt ist
    Private mUserNr As String

    ''' <summary>
    ''' rawValue is stored in mRawValue, which only RawString reads; Value works from the RawValue
    ''' property, whose backing field is set only through its Friend setter.
    ''' </summary>
    Public Sub New(bezeichnung As String, rawValue As String, userNr As String, doDecryption As Boolean, raEncrypted As Boolean)
        mBezeichnung = bezeichnung
        mRawValue = rawValue
        mDoDecryption = doDecryption
        mUserNr = userNr
        mRAEncrypted = raEncrypted
        mUserRightsEncrypted = RARuntime.Instance.RAGetProfileBoolean(userNr, "RechteChiffriert", False, "32PA.INI")
        mUserPasswort = RARuntime.Instance.RADecodier(RARuntime.Instance.RAGetProfile(userNr, "Passwort", String.Empty, "BENUTZER.INI"))
    End Sub

    Public Property Bezeichnung() As String
        Get
            Return mBezeichnung
        End Get
        Friend Set(value As String)
            ' Names set through this setter are upper-cased, but the constructor stores its
            ' argument unchanged.
            mBezeichnung = value.ToUpper()
        End Set
    End Property

    Public Property Value() As Int32
        Get
            ' With an empty RawValue nothing is recomputed, and the last stored number, 0 at
            ' first, is returned.
            If Not String.IsNullOrEmpty(RawValue) Then
                If DoDecryption Then
                    StringValue = Utils.DecryptString(RawValue, mRAEncrypted, mUserRightsEncrypted, mUserPasswort)

                    If Not String.IsNullOrEmpty(StringValue) Then
                        ' Only a string that passes VerifyRights is parsed as hex: "1F" becomes
                        ' 31. Otherwise miValue keeps its previous value.
                        If Utils.VerifyRights(StringValue) Then
                            miValue = Convert.ToInt32(StringValue, 16)
                        End If
                    End If
                Else
                    ' Without decryption the raw text only becomes StringValue; the numeric value
                    ' stays unchanged.
                    StringValue = RawValue
                End If

            End If

            Return miValue
        End Get
        Friend Set(value As Int32)
            miValue = value
        End Set
    End Property

    Public Property StringValue() As String
        Get
            Return msValue
        End Get
        Friend Set(value As String)
            msValue = value
        End Set
    End Property

    Public Property RawValue() As String
        Get
            Return mRawString
        End Get
        Friend Set(value As String)
            mRawString = value
        End Set
    End Property
    ''' <summary>
    ''' Combines the name with the constructor's raw value, for example "NAME=raw".
    ''' </summary>
    Public ReadOnly Property RawString() As String
        Get
            Return mBezeichnung + "=" + mRawValue
        End Get
    End Property
    Public Property DoDecryption() As Boolean
        Get
            Return mDoDecryption
        End Get
        Set(value As Boolean)
            mDoDecryption = value
        End Set
    End Property

End Class
