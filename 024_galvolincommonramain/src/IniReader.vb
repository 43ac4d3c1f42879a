' Loads an INI-style text file into memory as a case-insensitive map from section name to a
' case-insensitive map of entry name to value. Callers can query and change that map, write it
' back, or render it as XML. Loading runs in a fixed order: the file's lines are read once, every
' section header is collected first, each section's entries are then gathered by rescanning the
' lines, and finally the dirty flag is cleared. Each mutating method sets the dirty flag, and
' saving writes only while that flag is set. The file is rebuilt purely from the dictionaries, so
' comments and blank lines from the source are not kept.
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions


''' <summary>
''' Allows reading and writing of ini-files (config-files)
''' </summary>
Public Class IniReader
    Inherits Dictionary(Of String, Dictionary(Of String, String))
    Implements IDisposable

    ''' <summary>
    ''' Dispose only records that it has run; each read and save opens and closes the file within
    ''' the call.
    ''' </summary>
    Private _isDisposed As Boolean

    Public Overloads Sub Dispose(ByVal disposing As Boolean)
        If _isDisposed Then
            Return
        End If

        _isDisposed = True
    End Sub
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Runs Dispose(False) when the object is collected without an explicit Dispose; the public
    ''' Dispose prevents this through SuppressFinalize.
    ''' </summary>
    Protected Overrides Sub Finalize()
        Dispose(False)
    End Sub

    Public Sub New()
        ' Section names are compared ignoring case with the shared comparer, so "[Db]" and "[DB]"
        ' address the same section. This instance starts empty and has no file until
        ' ReadIni(fileName) is called.
        MyBase.New(_keyAndValueComparer)
    End Sub

    Private _isDirty As Boolean

    ''' <summary>
    ''' Both # and ; start a comment. The patterns below and the comment-line test in AddEntries
    ''' embed this string, and instance field initializers run in declaration order, so it must stay
    ''' declared above them.
    ''' </summary>
    Private _commentCharacters As String = "#;"

    Private _lines() As String

    ''' <summary>
    ''' Filename, only for reference
    ''' </summary>
    Private _file As String = ""

    ''' <summary>
    ''' This optional trailing comment group is appended to the header pattern, so a header such as
    ''' "[Db] ; main" still matches and its comment text is captured separately.
    ''' </summary>
    Private _regCommentStr As String = "(\s*[" & _commentCharacters & "](?<comment>.*))?"

    ' Regexpattern describing Entry=Value
    Private _regEntry As New Regex("^[ \t]*(?<entry>([^=])+)=(?<value>([^=" & _commentCharacters & "])+)" & _
        _regCommentStr & "$")

    ' Regexpattern describing [Sectionname]
    Private _regCaption As New Regex("^[ \t]*(\[(?<caption>([^\]])+)\]){1}\s*" & _regCommentStr & "$")
    ''' <summary>
    ''' Used for both reading and writing; the file constructor replaces it unless Nothing is
    ''' passed.
    ''' </summary>
    Private _encoding As System.Text.Encoding = System.Text.Encoding.Default
    ''' <summary>
    ''' Comparer that both Key and Value uses
    ''' </summary>
    Private Shared ReadOnly _keyAndValueComparer As StringComparer = StringComparer.OrdinalIgnoreCase


    ' Keys will be uppercase. return value -->> get, set
    Private _keyToUpper As Boolean

    ' Values will be uppercase. return value -->> get, set
    Private _valueToUpper As Boolean

    ''' <summary>
    ''' Delegates with Encoding.Default, so reading and saving use the system's default encoding.
    ''' </summary>
    Public Sub New(fileName As String, Optional keyToUpper As Boolean = False, Optional valueToUpper As Boolean = False)
        Me.New(fileName, Encoding.Default, keyToUpper, valueToUpper)
    End Sub

    Public Sub New(fileName As String, encoding As System.Text.Encoding, Optional keyToUpper As Boolean = False, Optional valueToUpper As Boolean = False)
        MyBase.New(_keyAndValueComparer)
        ' The resolved path, not the given name, becomes FilePath and the target of Save.
        _file = RAclsPublic.ResolvePath(fileName)
        _keyToUpper = keyToUpper
        _valueToUpper = valueToUpper
        If encoding IsNot Nothing Then
            _encoding = encoding
        End If

        ' The file is parsed at construction; if it does not exist, the reader stays empty without
        ' an error.
        ReadIni()

    End Sub

    ''' <summary>
    ''' Re-parses the current file and discards unsaved changes. If the file no longer exists,
    ''' nothing is cleared and the in-memory data remains.
    ''' </summary>
    Public Sub Refresh()
        ReadIni()
    End Sub

    ''' <summary>
    ''' Unlike the constructor, this takes the name as given. A missing file empties the reader but
    ''' leaves FilePath unchanged and does not set IsDirty.
    ''' </summary>
    Public Sub ReadIni(fileName As String)
        If File.Exists(fileName) Then
            _file = fileName
            ReadIni()
        Else
            MyBase.Clear()
        End If
    End Sub
    ''' <summary>
    ''' Reads ini-file, stores parameters in internal Sectionhandling
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ReadIni()
        ' The existence check guards the whole load, so a missing file leaves the current contents
        ' and InitializedLastWrite untouched.
        If File.Exists(_file) Then
            Call RAclsPublic.Instance.TryMonitorInLogFile("IniReader.ReadIni", _
                                                          True, New String() {"IN", _file})

            FileSystemAccessor.TryAccess(AddressOf ReadIniInternal, 100)

            Call RAclsPublic.Instance.TryMonitorInLogFile("IniReader.ReadIni", _
                                                  New String() {"OUT", _file})
        End If
    End Sub

    Private Sub ReadIniInternal()
        ' The timestamp is taken before the lines are read, so it reflects the file as of this
        ' load; Save does not update it.
        Me.InitializedLastWrite = File.GetLastWriteTimeUtc(_file)
        _lines = File.ReadAllLines(_file, _encoding)
        ReadSections()
    End Sub

    Private Sub ReadSections()
        ' Clear comes first so that sections removed from the file disappear on reload. Headers
        ' must be collected before entries because AddEntries only fills sections that already
        ' exist.
        Me.Clear()
        ReadCaptions()
        ReadEntries()
        ' AddEntries sets the dirty flag on every added entry, so it is reset here to mark freshly
        ' loaded data as unchanged.
        _isDirty = False
    End Sub

    Private Sub ReadCaptions()
        ' Create Sections from Sectionnames
        For Each line As String In _lines
            Dim m As Match = _regCaption.Match(line)
            ' The caption is trimmed, and because the comparer ignores case, "[Db]" followed later
            ' by "[db]" yields one section.
            If m.Success AndAlso Not ContainsKey(m.Groups("caption").Value.Trim) Then
                ' Sectionnames not unique, so only add (overwrite) once.
                Me.Add(m.Groups("caption").Value.Trim(), New Dictionary(Of String, String)(_keyAndValueComparer))
            End If
        Next

    End Sub

    Private Sub ReadEntries()
        ' Fill each section with key=value pairs
        Me.GetCaptions().ForEach(AddressOf AddEntries)
    End Sub

    ''' <summary>
    ''' Rescans all lines for each section. Entries come from the first header line that, after
    ''' trimming, equals "[caption]" ignoring case, and run up to the next line beginning with "[".
    ''' Blank lines and lines whose first non-blank character is # or ; are skipped, and within a
    ''' section the first occurrence of a key wins.
    ''' </summary>
    Private Sub AddEntries(caption As String)
        Dim elements As String()
        Dim active As Boolean = False
        Dim captionSearchee As String = "[" & caption & "]"
        For Each line As String In _lines
            '   ' Disregard commentlines, spaces, tabs
            line = line.Trim()
            If Not String.IsNullOrEmpty(line) Then
                If Not active Then
                    ' Caption found
                    If _keyAndValueComparer.Equals(line, captionSearchee) Then
                        active = True
                    End If
                Else
                    ' All lines between [MySection] and the next [CaptionX] are grouped to [MySection]
                    If line.StartsWith("[", StringComparison.OrdinalIgnoreCase) Then
                        ' break since we reached a new section and the last section has been processed
                        Exit For
                    Else
                        ' Check if not commentline
                        If Not Regex.IsMatch(line, "^[ \t]*[" & _commentCharacters & "]") Then
                            ' Splitting on every '=' decides the branch. "a = b" gives key "a "
                            ' and value " b" with their spaces kept, "flag" gives one element, and
                            ' "Conn=Server=x;Db=y" gives three and is handled by the last branch.
                            elements = line.Split("=".ToCharArray())
                            If elements.Length = 2 Then
                                ' elements[0] = Key, [1] = value
                                If Me.KeyToUpper Then elements(0) = elements(0).ToUpper
                                If Me.ValueToUpper Then elements(1) = elements(1).ToUpper

                                ' Keys are matched ignoring case, so a later "HOST=y" after
                                ' "host=x" in the same section is dropped.
                                If Not Me.ContainsSubKey(caption, elements(0)) Then

                                    If Me.KeyToUpper Then elements(0) = elements(0).ToUpper
                                    If Me.ValueToUpper Then elements(1) = elements(1).ToUpper
                                    MyBase.Item(caption).Add(elements(0), elements(1))
                                    _isDirty = True
                                End If
                            ElseIf elements.Length = 1 Then

                                ' there is no '=' on the line, so this line is a key but contains no value
                                If Not Me.ContainsSubKey(caption, elements(0)) Then
                                    If Me.KeyToUpper Then elements(0) = elements(0).ToUpper
                                    MyBase.Item(caption).Add(elements(0), "")
                                    _isDirty = True
                                End If
                            Else
                                ' Seems the value contains an '='. This can happen for example with connectionstrings
                                ' Key=value=notvalidadded

                                Dim value As String = line.Substring(elements(0).Length + 1)

                                ' The value is everything after the first '='. For
                                ' "Conn=Server=x;Db=y" the key is "Conn" and the value is
                                ' "Server=x;Db=y", with the ';' kept as part of the value.
                                If Me.KeyToUpper Then elements(0) = elements(0).ToUpper
                                If Me.ValueToUpper Then value = value.ToUpper
                                ' elements[0] = Key, value = value
                                If Not ContainsSubKey(caption, elements(0)) Then
                                    MyBase.Item(caption).Add(elements(0), value)
                                    _isDirty = True
                                End If
                            End If
                        End If
                    End If

                End If
            End If
        Next
    End Sub

#Region "Contains"
    ''' <summary>
    ''' Shadows the dictionary's Remove so that removing a section marks the reader dirty. It
    ''' returns False without changing anything when the section is absent.
    ''' </summary>
    Public Shadows Function Remove(key As String) As Boolean
        If ContainsKey(key) Then
            MyBase.Remove(key)
            _isDirty = True
            Return True
        End If
        Return False
    End Function


#End Region

#Region "TryGetValue"
    ''' <summary>
    ''' Gets the names of all sections.
    ''' </summary>
    ''' <returns>
    ''' </returns>
    Public Function GetCaptions() As List(Of String)
        ' Returns a copy of the section names, so loops such as ReadEntries and the save loop
        ' iterate a fixed list while sections are being filled or written.
        Return Me.Keys.ToList
    End Function

    ''' <summary>
    ''' Gets the value associated with the specified key.
    ''' </summary>
    ''' <param name="captionName">The key whose value to get.</param>
    ''' <returns></returns>
    Public Function GetEntries(captionName As String) As Dictionary(Of String, String)
        ' Returned only when the section is missing or the lookup throws, as with a Nothing name;
        ' this empty dictionary is not attached to the reader.
        Dim retVal As New Dictionary(Of String, String)(IniReader._keyAndValueComparer)
        Try
            If Me.ContainsKey(captionName) Then
                ' Returns the live section dictionary, not a copy. Edits made through it change
                ' what Save writes but do not set IsDirty.
                Return MyBase.Item(captionName)
            End If
        Catch
        End Try

        Return retVal

    End Function

#End Region

#Region "Set Values"

    ''' <summary>
    ''' Adds self key/value. Returns true
    ''' </summary>
    ''' <param name="captionName">The section name where to store the key/values</param>
    ''' <param name="entryName">The key to store</param>
    ''' <param name="value">The value to store</param>
    ''' <returns></returns>
    Public Function SetEntry(captionName As String, entryName As String, value As String) As Boolean
        ' Adds or replaces one value and marks the reader dirty even when the value is unchanged;
        ' KeyToUpper and ValueToUpper are not applied here. It returns False only when an
        ' exception occurs, for example with a Nothing section or entry name.
        Try
            Dim sectionExists As Boolean = Me.ContainsKey(captionName)
            If sectionExists AndAlso ContainsSubKey(captionName, entryName) Then
                ' Key exists
                SetSubItemValue(MyBase.Item(captionName), entryName, value)
            ElseIf sectionExists Then
                MyBase.Item(captionName).Add(entryName, value)
            Else
                ' Section does not exists
                Me.Add(captionName, New Dictionary(Of String, String)(_keyAndValueComparer))
                ' After the section is created, the recursive call takes the second branch, adds
                ' the entry and sets the flag again.
                Me.SetEntry(captionName, entryName, value)
            End If
            _isDirty = True
            Return True
        Catch

            Return False
        End Try
    End Function



