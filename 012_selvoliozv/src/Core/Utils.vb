' Collects shared helpers for the ZV code. They cover copying objects by reflection, detecting
' versions and bitness, building file names from ZvAktennummer values, packing fixed-width strings
' and little-endian byte arrays, reading numbers and dates leniently from strings and DataTable
' cells, formatting elapsed time as text, and comparing ordered collections. CloneObject and
' AssignObject call each other, so collection elements are copied recursively. The filename and
' path helpers create or probe the target directory and append _1, _2 and so on until they reach a
' name with no existing file. Several helpers read shared state from RARuntime.Instance, such as
' the user number, the pool and data paths and status flags, so that runtime has to be set up
' before they run. The byte-array routines move a ByRef offset forward, so writes and reads must
' handle the fields in the same order.
Option Strict On
Option Explicit On

Imports System.Text.RegularExpressions
Imports System.Diagnostics
Imports System.Drawing
Imports System.IO
Imports System.Text
Imports System.Reflection
Imports selvolio.zv.Akten
Imports galvolin.common.ramain
Imports galvolin.common.contracts
Imports galvolin.common.[out]

Namespace Core
Public Module Utils

    ''' <summary>
    ''' Creates an instance of src's runtime type, not of T, through its public parameterless
    ''' constructor, then lets AssignObject fill it. A type without such a constructor raises
    ''' TargetException before anything is copied. src must not be Nothing.
    ''' </summary>
    Public Function CloneObject(Of T As Class)(ByVal src As T) As T
        Dim constructor = src.[GetType]().GetConstructor(Type.EmptyTypes)
        If constructor Is Nothing Then
            Throw New TargetException("No default constructor found.")
        End If
        ' TryCast cannot fail here, because the new instance has src's own runtime type, which is
        ' T or a type derived from it.
        Dim dest = TryCast(constructor.Invoke(Nothing), T)
        AssignObject(src, dest)
        Return dest
    End Function

    ''' <summary>
    ''' Copies each readable public property of src's runtime type into dest. Properties whose type
    ''' implements IList or IDictionary are not replaced. Instead, their elements are cloned one by
    ''' one and appended to the collection dest already holds, so dest's constructor must create
    ''' those collections, and any items already in them stay. All other properties are assigned by
    ''' reference, and only when they are writable.
    ''' </summary>
    Public Sub AssignObject(Of T As Class)(ByVal src As T, ByVal dest As T)
        Dim properties = src.GetType().GetProperties()
        For Each oProp As PropertyInfo In properties
            If oProp.CanRead Then
                ' GetInterface with ignoreCase True matches the non-generic IList and IDictionary
                ' by name. A List(Of T) qualifies because it also implements IList, but a type
                ' that implements only the generic IList(Of T) does not, because that interface's
                ' name carries an arity suffix.
                If oProp.PropertyType.GetInterface("IList", True) IsNot Nothing Then
                    Dim srcList As IList = DirectCast(oProp.GetValue(src, Nothing), IList)
                    Dim destList As IList = DirectCast(oProp.GetValue(dest, Nothing), IList)
                    ' srcList must not be Nothing. Each element goes through CloneObject with T =
                    ' Object, so every element type needs a public parameterless constructor. For
                    ' example, a List(Of String) raises TargetException, because String has no
                    ' such constructor.
                    For Each o As Object In srcList
                        destList.Add(Utils.CloneObject(o))
                    Next
                ElseIf oProp.PropertyType.GetInterface("IDictionary", True) IsNot Nothing Then
                    Dim srcDict As IDictionary = DirectCast(oProp.GetValue(src, Nothing), IDictionary)
                    Dim destDict As IDictionary = DirectCast(oProp.GetValue(dest, Nothing), IDictionary)
                    ' Keys and values are both deep-copied, so a key or value type without a
                    ' parameterless constructor fails in the same way. Add throws
                    ' ArgumentException when the destination dictionary already holds an equal
                    ' key.
                    For Each key In srcDict.Keys
                        Dim newKey As Object = Utils.CloneObject(key)
                        Dim newValue As Object = Utils.CloneObject(srcDict(key))

                        destDict.Add(newKey, newValue)
                    Next
                Else
                    If oProp.CanWrite Then
                        ' Exceptions from the getter or the setter are swallowed. A property that
                        ' cannot be copied silently keeps whatever value dest's constructor gave
                        ' it.
                        Try
                            oProp.SetValue(dest, oProp.GetValue(src, Nothing), Nothing)
                        Catch ex As Exception

                        End Try
                    End If
                End If
            End If ' can-Read
        Next
    End Sub


    ''' <summary> Diese Funktion funktioniert ab 3.5 so nicht mehr. </summary>
    <Obsolete("Use Extensionmethod in Enumerable (04.07.2017)", True)>
    Public Function ToArray(Of T)(source As IEnumerable(Of T)) As T()
        ' ObsoleteAttribute with error True turns every call into a compile error. The body copies
        ' source into a List(Of T) and returns that list's array.
        Return (New List(Of T)(source)).ToArray()
    End Function

    ''' <summary>
    ''' Maps the platform, major and minor numbers of Environment.OSVersion to a fixed name and
    ''' appends the revision. For example, Win32NT 6.1 with revision 0 yields "Windows 7, Revision
    ''' 0". Combinations without a name, such as Win32NT 6.3, fall back to the plain VersionString
    ''' with no extra revision. Any exception gives an empty string.
    ''' </summary>
    Public Function GetOSVersion() As String
        Try
            Dim osInfo As System.OperatingSystem = System.Environment.OSVersion
            Dim ret As String = ""
            Select Case osInfo.Platform
                Case PlatformID.Win32Windows
                    'Win9x
                    If (osInfo.Version.Minor = 10) Then
                        ret = "Windows 98"
                    ElseIf (osInfo.Version.Minor = 90) Then
                        ret = "Windows Me"
                    End If
                Case PlatformID.Win32NT
                    'Windows NT
                    If (osInfo.Version.Major = 4) Then
                        ret = "Windows NT 4.0"
                    ElseIf (osInfo.Version.Major = 5) Then
                        'Windows 2000 or Windows XP
                        If (osInfo.Version.Minor = 0) Then
                            'Windows 2000
                            ret = "Windows 2000"
                        ElseIf (osInfo.Version.Minor = 1) Then
                            'Windows XP
                            ret = "Windows XP"
                        ElseIf (osInfo.Version.Minor = 2) Then
                            'Windows 2003 Server
                            ret = "Windows Server 2003"
                        End If
                    ElseIf (osInfo.Version.Major = 6) Then
                        If (osInfo.Version.Minor = 0) Then
                            'Windows Vista
                            ret = "Vista/Win2008"
                        ElseIf (osInfo.Version.Minor = 1) Then
                            ' Windows 7
                            ret = "Windows 7"
                        ElseIf (osInfo.Version.Minor = 2) Then
                            ' Windows 8
                            ret = "Windows 8"
                        End If
                    End If
                ' Platform IDs other than the two Windows families skip the name table and use
                ' VersionString directly.
                Case Else
                    ret = osInfo.VersionString
            End Select
            ' ret is still empty when the platform matched but the version numbers did not, for
            ' example Win32Windows with minor 0. Those cases also take VersionString.
            If String.IsNullOrEmpty(ret) Then
                ret = osInfo.VersionString
            Else
                ret = ret & ", Revision " & osInfo.Version.Revision.ToString()
            End If
            Return ret
        Catch ex As Exception
        End Try
        Return String.Empty
    End Function

    ''' <summary>
    ''' Returns the file version resource only when the assembly has a Location that exists on disk.
    ''' An assembly loaded from a byte array has an empty Location, so File.Exists is False and
    ''' Nothing comes back.
    ''' </summary>
    Private Function GetFileInfo(a As Reflection.Assembly) As FileVersionInfo
        If File.Exists(a.Location) Then
            Dim fileVersionInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(a.Location)
            Return fileVersionInfo
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Uses the assembly that contains this module, which can differ from the entry assembly that
    ''' GetAppVersion reads.
    ''' </summary>
    Private Function GetAssemblyVersion() As String
        Return GetAssemblyVersion(Reflection.Assembly.GetExecutingAssembly())
    End Function

    ''' <summary>
    ''' Prefers the Win32 file version of the assembly's file. Without a file it falls back to the
    ''' four-part assembly version, for example 1.2.0.0. Nothing as input, or any exception, gives
    ''' an empty string.
    ''' </summary>
    Public Function GetAssemblyVersion(ass As Reflection.Assembly) As String
        Try
            If ass IsNot Nothing Then
                Dim fileVersionInfo = GetFileInfo(ass)

                If fileVersionInfo Is Nothing Then
                    Return ass.GetName().Version.ToString(4)
                End If
                Return fileVersionInfo.FileVersion
            End If
            Return String.Empty
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' GetEntryAssembly can return Nothing when the process was not started from a managed
    ''' executable. GetAssemblyVersion then returns an empty string.
    ''' </summary>
    Public Function GetAppVersion() As String
        Return GetAssemblyVersion(Reflection.Assembly.GetEntryAssembly())
    End Function

    Public Function GetAppName() As String
        Return GetAppName(Reflection.Assembly.GetEntryAssembly())
    End Function

    Private Function GetAssemblyName() As String
        Return GetAppName(Reflection.Assembly.GetExecutingAssembly())
    End Function

    ''' <summary>
    ''' Returns the simple assembly name, without version or culture. Nothing, or any exception,
    ''' gives an empty string.
    ''' </summary>
    Private Function GetAppName(ass As Reflection.Assembly) As String
        Try
            If ass IsNot Nothing Then
                Return ass.GetName().Name
            End If
            Return String.Empty
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Looks up IsWow64Process in kernel32 first, so the call is made only where that export
    ''' exists; otherwise Is64 stays False. The flag reports whether the current process runs under
    ''' WOW64, that is, as a 32-bit process on a 64-bit system. RunningAs64Bit instead reports the
    ''' pointer size of this process.
    ''' </summary>
    Public Function Is64bit() As Boolean
        Dim Is64 As Boolean = False
        Dim hKernel As Integer = NativeMethods.GetModuleHandle("kernel32")
        If NativeMethods.GetProcAddress(hKernel, "IsWow64Process") > 0 Then
            Call NativeMethods.IsWow64Process(NativeMethods.GetCurrentProcess(), Is64)
        End If
        Return Is64
    End Function

    Public Function RunningAs32Bit() As Boolean
        ' IntPtr.Size is the pointer width of the running process: 4 bytes for a 32-bit process
        ' and 8 for a 64-bit one, whatever the operating system is.
        Return IntPtr.Size = 4
    End Function

    Public Function RunningAs64Bit() As Boolean
        Return IntPtr.Size = 8
    End Function

    ''' <summary>
    ''' Replaces each backslash, slash, colon, question mark, asterisk, caret, double quote, angle
    ''' bracket and pipe with sChar. With the default empty sChar these characters are removed, so
    ''' "a/b:c.txt" becomes "abc.txt".
    ''' </summary>
    Public Function CleanFilename(sFilename As String, Optional sChar As String = "") As String
        Dim r As New Regex("[\\/:?*^""<>|]")
        Return r.Replace(sFilename, sChar)
    End Function

    ''' <summary>
    ''' Builds prefix_user_lfd_yy_ua_ukto inside dir and creates dir if it is missing. The user
    ''' number comes from RARuntime and is padded to three digits, and the year is reduced to two
    ''' digits. Example: prefix "br", user 7, lfd 123, Jahrgang 2005, Unteraktennummer 0, Unterkonto
    ''' 1 and endung "pdf" give dir\br_007_123_05_0_1.pdf. With eindeutig set, an existing file is
    ''' avoided by inserting _1, _2 and so on before the extension.
    ''' </summary>
    Public Function GetFilename(zvAkte As ZvAktennummer, dir As String,
                                prefix As String, endung As String, eindeutig As Boolean) As String

        If Not Directory.Exists(dir) Then
            Directory.CreateDirectory(dir)
        End If

        Dim cmpix = RARuntime.Instance.RABenutzer.lNummer
        ' schöner wäre AktYeartoFourDigits, aus zv32klas auslagern
        Dim iYear_2Chars As Integer = zvAkte.Jahrgang Mod 100

        Dim filename As String = String.Format("{0}_{1:000}_{2}_{3:00}_{4}_{5}",
                                prefix, cmpix, zvAkte.LaufendeNummer, iYear_2Chars, zvAkte.Unteraktennummer, zvAkte.Unterkonto)

        filename = Path.Combine(dir, filename)
        ' formerLength marks where the name ends before the extension. Each retry cuts back to
        ' that point and tries a fresh number instead of stacking suffixes, so ..._1.pdf is
        ' followed by ..._2.pdf, not ..._1_2.pdf.
        Dim formerLength As Integer = filename.Length
        ' ChangeExtension accepts endung with or without a leading dot. If the built name already
        ' contains a dot in its last segment, the text after that dot is replaced rather than
        ' added to.
        filename = Path.ChangeExtension(filename, endung)

        If eindeutig Then
            Dim number As Integer = 0
            While File.Exists(filename)
                number += 1
                filename = filename.Remove(formerLength)
                filename += String.Format("_{0}", number)
                filename = Path.ChangeExtension(filename, endung)
            End While
        End If

        Return filename
    End Function

    ''' <summary>
    ''' Pads or cuts value to fixLength characters. Nothing or an empty value gives fixLength fill
    ''' characters, and a longer value keeps its first fixLength characters. Fill character '0'
    ''' always forces right alignment, so numbers get leading zeros.
    ''' </summary>
    Public Function GetFixLengthString(value As String, ByVal fixLength As Integer, fillChar As Char, ByVal alignment As StringAlignment) As String
        Dim fieldstr As String = New String(GetCharArray(fixLength, fillChar))
        If String.IsNullOrEmpty(value) Then
            Return fieldstr
        Else
            Dim length As Integer = value.Length

            If length > fixLength Then
                Return value.Substring(0, fixLength)
            End If
            If fillChar = "0"c Then
                alignment = StringAlignment.Far
            End If

            Dim result As String = String.Empty
            If alignment = StringAlignment.Near Then
                ' Near alignment puts value before the fill and cuts the result to fixLength, so
                ' "ab" with 5 and '.' gives "ab...".
                result = (value & fieldstr).Substring(0, fixLength)
            ElseIf alignment = StringAlignment.Far Then
                ' Far alignment builds the fill followed by value, which is fixLength + length
                ' characters long. Dropping the first length characters right-aligns value: "42"
                ' with 5 and '0' gives "0000042".Substring(2) = "00042".
                result = (fieldstr & value).Substring(length)
            Else
                Dim left As Integer = CInt(Math.Floor(fixLength / 2))
                fieldstr = New String(GetCharArray(left, fillChar))
                result = fieldstr & value

                Dim right As Integer = CInt(Math.Ceiling(fixLength / 2))
                fieldstr = New String(GetCharArray(right, fillChar))
                result += fieldstr
            End If
            Return result
        End If

    End Function


    ''' <summary>
    ''' Produces count copies of c by replacing each space of Space(count). Zero gives an empty
    ''' array, and a negative count makes Space throw ArgumentException.
    ''' </summary>
    Public Function GetCharArray(count As Integer, c As Char) As Char()
        Dim myStr As String = Space(count)
        If c <> " "c Then
            myStr = myStr.ReplaceAll(" ", Convert.ToString(c))
        End If

        Return myStr.ToCharArray()
    End Function

    ''' <summary>
    ''' Obsolete with error True. It parses the text with ZvAktennummer.TryParse, returns an empty
    ''' string when parsing fails, and otherwise hands over to the ZvAktennummer overload.
    ''' </summary>
    <Obsolete("Überladung mit Zvaktennummer nutzen", True)>
    Public Function GetFilename(aktennummer As String, dir As String,
                                prefix As String, endung As String, eindeutig As Boolean) As String

        Dim zvAkte As ZvAktennummer = Nothing
        If Not ZvAktennummer.TryParse(aktennummer, zvAkte) Then
            Return ""
        End If

        Return GetFilename(zvAkte, dir, prefix, endung, eindeutig)

    End Function

    ''' <summary>
    ''' Uses the same naming scheme as GetFilename, but without the user number and without a
    ''' uniqueness check. The same file number therefore always maps to the same path, and an
    ''' existing file there is returned as is. Example: prefix "e", lfd 123, Jahrgang 2017, ua 0,
    ''' ukto 1 and "rtf" give dir\e_123_17_0_1.rtf.
    ''' </summary>
    Public Function GetDraftFilename(zvAkte As ZvAktennummer, dir As String,
                               prefix As String, endung As String) As String

        If Not Directory.Exists(dir) Then
            Directory.CreateDirectory(dir)
        End If

        ' schöner wäre AktYeartoFourDigits, aus zv32klas auslagern
        Dim iYear_2Chars As Integer = zvAkte.Jahrgang Mod 100

        Dim filename As String = String.Format("{0}_{1}_{2:00}_{3}_{4}",
                                prefix, zvAkte.LaufendeNummer, iYear_2Chars, zvAkte.Unteraktennummer, zvAkte.Unterkonto)

        filename = Path.Combine(dir, filename)
        Return Path.ChangeExtension(filename, endung)

    End Function

    ''' <summary>
    ''' Obsolete with error True. It follows the same parse-then-delegate pattern as the text
    ''' overload of GetFilename and returns an empty string when parsing fails.
    ''' </summary>
    <Obsolete("überladung mit ZvAktennummer verwenden", True)>
    Public Function GetDraftFilename(aktennummer As String, dir As String,
                            prefix As String, endung As String) As String

        Dim zvAkte As ZvAktennummer = Nothing
        If Not ZvAktennummer.TryParse(aktennummer, zvAkte) Then
            Return ""
        End If

        Return GetDraftFilename(zvAkte, dir, prefix, endung)

    End Function

    ''' <summary>
    ''' Tries fileBase_0.ext, fileBase_1.ext and so on up to fileBase_maximum.ext inclusive, so
    ''' maximum + 1 names are checked. It returns the first name that does not exist, or an empty
    ''' string if all are taken; maximum 0 checks only the _0 name. fileExtension is written after a
    ''' dot, so it must be passed without one: ".pdf" would produce name_0..pdf.
    ''' </summary>
    Public Function GetNextFreeFilename(directory As String, fileBase As String, fileExtension As String, Optional maximum As Integer = 100) As String
        SystemExtensions.ThrowIfNullWorWhiteSpace(directory, "directory")
        SystemExtensions.ThrowIfNull(fileBase, "fileBase")
        SystemExtensions.ThrowIfNull(fileExtension, "fileExtension")
        If maximum < 0 Then
            Throw New ArgumentException(String.Format("{0} must not be negative", NameOf(maximum)))
        End If

        For i = 0 To maximum
            Dim filePath = Path.Combine(directory, String.Format("{0}_{1}.{2}", fileBase, i, fileExtension))
            If Not File.Exists(filePath) Then
                Return filePath
            End If
        Next

        Return ""
    End Function

