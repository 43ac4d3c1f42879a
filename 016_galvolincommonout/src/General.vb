Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports galvolin.business.starttextverarbeitung
Imports galvolin.common.ramain

Imports galvolin.bu.dms
Imports galvolin.common.contracts
Imports galvolin.common.guiaddon

Partial Public Class DocumentInfo
    Implements IDocumentInfo
    ' Just a simple data container class
    ' to pass informations to PDF document properties

    ' constructors
    Public Sub New()
    End Sub
    Public Sub New(title As String, subject As String, author As String, creator As String, keywords As String)
        Me.Title = title
        Me.Subject = subject
        Me.Author = author
        Me.Creator = creator
        Me.KeyWords = keywords
    End Sub
    Public Sub New(docInfo As IDocumentInfo)
        ' Reading Creator through the interface can return the generated fallback text. When
        ' the source is a DocumentInfo without a creator, the copy stores that text, fixed at
        ' copy time.
        Me.Author = docInfo.Author
        Me.Creator = docInfo.Creator
        Me.KeyWords = docInfo.KeyWords
        Me.Subject = docInfo.Subject
        Me.Title = docInfo.Title
    End Sub

    ' private members
    Private m_sTitle As String
    Private m_sSubject As String
    Private m_sAuthor As String
    Private m_sKeyWords As String
    Private m_sCreator As String

    ' public properties
    Public Property Title() As String Implements IDocumentInfo.Title
        Get
            ' The getters never return Nothing, so PDF properties always receive a string.
            If m_sTitle IsNot Nothing Then Return m_sTitle
            Return String.Empty
        End Get
        Set(ByVal Value As String)
            m_sTitle = Value
        End Set
    End Property
    Public Property Author() As String Implements IDocumentInfo.Author
        Get
            If m_sAuthor IsNot Nothing Then Return m_sAuthor
            Return String.Empty
        End Get
        Set(ByVal Value As String)
            m_sAuthor = Value
        End Set
    End Property
    Public Property Subject() As String Implements IDocumentInfo.Subject
        Get
            If m_sSubject IsNot Nothing Then Return m_sSubject
            Return String.Empty
        End Get
        Set(ByVal value As String)
            m_sSubject = value
        End Set
    End Property
    Public Property KeyWords() As String Implements IDocumentInfo.KeyWords
        Get
            If m_sKeyWords IsNot Nothing Then Return m_sKeyWords
            Return String.Empty
        End Get
        Set(ByVal value As String)
            m_sKeyWords = value
        End Set
    End Property
    Public Property Creator() As String Implements IDocumentInfo.Creator
        Get
            ' A missing or empty creator is replaced on every read by text of the form
            ' "product (module vfile-version)". It is built from the application name, the
            ' calling assembly's module name and this assembly's file version.
            If m_sCreator Is Nothing _
                OrElse m_sCreator.Length <= 0 Then
                Return String.Concat(My.Application.Info.ProductName, " (", _
                                     Assembly.GetCallingAssembly.ManifestModule.Name, _
                                     " v", FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly.Location).FileVersion, ")")
            End If
            Return m_sCreator
        End Get
        Set(ByVal value As String)
            m_sCreator = value
        End Set
    End Property

End Class

Friend Module Helper
#Region "Enumerations"
    ''' <summary>
    ''' Else is the first member, so it has the value 0 and is the default of an uninitialised
    ''' FileKind.
    ''' </summary>
    Friend Enum FileKind
        [Else]
        Grafik
        Audio
        Text
    End Enum
#End Region

#Region "APIs"
    ' The DeleteObject function deletes a logical pen, brush, font, bitmap,
    ' region, or palette, freeing all system resources associated with the object.
    ' After the object is deleted, the specified handle is no longer valid.
    ' Parameters:
    '   hObject
    '     Handle to a logical pen, brush, font, bitmap, region, or palette to delete.
    ' Return Values:
    '   TRUE indicates success. FALSE indicates an error.
    '   To get extended error information, call GetLastError.
    <DllImport("gdi32.dll", EntryPoint:="DeleteObject")>
    Public Function DeleteObject(hObject As IntPtr) As Boolean
    End Function
    ' for debug purposes
    Public Declare Function GetLastError Lib "kernel32" () As Int32
#End Region

#Region "Members"
    Private _Chars0To32 As Char() = Nothing
#End Region

