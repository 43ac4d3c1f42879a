' Writes an object out as an XML file with a fixed declaration, a version comment, and namespace
' and schemaLocation attributes on the root, then renders an HTML copy through an embedded XSLT
' stylesheet; it also reads such a file back. In XmlFunctions, the Path property is the shared
' state: xml_serialize may switch it to a free numbered file name, and xml_transform then reads
' that same path and writes the .htm beside it, so the transform has to run after the write.
' XmlFunctions reports failures in message boxes instead of throwing them. Settings keeps groups
' of slash-separated paths in a small XML file: Save takes newline-separated lines from Values,
' while Load uses Values first as the lookup key and then as its output.
#Region "Imports"

Imports System
Imports System.IO
Imports System.Xml
Imports System.Xml.XPath
Imports System.Xml.Xsl
Imports System.Xml.Serialization
Imports System.Reflection
Imports System.Windows.Forms

#End Region ' Imports

Public Class XmlFunctions : Implements _XmlFunctions

    ''' <summary>
    ''' This is the default target. It has no "\RA\" segment, so the version lookup in xml_serialize
    ''' reduces to C:\ plus version.cd.
    ''' </summary>
    Private _Path As String = "C:\EHR.xml"

    ''' <summary>
    ''' Holds and sets the path of the xml file to work with.
    ''' </summary>
    Public Property Path() As String Implements _XmlFunctions.Path
        Get
            Return _Path
        End Get
        Set(ByVal Value As String)
            ' Appends .xml unless the value already ends in .xml or a backslash: C:\out\akte
            ' becomes C:\out\akte.xml, while C:\out\ is kept unchanged; the test is
            ' case-sensitive, so a.XML becomes a.XML.xml.
            If Not (Value.EndsWith(".xml") Or Value.EndsWith("\")) Then
                Value = Value + ".xml"
            End If
            _Path = Value
        End Set
    End Property

    ''' <summary>
    ''' Serializes an object instance to xml string or file.
    ''' </summary>
    ''' <param name="obj">Serializable object to convert to xml.</param>
    ''' <returns>xml string</returns>
    Public Function xml_serialize(ByVal obj As Object) As String Implements _XmlFunctions.xml_serialize

        ' GetType runs before the Try, so a Nothing obj throws straight to the caller with no
        ' message box; the serializer is built for the runtime type, so derived instances
        ' serialize with their own members.
        Dim serializer As New XmlSerializer(obj.GetType)
        Dim xmlString As String = String.Empty
        ' Set only when the basis schema is chosen; xml_transform later uses it to pick one of its
        ' two embedded stylesheets.
        Dim bIsBasis As Boolean = False

        ' serialize object to xml string
        Try
            ' The object is serialized into memory first, so the text can be reshaped as an
            ' XmlDocument before anything is written to disk.
            Dim msee As New System.IO.MemoryStream
            serializer.Serialize(msee, obj)
            Dim srTemp As New System.IO.StreamReader(msee)
            ' The serializer leaves the stream positioned at its end, so the position must go back
            ' to 0 before the text can be read.
            srTemp.BaseStream.Seek(0, SeekOrigin.Begin)
            xmlString = srTemp.ReadToEnd

            Dim xDoc As New XmlDocument
            Dim xDeclaration As XmlNode
            xDoc.LoadXml(xmlString)
            xDeclaration = xDoc.FirstChild
            ' Replaces the serializer's own declaration, which is the first child, with a
            ' 1.0/UTF-8 declaration that matches the UTF8Encoding used when the file is written.
            xDeclaration = xDoc.CreateXmlDeclaration("1.0", "UTF-8", String.Empty)
            xDoc.ReplaceChild(xDeclaration, xDoc.FirstChild)

            ' Cuts _Path after "\RA\" and appends version.cd: D:\App\RA\Akten\x.xml gives
            ' D:\App\RA\version.cd. When the segment is missing, IndexOf returns -1 and the cut
            ' length becomes 3.
            Dim versionPath As String = _Path.Substring(0, _Path.IndexOf("\RA\") + 4) + "version.cd"

            If IO.File.Exists(versionPath) Then
                Dim sr As New IO.StreamReader(versionPath)
                xmlString = sr.ReadToEnd
                sr.Close()
                ' Line breaks are removed and the text is trimmed so the version fits on one
                ' comment line; when the file is missing, ?? is used instead.
                xmlString = xmlString.Replace(Environment.NewLine, String.Empty).Trim
            Else
                xmlString = "??"
            End If
            ' Placing the comment before the root fixes the child order as declaration, comment,
            ' root; the ChildNodes(2) lookups below depend on that order.
            xDoc.InsertBefore(xDoc.CreateComment("Erstellt mit SELVOLIO Version " + xmlString), xDoc.DocumentElement)

            xDeclaration = xDoc.ChildNodes(2)
            With xDeclaration.Attributes
                ' Every attribute the serializer put on the root, including its own namespace
                ' declarations, is dropped and replaced with a fixed set: a default namespace, the
                ' xsi and xdo prefixes, and a schemaLocation.
                .RemoveAll()
                Dim xAttr As XmlAttribute
                xAttr = xDoc.CreateAttribute("xmlns")
                xAttr.Value = "http://www.xjustiz.de"
                .Append(xAttr)
                xAttr = xDoc.CreateAttribute("xmlns:xsi")
                xAttr.Value = "http://www.w3.org/2001/XMLSchema-instance"
                .Append(xAttr)
                xAttr = xDoc.CreateAttribute("xmlns:xdo")
                xAttr.Value = "http://www.xdomea.de"
                .Append(xAttr)

                xAttr = xDoc.CreateAttribute("xsi:schemaLocation", "http://www.w3.org/2001/XMLSchema-instance")
                ' This check succeeds only when obj is an XJustiz_Daten whose list is reachable;
                ' any exception, such as a failed cast or a Nothing list, is swallowed and leaves
                ' the value empty.
                Try
                    If CType(obj, XJustiz_Daten).Fachdaten_RegisterCollection.Count = 0 Then
                        xAttr.Value = "http://www.xjustiz.de xj_0100_basis_1_3.xsd"
                        bIsBasis = True
                    End If
                Catch ex As Exception
                    ' do nothing
                End Try
                ' The register schema is the fallback: it applies when the list has entries or
                ' when the basis check threw.
                If xAttr.Value.Length = 0 Then
                    xAttr.Value = "http://www.xjustiz.de xj_0400_register_1_1_1.xsd"
                End If
                .Append(xAttr)
            End With

            xDoc.ReplaceChild(xDeclaration, xDoc.ChildNodes(2))
            xmlString = xDoc.OuterXml
            ' This step works on the finished text rather than on the DOM. When exactly one
            ' XDOMEA_Daten element exists, its markup loses its default namespace declaration and
            ' each tag gets the xdo prefix; for example, <A><B/></A> becomes
            ' <xdo:A><xdo:B/></xdo:A>, because </A> first turns into <xdo:/A> and is then
            ' corrected to </xdo:A>.
            Dim nl As XmlNodeList = xDoc.GetElementsByTagName("XDOMEA_Daten")
            If nl.Count = 1 Then
                Dim n As String = nl.Item(0).OuterXml
                Dim n2 As String = n
                n2 = n2.Replace(" xmlns=""http://www.xdomea.de""", String.Empty)
                n2 = n2.Replace("<", "<xdo:")
                n2 = n2.Replace("<xdo:/", "</xdo:")
                ' Only the returned and written string carries the prefixes; xDoc itself is left
                ' unchanged.
                xmlString = xDoc.OuterXml.Replace(n, n2)
            End If

        Catch xEx As Exception
            ' Any failure while building the document ends up here: the message shows the inner
            ' exception, if there is one, plus the target path, nothing is written, and an empty
            ' string is returned.
            If xEx.InnerException Is Nothing Then
                MessageBox.Show(xEx.Message & Environment.NewLine & _Path, "Function xml_serialize", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                MessageBox.Show(xEx.Message & Environment.NewLine & xEx.InnerException.Message & Environment.NewLine & _Path, "Function xml_serialize", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
            Return String.Empty
        End Try

        ' save xml string to file
        If IO.File.Exists(_Path) Then
            ' The dialog's default button is No, so pressing Enter saves under a new numbered
            ' name; Yes falls through and overwrites _Path, while Cancel returns an empty string
            ' without writing anything.
            Dim msgRes As DialogResult = MessageBox.Show("Datei existiert bereits." & Environment.NewLine & "Überschreiben?", "Datei speichern", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
            If msgRes = Windows.Forms.DialogResult.Cancel Then
                Return String.Empty

            ElseIf msgRes = Windows.Forms.DialogResult.No Then
                Dim p1 As String = _Path
                ' An existing two-digit suffix is cut off first so that numbering restarts from
                ' the base name: x-03.xml becomes x.xml, which then becomes the pattern x-??.xml.
                If p1 Like "*-##.xml" Then p1 = p1.Substring(0, p1.LastIndexOf("-")) + ".xml"
                p1 = p1.Replace(".xml", "-??.xml")
                Dim c As Integer = 1
                ' Tries x-01.xml, then x-02.xml and so on until a name is free; _Path itself is
                ' reassigned, so the transform and any later call on this instance use the new
                ' name.
                While IO.File.Exists(_Path)
                    _Path = p1.Replace("-??.xml", "-" + c.ToString("00") + ".xml")
                    c = c + 1
                End While
                MessageBox.Show("Datei wird unter " & _Path.Substring(_Path.LastIndexOf("\") + 1) & " gespeichert.", "Datei speichern", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End If
        Try
            ' The file is overwritten rather than appended to, and a UTF8Encoding made with its
            ' default constructor writes no byte order mark.
            Dim sw As New IO.StreamWriter(_Path, False, New System.Text.UTF8Encoding)
            sw.Write(xmlString)
            sw.Close()

            ' Runs only after the writer has closed, because the transform reads the XML back from
            ' _Path.
            xml_transform(bIsBasis)

        Catch exSw As Exception
            ' A write failure is shown, but the built string is still returned, so a non-empty
            ' result does not by itself mean the file exists.
            MessageBox.Show(exSw.Message, "Function xml_serialize", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return xmlString
    End Function

    ''' <summary>
    ''' Deserializes a xml file to an object instance.
    ''' </summary>
    ''' <param name="obj">Serializable object to fill with data of xml file.</param>
    ''' <returns>0 if succesfull; 1 if fails.</returns>
    Public Overloads Function xml_deserialize(ByRef obj As XJustiz_Daten) As Integer Implements _XmlFunctions.xml_deserialize

        ' create serializer instance
        Dim serializer As New XmlSerializer(obj.GetType)

        ' loads xml from file and deserialize to object instance
        Try
            ' obj must not be Nothing on entry, because its runtime type selects the serializer.
            ' On success obj is replaced by a new instance read from _Path as UTF-8, and since the
            ' function has no explicit Return, it yields 0.
            Using sr As New StreamReader(_Path, New System.Text.UTF8Encoding)
                obj = CType(serializer.Deserialize(sr), XJustiz_Daten)
            End Using
        Catch ex As Exception
            ' On any read or XML error, obj keeps the reference it had before the call, the
            ' message shows the path, and 1 is returned.
            If ex.InnerException Is Nothing Then
                MessageBox.Show(ex.Message & Environment.NewLine & _Path, "Function xml_deserialize", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                MessageBox.Show(ex.Message & Environment.NewLine & ex.InnerException.Message & Environment.NewLine & _Path, "Function xml_deserialize", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
            Return 1
        End Try
    End Function

    ''' <summary>
    ''' Transforms the xml file to a html file and saves it in the same directory.
    ''' The xsl style_sheet is read from the assembly.
    ''' </summary>
    Private Function xml_transform(ByVal bBasis As Boolean) As Integer
        ' The stylesheet is loaded anew on every call; nothing is cached between transforms.
        Dim obj As New System.Xml.Xsl.XslTransform
        Dim strm As System.IO.Stream = Nothing
        Try
            Dim objAssembly As System.Reflection.Assembly = Assembly.GetExecutingAssembly
            ' bBasis comes from xml_serialize's schema choice: the basis schema pairs with one
            ' embedded stylesheet and the register schema with the other.
            If bBasis Then
                strm = objAssembly.GetManifestResourceStream("galvolin.bu.egvp.SELVOLIO_E-Klage.xslt")
            Else
                strm = objAssembly.GetManifestResourceStream("galvolin.bu.egvp.SELVOLIO_HR.xslt")
            End If
            objAssembly = Nothing
            ' GetManifestResourceStream returns Nothing for an unknown resource name; the
            ' exception raised by CanRead then goes to the Catch below and is shown like any other
            ' error.
            If strm.CanRead Then
                Using Reader As New XmlTextReader(strm)
                    Dim Doc As New XPathDocument(Reader)
                    Dim resolver As New XmlUrlResolver
                    ' External references in the stylesheet are resolved using the current user's
                    ' default network credentials.
                    resolver.Credentials = System.Net.CredentialCache.DefaultCredentials
                    obj.Load(Doc.CreateNavigator, resolver, Nothing)
                    ' The source is the file just written rather than the in-memory string, so the
                    ' HTML reflects exactly what is on disk.
                    Dim XmlDoc As New XPathDocument(_Path)
                    ' The output goes next to the XML: every .xml in the path is replaced with
                    ' .htm, and the file is written as UTF-16.
                    Using objXmlTextWriter As New XmlTextWriter(_Path.Replace(".xml", ".htm"), New System.Text.UnicodeEncoding)
                        obj.Transform(XmlDoc, Nothing, objXmlTextWriter, Nothing)
                    End Using
                End Using
            End If
        Catch ex As Exception
            If ex.InnerException Is Nothing Then
                MessageBox.Show(ex.Message & Environment.NewLine & _Path, "Function xml_transform", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                MessageBox.Show(ex.Message & Environment.NewLine & ex.InnerException.Message & Environment.NewLine & _Path, "Function xml_transform", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Finally
            ' The resource stream is closed whether or not the transform succeeded.
            If strm IsNot Nothing Then
                strm.Close()
                strm.Dispose()
            End If
        End Try
    End Function

End Class

<System.Runtime.InteropServices.Guid("5900FB3A-57D4-4934-80E2-294B3CAAB2DE"), System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None), System.Runtime.InteropServices.ProgId("SELVOLIO.NET.WIN.EHR.Settings")> _
Public Class Settings : Implements _Settings

    ''' <summary>
    ''' For Save, this holds newline-separated lines; for Load, it holds a group name on the way in
    ''' and that group's inner XML on the way out.
    ''' </summary>
    Private _Values As String
    Private _Path As String

    Public Sub New()
    End Sub

    Public Property Values() As String Implements _Settings.Values
        Get
            Return _Values
        End Get
        Set(ByVal Value As String)
            _Values = Value
        End Set
    End Property

    Public Property Path() As String Implements _Settings.Path
        Get
            Return _Path
        End Get
        Set(ByVal Value As String)
            ' Uses the same .xml completion rule as XmlFunctions.Path.
            If Not (Value.EndsWith(".xml") Or Value.EndsWith("\")) Then
                Value = Value + ".xml"
            End If
            _Path = Value
        End Set
    End Property

    ''' <summary>
    ''' Merges the lines in Values into the file at _Path and rewrites the whole document: if the
    ''' file cannot be loaded, a new Mitteilungsarten document is built instead. Returns True when
    ''' the write succeeds and False when it throws.
    ''' </summary>
    Public Function Save() As Boolean Implements _Settings.Save
        ' saves Values into an xml file

        Dim oDoc As New XmlDocument
        ' preset a node to place output values
        Dim pNode As XmlNode = Nothing
        Dim cNode As XmlNode = Nothing
        Dim nNode As XmlNode = Nothing
        ' load existing file
        Try
            ' The declaration node has no children, so the loop settles on the root element as the
            ' parent for the groups.
            oDoc.Load(_Path)
            ' serach for the output node
            For Each childNode As XmlNode In oDoc.ChildNodes
                If childNode.HasChildNodes Then
                    pNode = childNode
                    Exit For
                End If
            Next
        Catch ex As Exception
            ' failed, create new document
            oDoc.LoadXml("<Mitteilungsarten></Mitteilungsarten>")
            With oDoc
                pNode = .FirstChild
                ' The declaration is inserted before the root, so the root stays in pNode.
                Dim xDeclaration As XmlDeclaration = .CreateXmlDeclaration("1.0", String.Empty, String.Empty)
                .InsertBefore(xDeclaration, pNode)
            End With
        End Try

        ' Splitting on CR and LF as separate characters turns "a" CR LF "b" into a, an empty entry
        ' and b; the Length check below skips the empty entries.
        Dim vcods() As String = _Values.Split(Environment.NewLine.ToCharArray)
        For i As Integer = 0 To vcods.Length - 1
            Dim vcod As String = vcods(i)

            ' only save, if values are present
            If vcod.Length > 0 Then

                ' a value ending with /.. starts a new Mitteilungsart element
                If (Not vcod.StartsWith("../")) And (vcod.EndsWith("/..")) Then
                    ' A line of the form Name/.. opens the group Name. An earlier child whose Text
                    ' equals Name is removed first, so saving a group again replaces it instead of
                    ' adding a second copy.
                    Dim c As Integer = 1
                    If pNode IsNot Nothing Then
                        If pNode.HasChildNodes Then

                            For Each childNode As XmlNode In pNode.ChildNodes
                                If childNode.Attributes("Text") IsNot Nothing Then
                                    If childNode.Attributes("Text").Value = vcod.Replace("/..", String.Empty) Then
                                        pNode.RemoveChild(childNode)
                                    End If
                                End If
                            Next

                            ' Numbering follows the child count after removal: with three groups,
                            ' one of which matched, two remain and the new element is named
                            ' Mitteilungsart_3.
                            c = pNode.ChildNodes.Count + 1
                        End If
                    End If
                    Dim xElement As Xml.XmlElement = oDoc.CreateElement("Mitteilungsart_" & c)
                    Dim xAttribute As XmlAttribute = oDoc.CreateAttribute("Text")
                    xAttribute.Value = vcod.Replace("/..", String.Empty)
                    xElement.Attributes.Append(xAttribute)
                    ' cNode remembers this group so that the ../ lines after it are attached
                    ' beneath it.
                    cNode = pNode.AppendChild(xElement)

                ElseIf (vcod.StartsWith("../")) And (Not vcod.EndsWith("/..")) Then
                    ' otherwise create a path to the node
                    Dim paths() As String = vcod.Replace("../", String.Empty).Split("/".ToCharArray)
                    ' Path lines that come before any group line find no cNode and are dropped.
                    ' For ../A/B, A is found or created as a plain element, and B becomes a
                    ' Control_n element with Name="B".
                    If cNode IsNot Nothing Then
                        nNode = cNode
                        For p As Integer = 0 To paths.Length - 1
                            ' An existing child element named by the segment is reused and
                            ' descended into; otherwise a new element is created and becomes the
                            ' current node.
                            If nNode.SelectSingleNode(paths(p)) Is Nothing Then
                                Dim xElement As Xml.XmlElement
                                If p = paths.Length - 1 Then
                                    Dim c As Integer = 1
                                    If nNode.HasChildNodes Then
                                        ' For example, two children already present gives
                                        ' Control_3.
                                        c = nNode.ChildNodes.Count + 1
                                    End If
                                    xElement = oDoc.CreateElement("Control_" & c)
                                    Dim xAttribute As XmlAttribute = oDoc.CreateAttribute("Name")
                                    xAttribute.Value = paths(p)
                                    xElement.Attributes.Append(xAttribute)
                                Else
                                    xElement = oDoc.CreateElement(paths(p))
                                End If
                                nNode = nNode.AppendChild(xElement)
                            Else
                                nNode = nNode.SelectSingleNode(paths(p))
                            End If
                        Next
                    End If
                End If
            End If
        Next
        ' save xml document
        Try
            ' The whole document is rewritten as UTF-16; if the write throws, the function returns
            ' False.
            Using sw As New IO.StreamWriter(_Path, False, New System.Text.UnicodeEncoding)
                sw.Write(oDoc.OuterXml)
            End Using
            Return True
        Catch ex As System.Exception
            ' unhappy
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Finds the first top-level node that has children, then searches it for a group whose Text
    ''' equals Values with any /.. removed; on a match, Values is overwritten with that group's
    ''' inner XML. Callers therefore set Values to the group name, call Load and then read Values.
    ''' </summary>
    Public Function Load() As Boolean Implements _Settings.Load

        ' load existing file
        Dim oDoc As New XmlDocument
        ' preset a node to place output values
        Dim pNode As XmlNode = Nothing
        Try
            ' A missing or unreadable file leaves pNode as Nothing, so Values keeps the name that
            ' was passed in.
            oDoc.Load(_Path)
            ' serach for the output node
            For Each childNode As XmlNode In oDoc.ChildNodes
                If childNode.HasChildNodes Then
                    pNode = childNode
                    Exit For
                End If
            Next
        Catch ex As Exception
            ' failed, return false
            Load = False
        End Try

        If pNode IsNot Nothing Then
            ' iterate all Mitteilungsart_.. nodes until Attribute Text matches the Value of current node
            For Each mNode As XmlNode In pNode.ChildNodes
                If mNode.Attributes("Text") IsNot Nothing Then
                    ' After a match, Values holds XML, so any groups after it are compared against
                    ' that XML instead of against the name.
                    If mNode.Attributes("Text").Value = _Values.Replace("/..", String.Empty) Then
                        ' found, set return value to the inner xml of the node
                        _Values = mNode.InnerXml
                    End If
                End If
            Next
        End If

    End Function

End Class