#Region "Konvertierung ByteArray Routinen"
    ''' <summary>
    ''' Routine zur Konvertierung eines Strings in ein ByteArray
    ''' </summary>
    ''' <param name="str">Der zu konvertierende String</param>
    ''' <param name="length">Die Länge des zu konvertierenden Strings (byteanzahl)</param>
    ''' <param name="offset">Offset in Byte (iArrayOffset)</param>
    ''' <param name="result">Das Zielarray</param>
    Public Sub ToArrayString(str As String, ByVal length As Integer,
                             ByRef offset As Integer, ByRef result() As Byte, codePage As String)

        ' LSet pads with spaces or cuts to exactly length characters, so with a single-byte code
        ' page the encoded field is length bytes. Encoding.GetEncoding throws when codePage is a
        ' name it does not know.
        str = LSet(str, length)

        Dim asciiEncoding As Encoding = System.Text.Encoding.GetEncoding(codePage)
        Dim chars = str.ToCharArray()
        Dim bytes = asciiEncoding.GetBytes(chars)

        For Each b As Byte In bytes
            result(offset) = b
            offset += 1
            If offset = length Then
                Exit For
            End If
        Next
    End Sub

    ''' <summary>Konvertiert eine Integer in ein ByteArray und addiert</summary>
    ''' <param name="int">Der zu konvertierende Integer</param>
    ''' <param name="offset">Die aktuelle Position im Ziel-Array</param>
    ''' <param name="result">Das Ziel-Array</param>
    Public Sub ToArrayInteger(int As Integer, ByRef offset As Integer, ByVal result As Byte())
        ' Writes the value little-endian, lowest byte first, and moves offset forward by four, so
        ' 258 becomes 02 01 00 00. result needs room for four bytes from offset, otherwise
        ' IndexOutOfRangeException is raised.
        result(offset) = Convert.ToByte(int And 255)
        offset += 1
        result(offset) = Convert.ToByte((int >> 8) And 255)
        offset += 1
        result(offset) = Convert.ToByte((int >> 16) And 255)
        offset += 1
        result(offset) = Convert.ToByte((int >> 24))
        offset += 1
    End Sub

    ''' <summary>Konvertiert eine Integer in ein ByteArray und addiert</summary>
    ''' <param name="int">Der zu konvertierende Integer</param>
    ''' <param name="offset">Die aktuelle Position im Ziel-Array</param>
    ''' <param name="result">Das Ziel-Array</param>
    Public Sub ToArrayShort(int As Short, ByRef offset As Integer, ByVal result As Byte())
        ' Writes two bytes, low byte first, so 258 becomes 02 01. In Visual Basic the shift binds
        ' tighter than And, so the second byte is (int >> 8) And 255.
        result(offset) = Convert.ToByte((int And 255))
        offset += 1
        result(offset) = Convert.ToByte(int >> 8 And 255)
        offset += 1
    End Sub
    ''' <summary>
    ''' Decodes length bytes from offset with the named code page and moves offset forward by
    ''' length. helparray(length) declares length + 1 elements, so one extra zero byte is decoded.
    ''' The Replace removes it along with any NUL inside the field, and the Trim removes the spaces
    ''' left by LSet padding. Example: the bytes for "AB  " with length 4 give "AB".
    ''' </summary>
    Public Function FromArrayToString(array() As Byte, ByRef offset As Integer, ByVal length As Integer, codePage As String) As String
        Dim helparray(length) As Byte
        System.Array.Copy(array, offset, helparray, 0, length)
        Dim asciiEncoding As Encoding = System.Text.Encoding.GetEncoding(codePage)
        Dim result As String = String.Empty

        Dim chars As Char() = asciiEncoding.GetChars(helparray)
        For Each c As Char In chars
            result += c
        Next
        result = result.Replace(Chr(0), "")
        offset += length
        Return result.Trim(" "c)
    End Function

    ''' <summary>
    ''' Reverses ToArrayInteger. The bytes at offset to offset+3 are read low byte first and
    ''' combined with shifts of 0, 8, 16 and 24, so 02 01 00 00 gives 258. offset moves forward by
    ''' four.
    ''' </summary>
    Public Function FromArrayToInteger(array As Byte(), ByRef offset As Integer) As Integer
        Dim result As Integer = 0
        Dim int As Integer
        Dim shiftBy As Short = 0

        For i As Integer = offset To offset + 3
            int = array(i)
            result += int << shiftBy
            shiftBy = CShort(shiftBy + 8)
        Next

        offset += 4
        Return result
    End Function

    ''' <summary>
    ''' Two-byte counterpart of ToArrayShort: 02 01 gives 258, and offset moves forward by two.
    ''' </summary>
    Public Function FromArrayToShort(array As Byte(), ByRef offset As Integer) As Short
        Dim result As Short = 0
        Dim int As Short
        Dim shiftBy As Short = 0

        For i As Integer = offset To offset + 1
            int = array(i)
            result += CShort(int << (shiftBy And 15))
            shiftBy = CShort(shiftBy + 8)
        Next

        offset += 2
        Return result
    End Function

#End Region

    ''' <summary>
    ''' ACHTUNG!!!! Diese Funktion ist failsafe, es wird also
    ''' IMMER Quatsch zurückgegeben!
    ''' </summary>
    ''' <param name="dt"></param>
    ''' <param name="rowIndex"></param>
    ''' <param name="col"></param>
    ''' <param name="emptyIfNull"></param>
    ''' <returns></returns>
    <Obsolete("Use Method in DataTableUtils. Note, EmptyIfNull is removed, because there are operators for that. Especially, when the default is the unexpected one.", True)>
    Public Function GetFieldAsString(dt As DataTable, rowIndex As Integer, col As Integer,
                                 Optional emptyIfNull As Boolean = True) As String

        ' Obsolete with error True. It looks up the row by index and uses the DataRow overload, so
        ' an out-of-range rowIndex throws from Rows.
        Return GetFieldAsString(dt.Rows(rowIndex), col, emptyIfNull)

    End Function

    ''' <summary>
    ''' Converts the cell to text according to the column DataType: dates as dd.MM.yyyy, the other
    ''' supported types through ToString in the current culture, then the text is trimmed. A null
    ''' cell gives an empty string when emptyIfNull is True and Nothing otherwise. Column types
    ''' outside the listed ones, such as Int64 or Guid, throw NotImplementedException.
    ''' </summary>
    <Obsolete("Use Method in DataTableUtils. Note, EmptyIfNull is removed, because there are operators for that. Especially, when the default is the unexpected one.", True)>
    Public Function GetFieldAsString(row As DataRow, col As Integer, Optional emptyIfNull As Boolean = True) As String
        Dim result As String = If(emptyIfNull, String.Empty, Nothing)

        If row.IsNull(col) Then Return result
        Dim t As Type = row.Table.Columns(col).DataType
        If t Is GetType(String) Then
            result = row.Field(Of String)(col)
        ElseIf t Is GetType(Double) Then
            result = row.Field(Of Double)(col).ToString()
        ElseIf t Is GetType(Decimal) Then
            result = row.Field(Of Decimal)(col).ToString()
        ElseIf t Is GetType(Byte) Then
            result = row.Field(Of Byte)(col).ToString()
        ElseIf t Is GetType(Short) Then
            result = row.Field(Of Short)(col).ToString()
        ElseIf t Is GetType(Integer) Then
            result = row.Field(Of Integer)(col).ToString()
        ElseIf t Is GetType(Date) Then
            result = row.Field(Of Date)(col).ToString("dd.MM.yyyy")
        ElseIf t Is GetType(Boolean) Then
            result = row.Field(Of Boolean)(col).ToString()
        Else
            Throw New NotImplementedException("GetFieldAsString: Der Typ wird noch nicht unterstützt.")
        End If
        If emptyIfNull AndAlso result Is Nothing Then
            result = String.Empty
        End If
        If result <> Nothing Then
            result = result.Trim()
        End If
        Return result
    End Function

    ''' <summary>
    ''' Returns True for Nothing and for rows whose cells are all Nothing or whose text is empty or
    ''' whitespace after ToString. DBNull.Value renders as an empty string, so database nulls count
    ''' as empty. A single non-blank cell makes the row non-empty.
    ''' </summary>
    <Obsolete("Use DataTableUtils.IsEmpty(row). Note, that there Nothing will throw an exception. You could have defined a NullOrEmpty method tough..", True)>
    Public Function IsEmptyDataRow(row As DataRow) As Boolean
        If row Is Nothing Then Return True
        Dim result As Boolean = False
        For Each cell As Object In row.ItemArray
            If Not cell Is Nothing AndAlso
                Not String.IsNullOrWhiteSpace(cell.ToString) Then
                result = True
            End If
        Next
        Return Not result
    End Function

    ''' <summary>
    ''' A null cell gives Nothing. String columns are parsed with DateTime.TryParse in the current
    ''' culture and fall through to Nothing when parsing fails. DateTime columns are returned
    ''' directly, and other column types throw NotImplementedException.
    ''' </summary>
    <Obsolete("Use Method in DataTableUtils", True)>
    Public Function GetFieldAsDateTime(dt As DataTable, row As Integer, col As Integer) As Date?
        If dt.Rows(row).IsNull(col) Then Return Nothing

        Dim t As Type = dt.Columns(col).DataType
        If t Is GetType(String) Then
            Dim dtm As New DateTime
            If DateTime.TryParse(dt.Rows(row).Field(Of String)(col), dtm) Then Return dtm
        ElseIf t Is GetType(DateTime) Then
            Return dt.Rows(row).Field(Of DateTime)(col)
        Else
            Throw New NotImplementedException("GetFieldAsDateTime: Der Typ wird noch nicht unterstützt.")
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Numeric column values are widened to Decimal. A String column goes through Convert.ToDecimal
    ''' in the current culture, so text such as "abc" throws FormatException instead of returning
    ''' Nothing.
    ''' </summary>
    <Obsolete("Use DataTableUtils.AsDecimal. Note, that the defaultparameter is missing there, because there is an operator for exactly that.", True)>
    Public Function GetFieldAsDecimal(table As DataTable,
                                  rowIndex As Integer, columnIndex As Integer, Optional zeroIfNull As Boolean = False) As Decimal?
        If table.Rows(rowIndex).IsNull(columnIndex) Then Return If(zeroIfNull, 0D, 0D)

        Dim t As Type = table.Columns(columnIndex).DataType
        If t Is GetType(Double) Then
            Dim s = table.Rows(rowIndex).Field(Of Double)(columnIndex)
            Return Convert.ToDecimal(s)
        ElseIf t Is GetType(Decimal) Then
            Return table.Rows(rowIndex).Field(Of Decimal)(columnIndex)
        ElseIf t Is GetType(Byte) Then
            Dim s = table.Rows(rowIndex).Field(Of Byte)(columnIndex)
            Return Convert.ToDecimal(s)
        ElseIf t Is GetType(Short) Then
            Dim s = table.Rows(rowIndex).Field(Of Short)(columnIndex)
            Return Convert.ToDecimal(s)
        ElseIf t Is GetType(Integer) Then
            Dim s = table.Rows(rowIndex).Field(Of Integer)(columnIndex)
            Return Convert.ToDecimal(s)
        ElseIf t Is GetType(String) Then
            Dim s = table.Rows(rowIndex).Field(Of String)(columnIndex)
            Return Convert.ToDecimal(s)
        Else
            Throw New NotImplementedException("GetFieldAsDecimal: Der Typ wird noch nicht unterstützt.")
        End If
    End Function

    <Obsolete("Use DataTableUtils.AsDouble. Note, that the defaultparameter is missing there, because there is an operator for exactly that.", True)>
    Public Function GetFieldAsDouble(table As DataTable,
                                  rowIndex As Integer, columnIndex As Integer, Optional zeroIfNull As Boolean = False) As Double?
        Dim res As Double? = Nothing

        If table.Rows(rowIndex).IsNull(columnIndex) Then Return If(zeroIfNull, 0.0, Nothing)

        Dim t As Type = table.Columns(columnIndex).DataType
        If t Is GetType(Decimal) Then
            Dim s = table.Rows(rowIndex).Field(Of Decimal)(columnIndex)
            res = Convert.ToDouble(s)
        ElseIf t Is GetType(Double) Then
            res = table.Rows(rowIndex).Field(Of Double)(columnIndex)
        ElseIf t Is GetType(Byte) Then
            Dim s = table.Rows(rowIndex).Field(Of Byte)(columnIndex)
            res = Convert.ToDouble(s)
        ElseIf t Is GetType(Short) Then
            Dim s = table.Rows(rowIndex).Field(Of Short)(columnIndex)
            res = Convert.ToDouble(s)
        ElseIf t Is GetType(Integer) Then
            Dim s = table.Rows(rowIndex).Field(Of Integer)(columnIndex)
            res = Convert.ToDouble(s)
        ElseIf t Is GetType(String) Then
            Dim s = table.Rows(rowIndex).Field(Of String)(columnIndex)
            Try
                res = Convert.ToDouble(s)
            Catch ex As Exception
                ' Das nochmal probieren -> es gibt strings ohne tabs, die val aber trotzdem
                ' nicht beherrscht.
                res = ConvertStrToVal(s)
            End Try
        Else
            Throw New NotImplementedException("GetFieldAsDouble: Der Typ wird noch nicht unterstützt.")
        End If

        Return res
    End Function

    ''' <summary>
    ''' Convert.ToByte rounds a Double to the nearest integer, with ties going to even, so 2.5 gives
    ''' 2. It throws OverflowException outside 0 to 255. String columns are parsed culture-aware and
    ''' throw FormatException for non-numeric text.
    ''' </summary>
    <Obsolete("Use DataTableUtils.AsByte. Note, that the optional parameter is missing, because you have an operator for that", True)>
    Public Function GetFieldAsByte(dt As DataTable, row As Integer, col As Integer, Optional zeroIfNull As Boolean = False) As Byte?
        If dt.Rows(row).IsNull(col) Then Return If(zeroIfNull, CByte(0), CByte(0))

        Dim t As Type = dt.Columns(col).DataType
        If t Is GetType(Double) Then
            Dim s = dt.Rows(row).Field(Of Double)(col)
            Return Convert.ToByte(s)
        ElseIf t Is GetType(Byte) Then
            Return dt.Rows(row).Field(Of Byte)(col)
        ElseIf t Is GetType(Short) Then
            Dim s As Integer = dt.Rows(row).Field(Of Short)(col)
            Return Convert.ToByte(s)
        ElseIf t Is GetType(Integer) Then
            Dim s = dt.Rows(row).Field(Of Integer)(col)
            Return Convert.ToByte(s)
        ElseIf t Is GetType(String) Then
            Dim s = dt.Rows(row).Field(Of String)(col)
            Return Convert.ToByte(s)
        Else
            Throw New NotImplementedException("GetFieldAsByte: Der Typ wird noch nicht unterstützt.")
        End If

    End Function

    ''' <summary>
    ''' Double columns follow the same rounding rule as in GetFieldAsByte, so 3.5 gives 4, and
    ''' values outside the Integer range throw OverflowException. Byte and Short columns widen
    ''' without loss.
    ''' </summary>
    <Obsolete("Use DataTableUtils.AsInteger. Note that the optional parameter is missing.", True)>
    Public Function GetFieldAsInteger(dt As DataTable, row As Integer, col As Integer, Optional zeroIfNull As Boolean = False) As Integer?
        If dt.Rows(row).IsNull(col) Then Return If(zeroIfNull, 0, 0)

        Dim t As Type = dt.Columns(col).DataType
        If t Is GetType(Double) Then
            Dim s = dt.Rows(row).Field(Of Double)(col)
            Return Convert.ToInt32(s)
        ElseIf t Is GetType(Byte) Then
            Return CInt(dt.Rows(row).Field(Of Byte)(col))
        ElseIf t Is GetType(Short) Then
            Return CInt(dt.Rows(row).Field(Of Short)(col))
        ElseIf t Is GetType(Integer) Then
            Return dt.Rows(row).Field(Of Integer)(col)
        ElseIf t Is GetType(String) Then
            Dim s = dt.Rows(row).Field(Of String)(col)
            Return Convert.ToInt32(s)
        Else
            Throw New NotImplementedException("GetFieldAsInteger: Der Typ wird noch nicht unterstützt.")
        End If

    End Function

    ''' <summary>
    ''' Reads a number leniently from formatted text. Null, empty or whitespace input gives 0.
    ''' Spaces are removed and only the part before the first tab is kept. A comma marks German
    ''' notation: dots are dropped as thousands separators and the comma becomes the decimal point.
    ''' Any trailing text after the number is cut off before Val parses it. Example: "1.234,56 EUR"
    ''' gives 1234.56, while "1.5", which has no comma, keeps its dot and gives 1.5.
    ''' </summary>
    Public Function ConvertStrToVal(ByVal value As String) As Double

        If String.IsNullOrWhiteSpace(value) Then Return 0

        ' fehler in formatierung, also alles vorbereiten, leerzeichen entfernen, punkte, klammern, alles so egal
        value = value.ReplaceAll(" ", String.Empty)
        If value.Length = 0 Then Return 0.0

        ' Keeps only the first tab-separated column, so "12", a tab and "34" give "12".
        value = Split(value, Chr(9))(0)
        If value.Contains(",") Then
            value = value.ReplaceAll(".", String.Empty)
        End If
        If String.IsNullOrEmpty(value) Then Return 0.0D

        ' value abschneiden, alles was keine 0-9 und ein punkt ist, wird abgeschnitten.
        ' 20130709 Komma noch ersetzen, denn VB 2010 kann damit nicht umgehen.
        value = value.ReplaceAll(",", ".")
        Dim iChar As Integer
        For iChar = 0 To value.Length - 1
            Dim character As String = value.Substring(iChar, 1)
            ' The scan stops at the first character that is neither a digit nor a dot. The cut
            ' below applies only when at least one character passed, so a leading minus sign
            ' (iChar 0) leaves the text whole, and Val still reads "-5" as -5.
            If (character < "0" OrElse character > "9") AndAlso character <> "." Then
                Exit For
            End If
        Next
        If iChar < value.Length AndAlso iChar > 0 Then
            value = value.Substring(0, iChar)
        End If

        ' Val ignores culture, reads the dot as the decimal point and stops at the first character
        ' it cannot use, so "1.2.3" gives 1.2.
        Return Val(value)
    End Function

    ''' <summary>
    ''' Returns the trimmed text and turns Nothing into an empty string.
    ''' </summary>
    Public Function ConvertToUnempty(x As String) As String
        If String.IsNullOrEmpty(x) Then
            Return String.Empty
        Else
            Return x.Trim()
        End If
    End Function

    ''' <summary>
    ''' Repeats Replace until oldValue no longer occurs, so matches created by an earlier
    ''' replacement are handled too. Collapsing double spaces turns four spaces into one, where a
    ''' single Replace would leave two. Nothing or empty input gives an empty string.
    ''' </summary>
    Public Function ReplaceAll(value As String, oldValue As String, newValue As String) As String
        If String.IsNullOrEmpty(value) Then Return String.Empty

        While value.IndexOf(oldValue) > -1
            value = value.Replace(oldValue, newValue)
        End While
        Return value
    End Function

    ''' <summary>
    ''' Trims first, then turns each non-breaking space (character 160), each Environment.NewLine
    ''' sequence and each tab inside the text into a space. A run of such characters becomes a run
    ''' of spaces, not a single one.
    ''' </summary>
    Public Function ReplaceWhiteSpaces(value As String) As String
        If String.IsNullOrEmpty(value) Then
            Return ""
        End If
        Return value.Trim().Replace(Convert.ToChar(160), " ").Replace(Environment.NewLine, " ").Replace(vbTab, " ")
    End Function


    ''' <summary>
    ''' TryParse uses the current culture. Only when it fails does Val take over; Val reads a
    ''' leading number with a dot and ignores trailing text, so "12abc" gives 12. The other
    ''' Get…FromString helpers below follow the same pattern.
    ''' </summary>
    Public Function GetSingleFromString(value As String) As Single
        If String.IsNullOrEmpty(value) Then Return 0.0F

        ' tryparse ist besser
        Dim res As Single = 0.0F
        If Single.TryParse(value, res) Then Return res Else Return CSng(Val(value))
    End Function

    Public Function GetDoubleFromString(value As String) As Double
        If String.IsNullOrEmpty(value) Then Return 0.0#

        ' tryparse ist besser
        Dim res As Double = 0.0
        If Double.TryParse(value, res) Then Return res Else Return Val(value)
    End Function

    ''' <summary>
    ''' CInt rounds Val's result with ties going to even, so "2.5", which Integer.TryParse rejects,
    ''' gives 2, and "3x" gives 3.
    ''' </summary>
    Public Function GetIntegerFromString(value As String) As Integer
        If String.IsNullOrEmpty(value) Then Return 0

        ' tryparse ist besser
        Dim res As Integer = 0
        If Integer.TryParse(value, res) Then Return res Else Return CInt(Val(value))
    End Function

    ''' <summary>
    ''' CShort throws OverflowException when Val's result is outside the Short range. For example,
    ''' "40000" fails Short.TryParse and then overflows.
    ''' </summary>
    Public Function GetShortFromString(value As String) As Short
        If String.IsNullOrEmpty(value) Then Return 0

        Dim res As Short = 0
        If Short.TryParse(value, res) Then Return res Else Return CShort(Val(value))
    End Function

    ''' <summary>
    ''' The same applies to Byte: "300" fails TryParse and CByte(300) throws OverflowException, and
    ''' negative text such as "-1" throws as well.
    ''' </summary>
    Public Function GetByteFromString(value As String) As Byte
        If String.IsNullOrEmpty(value) Then Return 0

        Dim res As Byte = 0
        If Byte.TryParse(value, res) Then Return res Else Return CByte(Val(value))
    End Function

    ''' <summary>
    ''' Splits on single spaces and joins the first numberOfToken pieces back together. Repeated
    ''' spaces create empty pieces that count as tokens, so "a  b c" with 2 gives "a " (the piece a
    ''' plus one empty piece). Blank input, including Nothing, is returned unchanged.
    ''' </summary>
    Public Function GetFirstXTokenFromString(value As String, numberOfToken As Integer) As String
        If String.IsNullOrWhiteSpace(value) Then Return value
        Dim token As String() = value.Split(" "c)
        If token.Length = 1 Then
            Return value
        Else
            Return String.Join(" ", token, 0, Math.Min(numberOfToken, token.Length))
        End If
    End Function

    ''' <summary>
    ''' If parameter 85 is set (checked with text comparison), the DB location is chosen. Otherwise
    ''' the runtime conversion state for DMS_ext decides: ZVTneu when that state is reached, ZVT
    ''' when it is not.
    ''' </summary>
    Friend Function GetDefaultSpeicherort() As ZvTypes.ZvDatenSpeicherOrtEnum
        Dim parUseP85Pfad = Parameter.IsSet(85, CompareMethod.Text)
        Dim speicherort As ZvTypes.ZvDatenSpeicherOrtEnum
        If parUseP85Pfad Then
            speicherort = ZvTypes.ZvDatenSpeicherOrtEnum.DB
        Else
            speicherort = CType(If(RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.DMS_ext), ZvTypes.ZvDatenSpeicherOrtEnum.ZVTneu, ZvTypes.ZvDatenSpeicherOrtEnum.ZVT), ZvTypes.ZvDatenSpeicherOrtEnum)
        End If
        Return speicherort
    End Function

    ''' <summary>
    ''' Uses RAPlatz.sPoolPath from RARuntime.Instance as the base folder.
    ''' </summary>
    Friend Function GetDataPath(speicherort As ZvTypes.ZvDatenSpeicherOrtEnum) As String
        Return Utils.GetDataPath(speicherort, RARuntime.Instance.RAPlatz.sPoolPath)
    End Function

    ''' <summary>
    ''' Resolves Default through GetDefaultSpeicherort first. Then ZVT and DB both map to the zvt
    ''' subfolder of poolPath and ZVTneu maps to zvtneu, so pool path P with DB gives P\zvt. Any
    ''' other value throws NotSupportedException.
    ''' </summary>
    Friend Function GetDataPath(speicherort As ZvTypes.ZvDatenSpeicherOrtEnum, poolPath As String) As String
        If speicherort = ZvTypes.ZvDatenSpeicherOrtEnum.Default Then
            speicherort = Utils.GetDefaultSpeicherort
        End If
        Dim dataPath As String
        Select Case speicherort
            Case ZvTypes.ZvDatenSpeicherOrtEnum.ZVT
                dataPath = IO.Path.Combine(poolPath, "zvt")
            Case ZvTypes.ZvDatenSpeicherOrtEnum.ZVTneu
                dataPath = IO.Path.Combine(poolPath, "zvtneu")
            Case ZvTypes.ZvDatenSpeicherOrtEnum.DB
                dataPath = IO.Path.Combine(poolPath, "zvt")
            Case Else
                Throw New NotSupportedException(String.Format("Speicherort {0} nicht unterstützt.", speicherort))
        End Select
        Return dataPath
    End Function

    ''' <summary>
    ''' Liefert das Poolverzeichnis nur, wenn es nicht der Poolpfad ist
    ''' </summary>
    ''' <returns>Leerstring bei Datverzeichnis, sonst bmp</returns>
    ''' <remarks>fuer die tabelle zv_alisten_documents</remarks>
    Friend Function GetPoolDir() As String
        Dim rt As RARuntime = RARuntime.Instance
        Dim pooldir As String = String.Empty
        ' The comparison ignores case (CompareMethod.Text), so a pool path that differs from the
        ' data path only in case counts as equal and gives an empty string.
        If StrComp(rt.RAPlatz.sPoolPath, rt.RAPlatz.sDatPath, CompareMethod.Text) <> 0 Then
            pooldir = rt.RAStripPath(rt.RAPlatz.sPoolPath)
        End If
        Return pooldir
    End Function

    ''' <summary>
    ''' Builds basePath\prefix + file number + suffix + extension. Slashes in AsFileControlFormat
    ''' become underscores, and a dot is added to extension when it is missing. A Nothing prefix or
    ''' suffix concatenates as empty, but extension must not be Nothing, because StartsWith is
    ''' called on it. If the file exists, _1, _2 and so on are appended before the extension until a
    ''' free name is found.
    ''' </summary>
    Public Function GetUniquePath(basePath As String, aktennummer As ZvAktennummer, [extension] As String, Optional prefix As String = Nothing, Optional suffix As String = Nothing) As String

        Dim asFileName As String = aktennummer.AsFileControlFormat.Replace("/", "_")
        If Not [extension].StartsWith(".") Then [extension] = "." & [extension]
        basePath = System.IO.Path.Combine(basePath, prefix & asFileName & suffix)
        Dim filePath = $"{basePath}{[extension]}"
        Dim counter = 0
        While System.IO.File.Exists(filePath)
            counter += 1
            filePath = $"{basePath & "_" & counter.ToString()}{[extension]}"
        End While
        Return filePath
    End Function

    ''' <summary>
    ''' Keeps ASCII letters, digits, hyphens and underscores and replaces every other character with
    ''' one underscore, so the length does not change: "ä b.pdf" gives "__b_pdf". result must not be
    ''' Nothing.
    ''' </summary>
    Public Function RemoveUnwantedCharacters(result As String) As String

        Dim ret = "-0123456789_abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZ"

        Dim sb As New StringBuilder()
        For i = 0 To result.Length - 1
            Dim c = result(i).ToString()
            If ret.Contains(c) Then
                sb.Append(c)
            Else
                sb.Append("_")
            End If
        Next
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' ChangeExtension puts extension on basePath\prefix+suffix. On a clash the retry name is
    ''' formatted with a trailing dot, so ChangeExtension replaces that empty extension and produces
    ''' name_1.ext, name_2.ext and so on.
    ''' </summary>
    Public Function GetUniquePath(basePath As String, prefix As String, suffix As String, [extension] As String) As String
        ' suffix beinhaltet z.B. kontrollblatt
        basePath = System.IO.Path.Combine(basePath, prefix & suffix)
        Dim filePath = System.IO.Path.ChangeExtension(basePath, [extension])
        Dim counter = 0
        While System.IO.File.Exists(filePath)
            counter += 1
            filePath = System.IO.Path.ChangeExtension(String.Format("{0}_{1}.", basePath, counter), [extension])
        End While
        Return filePath
    End Function

    ''' <summary>
    ''' Obsolete with error True. Splits a file name at its last underscore. The digits after it
    ''' form the file number (at most four). An optional minus or plus followed by up to two digits
    ''' becomes the sub-file number or rt. The digits directly before the underscore form the year
    ''' part (at most five), and the text before those digits is the prefix. Example:
    ''' brief13061_1234-01 gives prefix brief, year digits 13061, number 1234 and sub-file 01.
    ''' </summary>
    <Obsolete("use GetZvAktennummerFromUniquePath", True)>
    Public Sub DisassembleUniquePath(uniquePath As String, ByRef basePath As String, ByRef aktennummer As String, ByRef [extension] As String, ByRef prefix As String, ByRef suffix As String)
        '  20100528 Stichtag erweitert, dort kam "_"+akt+ext nicht mit
        '  20160307 obsolete gemacht, Aktnr.-Parsing problematisch bei negativen Zahlen. Deshalb die Neue Funktion GetZvAktennummerFromUniquePath

        basePath = System.IO.Path.GetDirectoryName(uniquePath)
        [extension] = System.IO.Path.GetExtension(uniquePath)
        aktennummer = ""
        prefix = ""
        suffix = ""

        Dim name As String = System.IO.Path.GetFileNameWithoutExtension(uniquePath)

        ' wenn _ nicht vorkommt, dann ist das alles prefix (ohne aktnummer)
        Dim pos As Integer = name.LastIndexOf("_")

        If pos < 0 Then
            ' no _ , so prefix 
            prefix = name
            Return
        End If

        ' auf jeden fall prefix
        ' aktennummer berechnnen, fall diese da ist
        prefix = name

        Dim rt As String = ""
        Dim laufendeNummer As String = ""
        Dim jahrgang As String = ""
        Dim unterAktennummer As String = ""

        ' 20130216 anpassung an die 5-stellige aktnr. dazu prüfen, ob folgende zeichen zahlen sind
        Dim i = pos + 1

        ' Reads consecutive digits after the underscore one character at a time and stops at the
        ' first character that is not a digit.
        While i <= name.Length - 1
            Dim z As Integer = 0
            If Not Integer.TryParse(CStr(name(i)), z) Then Exit While
            laufendeNummer &= name(i)
            i += 1
        End While
        ' ist immer max 4 ziffern, wird abgeschnitten, denn alles was länger scheint ein strichtagJJJJ zu sein.
        If laufendeNummer.Length > 4 Then
            laufendeNummer = laufendeNummer.Remove(4)
        End If

        Dim pos2 As Integer = pos + laufendeNummer.Length + 1   ' also nach nr nach +-

        If pos2 < name.Length Then
            Dim op = pos2
            ' eben nach op sind + oder -, dann zahlen dazu
            Dim strZahlplus As String = ""
            If name(op) = "-" OrElse name(op) = "+" Then
                For i = op + 1 To name.Length - 1
                    Dim z As Integer = 0
                    If Not Integer.TryParse(CStr(name(i)), z) Then Exit For
                    strZahlplus &= name(i)
                Next
                ' konto (bisher) immer max 2 ziffern, wird abgeschnitten, denn alles was länger scheint ein kontostand zu sein.
                If strZahlplus.Length > 2 Then
                    strZahlplus = strZahlplus.Remove(2)
                End If
                If name(op) = "-" Then
                    unterAktennummer = strZahlplus
                ElseIf name(op) = "+" Then
                    rt = strZahlplus
                End If
                pos2 = op + suffix.Length + 1
            End If
        End If

        ' Walks backwards from the underscore and prepends digits until a non-digit is reached, so
        ' the year digits keep their original order.
        For i = pos - 1 To 0 Step -1
            ' alles bis hierher ist fehlendes prefix, kann aber durch _ ergänzt sein.
            Dim z As Integer = 0
            If Not Integer.TryParse(CStr(name(i)), z) Then Exit For
            jahrgang = name(i) & jahrgang
        Next
        ' root sind immer max 5 ziffern
        If jahrgang.Length > 5 Then jahrgang = jahrgang.Remove(5)

        Dim rtnumber As Integer = 0
        If Not String.IsNullOrEmpty(rt) Then rtnumber = Integer.Parse(rt)
        ' A file number is built only when both the year digits and the number digits were found.
        ' Otherwise aktennummer stays empty, while prefix and suffix are still set.
        If jahrgang.Length > 0 AndAlso laufendeNummer.Length > 0 Then
            aktennummer = New ZvAktennummer(Integer.Parse(jahrgang), Integer.Parse(laufendeNummer), If(String.IsNullOrEmpty(rt), 0, Integer.Parse(rt)), unterAktennummer).AsFileControlFormat
        End If
        prefix = name.Substring(0, pos - jahrgang.Length)
        suffix = name.Substring(pos2)

    End Sub


    ''' <summary>
    ''' Extracts the first number_year group from the file name. The lazy leading .*? lets the
    ''' earliest match win, the year is four or two digits, and optional -digits and +digits groups
    ''' may follow. Example: brief_123_2017-01.pdf matches number 123 and year 2017. Names without
    ''' such a group, or with numbers too large for Integer, give Nothing.
    ''' </summary>
    Public Function GetZvAktennummerFromUniquePath(filepath As String) As ZvAktennummer

        ' Die genauen Infos zur Aktennummer sollen aus dem ZV-Controlblatt
        ' ausgelesen werden. Dieser Aufbau
        ' <prefix>_<aktennummer>_<prefix>.pdf muss zwingend eingehalten werden

        ' wir wollen die Aktennummer ermitteln
        Dim filename As String = System.IO.Path.GetFileNameWithoutExtension(filepath)
        ' <aktennummerncode sample>13061_1_05676-1001
        Const aktRegex As String =
            "^.*?(?<aktennummer>(?<lfd>\d+)_(?<year>\d{4}|\d{2})(-(?<ukto>\d+))?(\+(?<ua>\d+))?)"
        Dim matcher As New Regex(aktRegex)
        Dim m = matcher.Match(filename)
        If m.Success Then
            Dim linr As Integer = 0
            Dim year As Integer = 0
            If Integer.TryParse(m.Groups("lfd").Value, linr) AndAlso
            Integer.TryParse(m.Groups("year").Value, year) Then
                ' Two-digit years are widened by Aktennummer.AsFourDigitYear. Four-digit values
                ' are used as written.
                If year < 100 Then
                    year = Aktennummer.AsFourDigitYear(year)
                End If
                Dim sja As Integer = 0 : Integer.TryParse(m.Groups("year").Value, sja)
                Dim uakonto As String = m.Groups("ukto").Value
                Return New ZvAktennummer(linr, year, sja, Nothing)
            End If
        End If

        Return Nothing

    End Function

#Region "fo pro sekunde"
    ''' <summary>
    ''' Formats the span between two seconds-of-day values in German units. An end before the start
    ''' is treated as falling on the next day by adding 86400 seconds. Example: start 86000 and end
    ''' 400 give 800 seconds, shown as "13 Minuten 20 Sekunden".
    ''' </summary>
    Private Function GetTimeDiffAsString(startSecond As Double, endSecond As Double) As String
        If endSecond < startSecond Then
            endSecond = (24.0# * 3600.0#) + endSecond ' ein tag
        End If
        Dim result As String = String.Empty
        Dim iTageF, iStundenF, iMinutenF, iSekundenF As Double

        Dim secondString As String = "{0:0} Sekunde"
        iTageF = 0
        iStundenF = 0
        iMinutenF = 0

        ' Berechnungen
        iSekundenF = endSecond - startSecond

        ' Spans under a minute keep two decimals and the plural unit. Longer spans are split into
        ' days, hours and minutes, with whole seconds left over. Example: 3725 seconds give "1
        ' Stunde 2 Minuten 5 Sekunden".
        Select Case iSekundenF
            Case Is < 60
                secondString = "{0:0.00} Sekunden"
            Case Is < 3600
                iMinutenF = Math.Floor(iSekundenF / 60)
                iSekundenF -= (iMinutenF * 60)
            Case Is < (24 * 3600)
                iStundenF = Math.Floor(iSekundenF / 3600)
                iSekundenF -= (iStundenF * 3600)
                iMinutenF = Math.Floor(iSekundenF / 60)
                iSekundenF -= (iMinutenF * 60)
            Case Else
                iTageF = Math.Floor(iSekundenF / (24 * 3600))
                iSekundenF -= (iTageF * (24 * 3600))
                iStundenF = Math.Floor(iSekundenF / 3600)
                iSekundenF -= (iStundenF * 3600)
                iMinutenF = Math.Floor(iSekundenF / 60)
                iSekundenF -= (iMinutenF * 60)
        End Select

        ' Zeithack
        If iTageF > 0 Then
            ' Each unit gets its plural ending only from 2 upward, and units that are zero are
            ' left out of the text.
            result += iTageF & " Tag" & If(iTageF < 2, " ", "e ")
        End If
        If iStundenF > 0 Then
            result += iStundenF & " Stunde" & If(iStundenF < 2, " ", "n ")
        End If
        If iMinutenF > 0 Then
            result += iMinutenF & " Minute" & If(iMinutenF < 2, " ", "n ")
        End If
        result += String.Format(secondString, iSekundenF)
        ' The seconds unit gets its plural n here only when at least one minute was printed and
        ' more than one second remains. So 121 seconds give "2 Minuten 1 Sekunde".
        If iMinutenF >= 1 AndAlso iSekundenF > 1 Then
            result += "n"
        End If

        Return result.Trim()
    End Function

    ''' <summary>
    ''' Puts the account count in front of the duration text. The singular ending is used only for
    ''' exactly one, so 0 and 2 both take the plural. Example: 2, 100 and 112 give "2
    ''' Forderungskonten (12.00 Sekunden)", with the decimal separator of the current culture.
    ''' </summary>
    Public Function GetFokosPerSecond(anzahlKonten As Integer,
                                      startSecond As Double, endSecond As Double) As String
        Dim result As New System.Text.StringBuilder(String.Format("{0} Forderungskont", anzahlKonten))
        result.Append(If(anzahlKonten = 1, "o ", "en "))
        result.Append("(" & GetTimeDiffAsString(startSecond, endSecond) & ")")
        Return result.ToString()
    End Function

#End Region

    ''' <summary>
    ''' Picks one of two texts by a condition. The two-argument overload below gives an empty string
    ''' when the condition is False.
    ''' </summary>
    Public Function IfAddText(bCondition As Boolean, sTextIfTrue As String, sTextIfFalse As String) As String
        If bCondition Then
            Return sTextIfTrue
        End If

        Return sTextIfFalse
    End Function

    Public Function IfAddText(bCondition As Boolean, sTextIfTrue As String) As String
        Return IfAddText(bCondition, sTextIfTrue, String.Empty)
    End Function

    <Obsolete("Diese Methode funktioniert nicht.")>
    Public Sub VariablenLeersetzen(ParamArray parameter() As Object)
        For Each p As Object In parameter
            If VarType(p) = VariantType.String Then
                p = String.Empty
            ElseIf IsNumeric(p) Then
                p = 0
            End If
        Next
    End Sub

    ''' <summary>
    ''' Tests the RARMXStatus bits in a fixed order: 128 first, then 8, then 16. A status with both
    ''' 8 and 16 set (24) therefore yields 7.
    ''' </summary>
    Public Function GetSelvoLioVersion() As Integer
        Dim rt As RARuntime = RARuntime.Instance
        If (rt.RARMXStatus And 128) = 128 Then Return 8
        If (rt.RARMXStatus And 8) = 8 Then Return 7
        If (rt.RARMXStatus And 16) = 16 Then Return 6
        ' 20100927 immo muss ohne gateway funktionieren, deshalb default auf 7 setzen!!!
        Return 7
    End Function

    Public Function IsSelvoLioKompakt() As Boolean
        Dim rt As RARuntime = RARuntime.Instance
        ' True only when GetSelvoLioVersion reports 7 or 8 and RADat entry 656 contains an I.
        Return GetSelvoLioVersion() >= 7 AndAlso InStr(rt.RADat(656), "I") > 0
    End Function

    Public Function IsOutlookInstalled() As Boolean
        ' Any non-empty version string reported by ComUtils counts as installed.
        Return Not String.IsNullOrEmpty(ComUtils.GetOutlookVersion())
    End Function

    Public Function IsEBriefInstalled() As Boolean
        Dim version = GetSelvoLioVersion()
        ' GetSelvoLioVersion returns only 6, 7 or 8, so RAEBrief is consulted only for 6.
        If version >= 7 Then
            Return True
        Else
            ' For version 6 the answer comes from a new RAEBrief instance on every call.
            Dim ebrief As New RAEBrief()
            Return ebrief.IstDerRaEPostBriefInstalliert()
        End If
    End Function

#Region "Vergleich zweier Listen"
    ''' <summary>
    ''' Result values of CompareTwoCollections. The StartsWith names put the longer collection
    ''' first, so SecondStartsWithFirst means that second begins with all of first.
    ''' </summary>
    Public Enum OrderedCollectionCompareResult
        None = 0
        Equal = 1
        FirstStartsWithSecond = 2
        SecondStartsWithFirst = 3
        DifferingOrder = 4
        Unequal = 5
    End Enum

    ''' <summary>
    ''' Compares elements pairwise by position up to the shorter count. If all those pairs match,
    ''' equal counts give Equal; otherwise the longer collection starts with the shorter one, so
    ''' [1,2] against [1,2,3] gives SecondStartsWithFirst. An empty first against a non-empty second
    ''' also counts as a prefix.
    ''' </summary>
    Public Function CompareTwoCollections(Of T)(
                                             first As ICollection(Of T), second As ICollection(Of T),
                                             comparer As Func(Of T, T, Boolean)) As OrderedCollectionCompareResult

        SystemExtensions.ThrowIfNull(first, NameOf(first))
        SystemExtensions.ThrowIfNull(second, NameOf(second))
        SystemExtensions.ThrowIfNull(comparer, NameOf(comparer))

        ' erster check, welche vergleichen -> nur bis min-count die reihenfolge checken
        Dim sameCount As Boolean = (first.Count = second.Count)
        ' count holds whichever collection is shorter; only its Count is used, as the loop bound.
        Dim count = If(first.Count <= second.Count, first, second)
        Dim sameOrder As Boolean = True
        For i = 0 To count.Count - 1
            If Not comparer(first(i), second(i)) Then
                sameOrder = False
                Exit For
            End If
        Next
        If sameOrder Then
            If sameCount Then
                Return OrderedCollectionCompareResult.Equal
            Else
                If first.Count < second.Count Then
                    Return OrderedCollectionCompareResult.SecondStartsWithFirst
                Else
                    Return OrderedCollectionCompareResult.FirstStartsWithSecond
                End If
            End If
        Else
            ' When a positional mismatch exists but the counts agree, each element of first only
            ' has to match some element of second. How often an element occurs is not compared, so
            ' [a,a,b] against [a,b,b] gives DifferingOrder. Different counts together with a
            ' mismatch always give Unequal.
            If sameCount Then
                Dim foundDifference As Boolean = False
                For Each item In first
                    If Not second.Any(Function(element) comparer(item, element)) Then
                        foundDifference = True
                        Exit For
                    End If
                Next

                If Not foundDifference Then
                    Return OrderedCollectionCompareResult.DifferingOrder
                End If
            End If
        End If

        Return OrderedCollectionCompareResult.Unequal
    End Function

#End Region

    ''' <summary>
    ''' The call has no effect at run time: GetType(T) always yields a Type object, so the exception
    ''' branch is never reached.
    ''' </summary>
    Public Sub EnsureStaticReference(Of T)()
        If GetType(T) Is Nothing Then
            Throw New Exception("This code is used to ensure that the compiler will include assembly")
        End If
    End Sub

    ''' <summary>
    ''' Tries to open the file for reading and writing with no sharing. Any IOException, such as a
    ''' sharing violation caused by another open handle, gives True. FileNotFoundException derives
    ''' from IOException, so a missing file also reports True. An UnauthorizedAccessException, for
    ''' example on a read-only file, passes up to the caller. The Finally closes the stream when the
    ''' open succeeded.
    ''' </summary>
    Public Function IsFileInUse(file As FileInfo) As Boolean
        Dim stream As FileStream = Nothing

        Try
            stream = file.Open(FileMode.Open, FileAccess.ReadWrite, FileShare.None)
        Catch ex As IOException
            Return True
        Finally
            If stream IsNot Nothing Then
                stream.Close()
            End If
        End Try

        Return False
    End Function

End Module

End Namespace
