' Stores one TempData record in a file as an encrypted JSON string and reads it back. Write
' serializes through Newtonsoft.Json via reflection, encrypts with RAclsCrypto, and keeps the file
' open for later writes. Read opens the file separately, decrypts and deserializes. FileName must
' be set before Write or Read. Dispose closes the writer and deletes the file.
Imports System
Imports System.IO
Imports System.Linq
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Text

<ComClass(TempDataRepository.ClassId, TempDataRepository.InterfaceId, TempDataRepository.EventsId)>
<ProgId("galvolin.common.ramain.TempDataRepository")>
Public Class TempDataRepository
    Implements IDisposable

    Public Const ClassId As String = "39676509-FC33-42C7-969F-546149F1CF60"
    Public Const InterfaceId As String = "CD935CA5-2D9A-4D61-93C1-9E1DAD062EE9"
    Public Const EventsId As String = "5957E4A1-0E85-4368-B304-A2EB8DF88BD3"

    Private _streamWriter As StreamWriter
    Private _deserializeMethodInfo As MethodInfo
    Private _crypter As RAclsCrypto
    Private _filePath As String
    ''' <summary>
    ''' UTF8Encoding created without arguments writes no byte-order mark, so the file holds only the
    ''' encrypted text.
    ''' </summary>
    Private Shared _fileEncoding As Encoding = New UTF8Encoding

    Public Sub New(ByVal [file] As String)
        Me.New()

        If [file] Is Nothing Then
            Throw New ArgumentNullException("file")
        End If

        FileName = [file]
    End Sub

    <DispId(100)>
    Public Property FileName() As String
        Get
            Return _filePath
        End Get
        Set(ByVal value As String)
            _filePath = value
        End Set
    End Property

    Public Sub New()
        _crypter = New RAclsCrypto()
    End Sub

    <DispId(1)>
    Public Sub Write(ByVal data As TempData)
        ' The first Write creates or truncates the file. Later writes truncate the same open
        ' stream, so the file always holds just the latest record.
        If _streamWriter Is Nothing Then
            Dim fs As New FileStream(FileName, FileMode.Create, FileAccess.Write, FileShare.Read)
            _streamWriter = New StreamWriter(fs, _fileEncoding)
        Else
            _streamWriter.BaseStream.SetLength(0)
        End If

        Dim str = Serialize(data)
        Dim encrStr = _crypter.EncryptString(str, GetPwd(), False)
        _streamWriter.Write(encrStr)
        _streamWriter.Flush()
    End Sub

    <DispId(2)>
    Public Function Read() As TempData
        Dim str As String = String.Empty

        ' FileShare.ReadWrite is required because the writer's handle may still be open with write
        ' access.
        Using rdr As New StreamReader(New FileStream(FileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            str = rdr.ReadToEnd()
        End Using

        Dim decrStr = _crypter.DecryptString(str, GetPwd(), False)
        Return Deserialize(decrStr)
    End Function

    <DispId(3)>
    Public Sub Dispose() Implements System.IDisposable.Dispose
        Try
            If _streamWriter IsNot Nothing Then
                _streamWriter.Dispose()
            End If

            ' The file is deleted even if nothing was written. Errors are swallowed so that
            ' Dispose never throws.
            If Not String.IsNullOrWhiteSpace(FileName) Then
                File.Delete(FileName)
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Function GetPwd() As String
        Return "<encryption-password>"
    End Function

    Private Function Serialize(ByVal data As TempData) As String
        Dim json = GetJsonAssembly()
        ' Uses the non-generic SerializeObject(Object) overload and looks it up again on every
        ' call.
        Return TryCast(json.[GetType]("Newtonsoft.Json.JsonConvert").GetMethod("SerializeObject", {GetType(Object)}).Invoke(Nothing, {data}), String)
    End Function

    Private Function Deserialize(ByVal json As String) As TempData
        ' The closed generic DeserializeObject(Of TempData)(String) is looked up once and then
        ' cached. The filter picks the single-parameter generic overload.
        If _deserializeMethodInfo Is Nothing Then
            Dim jsonAssembly = GetJsonAssembly()
            Dim allMethods = jsonAssembly.[GetType]("Newtonsoft.Json.JsonConvert").GetMethods(BindingFlags.Public Or BindingFlags.[Static])
            Dim deser = allMethods.Where(Function(x) x.Name = "DeserializeObject" AndAlso x.IsGenericMethod AndAlso x.GetParameters().Length = 1).First()

            Dim genericMeth = deser.MakeGenericMethod(GetType(TempData))
            _deserializeMethodInfo = genericMeth
        End If

        Return TryCast(_deserializeMethodInfo.Invoke(Nothing, {json}), TempData)
    End Function

    Private Shared Function GetJsonAssembly() As Assembly
        ' The copy under the 32-bit Program Files folder is preferred. If that file is absent, the
        ' Newtonsoft.Json assembly referenced by this program is used.
        Dim jsonFile As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86), "SELVOLIO\selvolionet", "Newtonsoft.Json.dll")
        ' Without the installation folder (as under Mono) the program's own Newtonsoft.Json serves.
        Dim asm = If(File.Exists(jsonFile), System.Reflection.Assembly.LoadFrom(jsonFile), GetType(Newtonsoft.Json.JsonConvert).Assembly)

        If asm Is Nothing Then
            Throw New Exception("json assembly not found in " & jsonFile)
        End If

        Return asm
    End Function

End Class
