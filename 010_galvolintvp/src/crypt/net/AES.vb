' GetHashString returns the MD5 of a string's ASCII bytes as 32 lowercase hex characters, for
' example two hex digits per byte through {0:x2}. Non-ASCII characters are turned into '?' before
' hashing.
Namespace crypt.net
Module AES
    Public Function GetHashString(ByVal instr As String) As String
        Dim objMD5 As System.Security.Cryptography.MD5CryptoServiceProvider = New System.Security.Cryptography.MD5CryptoServiceProvider
        Dim bytHash As Byte() = objMD5.ComputeHash(System.Text.ASCIIEncoding.ASCII.GetBytes(instr))
        Dim strHash As String = ""

        For Each MyByte In bytHash
            strHash &= String.Format("{0:x2}", MyByte)
        Next

        Return strHash
    End Function
End Module
End Namespace