#Region "Public Functions"
    ''' <summary>
    ''' The entry trace is written only when marker 8 is enabled. The obj overloads log the
    ''' runtime type name, so obj must not be Nothing.
    ''' </summary>
    Public Sub funcIn(clsDebug As galvolin.common.xptrace.XPTrace, functionname As String, longstring As String)
        If clsDebug.RADebugFlag( _
            galvolin.common.contracts.XPtraceSysDebug.prMarker8) Then
            clsDebug.Trace(galvolin.common.contracts.XPtraceSysDebug.prMarker8, functionname, longstring)
        End If
    End Sub
    Public Sub funcIn(clsDebug As galvolin.common.xptrace.XPTrace, obj As Object, longstring As String)
        If clsDebug.RADebugFlag( _
            galvolin.common.contracts.XPtraceSysDebug.prMarker8) Then
            clsDebug.Trace(galvolin.common.contracts.XPtraceSysDebug.prMarker8, obj.GetType.ToString, longstring)
        End If
    End Sub
    ' alias for funcOut
    Public Sub funcOut(clsDebug As galvolin.common.xptrace.XPTrace, functionname As String, longstring As String)
        If clsDebug.RADebugFlag( _
            galvolin.common.contracts.XPtraceSysDebug.prMarker10) Then
            clsDebug.Trace(galvolin.common.contracts.XPtraceSysDebug.prMarker10, functionname, longstring)
        End If
    End Sub
    Public Sub funcOut(clsDebug As galvolin.common.xptrace.XPTrace, obj As Object, longstring As String)
        If clsDebug.RADebugFlag( _
            galvolin.common.contracts.XPtraceSysDebug.prMarker10) Then
            clsDebug.Trace(galvolin.common.contracts.XPtraceSysDebug.prMarker10, obj.GetType.ToString, longstring)
        End If
    End Sub
    ' just a wrapper which does NOT care about debug flags
    Public Sub logInfo(clsDebug As galvolin.common.xptrace.XPTrace, functionname As String, longstring As String)
        clsDebug.Trace(Nothing, functionname, longstring)
    End Sub

    Public Sub logInfo(clsDebug As galvolin.common.xptrace.XPTrace, obj As Object, longstring As String)
        clsDebug.Trace(Nothing, obj.GetType.ToString, longstring)
    End Sub
    ''' <summary>
    ''' Error traces go out only when the prError flag is on. The Exception overloads log only
    ''' ex.Message.
    ''' </summary>
    Public Sub logErr(clsDebug As galvolin.common.xptrace.XPTrace, functionname As String, longstring As String)
        If clsDebug.RADebugFlag( _
            galvolin.common.contracts.XPtraceSysDebug.prError) Then
            clsDebug.Trace(galvolin.common.contracts.XPtraceSysDebug.prError, functionname, longstring)
        End If
    End Sub
    Public Sub logErr(clsDebug As galvolin.common.xptrace.XPTrace, functionname As String, ex As Exception)
        If clsDebug.RADebugFlag( _
            galvolin.common.contracts.XPtraceSysDebug.prError) Then
            clsDebug.Trace(galvolin.common.contracts.XPtraceSysDebug.prError, functionname, ex.Message)
        End If
    End Sub
    Public Sub logErr(clsDebug As galvolin.common.xptrace.XPTrace, obj As Object, longstring As String)
        If clsDebug.RADebugFlag( _
            galvolin.common.contracts.XPtraceSysDebug.prError) Then
            clsDebug.Trace(galvolin.common.contracts.XPtraceSysDebug.prError, obj.GetType.ToString, longstring)
        End If
    End Sub
    Public Sub logErr(clsDebug As galvolin.common.xptrace.XPTrace, obj As Object, ex As Exception)
        If clsDebug.RADebugFlag( _
            galvolin.common.contracts.XPtraceSysDebug.prError) Then
            clsDebug.Trace(galvolin.common.contracts.XPtraceSysDebug.prError, obj.GetType.ToString, ex.Message)
        End If
    End Sub

    ''' <summary>
    ''' Siehe <see cref="GetValue(Match, String, String)">System.Int32</see>
    ''' </summary>
    ''' <param name="match"></param>
    ''' <param name="name"></param>
    ''' <param name="defaultValue"></param>
    ''' <returns></returns>
    Public Function GetValue(ByVal match As System.Text.RegularExpressions.Match, ByVal name As String, ByVal defaultValue As String) As String
        Dim ret As String
        Dim subGroupName As String = "$" & "{" & name & "}"
        ' Regex.Result leaves "${name}" as literal text when the pattern has no group of that
        ' name, so getting the pattern back means the group does not exist. A group that did
        ' not take part in the match gives an empty string. Both cases fall back to the
        ' default.
        ret = match.Result(subGroupName)
        If ret = subGroupName OrElse String.IsNullOrEmpty(ret) Then
            ret = defaultValue
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Liefert bei einem Fehler den Wert aus <see cref="defaultValue">defaultValue</see> zurück
    ''' </summary>
    ''' <param name="match">Der zu durchsuchende Match</param>
    ''' <param name="name">Name der Group von der soll der Wert geliefert wird</param>
    ''' <param name="defaultValue">Dieser Wert wird als Ergebniss verwendet wenn die Group nicht vorhanden ist oder der zu liefernder Wert keine gültige Zahl darstellt</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetValue(ByVal match As System.Text.RegularExpressions.Match, ByVal name As String, ByVal defaultValue As Integer) As Integer
        Dim strRet As String
        Dim retVal As Integer = defaultValue
        Dim subGroupName As String = "$" & "{" & name & "}"
        strRet = match.Result(subGroupName)

        ' Besides a missing or empty group, any text that Integer.TryParse rejects also yields
        ' the default. For example, "12" gives 12 but "1a" gives defaultValue.
        If strRet = subGroupName OrElse String.IsNullOrEmpty(strRet) Then
            retVal = defaultValue
        Else
            If Integer.TryParse(strRet, retVal) = False Then
                retVal = defaultValue
            End If
        End If
        Return retVal
    End Function


    ''' <summary>
    ''' Diese Funktion liefert die Kodierung einer Textdatei.
    ''' 
    ''' </summary>
    ''' <param name="sFilePath">Pfad zur Datei</param>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    Public Function GetFileTextEncoding(sFilePath As String) As System.Text.Encoding
        ' Encoding.Default is the system ANSI code page on .NET Framework.
        Return GetFileTextEncoding(sFilePath, System.Text.Encoding.Default)
    End Function

    ''' <summary>
    ''' Diese Funktion liefert die Kodierung einer Textdatei.
    ''' Es versucht die Datei zu öffnen bzw. den Text zu ermitteln, wird die Kodierung erkannt, wird sie zurückgeliefert.
    ''' Sollte die Kodierung nicht erkannt werden, liefert die Funktion den default zurück (<see cref="defaultEncoding">defaultEncoding</see>)
    ''' </summary>
    ''' <param name="sFilePath">Pfad zur Datei</param>
    ''' <param name="defaultEncoding">Wird verwender wenn die Kodierung nicht erkannt wird.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetFileTextEncoding(ByVal sFilePath As String, ByVal defaultEncoding As System.Text.Encoding) As System.Text.Encoding
        Dim Result As System.Text.Encoding = defaultEncoding

        Try
            ' Any exception from detection is swallowed and the default is returned.
            Result = SELVOLIO.SA.Core.EncodingDetector.GetEncoding(SELVOLIO.SA.Core.EncodingDetector.FromFile(sFilePath))

            'Wenn Null retournert wird, der default verwenden
            If Result Is Nothing Then
                Result = defaultEncoding
            End If

        Catch ex As Exception

        End Try

        Return Result
    End Function
    ''' <summary>
    ''' Gets the string of a null terminated, UTF8 encoded byte array.
    ''' </summary>
    ''' <param name="b">The bytes to convert. </param>
    ''' <returns>The string up to the first null byte.</returns>
    Public Function BytesToString(b() As Byte) As String
        ' Create a new encoder.
        Dim E As New UTF8Encoding
        ' Get length of null terminated byte array.
        Dim Count As Integer = 0
        For i As Integer = 0 To b.Length - 1
            ' Counting stops at the first zero byte. Without one the whole array is decoded.
            ' For example, {65, 66, 0, 67} gives "AB".
            If b(i) <= 0 Then Exit For
            Count = Count + 1
        Next
        ' Convert to string.
        Dim s As String = E.GetString(b, 0, Count)

        ' free ressources
        E = Nothing

        ' Return result.
        Return s
    End Function

    ''' <summary>
    ''' Gets the byte representation of a string.
    ''' </summary>
    ''' <param name="s">The string to convert. </param>
    ''' <returns>The bytes as an array. Returns a UTF8 encoded byte array.</returns>
    Public Function StringToBytes(s As String) As Byte()
        ' Create a new encoder.
        Dim E As New UTF8Encoding
        ' Convert to array.
        Return E.GetBytes(s)
    End Function

    ''' <summary>
    ''' This returns all chars from 0 to 32.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Chars0To32() As Char()
        Dim ret As List(Of Char)

        ' The array is built once and cached in the module. Every caller gets the same
        ' instance, so changing its contents affects all later callers. It holds 33 chars,
        ' code 0 through the space.
        If _Chars0To32 Is Nothing OrElse _Chars0To32.Length = 0 Then
            ' build array
            ret = New List(Of Char)

            For I As Integer = 0 To 32
                ret.Add(Convert.ToChar(I))
            Next
            _Chars0To32 = ret.ToArray()
        End If

        Return _Chars0To32
    End Function

    Public Function KillFileAndAsk(sDateiname As String) As Integer
        Try
            System.IO.File.Delete(sDateiname)
        Catch
            Dim lErr As Integer = Err.Number
            ' Only the error numbers 70 and 75 lead to the prompt. Any other error number is
            ' logged and returned directly.
            If lErr = 70 Or lErr = 75 Then
                If MsgBox("Die Datei " & sDateiname & " ist schreibgeschützt." & Chr(13) & "Soll die Datei trotzdem gelöscht werden?", vbYesNo, "Datei löschen") = vbYes Then
                    Err.Clear()
                    ' Setting the attributes to Archive alone replaces them all. This clears
                    ' the read-only flag before the second delete attempt.
                    SetAttr(sDateiname, FileAttribute.Archive)
                    If Err.Number = 0 Then
                        Kill(sDateiname)
                        lErr = Err.Number
                    End If
                Else
                    lErr = -1       ' User hat keine Zustimmung gegeben.
                End If
            End If
            ' The function returns 0 when the file was deleted, -1 when the user declined, and
            ' otherwise the error number. Any nonzero value is logged as an error.
            If lErr Then
                KillFileAndAsk = lErr
                If clsDebug.RADebugFlag(XPtraceSysDebug.prError) Then clsDebug.Monitor("LoescheDatei", "Fehler " & Str(lErr), Err.Description, sDateiname)
            Else
                If clsDebug.RADebugFlag Then clsDebug.Monitor("LoescheDatei", "OK", sDateiname)
            End If
        End Try
    End Function

    Public Sub MyDoEvents(sModuleProcName As String, Optional iSleepMillisek As Integer = 0, Optional bOnlyThreadSleep As Boolean = False)
        Dim sDoEventsName As String

        ' Ticks count 100 ns units, so this is a tenth-millisecond stamp that pairs the entry
        ' and exit trace lines of one call.
        sDoEventsName = (DateTime.Now.Ticks \ 1000).ToString

        If clsDebug.RADebugFlag(XPtraceSysDebug.prMarker8) Then clsDebug.Monitor("MyDoEvents", sModuleProcName, sDoEventsName, iSleepMillisek.ToString)

        Try
            ' A value of 0 pumps the Windows message queue once. A nonzero value sleeps
            ' instead, using Thread.Sleep when bOnlyThreadSleep is True.
            If iSleepMillisek = 0 Then
                System.Windows.Forms.Application.DoEvents()
            Else
                If bOnlyThreadSleep Then
                    Threading.Thread.Sleep(iSleepMillisek)
                Else
                    galvolin.common.ramain.RARuntime.Instance.RABSleep(iSleepMillisek)
                End If
            End If

        Finally
            ' This runs in Finally so the exit trace is written even when pumping or sleeping
            ' throws.
            If clsDebug.RADebugFlag(XPtraceSysDebug.prMarker10) Then clsDebug.Monitor("MyDoEvents", sModuleProcName, sDoEventsName)
        End Try

    End Sub

    ''' <summary>
    ''' berechnetet den realen Typ, bei dem die Vorschau ausgeführt werden soll aus dem Parameter fuer Konfiguration
    ''' </summary>
    ''' <param name="ePreviewTyp"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetPreviewType(ePreviewTyp As galvolin.common.contracts.PreviewType) As galvolin.common.contracts.PreviewType

        ' Es soll in die Entscheidung eingreifbar bleiben, welche Vor-
        ' schau angesteuert wird: statt nur den PreviewGenerator aufzu-
        ' rufen kann man per INI das Verhalten hier festlegen:
        '      TRUE   .... Vorschau.PreviewPDF
        '      FALSE  .... Vorschau.PreviewGenerator
        If ePreviewTyp = PreviewType.Default Then
            ' Or does not short-circuit, so the INI value is read on every call. With an OS
            ' major version of 6 or higher the result is always PreviewPDF, whatever the INI
            ' holds. Only below that does the INI value "1", which is also its default,
            ' decide.
            If System.Environment.OSVersion.Version.Major >= 6 Or RAGetProfileIntern("Allgemein", "PDF", "1", g_sPoolEloAktIni) = "1" Then
                ePreviewTyp = PreviewType.PreviewPDF
            Else
                ePreviewTyp = PreviewType.Preview
            End If
        End If

        Return ePreviewTyp

    End Function

    Public Function ToXML(text As String) As String
        If Not String.IsNullOrEmpty(text) Then
            Dim output As String = String.Empty
            Dim tmp As Integer

            ' The ampersand must be replaced first. Done later, it would turn the "&" of every
            ' entity added below into "&amp;", so "<" would end up as "&amp;lt;".
            text = text.Replace("&", "&amp;")
            text = text.Replace("<", "&lt;")
            text = text.Replace(">", "&gt;")
            text = text.Replace("""", "&quot;")
            text = text.Replace("'", "&apos;")
            text = text.Replace("`", "&#96;")
            text = text.Replace("´", "&#180;")
            text = text.Replace("€", "&#8364;")

            ' Control characters below 32 and code points 129 to 255 become numeric
            ' references. For example, a tab gives "&#9;" and "é" gives "&#233;". Code points
            ' 127, 128 and everything above 255 pass through unchanged.
            For Each c As Char In text
                tmp = Convert.ToInt32(c)
                Select Case tmp
                    Case Is < 32, 129 To 255
                        output = output & "&#" & tmp & ";"
                    Case Else
                        output = output & c
                End Select
            Next

            text = output.Replace(Convert.ToChar(0), "&#0;")

        End If

        Return text

    End Function

    Public Function ToHtml(strToConvert As String) As String
        Dim chars As Char() = HttpUtility.HtmlEncode(strToConvert).ToCharArray()

        ' The capacity guess is the input length plus 10 %, so 200 chars reserve 220. The
        ' builder grows if entities need more. strToConvert must not be Nothing.
        Dim sb As StringBuilder = _
            New StringBuilder(strToConvert.Length + CInt(strToConvert.Length * 0.1))

        For Each c As Char In chars
            Dim tmp As Integer = Convert.ToInt32(c)
            ' HtmlEncode output is further restricted to 7-bit ASCII: every char above 127
            ' becomes a numeric reference, so "ä" gives "&#228;".
            If tmp > 127 Then ' Above 7-bit ASCII
                sb.AppendFormat("&#{0};", tmp)
            Else
                sb.Append(c)
            End If
        Next

        Return sb.ToString()
    End Function

    Public Function XMLtoString(text As String) As String
        If text Is Nothing Then text = String.Empty
        If Not String.IsNullOrEmpty(text) Then
            text = text.Replace("&lt;", "<")
            text = text.Replace("&gt;", ">")
            text = text.Replace("&quot;", """")
            text = text.Replace("&apos;", "'")
            text = text.Replace("&#96;", "`")
            text = text.Replace("&#180;", "´")
            text = text.Replace("&#8364;", "€")
            text = text.Replace("&euro;", "€")

            ' Only the numeric references ToXML produces, for 0 to 31 and 129 to 255, are
            ' decoded. Any other "&#n;" stays in the text.
            For i As Integer = 0 To 31
                text = text.Replace("&#" & i & ";", Convert.ToChar(i))
            Next
            For i As Integer = 129 To 255
                text = text.Replace("&#" & i & ";", Convert.ToChar(i))
            Next

            ' "&amp;" is decoded last so that an escaped entity stays literal: "&amp;lt;"
            ' becomes "&lt;", not "<".
            XMLtoString = text.Replace("&amp;", "&")
        Else
            XMLtoString = String.Empty
        End If

    End Function

    Public Function getXMLValue(sSource As String, sTag As String) As String
        Dim p1 As Integer
        Dim p2 As Integer
        Dim sTmp As String = ""

        ' Both tags are searched case-insensitively and only their first occurrences count. An
        ' opening tag with attributes is not found. A missing tag, or a closing tag before the
        ' opening one, returns an empty string.
        p1 = sSource.ToUpper.IndexOf("<" & sTag.ToUpper & ">")
        p2 = sSource.ToUpper.IndexOf("</" & sTag.ToUpper & ">")
        If p1 >= 0 And p2 >= 0 And p1 < p2 Then
            ' The value starts right after "<" + tag + ">", at p1 + 2 + tag length. Example:
            ' "<a>xy</a>" with tag "a" gives p1 = 0 and p2 = 5, so start 3, length 2 and
            ' result "xy".
            sTmp = sSource.Substring(p1 + 2 + sTag.Length, p2 - (p1 + 2 + sTag.Length))
        End If

        Return sTmp

    End Function

    Public Function RemoveEmptyLines(Text As String) As String
        Dim bldr As StringBuilder = New StringBuilder()
        ' RemoveEmptyEntries drops empty lines at the split. Each remaining line is kept with
        ' trailing white space removed and a newline appended. Lines separated by a bare LF
        ' stay together.
        Dim lines As String() = Text.Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
        Dim noLines As Integer = 0

        For Each line As String In lines
            If String.IsNullOrEmpty(line) Then
                noLines += 1
            Else
                If noLines > 0 Then
                    bldr.AppendLine()
                    noLines = 0
                End If
                bldr.AppendLine(line.TrimEnd())
            End If
        Next

        Return bldr.ToString()
    End Function
    Public Function findBodyFromOutlookTxt(sTxtBody As String) As String
        Dim bldr As StringBuilder = New StringBuilder()
        ' The text is split only on CRLF. The body starts after the first empty line. With no
        ' empty line the whole text is returned. Every output line, including the last, ends
        ' with a newline.
        Dim lines As String() = sTxtBody.Split(New String() {vbCrLf}, StringSplitOptions.None)
        Dim iEnd As Integer = lines.Length - 1
        Dim iBodyStart As Integer = 0

        For i As Integer = 0 To iEnd
            If String.IsNullOrEmpty(lines(i)) Then
                iBodyStart = i + 1
                Exit For
            End If
        Next

        For i As Integer = iBodyStart To iEnd
            bldr.AppendLine(lines(i))
        Next

        Return bldr.ToString()
    End Function

    ''' <summary>
    ''' Ausgeben der Exception in einer Messagebox, wobei <see cref="Exception.ToString">Exception.ToString</see> benutzt wird
    ''' </summary>
    ''' <param name="ex">das was in der Messagebox angezeigt werden soll</param>
    ''' <returns>immer 0</returns>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.Extension()>
    Public Function ErrorMessage(ex As Exception) As Long
        ' This goes to the Boolean overload, so the box shows the full ex.ToString, stack
        ' trace included.
        Return ErrorMessage(ex, False)
    End Function
    ''' <summary>
    ''' Ausgeben der Exception in einer Messagebox
    ''' </summary>
    ''' <param name="ex">der Fehler der Ausgegeben werden soll.</param>
    ''' <param name="sMessageText">der Text der ausgegeben werden soll</param>
    ''' <param name="bSilent">wenn <code>True</code> wird der Fehler nur ins Trace geschrieben - default = False</param>
    ''' <returns>immer 0</returns>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.Extension()>
    Public Function ErrorMessage(ex As Exception, sMessageText As String, Optional bSilent As Boolean = False) As Long
        ' Any exception while tracing or showing the box is swallowed, and the method still
        ' returns 0.
        Try
            clsDebug.Trace(XPtraceSysDebug.prError, ex.TargetSite.Name, ex.ToString)
            If Not bSilent Then
                ' Only ex.Message is appended to the box; the full exception text goes to the
                ' trace only.
                System.Windows.Forms.MessageBox.Show(sMessageText & System.Environment.NewLine & ex.Message)
            End If

            Return 0
        Catch
        End Try
    End Function
    ''' <summary>
    ''' Ausgeben der Exception in einer Messagebox, wobei <see cref="Exception.ToString">Exception.ToString</see> benutzt wird
    ''' </summary>
    ''' <param name="ex">das was in der Messagebox angezeigt werden soll</param>
    ''' <param name="bSilent">wenn <code>True</code> wird die Exception nur ins Trace geschrieben</param>
    ''' <returns>imnmer 0</returns>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.Extension()>
    Public Function ErrorMessage(ex As Exception, bSilent As Boolean) As Long
        Try
            clsDebug.Trace(XPtraceSysDebug.prError, ex.TargetSite.Name, ex.ToString)
            If Not bSilent Then
                System.Windows.Forms.MessageBox.Show(ex.ToString)
            End If

            Return 0
        Catch
        End Try
    End Function

    Public Function ConvertTextTo(body As String, type As StreamType) As String
        Dim oFileConversion As New FileConversion
        Dim Ext As String = String.Empty

        body = body.RANoNothing().Trim()

        ' The temporary input file gets an extension matching its content so the converter can
        ' tell the input format. HTML is checked before RTF, and plain text is the fallback.
        If Helper.IsHTML(body) Then
            Ext = ".html"
        ElseIf body.StartsWith("{\rtf") Then
            Ext = ".rtf"
        Else
            Ext = ".txt"
        End If
        Dim tmp1 As String = General.FileSystem.GetTempFile(Ext, "H1")
        Dim tmp2 As String = General.FileSystem.GetTempFile(".tmp", "H2")

        ' File.WriteAllText writes UTF-8 without a byte order mark.
        File.WriteAllText(tmp1, body)
        oFileConversion.ConvertTextTo(tmp1, tmp2, type)
        body = File.ReadAllText(tmp2)

        General.FileSystem.KillFile(tmp1, False)
        General.FileSystem.KillFile(tmp2, False)

        Return body
    End Function

    Public Function IsHTML(text As String) As Boolean
        Dim result As Boolean = False
        If Not String.IsNullOrEmpty(text) Then
            ' TrimStart with an empty array trims white space. The text must begin with
            ' "<html>" in any case, or with "<!DOCTYPE HTML". A leading "<html lang=...>"
            ' alone is not recognized.
            result = text.TrimStart(New Char() {}).RALeft(6).ToLower.Equals("<html>") Or
                text.TrimStart(New Char() {}).ToUpper.StartsWith("<!DOCTYPE HTML")
        End If
        Return result
    End Function

#End Region


    ''' <summary>
    ''' Bestimmt die Dateikategorie einer Dateiendung,gruppen:
    ''' 1. Grafik
    ''' 2. (Audio)
    ''' 3. Text
    ''' </summary>
    ''' <param name="FileExtension">Die eigentliche Dateiendung</param>
    ''' <returns><seealso cref="FileKind"/></returns>
    ''' <remarks> default = Text
    ''' </remarks>
    Friend Function getExtensionKind(ByVal FileExtension As String) As FileKind
        ' The extension is expected with its leading dot and is compared case-insensitively.
        ' Unknown extensions fall back to Text, and FileKind.Else is never returned here.
        Select Case FileExtension.ToLower
            Case ".jpg",
                ".bmp",
                ".tif",
                ".tiff",
                ".sff",
                ".cff",
                ".png",
                ".gif"
                'grafik
                Return FileKind.Grafik
            Case ".pdf",
                ".txt",
                ".doc",
                ".docx",
                ".rtf",
                ".ctf",
                ".msg",
                ".emessage"
                'Text
                Return FileKind.Text
            Case ".wav",
                ".mp3",
                ".mp4"
                'Audio
                Return FileKind.Audio
            Case Else
                'default dateitype in diesem speziellen Fall : Text
                Return FileKind.Text
        End Select
    End Function

    ''' <summary>
    ''' Bestimmt die Dateikategorie einer Datei,gruppen:
    ''' 1. Grafik
    ''' 2. (Audio)
    ''' 3. Text
    ''' </summary>
    ''' <param name="sFilename">Zu untersuchende Datei</param>
    ''' <returns><seealso cref="FileKind"/></returns>
    ''' <remarks> default = Text
    ''' </remarks>
    Friend Function getFileKind(ByVal sFilename As String) As FileKind
        ' Path.GetExtension returns an empty string for a name without extension, which maps
        ' to Text.
        Dim TmpDateiendung As String = System.IO.Path.GetExtension(sFilename)

        Return getExtensionKind(TmpDateiendung)
    End Function

    Public Function TryEnterMutex(mutex As Threading.Mutex, waitMilliseconds As Integer) As Boolean
        Dim state As Boolean = False
        Try
            state = mutex.WaitOne(waitMilliseconds)
        Catch ex As Threading.AbandonedMutexException
            state = True
        Catch exexot As Exception
            ErrorMessage(exexot, True)
        End Try

        Return state
    End Function
End Module


Friend MustInherit Class PDFErrorBase
    Public Function IS_DS_SUCCESSFUL(ByVal X As Integer) As Boolean
        ' &H80000000 is the Integer sign bit, so any negative code counts as failed. For
        ' example, -1 fails and 0 succeeds.
        Return (X And &H80000000) = 0
    End Function
    Public Function IS_DS_FAILED(ByVal X As Integer) As Boolean
        Return Not ((X And &H80000000) = 0)
    End Function

    Public Function ErrorMessage(ByVal X As Integer, bReport As Boolean) As String
        Dim ret As String = ""
        Try
            Dim iLen1 As Integer, iLen2 As Integer, iLen3 As Integer
            Dim strS() As Byte = Nothing
            Dim strF() As Byte = Nothing
            Dim strE() As Byte = Nothing
            ' Each formatter is called twice. The first call passes a length of 0 to learn the
            ' needed size, and the second passes a buffer of that size. ReDim with an upper
            ' bound of iLen creates iLen + 1 bytes, which leaves room for the terminating zero
            ' that BytesToString stops at.
            iLen1 = FormatSeverity(X, strS, 0)
            iLen2 = FormatFacility(X, strF, 0)
            iLen3 = FormatErrorCode(X, strE, 0)
            ReDim strS(iLen1)
            ReDim strF(iLen2)
            ReDim strE(iLen3)
            If FormatSeverity(X, strS, iLen1) > 0 Then
                ret = BytesToString(strS)
            End If
            ' The result has the form "severity [facility]: code". A part whose formatter
            ' returns 0 or less is left empty, but the brackets and colon remain.
            ret = ret & " ["
            If FormatFacility(X, strF, iLen2) > 0 Then
                ret = ret & BytesToString(strF)
            End If
            ret = ret & "]: "
            If FormatErrorCode(X, strE, iLen3) > 0 Then
                ret = ret & BytesToString(strE)
            End If
            ' bReport appends the current stack trace and writes the message to the error
            ' trace.
            If bReport Then
                ret = ret & String.Format("({0})", Environment.StackTrace)
                clsDebug.Trace(XPtraceSysDebug.prError, "ErrorMessage", ret)
            End If
        Catch exstep2 As Exception
            ' A failure is traced silently and the text built so far is returned.
            Helper.ErrorMessage(exstep2, True)
        End Try

        Return ret
    End Function


    Public MustOverride Function FormatSeverity(ByVal errorcode As Integer, ByVal buf() As Byte, ByVal maxlen As Integer) As Integer
    Public MustOverride Function FormatFacility(ByVal errorcode As Integer, ByVal buf() As Byte, ByVal maxlen As Integer) As Integer
    Public MustOverride Function FormatErrorCode(ByVal errorcode As Integer, ByVal buf() As Byte, ByVal maxlen As Integer) As Integer
End Class

''' <summary>
''' Every property forwards to RMEnvironment.PrintingSettings; this class holds no state of its
''' own.
''' </summary>
Public Class PrintingSettings
    Public Shared Property PDFEmbedFonts() As Boolean
        Get
            Return RMEnvironment.PrintingSettings.PDFEmbedFonts
        End Get
        Set(ByVal value As Boolean)
            RMEnvironment.PrintingSettings.PDFEmbedFonts = value
        End Set
    End Property

    Public Shared Property DefaultFontName() As String
        Get
            Return RMEnvironment.PrintingSettings.DefaultFontName
        End Get
        Set(ByVal value As String)
            RMEnvironment.PrintingSettings.DefaultFontName = value
        End Set
    End Property

    Public Shared Property DefaultFontSize() As Single
        Get
            Return RMEnvironment.PrintingSettings.DefaultFontSize
        End Get
        Set(ByVal value As Single)
            RMEnvironment.PrintingSettings.DefaultFontSize = value
        End Set
    End Property


    Public Shared Property DefaultPageMarginLeft() As Integer
        Get
            Return RMEnvironment.PrintingSettings.DefaultPageMarginLeft
        End Get
        Set(ByVal value As Integer)
            RMEnvironment.PrintingSettings.DefaultPageMarginLeft = value
        End Set
    End Property

    Public Shared Property DefaultPageMarginRight() As Integer
        Get
            Return RMEnvironment.PrintingSettings.DefaultPageMarginRight
        End Get
        Set(ByVal value As Integer)
            RMEnvironment.PrintingSettings.DefaultPageMarginRight = value
        End Set
    End Property


    Public Shared Property DefaultPageMarginTop() As Integer
        Get
            Return RMEnvironment.PrintingSettings.DefaultPageMarginTop
        End Get
        Set(ByVal value As Integer)
            RMEnvironment.PrintingSettings.DefaultPageMarginTop = value
        End Set
    End Property

    Public Shared Property DefaultPageMarginBottom() As Integer
        Get
            Return RMEnvironment.PrintingSettings.DefaultPageMarginBottom
        End Get
        Set(ByVal value As Integer)
            RMEnvironment.PrintingSettings.DefaultPageMarginBottom = value
        End Set
    End Property

    ''' <summary>
    ''' Enable or disable links in the ouput.
    ''' </summary>
    Public Shared Property PDFLinkEnabled() As Boolean
        Get
            Return RMEnvironment.PrintingSettings.PDFLinkEnabled
        End Get
        Set(ByVal value As Boolean)
            RMEnvironment.PrintingSettings.PDFLinkEnabled = value
        End Set
    End Property

    Public Shared Function PDFSaveMode() As galvolin.bu.dms.PDFSaveMode
        Return RMEnvironment.PrintingSettings.PDFSaveMode
    End Function
End Class
