' Bundles a crypt file info with a password so EncryptionHeader can serialize both as one
' encrypted XML payload.
Namespace Data
<Serializable()>
<System.ComponentModel.Browsable(False)>
<System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
Public Class DMSCryptFileInfoWithPassword
    Public Property Info() As DMSCryptFileInfo
    Public Property Password() As String
End Class
End Namespace
