' Reads a legacy form page file into a list of layout elements and a table of page variables. Load
' builds the file path from a pool path, a form type and a page number, then parses a header that
' ends at "end kopf" into the text area, orientation and helper lines. After that, each "feld" …
' "end feld" block becomes one RepElemenetBaseData, and predefined field kinds are mapped to named
' variables. Lengths in the file are millimetres, or tenths of a millimetre, converted to
' 1/96-inch units. Set_FeldVarValue later writes values into elements by variable name, and the
' option below makes every = and Select Case string test ignore case.
Option Compare Text

Imports System.IO
Imports System.Text
Imports System.Windows
Imports System.Text.RegularExpressions
Imports System.ComponentModel

Imports galvolin.common.ramain

''' <summary>
''' Holds one loaded page. RepElemList keeps its elements in file order, m_page_vars maps each
''' variable name to the text of the first field that used it, and the two helper-line lists come
''' from the header.
''' </summary>
Public Class OldFormPage
    Public Const FONT_CORRECTION_FACTOR As Double = 0.991
    ''' <summary>
    ''' Parses unit strings such as "21cm" into 1/96-inch units; it is used only for the default
    ''' text-area size.
    ''' </summary>
    Private Shared _LengthConverter As New LengthConverter()
    Private _Landscape As Boolean
    Private _TextArea As SubArea
    Private m_file_name As String
    Private m_pool_path As String
    Private Const m_print_helplines As Boolean = False
    Private _RepElemList As List(Of RepElemenetBaseData)
    ''' <summary>
    ''' Filled only during Load, at "end feld". A name that is already present keeps its first text,
    ''' so later fields with the same name do not change it.
    ''' </summary>
    Private m_page_vars As Dictionary(Of String, String)
    ''' <summary>
    ''' Values are in 1/96-inch units. During alignment this list is matched against Left and Right
    ''' (x positions), and VerticalHelperLines against Top and Bottom.
    ''' </summary>
    Public HorizontalHelperLines As List(Of Double)
    Public VerticalHelperLines As List(Of Double)
    Public Sub New()
        TextArea = New SubArea()
        RepElemList = New List(Of RepElemenetBaseData)()
        m_page_vars = New Dictionary(Of String, String)()
        HorizontalHelperLines = New List(Of Double)()
        VerticalHelperLines = New List(Of Double)()

        ' 21 cm becomes about 793.7 and 29.7 cm about 1122.5, so the area starts as a portrait A4
        ' page until the header's text.* keys overwrite it.
        TextArea.Width = _LengthConverter.ConvertFromInvariantString("21cm")
        TextArea.Height = _LengthConverter.ConvertFromInvariantString("29.7cm")
    End Sub
    Friend Property Landscape() As Boolean
        Set(ByVal value As Boolean)
            _Landscape = Value
        End Set
        Get
            Return _Landscape
        End Get
    End Property
    Public Property TextArea() As SubArea
        Set(ByVal value As SubArea)
            _TextArea = Value
        End Set
        Get
            Return _TextArea
        End Get
    End Property
    Public Property RepElemList() As List(Of RepElemenetBaseData)
        Set(ByVal value As List(Of RepElemenetBaseData))
            _RepElemList = Value
        End Set
        Get
            Return _RepElemList
        End Get
    End Property
    Public Property FileName() As String
        Get
            Return m_file_name
        End Get
        Set(ByVal value As String)
            ' Under Option Compare Text a change in case only, such as "A.FRM" to "a.frm", counts
            ' as equal, so the stored casing is kept.
            If Not m_file_name = value Then
                m_file_name = value
            End If
        End Set
    End Property
    Public ReadOnly Property VariableNames() As Collections.Generic.IEnumerable(Of String)
        Get
            ' Returns the dictionary's live key collection, so it reflects variables added by a
            ' later Load.
            Return m_page_vars.Keys
        End Get
    End Property
    Public Function VarCount() As Integer
        Return m_page_vars.Count
    End Function
    Public Function VarList(ByVal VarIndex As Integer) As String
        ' ElementAt walks the dictionary's enumeration up to VarIndex. An index outside 0 to
        ' VarCount()-1 throws ArgumentOutOfRangeException.
        Return m_page_vars.ElementAt(VarIndex).Key
    End Function
    Friend Shared Function CombinePath(ByVal source As String, ByVal additionalPath As String)
        ' The suffix test ignores case, so a pool path such as "C:\Pool\formular" is returned as
        ' it is for "formular". "ims\frm" takes the system's separator, so the test holds on Linux too.
        additionalPath = additionalPath.Replace("\"c, Path.DirectorySeparatorChar)
        If (Not source.EndsWith(additionalPath, StringComparison.OrdinalIgnoreCase)) Then
            ' The join itself is done by the CombinePath string extension from the imported
            ' namespace, not by this shared function.
            CombinePath = source.CombinePath(additionalPath)
        Else
            CombinePath = source
        End If
    End Function
    ''' <summary>
    ''' Returns True only when FileName is non-empty, the resolved file exists and the whole file
    ''' has been parsed. Otherwise it returns False and the page is left untouched. A numeric value
    ''' the parsers cannot read throws out of Load.
    ''' </summary>
    Friend Function Load(ByVal PoolPath As String, ByVal FileName As String, ByVal formularTyp As Integer, ByVal currentPage As Integer) As Boolean
        m_pool_path = PoolPath
        If FileName.Length > 0 Then
            ' The name keeps its case, so it opens on a case-sensitive file system; the EndsWith
            ' tests below compare a lower-cased copy, as Option Compare Text does not reach them.
            m_file_name = FileName
            ' For page numbers above zero the file name is rewritten. For .eue, .al1 and .rka the
            ' leading characters are replaced by the decimal page number, one character per digit:
            ' "1brief.eue" becomes "2brief.eue" for page 2, and "12rief.eue" for page 12.
            If currentPage > 0 Then
                If m_file_name.ToLower.EndsWith(".eue") OrElse m_file_name.ToLower.EndsWith(".al1") OrElse m_file_name.ToLower.EndsWith(".rka") Then
                    m_file_name = currentPage.ToString & m_file_name.Substring(currentPage.ToString.Length)
                Else
                    ' Keeps everything up to and including the first '#' and appends the page as
                    ' two hex digits, so "form#01" becomes "form#0A" for page 10. Without a '#',
                    ' IndexOf gives -1 and the whole name becomes just "0A".
                    m_file_name = m_file_name.Substring(0, m_file_name.IndexOf("#"c) + 1) & currentPage.ToString("X2")
                End If
            End If
            Dim sFullName As String = PoolPath
            ' A relative pool path is used as given. A rooted one gets a subfolder by form type: 1
            ' gives standard, 2 gives formular, 3 gives none, and any other value gives ims\frm.
            If Path.IsPathRooted(PoolPath) Then
                If formularTyp = 1 Then
                    sFullName = CombinePath(sFullName, "standard")
                ElseIf formularTyp = 2 Then
                    sFullName = CombinePath(sFullName, "formular")
                ElseIf formularTyp = 3 Then
                Else
                    sFullName = CombinePath(sFullName, "ims\frm")
                End If
            End If
            ' If m_file_name is itself rooted, Path.Combine returns it alone and the pool path is
            ' ignored.
            sFullName = Path.Combine(sFullName, m_file_name)
            If File.Exists(sFullName) Then
                Dim GetText As Boolean = False
                Dim bFontParams As Boolean = False
                Dim sText As String = ""
                Dim sFontName As String = ""
                Dim iFontSize As Single = 9.0F
                Dim bFontBold, bFontItalic, bFontUnderline, bFKA As Boolean
                Dim iFontBold As Integer = -1
                Dim iFontItalic As Integer = -1
                Dim iFontUnderline As Integer = -1
                Dim bDesigner As Boolean = False
                ' Orientation, elements and helper lines are reset before parsing. TextArea and
                ' the page variables are not reset here.
                Landscape = False
                Dim RepElemDataList As New List(Of RepElemenetBaseData)
                RepElemList.Clear()

                Dim Par As String()
                ' Reads the file with the system's default encoding, and the file is read whole
                ' before any parsing.
                Dim kopfdata As String() = System.IO.File.ReadAllLines(sFullName, System.Text.Encoding.Default)
                Dim i As Integer = 0
                HorizontalHelperLines.Clear()
                VerticalHelperLines.Clear()
                While Not kopfdata(i).ToLower = "end kopf" AndAlso i < (kopfdata.Count - 1)
                    i += 1

                    ' A line without '=' only matches no key. A value is cut at its next '=',
                    ' because only Par(1) is read.
                    Par = kopfdata(i).Split("="c)
                    Select Case Par(0).ToLower
                        Case "text.top"
                            Me.TextArea.Top = ConvertToPoints(Par(1))
                        Case "text.left"
                            Me.TextArea.Left = ConvertToPoints(Par(1))
                        Case "text.width"
                            Me.TextArea.Width = ConvertToPoints(Par(1))
                        Case "text.height"
                            Me.TextArea.Height = ConvertToPoints(Par(1))
                        Case "text.font"
                            Me.TextArea.Font = Par(1).Trim
                        Case "text.fontsize"
                            ' The size is scaled by 1.2, so "text.fontsize=10" gives 12. The '.'
                            ' to ',' swap makes the parse depend on a comma decimal separator in
                            ' the current culture.
                            Me.TextArea.FontSize = Single.Parse(Par(1).Replace("."c, ","c)) * 1.2F
                        Case "quer"
                            Me.Landscape = (Par(1).ToLower = "j")
                        Case "hilfsliniehorizontal"
                            ' A comma-separated list in tenths of a millimetre. For example,
                            ' "100,250" gives 10 mm and 25 mm, which become about 37.8 and 94.5
                            ' units. Duplicates are dropped, and the list replaces the one cleared
                            ' above.
                            Me.HorizontalHelperLines = (From s In Par(1).Split(","c) Where Not String.IsNullOrEmpty(s) _
                                                       Select ConvertToPoints(s, 0.1)).Distinct.ToList
                        Case "hilfslinievertikal"
                            Me.VerticalHelperLines = (From s In Par(1).Split(","c) Where Not String.IsNullOrEmpty(s) _
                                                       Select ConvertToPoints(s, 0.1)).Distinct.ToList
                    End Select
                End While

                ' Catches keys that appear before the first "feld". This object is only added to
                ' the list if an "end feld" follows.
                Dim RepElemData As New RepElemenetBaseData
                While (i < kopfdata.Count - 1)
                    i += 1

                    ' Marker lines are tested before the text-block check, so a text line that
                    ' reads "feld", "text" or "end feld" (in any case) acts as a marker rather
                    ' than as text.
                    Select Case kopfdata(i).ToLower
                        Case "feld"
                            ' Starts a new element and resets the per-field font flags, angle and
                            ' size. The font name and the integer forms of fontbold, fontitalic
                            ' and fontunderline are not reset, so they carry over from earlier
                            ' fields.
                            RepElemData = New RepElemenetBaseData
                            bFontParams = False
                            bFontBold = False
                            bFontItalic = False
                            bFontUnderline = False
                            bFKA = False
                            RepElemData.Angle = 0.0F
                            iFontSize = 9.0F
                            Continue While
                        Case "text"
                            GetText = True
                            sText = ""
                            Continue While
                        Case "end text"
                            RepElemData.Text = sText
                            ' The base GetTextFormatings returns Nothing, so TextRuns stays empty
                            ' unless a derived class overrides it.
                            RepElemData.TextRuns = GetTextFormatings(sText)
                            GetText = False
                            Continue While
                        Case "end feld"
                            With RepElemData
                                ' Predefined field kinds are turned into disabled Variable
                                ' elements with a fixed variable name, and each name is registered
                                ' once with the field's text as its starting value. Plain
                                ' variables and checkboxes stay enabled.
                                Select Case .Type
                                    Case enumType.Variable
                                        .Enabled = True
                                        If Not m_page_vars.Keys.Contains(.VarName) Then
                                            m_page_vars.Add(.VarName, .Text)
                                        End If
                                    Case enumType.Aktenkurzbezeichnung
                                        .Type = enumType.Variable
                                        .Enabled = False
                                        .VarName = BKVar.AKTENKURZBEZEICHNUNG
                                        If Not m_page_vars.Keys.Contains(.VarName) Then
                                            m_page_vars.Add(BKVar.AKTENKURZBEZEICHNUNG, .Text)
                                        End If
                                    Case enumType.Aktennummer
                                        .Type = enumType.Variable
                                        .Enabled = False
                                        .VarName = BKVar.AKTENNUMMER
                                        If Not m_page_vars.Keys.Contains(.VarName) Then
                                            m_page_vars.Add(BKVar.AKTENNUMMER, .Text)
                                        End If
                                    Case enumType.BarCodeAktennummer
                                        .Type = enumType.Variable
                                        .Enabled = False
                                        .VarName = BKVar.AKTENNUMMER
                                        .Format = "BARCODE"
                                        If Not m_page_vars.Keys.Contains(.VarName) Then
                                            m_page_vars.Add(BKVar.AKTENNUMMER, .Text)
                                        End If
                                    Case enumType.Anrede
                                        .Type = enumType.Variable
                                        .Enabled = False
                                        .VarName = BKVar.ANREDE
                                        If Not m_page_vars.Keys.Contains(.VarName) Then
                                            m_page_vars.Add(BKVar.ANREDE, .Text)
                                        End If
                                    Case enumType.Betreff
                                        .Type = enumType.Variable
                                        .Enabled = False
                                        .VarName = BKVar.BETREFF
                                        If Not m_page_vars.Keys.Contains(.VarName) Then
                                            m_page_vars.Add(BKVar.BETREFF, .Text)
                                        End If
                                    Case enumType.Sachbearbeiter
                                        .Type = enumType.Variable
                                        .Enabled = False
                                        .VarName = BKVar.SACHBEARBEITER
                                        ' The text is cleared before registering, so a
                                        ' Sachbearbeiter variable always starts empty.
                                        .Text = ""
                                        If Not m_page_vars.Keys.Contains(.VarName) Then
                                            m_page_vars.Add(BKVar.SACHBEARBEITER, .Text)
                                        End If
                                    Case enumType.Datum
                                        .Type = enumType.Variable
                                        .Enabled = False
                                        .VarName = BKVar.DATUM
                                        If Not m_page_vars.Keys.Contains(.VarName) Then
                                            m_page_vars.Add(BKVar.DATUM, .Text)
                                        End If
                                    Case enumType.Adresse1, enumType.Adresse2
                                        ' Both address kinds map to the same ADRESSE variable.
                                        ' Only Adresse1 sets iDummy to 1; Adresse2 leaves it as it
                                        ' was.
                                        If .Type = enumType.Adresse1 Then
                                            .iDummy = 1
                                        End If
                                        .Type = enumType.Variable
                                        .Enabled = False
                                        .VarName = BKVar.ADRESSE
                                        If Not m_page_vars.Keys.Contains(.VarName) Then
                                            m_page_vars.Add(BKVar.ADRESSE, .Text)
                                        End If
                                    Case enumType.UStNr
                                        .Type = enumType.Variable
                                        .Enabled = False
                                        .VarName = BKVar.USTNR
                                        If Not m_page_vars.Keys.Contains(.VarName) Then
                                            m_page_vars.Add(BKVar.USTNR, .Text)
                                        End If
                                    Case enumType.Rechnungsnummer
                                        .Type = enumType.Variable
                                        .Enabled = False
                                        .VarName = BKVar.RECHNUNGSNUMMER
                                        If Not m_page_vars.Keys.Contains(.VarName) Then
                                            m_page_vars.Add(BKVar.RECHNUNGSNUMMER, .Text)
                                        End If
                                    Case enumType.Durchwahl
                                        .Type = enumType.Variable
                                        .Enabled = False
                                        .VarName = BKVar.DURCHWAHL
                                        If Not m_page_vars.Keys.Contains(.VarName) Then
                                            m_page_vars.Add(BKVar.DURCHWAHL, .Text)
                                        End If
                                    Case enumType.BT_81, enumType.BT_82, enumType.BT_83, enumType.BT_84, enumType.BT_85, enumType.BT_86, _
                                         enumType.BT_87, enumType.BT_88, enumType.BT_89, enumType.BT_90, enumType.BT_91, enumType.BT_92, _
                                         enumType.BT_93, enumType.BT_94, enumType.BT_95, enumType.BT_96, enumType.BT_97, enumType.BT_98, _
                                         enumType.BT_99
                                        ' The entry index comes from the enum name: "BT_85" yields
                                        ' "85", minus 80 gives 5. The field becomes plain text
                                        ' filled with the current user's entry.
                                        .Text = get_user_entry(RARuntime.Instance.RABenutzer.lNummer, Integer.Parse(.Type.ToString.Substring(3)) - 80)
                                        .Type = enumType.Text
                                    Case enumType.LineVert
                                        ' Text that is empty or not all digits becomes "1". A
                                        ' digit string that Integer.Parse still rejects, such as
                                        ' one too long for Int32, is swallowed and leaves the size
                                        ' unchanged.
                                        If Not IsNumeric(.Text) Then
                                            .Text = "1"
                                        End If
                                        Try
                                            .Width = Integer.Parse(.Text)
                                        Catch
                                        End Try
                                    Case enumType.LineHoriz
                                        If Not IsNumeric(.Text) Then
                                            .Text = "1"
                                        End If
                                        Try
                                            .Height = Integer.Parse(.Text)
                                        Catch
                                        End Try
                                    Case enumType.Line
                                        If Not IsNumeric(.Text) Then
                                            .Text = "1"
                                        End If
                                        Try
                                            .Width = Integer.Parse(.Text)
                                            .Height = .Width
                                        Catch
                                        End Try
                                    Case enumType.Picture
                                        Dim FileNameX As String
                                        ' CR and LF are removed and the name is trimmed. The
                                        ' Formular folder is tried first; otherwise the
                                        ' Formular\Grafik path is stored whether or not that file
                                        ' exists.
                                        FileNameX = Path.Combine(RARuntime.Instance.RAPlatz.sPoolPath & "\Formular", .Text.Replace(vbCr, "").Replace(vbLf, "").Trim)
                                        If File.Exists(FileNameX) Then
                                            .Text = FileNameX
                                        Else
                                            FileNameX = Path.Combine(RARuntime.Instance.RAPlatz.sPoolPath & "\Formular\Grafik", .Text.Replace(vbCr, "").Replace(vbLf, "").Trim)
                                            .Text = FileNameX
                                        End If
                                    Case enumType.CheckBox
                                        ' A checkbox becomes an enabled variable, and an empty
                                        ' text defaults to "0" (unchecked) before the name is
                                        ' registered.
                                        .Type = enumType.Variable
                                        .VarType = enumVarType.CheckBox
                                        If String.IsNullOrEmpty(.Text) Then
                                            .Text = "0"
                                        End If
                                        .Enabled = True
                                        If Not m_page_vars.Keys.Contains(.VarName) Then
                                            m_page_vars.Add(.VarName, .Text)
                                        End If
                                End Select
                                ' Only a fontname or fontsize key sets bFontParams. A field with
                                ' just fontbold=j keeps its default style.
                                If bFontParams Then
                                    If .FontSize = 0 Then
                                        .FontSize = 9
                                    End If
                                    .FontStyle = FontStyle.Regular
                                    If bFontBold Then
                                        .FontStyle = .FontStyle Or FontStyle.Bold
                                    End If
                                    If bFontItalic Then
                                        .FontStyle = .FontStyle Or FontStyle.Italic
                                    End If
                                    If bFontUnderline Then
                                        .FontStyle = .FontStyle Or FontStyle.Underline
                                    End If
                                    .Caps = bFKA
                                    .FontFamily = sFontName
                                    .FontSize = iFontSize
                                End If
                            End With
                            RepElemDataList.Add(RepElemData)
                            ' A rectangle gets an extra horizontal line when all three font keys
                            ' held integers other than "1". For example, top 100, fontbold=5 and
                            ' text "2" give a line at top 105 with height 2. A rectangle text that
                            ' is not a number makes Single.Parse throw.
                            If (RepElemData.Type = enumType.Rectangle) AndAlso (iFontBold >= 0 AndAlso iFontItalic >= 0 AndAlso iFontUnderline >= 0) Then
                                Dim LineData As New RepElemenetBaseData
                                LineData.Type = enumType.LineHoriz
                                LineData.Text = RepElemData.Text
                                LineData.Top = RepElemData.Top + iFontBold
                                LineData.Left = RepElemData.Left
                                LineData.Width = RepElemData.Width
                                LineData.Height = Single.Parse(RepElemData.Text)
                                RepElemDataList.Add(LineData)
                            End If
                            Continue While
                        Case Else
                            ' Inside a text block every other line is appended, joined by CRLF.
                            If GetText Then
                                If sText.Length > 0 Then
                                    sText &= vbCrLf
                                End If
                                sText &= kopfdata(i)
                                Continue While
                            End If
                    End Select
                    Par = kopfdata(i).Split("="c)
                    Select Case Par(0).ToLower
                        Case "typ"
                            ' The cast accepts any integer without a range check. Keys apply in
                            ' file order, so a later typ overrides the CheckBox type set by
                            ' wdmt1=100, and specials only checks Rectangle if typ came first.
                            RepElemData.Type = CType(Integer.Parse(Par(1)), enumType)
                        Case "wdmt1"
                            ' The Double is converted to Integer by rounding, half to even, so
                            ' "2.5" stores 2. Exactly 100 marks a checkbox instead of a bottom
                            ' line width.
                            Dim w As Integer = Double.Parse(Par(1))
                            If w = 100 Then
                                RepElemData.Type = enumType.CheckBox
                            Else
                                RepElemData.BottomLineWidth = w
                            End If
                        Case "left"
                            RepElemData.Left = ConvertToPoints(Par(1))
                        Case "top"
                            RepElemData.Top = ConvertToPoints(Par(1))
                        Case "width"
                            RepElemData.Width = ConvertToPoints(Par(1))
                        Case "height"
                            RepElemData.Height = ConvertToPoints(Par(1))
                        Case "varname"
                            RepElemData.VarName = Par(1).Trim.ToUpper
                        Case "format"
                            ' String.Replace is ordinal, so every lower-case m becomes M.
                            ' "dd.mm.yyyy" thus reads as day.month.year in .NET date formats.
                            RepElemData.Format = Par(1).Trim.Replace("m", "M")
                        Case "lineh"
                            ' These spacing values are in tenths of a millimetre: "50" gives 5 mm,
                            ' about 18.9 units.
                            RepElemData.LineH = ConvertToPoints(Par(1), 0.1)
                        Case "zlna"
                            RepElemData.ZLNA = ConvertToPoints(Par(1), 0.1)
                        Case "zlnh"
                            RepElemData.ZLNH = ConvertToPoints(Par(1), 0.1)
                        Case "lwch"
                            RepElemData.LwCh = ConvertToPoints(Par(1), 0.1)
                        Case "dfflg"
                            RepElemData.DfFlg = Integer.Parse(Par(1))
                        Case "grau"
                            RepElemData.Grau = Integer.Parse(Par(1))
                        Case "alignment"
                            RepElemData.Alignment = Integer.Parse(Par(1))
                        Case "fontname"
                            sFontName = Par(1).Trim
                            bFontParams = True
                        Case "fontsize"
                            ' A size of 0 falls back to 9. Unlike text.fontsize, no 1.2 scaling is
                            ' applied here.
                            iFontSize = Single.Parse(Par(1).Replace("."c, ","c))
                            If iFontSize = 0 Then
                                iFontSize = 9.0F
                            End If
                            bFontParams = True
                        Case "fontbold"
                            ' "j" or "1" sets the flag. Any other integer, such as "0" or "5",
                            ' goes into iFontBold for the rectangle line, and non-numeric text
                            ' gives -1.
                            If isTrue(Par(1)) Then
                                bFontBold = True
                            ElseIf Not Integer.TryParse(Par(1), iFontBold) Then
                                iFontBold = -1
                            End If
                        Case "fontitalic"
                            If isTrue(Par(1)) Then
                                bFontItalic = True
                            ElseIf Not Integer.TryParse(Par(1), iFontItalic) Then
                                iFontItalic = -1
                            End If
                        Case "fontunderline"
                            If isTrue(Par(1)) Then
                                bFontUnderline = True
                            ElseIf Not Integer.TryParse(Par(1), iFontUnderline) Then
                                iFontUnderline = -1
                            End If
                        Case "fka"
                            If (Par(1).Trim.ToUpper = "1") Then
                                bFKA = True
                            End If
                        Case "frot"
                            ' The angle is stored in tenths of a degree: "900" becomes 90.0.
                            RepElemData.Angle = Double.Parse(Par(1)) / 10.0
                        Case "rahmen"
                            If Par(1).Trim.ToUpper = "1" Then
                                RepElemData.Rahmen = True
                            End If
                        Case "specials"
                            RepElemData.Specials = Par(1).Trim
                            ' Under Option Compare Text, "K" and "rechteck" match as well.
                            If (RepElemData.Type = enumType.Rectangle) AndAlso ((RepElemData.Specials = "k") OrElse (RepElemData.Specials = "Rechteck")) Then
                                bDesigner = False
                            End If
                        Case "ptl"
                            ' Expects two integer points in tenths of a millimetre, such as
                            ' "100,200!300,400!", which gives P0 ≈ (37.8, 75.6) and P1 ≈ (113.4,
                            ' 151.2). Without a match, P0 and P1 stay unchanged.
                            Dim PointsRegEx As New Regex("(?'X1'[0-9]+),(?'Y1'[0-9]+)!(?'X2'[0-9]+),(?'Y2'[0-9]+)!")
                            Dim Points As Match = PointsRegEx.Match(Par(1))
                            If Points.Success Then
                                RepElemData.P0 = New Point(ConvertToPoints(Points.Result("${X1}"), 0.1) _
                                                                , ConvertToPoints(Points.Result("${Y1}"), 0.1))
                                RepElemData.P1 = New Point(ConvertToPoints(Points.Result("${X2}"), 0.1) _
                                                                , ConvertToPoints(Points.Result("${Y2}"), 0.1))
                            End If
                        Case "si"
                            RepElemData.TabIndex = Par(1).RAToInteger(-1)
                    End Select
                    Continue While
                End While
                ' Snapping to the helper lines changes elements in place and runs before they are
                ' copied into RepElemList.
                If bDesigner Then
                    anHilfslinienAusrichten(RepElemDataList)
                End If
                elementeInListeEintragen(RepElemDataList)
                Load = True
            Else
                Load = False
            End If
        Else
            Load = False
        End If
    End Function

    ''' <summary>
    ''' Records are 128 bytes: an Int32 entry number, an Int32 user number and 120 bytes of text.
    ''' The loop adds 4 and 123 and the For step adds 1. A file length that is not a multiple of 128
    ''' makes BitConverter throw on the last partial record.
    ''' </summary>
    Private Shared Function get_user_entry(ByVal user As Integer, ByVal index As Integer) As String
        Dim UserEntry As String = ""
        Dim sFullName As String = Path.Combine(RARuntime.Instance.RAPlatz.sPoolPath & "\Benutzer", "userentr.bin")
        If File.Exists(sFullName) Then
            Dim d As Byte() = File.ReadAllBytes(sFullName)
            Dim j As Integer = d.Length - 1
            For inp As Integer = 0 To j
                Dim nr As Integer = BitConverter.ToInt32(d, inp)
                inp += 4
                If nr = index Then
                    Dim user_nr As Integer = BitConverter.ToInt32(d, inp)
                    If user_nr = user Then
                        ' Trailing and leading NUL padding is trimmed. Each later record with the
                        ' same index and user overwrites the earlier result.
                        UserEntry = Encoding.Default.GetString(d, inp + 4, 120).Trim(ChrW(0))
                    End If
                End If
                inp += 123
            Next
            If d(2) = 0 Then
                d(3) = 0
            End If
        End If
        Return UserEntry
    End Function
    Private Shared Function ConvertToPoints(ByVal value As String) As Double
        Return ConvertToPoints(value, 1.0)
    End Function
    Private Shared Function MillimeterToDeviceIndependetPixels(ByVal lengthInMillimeter As Double) As Double
        ' 25.4 mm gives 96 units, one inch at 96 per inch.
        Return lengthInMillimeter * 96 / 25.4
    End Function
    ''' <summary>
    ''' The value is in millimetres scaled by factor. For example, "100" with 0.1 gives 10 mm, about
    ''' 37.8 units. As with the font sizes, '.' is swapped for ','.
    ''' </summary>
    Private Shared Function ConvertToPoints(ByVal value As String, ByVal factor As Double) As Double
        Dim dval As Double = Convert.ToDouble(value.Replace("."c, ","c)) * factor
        Return MillimeterToDeviceIndependetPixels(dval)
    End Function
    Private Shared Function isTrue(ByVal value As String) As Boolean
        Dim v As String = value.Trim.ToLower
        ' Accepts "j" or "1" in any case, with surrounding spaces ignored.
        Return (v = "j") OrElse (v = "1")
    End Function
    ''' <summary>
    ''' Returns True only for a non-empty string of digits. Char.IsDigit also accepts non-ASCII
    ''' digits, which Integer.Parse may still reject.
    ''' </summary>
    Private Shared Function IsNumeric(ByVal sValue As String) As Boolean
        Dim hasDigits As Boolean = False
        For i As Integer = 0 To sValue.Length - 1
            hasDigits = True
            If Not Char.IsDigit(sValue, i) Then
                Return False
            End If
        Next
        IsNumeric = hasDigits
    End Function
    Private Sub elementeInListeEintragen(ByVal dataList As List(Of RepElemenetBaseData))
        For Each value As RepElemenetBaseData In dataList
            RepElemList.Add(value)
        Next
    End Sub
    ''' <summary>
    ''' Picks the list value nearest to value and uses it only if it lies closer than tolerance.
    ''' With {100, 200} and tolerance 20, 115 gives 100 but 140 stays 140. On a tie the earlier list
    ''' entry wins, and an empty list returns value unchanged.
    ''' </summary>
    Private Function FindClosest(ByVal list As List(Of Double), ByVal value As Double, ByVal tolerance As Integer) As Double
        Dim ClosestValue As Double = 0
        If list.Count > 0 Then
            ClosestValue = (From i In list Let r = New With {.Wert = i, .Differenz = Math.Abs(i - value)}).OrderBy(Function(i) i.r.Differenz).Select(Function(i) i.r.Wert).First
            If Math.Abs(ClosestValue - value) < tolerance Then
                Return ClosestValue
            End If
        End If
        Return value
    End Function
    Private Sub anHilfslinienAusrichten(ByVal RepElemDataList As List(Of RepElemenetBaseData))
        For Each value As RepElemenetBaseData In RepElemDataList
            anHilfslinienAusrichten(value)
        Next
    End Sub
    ''' <summary>
    ''' Only unrotated elements are moved. A vertical line wider than it is tall is turned into a
    ''' horizontal one before snapping.
    ''' </summary>
    Private Sub anHilfslinienAusrichten(ByVal elem As RepElemenetBaseData)
        If elem.Angle = 0 Then
            Dim oldheight As Double = elem.Height
            If elem.Type = enumType.LineVert Then
                If elem.Width > elem.Height Then
                    elem.Type = enumType.LineHoriz
                End If
            End If
            If (elem.Type = enumType.Rectangle) AndAlso (oldheight > elem.Height * 2.0) Then
                elem.Height = oldheight
            End If
            ' Left is matched against the horizontal list. Top is snapped only for types other
            ' than rectangles and text.
            elem.Left = FindClosest(HorizontalHelperLines, elem.Left, 20)
            If elem.Type <> enumType.Rectangle AndAlso elem.Type <> enumType.Text Then
                elem.Top = FindClosest(VerticalHelperLines, elem.Top, 20)
            End If
            ' Rectangles are shifted right in three steps (+1, +1, +2), so their left edge ends 4
            ' units right of the snapped line.
            If (elem.Type = enumType.Rectangle) Then
                elem.Left += 1
                elem.Width = elem.Width - 2
            End If

            ' Right and Bottom are snapped from the positions after the shifts above but are
            ' applied only below, so their order matters.
            Dim RPoint As Double = FindClosest(HorizontalHelperLines, elem.Right, 20)
            If elem.Type = enumType.Text Then
                elem.Top -= 3
            End If
            Dim BPoint As Double = FindClosest(VerticalHelperLines, elem.Bottom, 20)
            If (elem.Type = enumType.Rectangle) Then
                elem.Left += 1
            End If
            ' Elements whose variable name contains "_" keep their bottom, and so do horizontal
            ' lines.
            If Not elem.VarName.Contains("_") AndAlso elem.Type <> enumType.LineHoriz Then
                elem.Bottom = BPoint
            End If
            ' Text, rectangles and vertical lines keep their right edge. Text and rectangles are
            ' instead moved down by ZLNH minus ZLNA.
            If elem.Type <> enumType.Text AndAlso elem.Type <> enumType.Rectangle AndAlso elem.Type <> enumType.LineVert Then
                elem.Right = RPoint
            Else
                Dim LineCorrections As Double = 0
                If elem.Type = enumType.Text Then
                    elem.Left += 3
                    elem.Top += elem.ZLNH - elem.ZLNA + LineCorrections
                End If
                If (elem.Type = enumType.Rectangle) Then
                    elem.Left += 2
                    elem.Width += RPoint - elem.Right - 3
                    elem.Top += elem.ZLNH - elem.ZLNA + LineCorrections
                End If
            End If

        End If
    End Sub
    ''' <summary>
    ''' Writes Value into every element with that variable name; an empty or null value writes an
    ''' empty string. The m_page_vars table is not updated.
    ''' </summary>
    Friend Sub Set_FeldVarValue(ByVal VarName As String, ByVal Value As String)
        If Not String.IsNullOrEmpty(VarName) Then
            Dim CheckVarName As String = VarName.ToUpper
            Dim RAText As String
            If String.IsNullOrEmpty(Value) Then
                RAText = String.Empty
            Else
                RAText = Value
            End If
            For Each RepElem As RepElemenetBaseData In RepElemList
                If RepElem.VarName = CheckVarName Then
                    RepElem.Text = RAText
                End If
            Next
            ' A non-empty integer address number is copied into iDummy of every AKTENNUMMER
            ' element. A value that is not an integer is ignored.
            If VarName = BKVar.ADRESSNUMMER AndAlso Not String.IsNullOrEmpty(RAText) Then
                For Each RepElem As RepElemenetBaseData In RepElemList
                    If RepElem.VarName = BKVar.AKTENNUMMER Then
                        Try
                            RepElem.iDummy = Integer.Parse(RAText)
                        Catch
                        End Try
                    End If
                Next

            End If
        End If
    End Sub
    ''' <summary>
    ''' The comparison ignores case under Option Compare Text and returns at the first match.
    ''' </summary>
    Friend Function FeldVarExists(ByVal VarName As String) As Boolean
        For Each RepElem As RepElemenetBaseData In RepElemList
            If RepElem.VarName = VarName Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Derived classes can turn a field's text into formatting runs. This base version returns
    ''' Nothing.
    ''' </summary>
    Protected Overridable Function GetTextFormatings(ByVal text As String)
        Return Nothing
    End Function
    ''' <summary>
    ''' Keeps only the leading run of digits and stops at the first other character: "123abc45"
    ''' gives "123", and "a1" gives an empty string.
    ''' </summary>
    Public Shared Function RemoveNonDigits(ByVal text As String) As String
        Dim cleaned As New StringBuilder
        For Each ch As Char In text
            If Char.IsDigit(ch) Then
                cleaned.Append(ch)
            Else
                Exit For
            End If
        Next
        Return cleaned.ToString()
    End Function
End Class