#End Region

#Region "Delete Values"
    Public Function DeleteEntry(captionName As String, entryName As String) As Boolean
        ' Delete the key from the section
        Try
            If ContainsKey(captionName) AndAlso ContainsSubKey(captionName, entryName) Then
                MyBase.Item(captionName).Remove(entryName)
                _isDirty = True
            End If
            ' True is returned whether or not the entry existed; only an exception yields False.
            Return True
        Catch

            Return False
        End Try
    End Function

    Public Function DeleteSection(captionName As String) As Boolean
        Try
            ' Goes through the shadowing Remove, so an absent section still returns True here,
            ' while an existing one marks the reader dirty.
            Me.Remove(captionName)
            Return True
        Catch

            Return False
        End Try
    End Function

#End Region

#Region "Save"
    ''' <summary>
    ''' Saves the Inifile.
    ''' </summary>
    ''' <returns></returns>
    Public Function Save() As Boolean
        ' Writes to FilePath, the path resolved at construction or set by ReadIni(fileName).
        Return SaveAs(_file)
    End Function

    ''' <summary>
    ''' Saves the Inifile under different name.
    ''' </summary>
    ''' <param name="fileName">Filename to look for</param>
    ''' <returns></returns>
    Public Function SaveAs(fileName As String) As Boolean
        ' Does not change FilePath, so a later Save still targets the original file.
        Try
            Return SaveCaptions(fileName)
        Catch e As Exception
            Return False
        End Try
    End Function

    Private Function SaveCaptions(fileName As String) As Boolean
        Try
            ' When nothing has changed since the last load or save, no file is opened or created
            ' and True is returned. SaveAs on an unmodified reader therefore creates no new file.
            If _isDirty Then

                ' The False argument overwrites an existing file instead of appending to it.
                Using sw As New StreamWriter(fileName, False, _encoding)
                    Me.GetCaptions().ForEach(Function(cap) SaveCaption(cap, fileName, sw))
                    ' The flag is cleared inside the Using block, after every section has been
                    ' passed to SaveCaption, which handles its own errors.
                    _isDirty = False
                End Using
            End If

            Return True
        Catch e As Exception

            Return False
        End Try
    End Function

    Private Function SaveCaption(captionName As String, fileName As String, ByVal sw As StreamWriter) As Boolean
        Try
            ' Sections are written back to back as "[name]" followed by one "key=value" line per
            ' entry. An empty section yields only its header, and a key read from "flag" comes
            ' back as "flag=".
            sw.WriteLine("[" & captionName & "]")
            Dim entries As Dictionary(Of String, String) = Me.GetEntries(captionName)
            If entries.Count > 0 Then

                entries.ToList().ForEach(Function(e) SaveEntry(e, sw))
            End If
            Return True
        Catch e As Exception

            Return False
        End Try
    End Function

    ''' <summary>
    ''' ByRef here only passes the writer reference; the writer itself is not replaced.
    ''' </summary>
    Private Function SaveEntry(kv As KeyValuePair(Of String, String), ByRef sw As StreamWriter) As Boolean
        sw.WriteLine(kv.Key & "=" & kv.Value)
        Return True
    End Function
