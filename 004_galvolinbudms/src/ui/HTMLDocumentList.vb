' Shows a document search result as a paged HTML page in an embedded web browser, twenty documents
' at a time. Setting ViewDMSDocumentList resets paging and the per-record cache. ShowResults
' copies one page into a separate list and calls CreateHTML. CreateHTML exports that page to XML,
' rewrites the XML in ModifyXML with highlighted search hits and text excerpts, transforms it with
' an embedded XSL stylesheet, adds a pager and loads the result. Clicks on the custom "page:" and
' "recordid:" links come back through the Navigating handler, which pages or opens a document.
' Excerpts are cached per RecordID, so a page that is shown again does not reload full texts.
Imports System.ComponentModel
Imports System.IO
Imports System.Reflection
Imports System.Text
Imports System.Xml
Imports System.Xml.Xsl
Imports talrevik.central.global.definitions
Imports talrevik.central.generic.output.Interfaces
Imports galvolin.bu.dms.Data
Imports galvolin.bu.dms.RAM
Imports galvolin.common.ramain

Namespace ui

Public Class HTMLDocumentList

#Region "Zugewiesene Klassenvariablen"
    ''' <summary>
    ''' The complete search result; every page is cut from this list.
    ''' </summary>
    Private _ViewDMSDocumentList As ViewDMSDocumentList
    ''' <summary>
    ''' Holds only the rows of the current page and is reused for each page. It is what gets
    ''' exported to XML and searched when a "recordid:" link is clicked.
    ''' </summary>
    Private _PageViewDMSDocumentList As ViewDMSDocumentList
    ''' <summary>
    ''' Cache keyed by RecordID, filled lazily as pages are shown. It keeps each row and its
    ''' computed excerpt, and it is emptied whenever a new result list is assigned.
    ''' </summary>
    Private _ExtViewDMSDocumentFields As Dictionary(Of Int32, ExtViewDMSDocumentFields)
    Private _DocumentsSearchOptions As DocumentsSearchOptions
    Private _currentpage As Integer = 0
    ''' <summary>
    ''' Path of the temporary HTML file now shown; it is deleted before the next page is written.
    ''' </summary>
    Private m_HTMLFile As String
    Private _totalPages As Integer = 0
#End Region

#Region "Klassenkonstanten"
    Private Const csSTYLESHEET_Header As String = ""
    Private Const ciDocumentsPerPage As Integer = 20
    ''' <summary>
    ''' Maximum number of page links shown in the pager at once.
    ''' </summary>
    Private Const ciPagesPerPage As Integer = 10
#End Region

    Public Sub New()

        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

    End Sub

#Region "Ereignisse"
    Public Event TextChanged As EventHandler
    Public Event Progress As ProgressEventHandler
#End Region

#Region "Eigenschaftsprozeduren"
    Public Property ViewDMSDocumentList() As ViewDMSDocumentList
        Get
            Return _ViewDMSDocumentList
        End Get
        Set(value As ViewDMSDocumentList)
            ' A new list invalidates all cached excerpts and starts again at the first page. The
            ' page count rounds up: for example, 45 documents give Ceiling(2.25) = 3 pages, and
            ' Nothing gives 0.
            _ViewDMSDocumentList = value

            _currentpage = 0
            'ExtViewDMSDocumentFields verwerfen
            If _ExtViewDMSDocumentFields IsNot Nothing Then
                _ExtViewDMSDocumentFields.Clear()
            End If
            _ExtViewDMSDocumentFields = New Dictionary(Of Int32, ExtViewDMSDocumentFields)
            If _ViewDMSDocumentList Is Nothing Then
                _totalPages = 0
            Else
                _totalPages = CInt(Math.Ceiling(_ViewDMSDocumentList.Count / ciDocumentsPerPage))
            End If
        End Set
    End Property

    Public Property DocumentsSearchOptions() As DocumentsSearchOptions
        Get
            Return _DocumentsSearchOptions
        End Get
        Set(value As DocumentsSearchOptions)
            _DocumentsSearchOptions = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Always starts at the first page; later pages are reached only through the pager links.
    ''' </summary>
    Public Sub ShowResults()
        ShowResults(0)
    End Sub

    Private Sub ShowResults(page As Integer)
        ' With no result list there is nothing to show, and the current page stays as it is.
        If _ViewDMSDocumentList Is Nothing Then
            Return
        End If
        Using New MyWaitCursor(Me)
            ' Index range of the page, clamped to the end of the list. For example, page 2 of 45
            ' documents gives startidx 40 and endidx Min(44, 59) = 44.
            Dim startidx As Int32 = page * ciDocumentsPerPage
            Dim endidx As Int32 = Math.Min(_ViewDMSDocumentList.Count - 1, (page + 1) * ciDocumentsPerPage - 1)
            ' The page list is created once, on the same data source as the full list, and is
            ' cleared for each later page.
            If _PageViewDMSDocumentList Is Nothing Then
                _PageViewDMSDocumentList = New ViewDMSDocumentList(_ViewDMSDocumentList.DataSource)
            Else
                _PageViewDMSDocumentList.Clear()
            End If
            For i As Int32 = startidx To endidx
                _PageViewDMSDocumentList.Add(_ViewDMSDocumentList.Item(i))
                ' A cache entry is created only once per record, so an excerpt computed on an
                ' earlier visit survives paging.
                If Not _ExtViewDMSDocumentFields.ContainsKey(_ViewDMSDocumentList.Item(i).RecordID) Then
                    _ExtViewDMSDocumentFields.Add(_ViewDMSDocumentList.Item(i).RecordID, New ExtViewDMSDocumentFields(_ViewDMSDocumentList.Item(i)))
                End If
            Next

            CreateHTML(page)
        End Using
    End Sub

