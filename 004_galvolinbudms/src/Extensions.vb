' Extension helpers for strings, WinForms controls, data readers and rows, XML nodes, regex
' matches, collections and JSON output. ToXML writes quote, markup and control characters as
' entities; XMLToHTML turns its numeric references into named HTML entities, and XMLtoString
' reverses ToXML. The three-parameter Trace overload queues work on Main._TraceThread. That work
' checks the debug flag under _TraceLock, then either sends the text whole or cuts it through
' SplitLinesForTrace and SplitForTrace into four fixed-width columns. Besides _TraceLock, the only
' shared state is the public character array and the static map kept inside ProperAktenSB4FS.
Imports galvolin.common
Imports galvolin.common.ramain
Imports galvolin.ui
Imports System.Runtime.CompilerServices
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading
Imports System.Xml
Imports System.IO
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Converters
Imports Newtonsoft.Json.Serialization

Friend Module Extensions

    ''' <summary>
    ''' A public, writable array shared by every user of the module; its type fits the
    ''' additionalCharsNotToUse parameter of MakeFileSystemFriendly.
    ''' </summary>
    Public ADDITIONAL_REPLACABLE_CHARS As Char() = New Char() {"~"c, "-"c, "!"c, "#"c, """"c}

    ''' <summary>
    ''' Wird für die Darstellung im Masken-Tab des ComfortReports verwendet
    ''' </summary>
    ''' <param name="xpcmf"></param>
    ''' <returns></returns>
    <Extension()>
    Public Function getMaskenDaten(xpcmf As XPComfo) As String

        ' s is set only after the loop finishes, so an exception anywhere in the loop makes the
        ' function return an empty string instead of partial text.
        Dim s As String = String.Empty
        Try
            ' The text starts with an empty line, and each item adds one line with its cells
            ' joined by tabs; for example, cells "Name" and "X" give "Name<tab>X".
            Dim sb As StringBuilder = New StringBuilder
            sb.AppendLine()

            For Each itm As XPComfoItem In xpcmf.Items
                ' Items that are Nothing or have no cells add no line at all.
                If itm IsNot Nothing AndAlso itm.Cells.Length > 0 Then
                    Dim sline As String
                    sline = itm.Cells(0)
                    For i As Integer = 1 To itm.Cells.Length - 1
                        sline &= vbTab & itm.Cells(i)
                    Next
                    ' A line can be empty only when its item has a single empty cell, because two
                    ' or more cells always produce at least one tab.
                    If Not String.IsNullOrEmpty(sline) Then
                        sb.AppendLine(sline)
                    End If

                End If
            Next
            s = sb.ToString
            sb = Nothing
        Catch ex As Exception

        End Try
        Return s

    End Function

    <Extension>
    Public Function IsEmpty(s As String) As Boolean
        Return String.IsNullOrEmpty(s)
    End Function

    <Extension>
    Public Function IsNotEmpty(s As String) As Boolean
        Return Not String.IsNullOrEmpty(s)
    End Function

    ''' <summary>
    ''' Replaces "&amp;" before every other character, so the ampersands the later replacements add
    ''' are not escaped a second time.
    ''' </summary>
    <Extension>
    Public Function ToXML(ByVal text As String) As String
        If (Not String.IsNullOrEmpty(text)) Then
            text = text.Replace("&", "&amp;")
            text = text.Replace("<", "&lt;")
            text = text.Replace(">", "&gt;")
            text = text.Replace("""", "&quot;")
            text = text.Replace("'", "&apos;")
            text = text.Replace("`", "&#96;")
            text = text.Replace("´", "&#180;")
            text = text.Replace("€", "&#8364;")
            Dim lng As Integer
            Dim s As String = String.Empty
            ' Characters 0 to 31 and 129 to 255 become numeric references, for example a tab
            ' becomes "&#9;" and "ä" becomes "&#228;"; all other characters are copied as they
            ' are.
            For Each c As Char In text
                lng = Convert.ToInt32(c)
                Select Case lng
                    Case 0 To 31, 129 To 255
                        s &= "&#" & lng & ";"

                    Case Else
                        s &= c
                End Select
            Next
            ' Character 0 is already written as "&#0;" by the loop, so this last replacement finds
            ' nothing left to change.
            text = s.Replace(Convert.ToChar(0), "&#0;")
        End If
        Return text
    End Function

    <Extension>
    Public Function XMLToHTML(ByVal text As String) As String


        ' Only numeric references are turned into named HTML entities. None of the named
        ' results contains a numeric reference, so the order of the replacements does not
        ' matter. Example: ToXML("ä") gives "&#228;", which becomes "&auml;". References 0 to
        ' 31 and 129 to 159 stay numeric.
        If (Not String.IsNullOrEmpty(text)) Then
            text = text.Replace("&#34;", "&quot;")
            text = text.Replace("&#60;", "&lt;")
            text = text.Replace("&#62;", "&gt;")
            text = text.Replace("&#160;", "&nbsp;")
            text = text.Replace("&#161;", "&iexcl;")
            text = text.Replace("&#162;", "&cent;")
            text = text.Replace("&#163;", "&pound;")
            text = text.Replace("&#164;", "&curren;")
            text = text.Replace("&#165;", "&yen;")
            text = text.Replace("&#166;", "&brvbar;")
            text = text.Replace("&#167;", "&sect;")
            text = text.Replace("&#168;", "&uml;")
            text = text.Replace("&#169;", "&copy;")
            text = text.Replace("&#170;", "&ordf;")
            text = text.Replace("&#171;", "&laquo;")
            text = text.Replace("&#172;", "&not;")
            text = text.Replace("&#173;", "&shy;")
            text = text.Replace("&#174;", "&reg;")
            text = text.Replace("&#175;", "&macr;")
            text = text.Replace("&#176;", "&deg;")
            text = text.Replace("&#177;", "&plusmn;")
            text = text.Replace("&#178;", "&sup2;")
            text = text.Replace("&#179;", "&sup3;")
            text = text.Replace("&#180;", "&acute;")
            text = text.Replace("&#181;", "&micro;")
            text = text.Replace("&#182;", "&para;")
            text = text.Replace("&#183;", "&middot;")
            text = text.Replace("&#184;", "&cedil;")
            text = text.Replace("&#185;", "&sup1;")
            text = text.Replace("&#186;", "&ordm;")
            text = text.Replace("&#187;", "&raquo;")
            text = text.Replace("&#188;", "&frac14;")
            text = text.Replace("&#189;", "&frac12;")
            text = text.Replace("&#190;", "&frac34;")
            text = text.Replace("&#191;", "&iquest;")
            text = text.Replace("&#192;", "&Agrave;")
            text = text.Replace("&#193;", "&Aacute;")
            text = text.Replace("&#194;", "&Acirc;")
            text = text.Replace("&#195;", "&Atilde;")
            text = text.Replace("&#196;", "&Auml;")
            text = text.Replace("&#197;", "&Aring;")
            text = text.Replace("&#198;", "&AElig;")
            text = text.Replace("&#199;", "&Ccedil;")
            text = text.Replace("&#200;", "&Egrave;")
            text = text.Replace("&#201;", "&Eacute;")
            text = text.Replace("&#202;", "&Ecirc;")
            text = text.Replace("&#203;", "&Euml;")
            text = text.Replace("&#204;", "&Igrave;")
            text = text.Replace("&#205;", "&Iacute;")
            text = text.Replace("&#206;", "&Icirc;")
            text = text.Replace("&#207;", "&Iuml;")
            text = text.Replace("&#208;", "&ETH;")
            text = text.Replace("&#209;", "&Ntilde;")
            text = text.Replace("&#210;", "&Ograve;")
            text = text.Replace("&#211;", "&Oacute;")
            text = text.Replace("&#212;", "&Ocirc;")
            text = text.Replace("&#213;", "&Otilde;")
            text = text.Replace("&#214;", "&Ouml;")
            text = text.Replace("&#215;", "&times;")
            text = text.Replace("&#216;", "&Oslash;")
            text = text.Replace("&#217;", "&Ugrave;")
            text = text.Replace("&#218;", "&Uacute;")
            text = text.Replace("&#219;", "&Ucirc;")
            text = text.Replace("&#220;", "&Uuml;")
            text = text.Replace("&#221;", "&Yacute;")
            text = text.Replace("&#222;", "&THORN;")
            text = text.Replace("&#223;", "&szlig;")
            text = text.Replace("&#224;", "&agrave;")
            text = text.Replace("&#225;", "&aacute;")
            text = text.Replace("&#226;", "&acirc;")
            text = text.Replace("&#227;", "&atilde;")
            text = text.Replace("&#228;", "&auml;")
            text = text.Replace("&#229;", "&aring;")
            text = text.Replace("&#230;", "&aelig;")
            text = text.Replace("&#231;", "&ccedil;")
            text = text.Replace("&#232;", "&egrave;")
            text = text.Replace("&#233;", "&eacute;")
            text = text.Replace("&#234;", "&ecirc;")
            text = text.Replace("&#235;", "&euml;")
            text = text.Replace("&#236;", "&igrave;")
            text = text.Replace("&#237;", "&iacute;")
            text = text.Replace("&#238;", "&icirc;")
            text = text.Replace("&#239;", "&iuml;")
            text = text.Replace("&#240;", "&eth;")
            text = text.Replace("&#241;", "&ntilde;")
            text = text.Replace("&#242;", "&ograve;")
            text = text.Replace("&#243;", "&oacute;")
            text = text.Replace("&#244;", "&ocirc;")
            text = text.Replace("&#245;", "&otilde;")
            text = text.Replace("&#246;", "&ouml;")
            text = text.Replace("&#247;", "&divide;")
            text = text.Replace("&#248;", "&oslash;")
            text = text.Replace("&#249;", "&ugrave;")
            text = text.Replace("&#250;", "&uacute;")
            text = text.Replace("&#251;", "&ucirc;")
            text = text.Replace("&#252;", "&uuml;")
            text = text.Replace("&#253;", "&yacute;")
            text = text.Replace("&#254;", "&thorn;")
            text = text.Replace("&#255;", "&yuml;")
            text = text.Replace("&#8364;", "&euro;")
            text = text.Replace("&#38;", "&amp;")
        End If
        Return text
    End Function

    <Extension()>
    Public Function XMLtoString(ByVal text As String) As String
        If text Is Nothing Then
            text = String.Empty
        End If
        ' Turns a Nothing input into an empty string, and returns an empty string in that case.
        If (Not String.IsNullOrEmpty(text)) Then
            text = text.Replace("&lt;", "<")
            text = text.Replace("&gt;", ">")
            text = text.Replace("&quot;", """")
            text = text.Replace("&apos;", "'")
            text = text.Replace("&#96;", "`")
            text = text.Replace("&#180;", "´")
            text = text.Replace("&#8364;", "€")
            text = text.Replace("&euro;", "€")
            text = text.Replace("&nbsp;", " ")
            ' "&#160;" is replaced by a plain space before the 129 to 255 loop runs, so it never
            ' becomes the no-break character 160.
            text = text.Replace("&#160;", " ")
            ' These loops undo the numeric references that ToXML writes for 0 to 31 and 129 to
            ' 255; other numeric references such as "&#34;" stay encoded.
            For i As Integer = 0 To 31
                text = text.Replace("&#" & i & ";", Convert.ToChar(i))
            Next
            For i As Integer = 129 To 255
                text = text.Replace("&#" & i & ";", Convert.ToChar(i))
            Next
            ' "&amp;" is decoded last, so text that ToXML made from a literal "&lt;" (stored
            ' as "&amp;lt;") comes back as "&lt;" and not as "<".
            XMLtoString = text.Replace("&amp;", "&")
        Else
            XMLtoString = String.Empty
        End If

    End Function

    ''' <summary>
    ''' Returns the raw text between the first "&lt;tag&gt;" and the first "&lt;/tag&gt;", matching
    ''' the tag name in any letter case; sSource and sTag must not be Nothing.
    ''' </summary>
    Public Function getXMLValue(ByVal sSource As String, ByVal sTag As String) As String
        Dim sRetVal As String
        Dim lTag1, lTag2 As Integer
        sRetVal = ""
        lTag1 = sSource.ToUpper.IndexOf("<" & sTag.ToUpper & ">")
        lTag2 = sSource.ToUpper.IndexOf("</" & sTag.ToUpper & ">")
        ' Returns an empty string when either tag is missing, when the closing tag comes first, or
        ' when the opening tag has attributes, since only the exact "<tag>" form is searched for.
        If lTag1 >= 0 And lTag2 >= 0 And lTag1 < lTag2 Then
            ' The content starts right after "<" + tag + ">"; example: for "<a><Name>x</Name></a>"
            ' and tag "name", lTag1 is 3, the start is 3+2+4 = 9, lTag2 is 10, and the result is
            ' "x".
            sRetVal = sSource.Substring(lTag1 + 2 + sTag.Length, lTag2 - (lTag1 + 2 + sTag.Length))
        End If
        getXMLValue = sRetVal
    End Function


    <Extension>
    Public Function MakeFileSystemFriendly(ByVal text As String, additionalCharsNotToUse As IEnumerable(Of Char)) As String
        ' Uses "_" as the substitute.
        Return MakeFileSystemFriendly(text, additionalCharsNotToUse, "_"c)
    End Function

    <Extension>
    Public Function MakeFileSystemFriendly(ByVal text As String, additionalCharsNotToUse As IEnumerable(Of Char), substitute As Char) As String
        ' The capacity is the three separator characters plus the platform's invalid file name
        ' characters plus the extra characters; additionalCharsNotToUse is enumerated twice, once
        ' here and again by AddRange.
        Dim allInvalidChars As New List(Of Char)(3 + Path.GetInvalidFileNameChars().Length + additionalCharsNotToUse.Count())
        allInvalidChars.AddRange(Path.GetInvalidFileNameChars())
        allInvalidChars.Add(Path.AltDirectorySeparatorChar)
        allInvalidChars.Add(Path.DirectorySeparatorChar)
        allInvalidChars.Add(Path.VolumeSeparatorChar)
        allInvalidChars.AddRange(additionalCharsNotToUse)
        ' The text goes through RANoNothing, then RAReplace with the full character set and the
        ' substitute.
        Return text.RANoNothing.RAReplace(allInvalidChars.ToArray(), substitute)
    End Function

    ''' <summary>
    ''' Wandelt den Dateinamen so um, dass er für Dateisysteme verwendet werden kann.
    ''' </summary>
    ''' <param name="text"></param>
    ''' <returns></returns>
    <Extension()>
    Public Function MakeFileSystemFriendly(ByVal text As String) As String
        ' Only the separators and the platform's invalid file name characters are replaced, always
        ' with "_"; no extra characters are used.
        Return text.RANoNothing.RAReplace(New Char() {Path.AltDirectorySeparatorChar, Path.DirectorySeparatorChar, Path.VolumeSeparatorChar}, "_").RAReplace(Path.GetInvalidFileNameChars(), "_")
    End Function

    ''' <summary>
    ''' Gleicht das Laufwerk, den bzw. die Ordnernamen auf den Dateisystemkonventionen an (Windows ist Case-Insensitive), der Dateiname selbst bleibt unangetastet.
    ''' </summary>
    ''' <param name="filename">Der zu formatierende Dateiname</param>
    ''' <returns>Der formatierte Dateiname</returns>
    ''' <remarks></remarks>
    <Extension()>
    Public Function FilenameProperCase(ByVal filename As String) As String
        If String.IsNullOrEmpty(filename) Then
            Return filename
        End If
        Try
            ' Only the directory part is lower-cased; the file name keeps its case, for example
            ' "C:\Data\Report.PDF" becomes "c:\data\Report.PDF".
            Return CombinePath(Path.GetDirectoryName(filename).ToLower, Path.GetFileName(filename))
        Catch ex As Exception
            ' When the path cannot be split or combined, the whole string is lower-cased, file
            ' name included.
            Return filename.ToLower
        End Try
    End Function

    <Extension>
    Public Function FirstLetterToLower(ByVal text As String) As String
        ' Nothing, empty and whitespace-only strings are returned unchanged.
        If String.IsNullOrWhiteSpace(text) Then
            Return text
        End If
        Return text(0).ToString.ToLower + text.Substring(1)
    End Function

    ''' <summary>
    ''' Bereitet aus den Aktenbezeichnungs-Eigenschaften (Sachbearbeiter...) in der Akte
    ''' einen Ordner-Namen, der für das OS tauglich ist.
    ''' </summary>
    ''' <param name="aktenNr">Eine Aktennummer-Class aus dem DMS</param>
    ''' <param name="bLowerCase">True für Kleinschreib, False für Großschreib</param>
    ''' <param name="sAktenSB2Use">SB for AktennummerBildung - welche aktuell in der Maske angezeigt wird</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Extension()>
    Public Function ProperAktenSB4FS(ByVal aktenNr As Data.Aktennummer, ByVal bLowerCase As Boolean,
                                     Optional ByVal sAktenSB2Use As String = Nothing,
                                     Optional sDefValue As String = "~~") As String
        ' Static, so one map is built on the first call and shared by all later calls.
        Static chrConvert As Dictionary(Of String, String) = New Dictionary(Of String, String) From
            {{":", "@"}, {"/", "!"}}

        Dim sRetVal As String = sDefValue
        Dim s As String
        ' The name passed in sAktenSB2Use wins; aktenNr is read only when that argument is empty,
        ' and it must not be Nothing in that case.
        If String.IsNullOrEmpty(sAktenSB2Use) Then
            s = aktenNr.AktenSachbearbeiter.RANoNothing.Trim
        Else
            s = sAktenSB2Use.Trim
        End If
        ' A name that is empty after trimming yields sDefValue, which is "~~" unless the caller
        ' gives another value.
        If Not String.IsNullOrEmpty(s) Then
            ' ":" and "/" are mapped to "@" and "!" before MakeFileSystemFriendly runs, so they
            ' stay told apart instead of both becoming "_"; for example, "ab/cd" in lower case
            ' gives "ab!cd".
            For Each kvp As KeyValuePair(Of String, String) In chrConvert
                s = s.Replace(kvp.Key, kvp.Value)
            Next
            If bLowerCase Then
                s = s.ToLower
            Else
                s = s.ToUpper
            End If
            sRetVal = s.MakeFileSystemFriendly
        End If
        Return sRetVal
    End Function

    ''' <summary>
    ''' Gibt den Wurzel-Knoten (oberster Knoten) eines Treeview zurück.
    ''' </summary>
    ''' <param name="Node"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Extension()>
    Public Function Root(ByVal Node As TreeNode) As TreeNode
        ' Returns Nothing for a node that is not attached to a TreeView.
        If Node Is Nothing OrElse Node.TreeView Is Nothing Then
            Return Nothing
        Else
            ' Returns the TreeView's first top-level node, not an ancestor of Node, so in a tree
            ' with several top-level nodes it can be a different branch.
            Return Node.TreeView.Nodes(0)
        End If
    End Function

    ''' <summary>
    ''' Liefert den Index des aktive Element einer Combobox wenn eines aktiv ist
    ''' oder -1
    ''' </summary>
    ''' <param name="cbo"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Extension()>
    Public Function ListIndex(ByVal cbo As ComboBox) As Integer
        ' -1 means that nothing is selected.
        Return cbo.SelectedIndex
    End Function

    ''' <summary>
    ''' Liefert das Objekt einer Combobox wenn eines selektiert ist
    ''' sonst Nothing 
    ''' </summary>
    ''' <param name="Cbo"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Extension()>
    Public Function SelectedItem(ByVal Cbo As XPCombo) As CboItem
        'Property kann Null zurückgeben...
        If Cbo.ListIndex > -1 Then
            ' Works only when the XPCombo's Items can be cast to an ArrayList of CboItem; any
            ' other element type throws.
            Return DirectCast(DirectCast(Cbo.Items, ArrayList)(Cbo.SelectedIndex), CboItem)
        Else
            Return Nothing
        End If

    End Function

    <Extension()>
    Public Sub SetValueToObjectIfNotDBNull(Of T)(ByVal rdr As IDataReader, ByVal name As String, ByRef Obj As T)
        With rdr
            Dim dbIdx As Integer = .GetOrdinal(name)
            If Not .IsDBNull(dbIdx) Then
                Obj = CType(.GetValue(dbIdx), T)
            End If
        End With
    End Sub

    <Extension()>
    Public Function GetValue(Of T)(ByVal rdr As IDataReader, ByVal name As String, ByVal [default] As T) As T
        With rdr
            ' GetOrdinal is outside the Try, so a missing column still throws; only failures in
            ' the null check and the conversion return the default.
            Dim ordinal As Integer = .GetOrdinal(name)
            Try
                Return If(.IsDBNull(ordinal), [default], CType(.GetValue(ordinal), T))
            Catch ex As Exception
                Return [default]
            End Try
        End With
    End Function

    <Extension()>
    Public Function GetValue(Of T)(ByVal row As DataRow, ByVal name As String, ByVal [default] As T) As T
        Try
            ' row(name) is converted to T only when it is not null; a missing column or a failed
            ' conversion is shown through Tools.ErrorMessage and then gives the default.
            Return CType(If(row.IsNull(name), [default], row(name)), T)
        Catch ex As System.Exception
            Tools.ErrorMessage(ex, True)
            Return [default]
        End Try
    End Function

    ''' <summary>
    ''' Rückgabewert eines Attributes eines XML-Knotens
    ''' </summary>
    ''' <param name="Node"></param>
    ''' <param name="sAttributeName"></param>
    ''' <param name="vDefault"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Extension()>
    Public Function getXMLNodeAttribute(ByVal Node As XmlNode, ByVal sAttributeName As String, ByVal vDefault As String) As String
        ' Node must have an attribute collection, as element nodes do; a missing attribute gives
        ' vDefault.
        Dim nodAtt As XmlNode = Node.Attributes.GetNamedItem(sAttributeName)
        If nodAtt IsNot Nothing Then
            getXMLNodeAttribute = nodAtt.Value
        Else
            getXMLNodeAttribute = vDefault
        End If
        nodAtt = Nothing
    End Function

    <Extension()>
    Public Function GetManagerCaption(Mode As Data.WebAkte.EnumManagerMode) As String
        Select Case Mode
            ' WebAkte and WebAkte_Text share one caption, and any other mode gives an empty
            ' string.
            Case Data.WebAkte.EnumManagerMode.WebAkte, Data.WebAkte.EnumManagerMode.WebAkte_Text
                Return "WebAkte"
            Case Data.WebAkte.EnumManagerMode.Rechtschutzmanager
                Return "Rechtsschutzversicherung"
            Case Data.WebAkte.EnumManagerMode.Schadenmanager
                Return "Kfz-Schadensversicherung"
            Case Else
                Return String.Empty
        End Select
    End Function

    <Extension()>
    Public Function ToChar(Value As Integer) As Char
        ' Convert.ToChar throws an OverflowException for values outside 0 to 65535.
        Return System.Convert.ToChar(Value)
    End Function

    ''' <summary>
    ''' Held by every queued trace action, so the flag check and the Monitor calls of one message
    ''' never interleave with those of another.
    ''' </summary>
    Private _TraceLock As New Object

    <Extension(), DebuggerStepThrough()>
    Public Sub Trace(clsDebug As xptrace.XPTrace, functionname As String, longstring As String)
        'alternative Trace der XPTrace 
        'Aufteilung erfolgt nicht mehr in 3Step, sondern entweder wird die Hauptzeile aufgeteilt oder
        'immer in re. Spalte geschrieben, der Text immer am Zeilenanfang umgebrochen, besser Lesbarkeit
        'kein # im Text mehr notwendig
        Try
            ' Traces without a flag, so RADebugFlag() without arguments decides; any exception is
            ' swallowed.
            Trace(clsDebug, Nothing, functionname, longstring)
        Catch
        End Try
    End Sub

    <Extension(), DebuggerStepThrough()>
    Public Sub Trace(clsDebug As xptrace.XPTrace, flag As common.contracts.XPtraceSysDebug?, functionname As String)
        ' Traces the function name with empty text.
        Trace(clsDebug, flag, functionname, "")
    End Sub

    <Extension(), DebuggerStepThrough()>
    Public Sub Trace(clsDebug As xptrace.XPTrace, flag As common.contracts.XPtraceSysDebug?, functionname As String, longstring As String)
        ' The id is read here, before queueing, so the "[id]" prefix names the calling thread and
        ' not the thread that later runs the queued action.
        Dim threadId As Integer = Thread.CurrentThread.ManagedThreadId
        Main._TraceThread.Enqueue(
            Sub()
                Try
                    Dim doTrace As Boolean
                    SyncLock _TraceLock
                        ' A given flag is checked with RADebugFlag(flag); without one, the
                        ' parameterless check decides whether anything is written.
                        If flag.HasValue Then
                            doTrace = clsDebug.RADebugFlag(flag.Value)
                            flag = Nothing
                        Else
                            doTrace = clsDebug.RADebugFlag()
                        End If
                        If doTrace Then
                            longstring = String.Format("[{0}] {1}", threadId, longstring)
                            ' With network output, the whole prefixed text goes to Monitor in one
                            ' call; otherwise backspace characters become spaces and the text is
                            ' cut into four-column rows.
                            If xptrace.XPTrace.TraceOutputOption = xptrace.XPTraceOutput.Net Then
                                clsDebug.Monitor(functionname, longstring)
                            Else
                                For Each piece In SplitLinesForTrace(RAReplace(RANoNothing(longstring), New Char() {Convert.ToChar(8)}, " "), functionname)
                                    clsDebug.Monitor(piece(0), piece(1), piece(2), piece(3))
                                Next
                            End If
                        End If
                    End SyncLock
                Catch ex As System.Exception
                End Try
            End Sub)
    End Sub

    Private Function SplitForTrace(text As String) As IEnumerable(Of String())
        ' Each piece from SplitToEqualPieces(148, True) becomes one row.
        Dim pieces = text.SplitToEqualPieces(148, True)
        Dim result As New List(Of String())(pieces.Count)
        For Each piece In pieces
            Dim output(3) As String
            Dim start As Integer = 0
            Dim idx As Integer = 0
            ' Padding to 148 keeps every Substring in range; for a 100-character piece, the
            ' columns are 0-29, 30-73, 74-103 and 104-147, the last one is empty after TrimEnd,
            ' and the third holds only characters 74 to 99.
            If piece.Length < 148 Then piece = piece.PadRight(148)
            ' The widths 30, 44, 30 and 44 add up to 148, the piece length.
            For Each lng In {30, 44, 30, 44}
                output(idx) = piece.Substring(start, lng).TrimEnd
                start += lng
                idx = idx + 1
            Next
            result.Add(output)
        Next
        Return result
    End Function

    Private Function SplitLinesForTrace(text As String, functionname As String) As IEnumerable(Of String())
        Dim result As New List(Of String())
        ' The function name is padded or cut to exactly 30 characters and put before the text, so
        ' on the first line it fills the first column; later lines start directly with text.
        Dim lines As String() = (functionname.PadRight(30).RALeft(30) & text).Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
        For Each line In lines
            ' Trim also removes leading spaces, so an indented text line moves into the first
            ' column.
            result.AddRange(SplitForTrace(line.Trim))
        Next
        Return result
    End Function

    ''' <summary>
    ''' Holt den Wert aus einem Match-Objekt
    ''' </summary>
    ''' <param name="match">Das Match-Objekt</param>
    ''' <param name="name">Die Gruppen-Bezeichnung (z. B. "value")</param>
    ''' <returns></returns>
    <Extension()>
    Public Function GetValue(match As Match, name As String, Optional defaultValue As String = "") As String
        ' Match.Result leaves "${name}" as literal text when the pattern has no group of that
        ' name; the comparison catches this and returns defaultValue.
        Dim value As String = "${" & name & "}"
        Dim result = match.Result(value)
        ' A group that exists but did not take part in the match gives an empty string, which also
        ' becomes defaultValue; example: for group "value" with no capture, the result is "".
        If result = value OrElse String.IsNullOrEmpty(result) Then
            result = defaultValue
        End If
        Return result
    End Function

    <Extension()>
    Public Function IsNullOrEmpty(Of T)(source As IEnumerable(Of T)) As Boolean
        ' Any reads at most one element, so a lazy source is not fully enumerated.
        Return source Is Nothing OrElse Not source.Any
    End Function


    <Extension()>
    Public Function Chunked(Of T)(source As List(Of T), chunkSize As Integer) As IEnumerable(Of List(Of T))
        Dim idx As Integer = 0
        Dim chunks As New List(Of List(Of T))
        Do While idx < source.Count
            ' GetRange copies each range into a new list; example: 10 items with chunkSize 4 give
            ' lists of 4, 4 and 2 items.
            chunks.Add(source.GetRange(idx, Math.Min(source.Count - idx, chunkSize)))
            idx = idx + chunkSize
        Loop
        Return chunks
    End Function

    ''' <summary>
    ''' Macht aus einer Liste Objekten mit geschachteltem Eltern-Sohn-Verhältnis eine plane Liste
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <param name="source"></param>
    ''' <param name="childPropertySelector"></param>
    ''' <returns></returns>
    <Extension()>
    Public Function Flatten(Of T)(source As IEnumerable(Of T), childPropertySelector As Func(Of T, IEnumerable(Of T))) As IEnumerable(Of T)
        If source Is Nothing Then
            Return {}
        End If
        ' DefaultIfEmpty turns an empty source into one element with T's default value, which the
        ' selector then receives.
        Return Flatten(source.DefaultIfEmpty(), Function(itemBeingFlattened, objectsBeingFlattened) childPropertySelector(itemBeingFlattened))
    End Function

    ''' <summary>
    ''' Erlaubt das Entrollen einer einfach geschachtelten Datenstruktur zu einer planen IEnumerable(Of T)
    ''' so können z. B. rekursive TREE-Strukturen aufgebrochen werden
    ''' </summary>
    ''' <typeparam name="T">der Typ der zu enthaltenden Objekte</typeparam>
    ''' <param name="source">das erweiterte Objekt</param>
    ''' <param name="childPropertySelector">Funktion, welche einen Array des Typs T zurück gibt (verträgt sich mit Enumerable(Of T) )</param>
    ''' <returns></returns>
    <Extension()>
    Public Function Flatten(Of T)(source As IEnumerable(Of T), childPropertySelector As Func(Of T, IEnumerable(Of T), IEnumerable(Of T))) As IEnumerable(Of T)
        If source Is Nothing Then
            Return {}
        End If
        ' Top-level items come first, followed by the descendants of each item that has children,
        ' in source order; example: A with child B (which has child C), and D, gives A, D, B, C.
        Return source.Concat(source.Where(Function(item) childPropertySelector(item, source) IsNot Nothing).SelectMany(Function(itemBeingFlattened) Flatten(childPropertySelector(itemBeingFlattened, source), childPropertySelector)))
    End Function

    ''' <summary>
    ''' Kopiert eine Enumeration auf einen bestehen Array (max. copylen der Source)
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <param name="source"></param>
    ''' <param name="array"></param>
    ''' <returns>Anzahl der kopierten Elemente</returns>
    <Extension()>
    Public Function CopyToArray(Of T)(source As IEnumerable(Of T), array As T()) As Integer
        If array Is Nothing Then
            Throw New ArgumentNullException("array")
        End If
        If source Is Nothing Then
            Throw New ArgumentNullException("source")
        End If

        ' Copying stops when the array is full, and slots past the returned count keep their old
        ' values; example: 5 items into an array of length 3 copy 3 and return 3.
        Dim nCopyLen = array.Length
        Dim nCount As Integer = 0

        Using e = source.GetEnumerator()
            While e.MoveNext()
                If nCount >= nCopyLen Then
                    Exit While
                End If
                array(nCount) = e.Current
                nCount += 1
            End While
        End Using
        Return nCount
    End Function

    <Extension()>
    Public Function ToJson(tw As TextWriter, cf As Object) As TextWriter
        ' Null values and default values are left out, enums are written as names, and dates use
        ' ISO format.
        Dim rslt As New JsonSerializer
        rslt.Converters.Add(New IsoDateTimeConverter)
        rslt.Converters.Add(New StringEnumConverter)
        rslt.NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore
        rslt.DateFormatHandling = DateFormatHandling.IsoDateFormat
        rslt.TraceWriter = New MemoryTraceWriter()
        rslt.DefaultValueHandling = DefaultValueHandling.Ignore

        ' Disposing a JsonTextWriter closes the underlying writer by default, so tw is returned
        ' closed; a StringWriter's text can still be read with ToString.
        Using jtw As JsonWriter = New JsonTextWriter(tw)
            rslt.Serialize(jtw, cf)
        End Using
        Return tw
    End Function

    ''' <summary>
    ''' Macht aus einer Liste leicht sub-iterierbare Slices, idR. für die Multithreadverarbeitung mit param sliceSize
    ''' </summary>
    ''' <typeparam name="T">Der Typ der Objektliste, welche als Eingangsparameter dient</typeparam>
    ''' <param name="source">Liste der Slices</param>
    ''' <param name="sliceSize">Objektanzahl pro Slice</param>
    ''' <returns></returns>
    <Extension()>
    Public Iterator Function ToSlices(Of T)(source As IEnumerable(Of T), sliceSize As Integer) As IEnumerable(Of IEnumerable(Of T))
        ' Slices are produced lazily and all share this one enumerator, so each slice must be
        ' fully enumerated before the next one is requested; otherwise the next slice starts where
        ' reading stopped.
        Dim enumerator As IEnumerator(Of T) = source.GetEnumerator()
        Do While enumerator.MoveNext()
            Yield toSlice(enumerator, sliceSize)
        Loop
    End Function

    Private Iterator Function toSlice(Of T)(enumerator As IEnumerator(Of T), sliceSize As Integer) As IEnumerable(Of T)
        Dim idx As Integer = 0
        Do
            ' The outer MoveNext has already positioned the enumerator, so each slice starts with
            ' Current; example: 5 items in slices of 2 give [1,2], [3,4], [5].
            Yield enumerator.Current
            idx += 1
        Loop While idx < sliceSize AndAlso enumerator.MoveNext()
    End Function
    ''' <summary>The file name without its extension (RARuntime's rule).</summary>
    <Extension>
    Public Function RAStripExtension(ByVal sFileName As String) As String
        Return RARuntime.Instance.RAStripExtension(sFileName)
    End Function

    <Extension>
    Public Function GetFileExtensionLCase(ByVal sFileName As String) As String
        Return RAFileHelper.GetFileExtensionLCase(sFileName)
    End Function

    <Extension>
    Public Sub KillDirectoryOnProcessEnd(ByVal sDir As String)
        Global.galvolin.common.out.General.FileSystem.KillDirectoryOnProcessEnd(sDir)
    End Sub

    <Extension>
    Public Function ToChar(ByVal b As Byte) As Char
        ' ChrW maps the byte to the code point of the same value, for example 228 to "ä".
        Return ChrW(b)
    End Function

    <Extension>
    Public Sub SetBold(ByVal cell As DataGridViewColumnHeaderCell, ByVal bOn As Boolean)
        ' Uses the cell's own font, or else the grid's default column header font; when neither
        ' exists, nothing is changed.
        Dim f As Font = If(cell.Style.Font, If(cell.DataGridView IsNot Nothing, cell.DataGridView.ColumnHeadersDefaultCellStyle.Font, Nothing))
        If f IsNot Nothing Then cell.Style.Font = f.SetBold(bOn)
    End Sub

    ''' <summary>The requested document modes; without a request (Nothing) AlleDokumente, which every document holds.</summary>
    <Extension>
    Public Function NothingOrAllModes(ByVal modes As DMSModes?) As DMSModes
        Return If(modes.HasValue, modes.Value, DMSModes.AlleDokumente)
    End Function

End Module