#End Region

#Region "Convert to XML"

    ''' <summary>
    ''' Builds one XML element per section under a root named rootName, with one child per entry.
    ''' Section "Db" with "Host=srv" under root "cfg" gives
    ''' &lt;cfg&gt;&lt;Db&gt;&lt;Host&gt;srv&lt;/Host&gt;&lt;/Db&gt;&lt;/cfg&gt;. Nothing is
    ''' returned only when building the root fails, for example when rootName is not a valid XML
    ''' name.
    ''' </summary>
    Public Function ToXml(rootName As String) As String
        Try
            Dim doc As New Xml.XmlDocument()
            Dim node As Xml.XmlElement = doc.CreateElement(rootName)
            doc.AppendChild(node)
            Me.GetCaptions().ForEach(Function(cap) AppendCaptionsToXml(cap, doc, node))
            Return doc.OuterXml
        Catch
            Return Nothing
        End Try
    End Function

    Private Function AppendCaptionsToXml(caption As String, doc As Xml.XmlDocument, ByRef root As Xml.XmlElement) As Boolean
        Try
            If ContainsKey(caption) Then
                Dim entries As Dictionary(Of String, String) = GetEntries(caption)

                ' A section name that is not a valid XML name makes CreateElement throw; the catch
                ' below drops that section and the export continues.
                Dim captionNode As Xml.XmlElement = doc.CreateElement(caption)

                root.AppendChild(captionNode)

                If entries.Count > 0 Then
                    entries.ToList().ForEach(Function(e) AppendEntriesToXml(e, doc, captionNode))
                End If
            End If

            Return True
        Catch
            Return False
        End Try

    End Function

    Private Function AppendEntriesToXml(kv As KeyValuePair(Of String, String), doc As Xml.XmlDocument, ByRef parentNode As Xml.XmlElement) As Boolean
        Try
            ' The trimmed key becomes the element name, so an invalid name throws and only this
            ' entry is skipped.
            Dim node As Xml.XmlElement = doc.CreateElement(kv.Key.Trim())
            ' InnerXml parses the value as markup, so a value containing '<' or '&' that is not
            ' well-formed XML throws and the entry is left out.
            node.InnerXml = kv.Value.Trim()
            parentNode.AppendChild(node)
            Return True
        Catch e As Exception
            Return False
        End Try

    End Function

#End Region

#Region "Inspect"

    ''' <summary>
    ''' ByRef is used only for passing; neither argument is reassigned. Both lookups ignore case.
    ''' </summary>
    Private Function ContainsSubKey(ByRef sectionName As String, ByRef entryName As String) As Boolean
        If Me.ContainsKey(sectionName) Then
            Return MyBase.Item(sectionName).ContainsKey(entryName)
        End If
        Return False
    End Function