#Region "XML Manipulationen"
    ''' <summary>
    ''' Replaces the text of the named child with item elements from Hilite.Split, so the stylesheet
    ''' can mark the hits. Each call reads the node's whole text, including the text of item
    ''' children from an earlier call, and replaces those children.
    ''' </summary>
    Private Sub ReplaceInnerTextWithHilite(node As XmlNode, nodename As String, searchtext As String)
        Dim subnode As XmlNode = node.SelectSingleNode(nodename)
        Dim queue As Queue(Of Hilite) = Hilite.Split(subnode.InnerText, searchtext)
        subnode.InnerText = Nothing
        AddHiliteNodes(subnode, queue)
    End Sub

    ''' <summary>
    ''' Same as the single-word overload, but any of several search words is highlighted.
    ''' </summary>
    Private Sub ReplaceInnerTextWithHilite(node As XmlNode, nodename As String, searchtext As String())
        Dim subnode As XmlNode = node.SelectSingleNode(nodename)
        Dim queue As Queue(Of Hilite) = Hilite.Split(subnode.InnerText, searchtext)
        subnode.InnerText = Nothing
        AddHiliteNodes(subnode, queue)
    End Sub

    ''' <summary>
    ''' Rewrites the exported XML in place: it formats fields, highlights search words and appends
    ''' an Aktenbezeichnung and a Snapshot element to each DMSDocuments node. The ByRef text is
    ''' replaced only when every step succeeds. On an exception the error is shown and the text
    ''' stays as exported.
    ''' </summary>
    Private Sub ModifyXML(ByRef xmltext As String)
        Dim rz As New System.Xml.XmlDocument()
        ' This two-character value, converted with ToXML, is compared with the Sachbearbeiter text
        ' below; a field holding exactly this value is shown empty.
        Dim SB As String = New String(ToChar(1), 2)    'A204
        SB = ToXML(SB)
        Try
            rz.LoadXml(xmltext)
            ' The XPath has no namespace prefix, so it matches only because CreateHTML strips the
            ' dataset namespace before this call.
            Dim node As XmlNodeList = rz.SelectNodes("//DMSDataSet/DMSDocuments")
            ' One DMSDocument instance is reused to load the full text of every record that has no
            ' cached excerpt.
            Using DMSDocument As New DMSDocument(_ViewDMSDocumentList.DataSource)
                Dim PE As New ProgressEventArgs()
                PE.Cancel = False
                PE.ProgressMin = 0
                PE.ProgressMax = node.Count - 1
                For Each mynode As XmlNode In node
                    ' Progress is raised before each node is handled, so ProgressCurrent runs from
                    ' 0 up to Count - 1.
                    RaiseEvent Progress(Me, PE)
                    Dim pn As XmlNode = mynode.SelectSingleNode("Akte")
                    'muss zuerst erfolgen, da bei Hinzufügen AktenBezeichnungsElement die Knotenliste neu aufgebaut wird
                    If Not String.IsNullOrEmpty(pn.InnerText) Then
                        Dim zn As XmlElement = rz.CreateElement("Aktenbezeichnung")
                        Dim ar As New Aktennummer(pn.InnerText)
                        pn.InnerText = ar.Akte(False)
                        zn.InnerText = ar.AktenBezeichnungKurzExtended
                        mynode.AppendChild(zn)
                    End If

                    pn = mynode.SelectSingleNode("Sachbearbeiter")
                    If Not String.IsNullOrEmpty(pn.InnerText) AndAlso pn.InnerText.Equals(SB) Then
                        pn.InnerText = ""
                    End If
                    pn = mynode.SelectSingleNode("Dokumentdatum")
                    ' A date that parses is rewritten in the default format of DateTime.ToString;
                    ' text that does not parse is left unchanged.
                    Dim dtc As New DateTime(0)
                    If Date.TryParse(pn.InnerText, dtc) Then
                        pn.InnerText = dtc.ToString
                    End If

                    pn = mynode.SelectSingleNode("Bemerkung")
                    ' An empty or blank remark gets a placeholder. Splitting it by the empty
                    ' string yields one plain item, so the placeholder is never highlighted.
                    If String.IsNullOrEmpty(pn.InnerText.RANoNothing.Trim) Then
                        pn.InnerText = "<keine Bemerkung>"
                        ReplaceInnerTextWithHilite(mynode, "Bemerkung", "")
                    Else
                        ReplaceInnerTextWithHilite(mynode, "Bemerkung", _DocumentsSearchOptions.SearchTextBemerkung)
                    End If

                    ' Every word of every OR group is highlighted in these three fields.
                    For Each textorarray As IEnumerable(Of String) In _DocumentsSearchOptions.SearchText_OrArrayOfAndArray
                        For Each searchtext As String In textorarray
                            ReplaceInnerTextWithHilite(mynode, "Diktatzeichen", searchtext)
                            ReplaceInnerTextWithHilite(mynode, "Sachbearbeiter", searchtext)
                            ReplaceInnerTextWithHilite(mynode, "AbsenderEmpfaenger", searchtext)
                        Next
                    Next

                    ReplaceInnerTextWithHilite(mynode, "Schlagwort", _DocumentsSearchOptions.SearchTextSchlagwort)
                    ReplaceInnerTextWithHilite(mynode, "Rubrik", _DocumentsSearchOptions.SearchTextRubrik)
                    pn = mynode.SelectSingleNode("RecordID")
                    ' A RecordID that does not convert yields 0.
                    Dim DocumentID As Int32 = pn.InnerText.RAToInteger(0)
                    Dim queue As Queue(Of Hilite) = Nothing
                    ' A cached excerpt is reused as is, so the full text is loaded only on the
                    ' first visit to a record.
                    If _ExtViewDMSDocumentFields.ContainsKey(DocumentID) AndAlso _ExtViewDMSDocumentFields.Item(DocumentID).SnapShot IsNot Nothing Then
                        queue = _ExtViewDMSDocumentFields.Item(DocumentID).SnapShot
                    Else
                        'Nur wenn kein Snapshot vorhanden ist, wird es zuerst versucht(18mal schneller)
                        Dim textToSearch As String = String.Empty
                        ' The full text is read only when the user holds both rights for the
                        ' record's file and the record has a positive ID.
                        If hasRight(_ExtViewDMSDocumentFields.Item(DocumentID).ViewDMSDocumentFields) And DocumentID > 0 Then
                            'Snapshot ist nur die Anzeige manchmal aus dem HTMLTeil, um Platz zu sparen
                            DMSDocument.Copy(_ExtViewDMSDocumentFields.Item(DocumentID).ViewDMSDocumentFields)
                            ' Control characters are replaced with spaces before searching, so
                            ' line breaks do not end up in the excerpt.
                            textToSearch = DMSDocument.Fulltext.RAReplace(Chars0To31, " ")
                        Else
                            ' Without the right, the RecordID text is cleared and the placeholder
                            ' sentence stands in for the full text in the excerpt.
                            pn.InnerText = ""
                            textToSearch = "Keine Berechtigung für die Akte"
                        End If

                        If Not String.IsNullOrEmpty(textToSearch) Then
                            Dim pria As Pair(Of Int32, String) = Nothing
                            Dim orarr As New LinkedList(Of String)
                            For Each ordarr As IEnumerable(Of String) In _DocumentsSearchOptions.SearchText_OrArrayOfAndArray
                                ' For Each pro orarray nur das ErstEreignis ermitteln des ersten verfügbaren
                                For Each searchtext As String In ordarr
                                    ' The excerpt is taken around the first search word that is
                                    ' found. Once pria.First is zero or more, no further
                                    ' GetSnapShot calls are made. If no word is found, pria holds
                                    ' the leading excerpt from the last word tried.
                                    If pria Is Nothing OrElse pria.First < 0 Then
                                        pria = GetSnapShot(textToSearch, searchtext)
                                    End If
                                    ' All search words are collected, so every one of them is
                                    ' highlighted in the chosen excerpt.
                                    orarr.AddLast(searchtext)
                                Next
                            Next
                            Dim snapQueue As Queue(Of Hilite) = Hilite.Split(pria.Second, orarr)
                            If snapQueue IsNot Nothing AndAlso snapQueue.Count > 0 Then
                                If queue Is Nothing Then
                                    queue = snapQueue
                                Else
                                    For Each myhilite As Hilite In snapQueue
                                        queue.Enqueue(myhilite)
                                    Next
                                End If
                            End If
                        Else
                            ' An empty queue is cached for records without text, so they are not
                            ' searched again.
                            queue = New Queue(Of Hilite)
                        End If
                        _ExtViewDMSDocumentFields.Item(DocumentID).SnapShot = queue
                    End If
                    'Snapshot bei Pages neu aufbauen
                    If Not queue Is Nothing Then
                        ' The Snapshot element is rebuilt from the cached queue for every page
                        ' render, because the XML itself is exported anew each time.
                        Dim pn3 As XmlElement = rz.CreateElement("Snapshot")
                        AddHiliteNodes(pn3, queue)
                        mynode.AppendChild(pn3)
                    End If
                    PE.ProgressCurrent += 1
                Next
                xmltext = rz.InnerXml
            End Using
        Catch ex As Exception
            ErrorMessage(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Both checks must pass: the user needs the right for the file's Referat and for its
    ''' AktenSachbearbeiter.
    ''' </summary>
    Private Function hasRight(doc As DMSDocumentFields) As Boolean
        Return CRechteEWF.hasReferatRight(doc.Akte.Referat) AndAlso CRechteEWF.hasSBRight(doc.Akte.AktenSachbearbeiter)
    End Function


    ''' <summary>
    ''' Returns the match position (or -1) together with an excerpt of about 2 * SnapShotLen
    ''' characters around the first case-insensitive match of find. Both ends of the excerpt are
    ''' moved to a separator and marked with "..." when text was cut. When find is empty or not
    ''' found, the excerpt is the first 200 characters followed by "...", or the whole text if it is
    ''' shorter. Empty text gives (-1, Nothing).
    ''' </summary>
    Private Function GetSnapShot(textToSearch As String, find As String) As Pair(Of Int32, String)
        Dim SnapShotLen As Integer = 100
        Dim bFound As Boolean = False
        Dim snapshot As String = Nothing
        Dim snapshotStart As Int32 = -1
        Dim myqueue As New Queue(Of Hilite)
        If Not String.IsNullOrEmpty(textToSearch) Then
            If Not String.IsNullOrEmpty(find) Then
                Dim textToSearchlc As String = textToSearch.ToLower
                find = find.ToLower
                snapshotStart = textToSearchlc.IndexOf(find, StringComparison.CurrentCultureIgnoreCase)
                If snapshotStart >= 0 Then
                    bFound = True
                    ' The start moves back 100 characters only when the match lies beyond position
                    ' 100. A match at 80 keeps start 80, which is then moved back to a separator.
                    If snapshotStart > SnapShotLen Then
                        snapshotStart -= SnapShotLen
                    End If
                    Dim cs() As Char = {" "c, CChar("."), CChar(","), CChar(";"), MainConstants.vbLf, MainConstants.vbCr}

                    Dim end2 As Integer
                    If snapshotStart > 0 Then
                        ' The start moves back to the last space, period, comma, semicolon or line
                        ' break at or before it. For example, a match at 250 gives start 150,
                        ' which then moves to the separator nearest before 151.
                        Dim start2 As Integer = textToSearchlc.RALeft(snapshotStart + 1).LastIndexOfAny(cs)
                        If start2 >= 0 Then snapshotStart = start2
                    Else
                        snapshotStart = 0
                    End If

                    ' The end is at most 200 characters after the start, or the text end. It is
                    ' then pulled back to the last separator before it, so the excerpt does not
                    ' end in the middle of a word.
                    Dim end1 As Integer = Math.Min(textToSearch.Length, snapshotStart + 2 * SnapShotLen)

                    end2 = textToSearchlc.RALeft(end1).LastIndexOfAny(cs)
                    If end2 > 0 Then
                        end1 = end2
                    End If

                    snapshot = textToSearch.Substring(snapshotStart, end1 - snapshotStart)
                    ' "..." is appended when the excerpt stops before the last character, and
                    ' prepended when it does not begin at position 0.
                    If end1 < textToSearchlc.Length - 1 Then snapshot &= "..."
                    If snapshotStart > 0 Then
                        snapshot = "..." & snapshot
                    End If
                End If
            End If
            If Not bFound Then
                If textToSearch.Length > 2 * SnapShotLen Then
                    snapshot = textToSearch.RALeft(2 * SnapShotLen) & "..."
                Else
                    snapshot = textToSearch
                End If
            End If
        End If
        Return New Pair(Of Int32, String)(snapshotStart, snapshot)
    End Function

    ''' <summary>
    ''' One piece of a text split for display: Highlighted marks a piece that matches a search word.
    ''' </summary>
    Private Class Hilite
        Public Text As String
        Public Highlighted As Boolean

        Public Sub New()
        End Sub
        Public Sub New(text As String, hilite As Boolean)
            Me.Text = text
            Me.Highlighted = hilite
        End Sub

        ''' <summary>
        ''' Splits text into alternating plain and highlighted pieces, always cutting at the
        ''' earliest match among all words, case-insensitive. For example, "Mietvertrag Miete" with
        ''' {"miete"} gives ("Mietvertrag ", plain) and then ("Miete", highlighted). Empty text or a
        ''' Nothing list gives an empty queue. An empty list gives the whole text as one plain
        ''' piece.
        ''' </summary>
        Public Shared Function Split(text As String, wordlist As IEnumerable(Of String)) As Queue(Of Hilite)
            Try
                Dim queue As New Queue(Of Hilite)
                Dim bAny As Boolean
                If wordlist IsNot Nothing AndAlso Not String.IsNullOrEmpty(text) Then
                    ' This only tests whether the list has at least one entry.
                    For Each S As String In wordlist
                        bAny = True
                        Exit For
                    Next
                    If wordlist Is Nothing OrElse Not bAny Then
                        queue.Enqueue(New Hilite(text, False))
                    Else
                        Do
                            Dim pos As Int32 = -1
                            Dim word As String = String.Empty
                            ' Empty words are skipped. When two words match at the same position,
                            ' the word listed first wins, because only a strictly smaller position
                            ' replaces the earlier one.
                            For Each S As String In wordlist
                                If Not String.IsNullOrEmpty(S) Then
                                    Dim p As Int32 = text.IndexOf(S, StringComparison.CurrentCultureIgnoreCase)
                                    If p >= 0 Then
                                        If pos = -1 Then
                                            pos = p
                                            word = S
                                        Else
                                            If pos > p Then
                                                pos = p
                                                word = S
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                            If pos < 0 Then Exit Do
                            ' The plain piece before a hit may be empty, when the hit starts the
                            ' remaining text.
                            queue.Enqueue(New Hilite(text.RALeft(pos), False))
                            queue.Enqueue(New Hilite(text.Substring(pos, word.Length), True))
                            text = text.Substring(pos + word.Length)
                        Loop Until text.Length = 0
                        ' Text after the last hit is added as one plain piece. When the text ended
                        ' exactly on a hit, no trailing piece is added.
                        If text.Length > 0 Then
                            queue.Enqueue(New Hilite(text, False))
                        End If
                    End If
                End If
                Return queue
            Catch ex As Exception
                Throw
            End Try
        End Function

        Public Shared Function Split(text As String, word As String) As Queue(Of Hilite)
            Return Split(text, {word})
        End Function

    End Class

    ''' <summary>
    ''' Appends one &lt;item&gt; element per piece, with attribute f set to 1 for highlighted and 0
    ''' for plain. A Nothing or empty queue adds nothing.
    ''' </summary>
    Private Shared Sub AddHiliteNodes(node As XmlNode, hiliteList As Queue(Of Hilite))
        If hiliteList IsNot Nothing AndAlso hiliteList.Count > 0 Then
            Dim doc As XmlDocument = node.OwnerDocument
            For Each HL As Hilite In hiliteList
                Dim item As XmlElement = doc.CreateElement("item")
                item.InnerText = HL.Text
                Dim attrHH As XmlAttribute = doc.CreateAttribute("f")
                attrHH.InnerText = If(HL.Highlighted, 1, 0).ToString
                item.Attributes.Append(attrHH)
                node.AppendChild(item)
            Next
        End If
    End Sub


    ''' <summary>
    ''' Cache entry for one record: the row and its computed excerpt, which stays Nothing until the
    ''' record is first rendered.
    ''' </summary>
    Private Class ExtViewDMSDocumentFields
        Public ViewDMSDocumentFields As ViewDMSDocumentFields
        Public SnapShot As Queue(Of Hilite)
        Public Sub New(ViewDMSDocumentFields As ViewDMSDocumentFields)
            Me.ViewDMSDocumentFields = ViewDMSDocumentFields
        End Sub
    End Class
#End Region

    ''' <summary>
    ''' Builds and shows the HTML for one page. It exports the page list to a temporary XML file,
    ''' prepares and enriches the XML, runs the embedded stylesheet, wraps the body in a page that
    ''' carries its own stylesheet from resources, appends the pager and loads the written file into
    ''' the browser. If the export returns -1, nothing is shown.
    ''' </summary>
    Private Sub CreateHTML(page As Integer)
#Region "Lade PaarTaraDaten"
        Using New MyWaitCursor(Me)
            Dim tempname As String = GetTempFile(".xml", "$ea")
            Dim myExportResult As Int32 = -1 'Ergebnis der Datenbankexecution Export
            myExportResult = _PageViewDMSDocumentList.ExportToXML(tempname)
            If myExportResult <> -1 Then

                Dim myStringBuilder As New StringBuilder()
                Dim zr As New XmlDocument
                Dim st As New XmlDocument

                myStringBuilder.AppendLine("<!DOCTYPE html PUBLIC ""-//W3C//DTD XHTML 1.1//EN"" ""http://www.w3.org/TR/xhtml11/DTD/xhtml11.dtd"">")
                myStringBuilder.AppendLine("<html xmlns=""http://www.w3.org/1999/xhtml"">")
                myStringBuilder.AppendLine("<head>")
                myStringBuilder.AppendLine("<meta http-equiv=""Content-Type"" content=""text/html"" charset=""utf-8"" />")
                myStringBuilder.AppendLine("<style type=""text/css"">")
                myStringBuilder.AppendLine(My.Resources.DMSImages.ResourceManager.GetString("stylesheet", My.Application.Culture))
                myStringBuilder.AppendLine("</style>")
                myStringBuilder.AppendLine("<title>DMS-Suche</title>")
                myStringBuilder.AppendLine("</head>")
                myStringBuilder.AppendLine("<body>")

                Dim myAssembly As Assembly = System.Reflection.Assembly.GetExecutingAssembly()
                Using myStream As IO.Stream = myAssembly.GetManifestResourceStream("galvolin.bu.dms.DMSDocumentsSearchResults.xsl")

                    st.Load(myStream)

                    If System.IO.File.Exists(tempname) Then
                        Dim XML As String = System.IO.File.ReadAllText(tempname)
                        ' The standalone declaration is replaced by one that names the encoding.
                        ' The dataset's default namespace is removed so that the unprefixed XPath
                        ' in ModifyXML finds the nodes.
                        XML = XML.Replace("<?xml version=""1.0"" standalone=""yes""?>", "<?xml version=""1.0"" encoding=""iso-8859-1"" ?>")
                        XML = XML.Replace("<DMSDataSet xmlns=""http://tempuri.org/DMSDataSet.xsd"">", "<DMSDataSet>")

                        ModifyXML(XML)
                        zr.LoadXml(XML)

                        Dim HTML As String = Transform(zr, st)

                        ' Only the markup between the transform's <body> and its last </body> is
                        ' kept, because this method writes its own head and body tags.
                        Dim start As Int32 = HTML.IndexOf("<body>")
                        Dim ende2 As Int32 = HTML.LastIndexOf("</body>")
                        If start > 0 Then start += "<body>".Length
                        myStringBuilder.AppendLine(HTML.Substring(start, ende2 - start))

                        ' The temporary XML is deleted unless runtime setting 272 contains
                        ' "VTXML".
                        If Not RARuntime.Instance.RADat(272).Contains("VTXML") Then
                            KillFileSilentlyEvenOnProcessEnd(tempname)
                        End If
                        myStringBuilder.AppendLine("<p style=""text-align: center;"">")
                        myStringBuilder.AppendLine("<b /><b /><b />")
                        If page > 0 Then
                            myStringBuilder.Append("<a href=""page:back"">Zurück</a>&nbsp;&nbsp;&nbsp;")
                        End If
                        ' With up to ten pages, every page gets a link. With more, the window
                        ' starts five pages before the current one. For example, 25 pages at page
                        ' 7 (0-based) give links 3 to 12, and page 22 gives links 18 to 25.
                        Dim start2 As Integer = 0
                        Dim end2 As Integer = _totalPages - 1
                        If _totalPages > ciPagesPerPage Then
                            start2 = If(page >= 5, page - 5, 0)
                            end2 = (Math.Min(start2 + ciPagesPerPage, _totalPages)) - 1
                        End If
                        For i As Integer = start2 To end2
                            If i = page Then
                                ' Links carry 1-based page numbers, which the Navigating handler
                                ' turns back into a 0-based index.
                                myStringBuilder.Append(String.Format("&nbsp;<span class=""text1"">{0}</span>&nbsp;", i + 1))
                            Else
                                myStringBuilder.Append(String.Format("&nbsp;<a href=""page:{0}"" class=""text2"">{0}</a>&nbsp;", i + 1))
                            End If
                        Next

                        ' "Weiter" appears only when the current page is not the last number shown
                        ' in the window.
                        If page < end2 Then
                            myStringBuilder.Append("&nbsp;&nbsp;&nbsp;<a href=""page:next"">Weiter</a> ")
                        End If
                        myStringBuilder.AppendLine("</p>")
                    End If

                    myStringBuilder.AppendLine("</body>")
                    myStringBuilder.AppendLine("</html>")

                    ' The previous page file is removed before a new temporary file is written, so
                    ' only one HTML file is in use at a time.
                    If (Not String.IsNullOrEmpty(m_HTMLFile)) AndAlso System.IO.File.Exists(m_HTMLFile) Then
                        KillFileSilentlyEvenOnProcessEnd(m_HTMLFile)
                    End If
                    m_HTMLFile = GetTempFile(".html", "$ea")
                    System.IO.File.WriteAllText(m_HTMLFile, myStringBuilder.ToString)
                    WebBrowser.Navigate(m_HTMLFile)

                End Using
            End If
        End Using
#End Region
    End Sub

    ''' <summary>
    ''' Compiles the stylesheet on every call and returns the transformed text. On an error the
    ''' message is shown and an empty string is returned.
    ''' </summary>
    Private Function Transform(doc As XmlDocument, stylesheet As XmlDocument) As String
        Try
            Dim proc As New XslCompiledTransform()
            proc.Load(stylesheet)
            Dim results As New StringWriter()
            proc.Transform(doc, XmlWriter.Create(results))
            Return results.ToString()
        Catch ex As Exception
            ErrorMessage(ex, True)
            Return String.Empty
        End Try
    End Function

    Private Sub WebBrowser_Navigating(sender As Object, e As WebBrowserNavigatingEventArgs) Handles WebBrowser.Navigating

        ' The "page" and "recordid" links are handled here and the browser navigation is
        ' cancelled. "file" links are not cancelled, so the browser follows them.
        Select Case e.Url.Scheme
            Case "page"
                Select Case e.Url.AbsolutePath
                    Case "back"
                        _currentpage -= 1
                    Case "next"
                        _currentpage += 1
                    Case Else
                        ' A numbered link is 1-based; text that does not convert yields page -1.
                        _currentpage = e.Url.AbsolutePath.RAToInteger(0) - 1
                End Select
                ShowResults(_currentpage)
                e.Cancel = True

            Case "recordid"
                Dim recordid As Int32 = e.Url.AbsolutePath.RAToInteger(0)
                ' Only the rows of the current page are searched, because those are the only links
                ' on screen.
                For Each row As DMSDocumentFields In _PageViewDMSDocumentList
                    If row.RecordID = recordid Then
                        Using newdoc As New DMSDocument(row)
                            Dim RC As Int32 = newdoc.Load(recordid)
                            ' The editor opens only when Load returns the requested ID.
                            If RC = recordid Then
                                newdoc.EditFile(ParentForm.Handle)
                            End If
                        End Using
                        Exit For
                    End If
                Next
                e.Cancel = True

            Case "file" 'FILE-REF
        End Select

    End Sub

    ''' <summary>
    ''' Turns the browser's status text for a hovered link into a readable hint in Me.Text and
    ''' raises TextChanged. Record links show the cached file name, page links show a page caption,
    ''' and any other text clears the hint.
    ''' </summary>
    Private Sub WebBrowser_StatusTextChanged(sender As Object, e As EventArgs) Handles WebBrowser.StatusTextChanged
        Dim info As String = WebBrowser.StatusText
        If info.StartsWith("recordid:") Then
            info = info.Remove(0, "recordid:".Length)
            Dim recordid As Int32 = info.RAToInteger(0)
            ' An unknown or non-positive ID leaves the raw number as the hint.
            If recordid > 0 AndAlso _ExtViewDMSDocumentFields.ContainsKey(recordid) Then
                Dim dateiname As String = _ExtViewDMSDocumentFields.Item(recordid).ViewDMSDocumentFields.DisplayDateiname
                info = dateiname
            End If
        ElseIf info.StartsWith("page:") Then
            info = info.Remove(0, "page:".Length)
            Select Case info
                Case "back"
                    info = "Eine Seite zurück"
                Case "next"
                    info = "Nächste Seite"
                Case Else
                    info = "Seite " & info
            End Select
        Else
            info = String.Empty
        End If
        Me.Text = info
        RaiseEvent TextChanged(Me, e)
    End Sub

End Class

End Namespace
