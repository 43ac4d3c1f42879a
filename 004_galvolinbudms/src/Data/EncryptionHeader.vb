' Reads and writes the header at the start of an encrypted file stream. The layout is the
' subclass's identifier as UTF-8, then a four-byte length from BitConverter, then that many bytes
' of Base64 text. That text holds the XML form of Info and Password, encrypted with the subclass's
' header password. Read sets IsEncrypted only when the identifier matches, and then fills Info and
' Password. Write emits the same layout from their current values, so the two methods must stay in
' step.
Namespace Data
Friend MustInherit Class EncryptionHeader
    Implements IEncryptionFileHeader

    Private _Info As DMSCryptFileInfo
    ''' <summary>
    ''' Set only by Read; Write leaves it unchanged.
    ''' </summary>
    Private _IsEncrypted As Boolean = False
    Private _Password As String

    Protected MustOverride Function GetCryptIdentifier() As String

    Protected MustOverride Function GetHeaderPassword() As String

    Public Property Info As DMSCryptFileInfo Implements IEncryptionFileHeader.Info
        Get
            Return _Info
        End Get
        Set(value As DMSCryptFileInfo)
            _Info = value
        End Set
    End Property

    Public ReadOnly Property IsEncrypted As Boolean Implements IEncryptionFileHeader.IsEncrypted
        Get
            Return _IsEncrypted
        End Get
    End Property

    Public Property Password As String Implements IEncryptionFileHeader.Password
        Get
            Return _Password
        End Get
        Set(value As String)
            _Password = value
        End Set
    End Property

    Public Sub Read(stream As System.IO.Stream) Implements IEncryptionFileHeader.Read
        ' Both Read and Write start at offset 0, so the stream must be seekable and its position
        ' on entry does not matter.
        stream.Seek(0, System.IO.SeekOrigin.Begin)

        Dim headerIdentifier = System.Text.Encoding.UTF8.GetBytes(GetCryptIdentifier)
        Dim toReadBytes(headerIdentifier.Length - 1) As Byte
        Dim readBytes = stream.Read(toReadBytes, 0, headerIdentifier.Length)
        If readBytes <> headerIdentifier.Length Then
            ' A stream shorter than the identifier returns here, leaving IsEncrypted, Info and
            ' Password as they were.
            Return
        End If

        _IsEncrypted = toReadBytes.SequenceEqual(headerIdentifier)
        If _IsEncrypted Then
            Dim sizeBytes(3) As Byte
            Dim read As Integer = stream.Read(sizeBytes, 0, 4)

            ' The identifier matched but the length prefix is cut short, so the file is treated as
            ' damaged rather than as unencrypted.
            If read <> 4 Then
                Throw New galvolin.common.contracts.Exceptions.RADMSException("Fehler beim Lesen der Größe des Dateiheaders der verschlüsselten Datei")
            End If

            ' The prefix is in platform byte order, as written by Write; a payload of 120 bytes is
            ' preceded by the Int32 value 120.
            Dim headerDataLengthInBytes = BitConverter.ToInt32(sizeBytes, 0)
            Dim headerDataBytas(headerDataLengthInBytes - 1) As Byte
            read = stream.Read(headerDataBytas, 0, headerDataLengthInBytes)

            If read <> headerDataLengthInBytes Then
                Throw New galvolin.common.contracts.Exceptions.RADMSException("Fehler beim Lesen des Dateiheaders der verschlüsselten Datei")
            End If

            Dim cryptHelper As talrevik.business.datenexport.crypt.CryptorHelper = New talrevik.business.datenexport.crypt.CryptorHelper
            Dim header As String = Text.Encoding.UTF8.GetString(headerDataBytas, 0, headerDataLengthInBytes)
            ' The payload is Base64 text, turned back into the serialized XML with the same header
            ' password that Write used.
            Dim headerString As String = cryptHelper.DecryptFromBase64(header, GetHeaderPassword())
            Using mem = New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(headerString))
                Dim cft As DMSCryptFileInfoWithPassword = XMLFileSerialization.DeserializeType(Of DMSCryptFileInfoWithPassword)(mem)
                Info = cft.Info
                Password = cft.Password
            End Using
        End If
    End Sub

    Public Sub Write(stream As System.IO.Stream) Implements IEncryptionFileHeader.Write
        Dim headerIdentifier = System.Text.Encoding.UTF8.GetBytes(GetCryptIdentifier)
        ' Writing overwrites whatever was at the start of the stream and leaves the position just
        ' after the header.
        stream.Seek(0, System.IO.SeekOrigin.Begin)
        stream.Write(headerIdentifier, 0, headerIdentifier.Length)

        Dim encryptWrapper As New DMSCryptFileInfoWithPassword
        encryptWrapper.Info = Info
        encryptWrapper.Password = Password

        Using mem = New System.IO.MemoryStream
            XMLFileSerialization.SerializeType(Of DMSCryptFileInfoWithPassword)(encryptWrapper, mem)

            Dim encrypt As String = Text.Encoding.UTF8.GetString(mem.ToArray)

            Dim h As String = New talrevik.business.datenexport.crypt.CryptorHelper().EncryptToBase64(encrypt, GetHeaderPassword())
            Dim headerBytes = Text.Encoding.UTF8.GetBytes(h)
            ' The prefix counts Base64 bytes, not XML bytes, because Read takes exactly this many
            ' bytes before decrypting.
            Dim headerLengthInBytes = BitConverter.GetBytes(headerBytes.Length)

            stream.Write(headerLengthInBytes, 0, headerLengthInBytes.Length)
            stream.Write(headerBytes, 0, headerBytes.Length)
        End Using
    End Sub
End Class
End Namespace