#End Region

#Region "Private Methods"


    ''' <summary>
    ''' Assigns only when the entry exists, so it never adds one; SetEntry calls it only after
    ''' confirming the key.
    ''' </summary>
    Private Overloads Shared Sub SetSubItemValue(sectionItem As Dictionary(Of String, String), entryName As String, value As String)
        If sectionItem Is Nothing Then
            Throw New ArgumentNullException("sectionItem")
        End If
        If sectionItem.ContainsKey(entryName) Then
            sectionItem(entryName) = value
        End If
    End Sub

#End Region

#Region "Properties"
    '''-------------------------------------------------------------------------------

    ' IsDirty Read/Write Property
    ''' <summary>Gets the IsDirty flag value.</summary>
    Public ReadOnly Property IsDirty() As Boolean
        Get
            ' Set by SetEntry, and by DeleteEntry and Remove when something was removed; cleared
            ' when the file is loaded or saved.
            Return _isDirty
        End Get
    End Property


    ' InitializedLastWrite Property
    Public Property InitializedLastWrite() As DateTime


    ' FilePath Read/Write Property
    ''' <summary>Gets the FilePath value.</summary>
    Public ReadOnly Property FilePath() As String
        Get
            Return _file
        End Get
    End Property


    ' KeyToUpper Read/Write Property
    ''' <summary>Gets/Sets the KeyToUpper value.</summary>
    Public Property KeyToUpper() As Boolean
        Get
            Return _keyToUpper
        End Get
        Set(value As Boolean)
            ' Only affects parsing. Changing it after a load leaves stored keys as they are until
            ' Refresh re-reads the file.
            _keyToUpper = value
        End Set
    End Property


    ' ValueToUpper Read/Write Property
    ''' <summary>Gets/Sets the ValueToUpper value.</summary>
    ''' <remarks></remarks>
    Public Property ValueToUpper() As Boolean
        Get
            Return _valueToUpper
        End Get
        Set(value As Boolean)
            ' Like KeyToUpper, this is applied only while entries are parsed, not by SetEntry.
            _valueToUpper = value
        End Set
    End Property


#End Region


    '''--------------------------------------------------------------------------------
    '''
    ''' <summary>
    ''' Determine whether a specified entry (key) exists.
    ''' </summary>
    '''
    ''' <param name="captionName">
    ''' The caption.
    ''' </param>
    '''
    ''' <returns>
    ''' Return true if the entry (key) exists, else false.
    ''' </returns>
    Default Public ReadOnly Property EntryExists(captionName As String, entryName As String) As Boolean
        Get
            ' Exposed as the two-argument default property, so reader("Db", "Host") yields a
            ' Boolean existence test that ignores case for both names.
            Return ContainsSubKey(captionName, entryName)
        End Get
    End Property


    '''--------------------------------------------------------------------------------
    '''
    ''' <summary>
    ''' Determine whether a specified section exists.
    ''' </summary>
    '''
    ''' <param name="sectionName">
    ''' The section name.
    ''' </param>
    '''
    ''' <returns>
    ''' Return true if the section exists, else false.
    ''' </returns>
    Public ReadOnly Property SectionExists(sectionName As String) As Boolean
        Get
            Return ContainsKey(sectionName)
        End Get
    End Property

    '''--------------------------------------------------------------------------------
    '''
    ''' <summary>
    ''' Gets the entry (key/value pair) for the specified section/entry names.
    ''' </summary>
    '''
    ''' <param name="sectionName">
    ''' The section name.
    ''' </param>
    ''' <param name="entryName">
    ''' The entry name.
    ''' </param>
    '''
    ''' <returns>
    ''' The entry.
    ''' </returns>
    ''' 
    Public ReadOnly Property Entry(sectionName As String, entryName As String) As KeyValuePair(Of String, String)
        Get
            Try
                If Me.ContainsSubKey(sectionName, entryName) Then
                    ' The returned key is the caller's spelling, not the stored one. A missing
                    ' entry yields an empty pair whose Key and Value are Nothing.
                    Return New KeyValuePair(Of String, String)(entryName, MyBase.Item(sectionName).Item(entryName))
                End If
            Catch e As Exception
            End Try
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property Entry(sectionName As String, entryName As String, comparison As StringComparison) As KeyValuePair(Of String, String)
        Get
            Try
                Dim found = Me.Entry(sectionName, entryName)
                ' found.Key is entryName itself whenever the case-insensitive lookup succeeded, so
                ' the found pair is returned then. Otherwise the key is Nothing and the empty pair
                ' is returned.
                If String.Equals(entryName, found.Key, comparison) Then
                    Return found
                End If
            Catch e As Exception
            End Try
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property Entry(sectionName As String, entryName As String, defaultValue As String) As KeyValuePair(Of String, String)
        Get
            Try
                If Me.ContainsSubKey(sectionName, entryName) Then
                    Return New KeyValuePair(Of String, String)(entryName, MyBase.Item(sectionName).Item(entryName))
                Else
                    ' defaultValue is also used when a lookup throws, for example with a Nothing
                    ' name.
                    Return New KeyValuePair(Of String, String)(entryName, defaultValue)
                End If
            Catch e As Exception
                Return New KeyValuePair(Of String, String)(entryName, defaultValue)
            End Try
        End Get
    End Property

    Public ReadOnly Property Entry(sectionName As String, entryName As String, defaultValue As String, comparison As StringComparison) As KeyValuePair(Of String, String)
        Get
            Try

                Dim result = Me.ContainsSubKey(sectionName, entryName)
                ' The pair built here always carries entryName as its key, so this test compares
                ' entryName with itself and leaves result as it is.
                If result AndAlso Not String.Equals(New KeyValuePair(Of String, String)(entryName, MyBase.Item(sectionName).Item(entryName)).Key, entryName) Then
                    result = False
                End If
                If result Then
                    ' Filters the section with the given comparison. With
                    ' StringComparison.Ordinal, a stored key "Host" and a request for "host" pass
                    ' the case-insensitive check above but match nothing here, so Single throws
                    ' and the catch returns defaultValue. On a match, the stored spelling is
                    ' returned as the key.
                    Return (From kv In MyBase.Item(sectionName) Where kv.Key.Equals(entryName, comparison)).Single()
                Else
                    Return New KeyValuePair(Of String, String)(entryName, defaultValue)
                End If

            Catch e As Exception
                Return New KeyValuePair(Of String, String)(entryName, defaultValue)
            End Try
        End Get
    End Property

End Class
