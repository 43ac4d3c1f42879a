' Loads a legacy form file made of numbered pages into a list of OldFormPage objects and keeps
' field variable values in step across those pages. Every Load overload ends in Load(PoolPath,
' FileName), which picks the folder from the form type and then asks one new page after another to
' load itself until a page reports failure. File names are built either from hexadecimal fields
' or, in GetTVPFormName, from base-37 and base-41 character codes. Public page numbers start at 1,
' while m_current_page starts at 0.
Imports System.Windows

''' <summary>
''' Definition von Masken inkl. zugehörigem Inhalt (Bild, Variablen) und Speichertechnik für UndoStack
''' </summary>
''' <remarks>
''' <para>
''' Von WinDesign übernommen
''' </para>
''' </remarks>

Public Class OldForm
    'Bild habe ich nicht übernommen!!!

    '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    ' Variablen           +++++++++++++++++++++++++++++++++++++++++++++++++++++
    '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

    Private m_prg_kennzeichen As String = ""
    Private m_formular_typ As Integer = 0
    Private m_formular_nummer As Integer = 0
    Private m_file_name As String = ""
    Private m_pool_path As String
    Private m_modus As enumModus = enumModus.DatenEingabe
    Private m_schreibschutz As Boolean = False
    Private m_clip_off As Boolean = False
    Private m_current_page As Integer = 0
    Private m_current_print_page As Integer = 0
    Private m_pages As New List(Of OldFormPage)

    ' Aktuelle Fensterpositionen
    Public Property TextArea As SubArea = New SubArea

    ''' <summary>
    ''' With exactly one page, that page's own text area is returned. With zero pages or with
    ''' several, the form-level TextArea is returned instead.
    ''' </summary>
    Friend Function GetSubArea() As SubArea
        If m_pages.Count = 1 Then
            Return m_pages(0).TextArea
        Else
            Return TextArea
        End If
    End Function

    ' Die Liste der Werte
    Private m_FeldValues As New Dictionary(Of String, String)
    Private m_FeldDisable As New Dictionary(Of String, Boolean)

    Private Const WDM_MAXPAGES As Integer = 49

    Public Offset As Point = New Point(5, 5)

    '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    ' Properties         ++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

    '** aktuelle Seite in Bereich 1... **
    Public Property CurrentPage() As Integer
        Get
            ' Converts the 0-based field to the 1-based page number, so page index 0 is reported
            ' as 1.
            Return m_current_page + 1
        End Get
        Set(ByVal Value As Integer)
            If m_current_page <> Value - 1 Then
                m_current_page = Value - 1
            End If
        End Set
    End Property

    Friend Function PageCount() As Integer
        Return m_pages.Count
    End Function
    Friend Function Page() As Integer
        Return m_current_page + 1
    End Function

    ''' <summary>
    ''' PageIndex is 1-based, so 1 reads m_pages(0). A value of 0 or one above PageCount is out of
    ''' range for the list.
    ''' </summary>
    Friend Function VarCount(ByVal PageIndex As Integer) As Integer
        Return m_pages(PageIndex - 1).VarCount
    End Function
    Friend Function VarList(ByVal PageIndex As Integer, ByVal VarIndex As Integer) As String
        Return m_pages(PageIndex - 1).VarList(VarIndex)
    End Function

    '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    ' Funktionen         ++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

    Public Sub Load(ByVal PoolPath As String, ByVal FileName As String, ByVal FormularTyp As Integer)
        ' The type must be stored before delegating, because Load(PoolPath, FileName) uses it to
        ' choose both the subfolder and the file name format.
        m_formular_typ = FormularTyp
        Load(PoolPath, FileName)
    End Sub


    ''' <summary>
    ''' Maps one base-41 digit to a character. Values 0 to 9 become '0' to '9', so 3 becomes '3',
    ''' and 12 becomes code 66, which is 'B'. Out-of-range values break into an attached debugger
    ''' and return the null character.
    ''' </summary>
    Private Shared Function _GibZeichenN(ByVal Wert As Long) As Char
        Select Case Wert + 8
            Case 8 To 17
                Return Convert.ToChar(Wert + 48)
            Case 18 To 45
                Return Convert.ToChar(Wert + 64 - 10)
            Case 46 To 48
                Return Convert.ToChar(Wert + 93 - 38)
            Case Else
                Debugger.Break()
                Return Convert.ToChar(0)
        End Select
    End Function
    ''' <summary>
    ''' Writes Zahl in base 41 and keeps only the LaegeStr lowest digits, most significant first,
    ''' then trims. Zahl 0 skips the loop and gives "0" for length 1. Zahl 5 with length 1 gives
    ''' "5".
    ''' </summary>
    Private Shared Function _ZahlToSpez(ByVal Zahl As Integer, ByVal LaegeStr As Integer) As String
        Dim iDivisor(9) As Integer
        Dim iRest As Integer                            'Initialisierung notwendig? Ja! In ALT in _ZahlToSpez(...)	
        Dim sErg As New System.Text.StringBuilder(New String(" "c, LaegeStr))
        Dim i As Integer

        ' Digits are collected least significant first, so iDivisor(0) holds Zahl Mod 41.
        While Zahl > 0
            iDivisor(iRest) = Zahl Mod 41
            Zahl = Zahl \ 41
            iRest += 1
        End While

        iRest = 0
        For i = LaegeStr - 1 To 0 Step -1
            sErg.Chars(iRest) = _GibZeichenN(iDivisor(i))
            iRest += 1
        Next

        Return sErg.ToString.Trim()
    End Function
    ''' <summary>
    ''' Inverse of _ZahlToSpezE. It reads the first LaegeStr characters and weights them by powers
    ''' of 37 from the right, so "013" gives 0*1369 + 1*37 + 3 = 40. Source must hold at least
    ''' LaegeStr characters.
    ''' </summary>
    Private Shared Function _SpezToZahlE(ByVal LaegeStr As Integer, ByVal Source As String) As Integer
        Dim Dividend(9) As Integer
        Dim Faktor As Integer
        Dim SpezStr As Integer

        Dim j As Integer = LaegeStr - 1
        While (j >= 0)
            Dividend(j) = GibZahlE(Source(j))
            Faktor += 1
            j -= 1
        End While

        j = LaegeStr - 1
        SpezStr = 0
        Faktor = 1
        While (j > -1)
            SpezStr += Dividend(j) * Faktor
            Faktor *= 37
            j -= 1
        End While

        Return SpezStr
    End Function
    ''' <summary>
    ''' Base-37 counterpart of _ZahlToSpez. For Zahl 40 and length 3, 40 Mod 37 = 3 and 40 \ 37 = 1,
    ''' so the digits {3,1,0} are written reversed as "013".
    ''' </summary>
    Private Shared Function _ZahlToSpezE(ByVal Zahl As Integer, ByVal LaegeStr As Integer) As String
        Dim iDivisor(9) As Integer
        Dim iRest As Integer
        Dim sErg As New System.Text.StringBuilder(New String(" "c, LaegeStr))
        Dim i As Integer
        Dim iTest As Integer

        While Zahl > 0
            iDivisor(iRest) = Zahl Mod 37
            Zahl = Zahl \ 37
            iRest += 1
        End While

        iRest = 0
        For i = LaegeStr - 1 To 0 Step -1
            sErg.Chars(iRest) = GibZeichenE(iDivisor(i))
            iRest += 1
        Next

        iTest = _SpezToZahlE(LaegeStr, sErg.ToString())

        Return sErg.ToString.Trim()
    End Function
    ''' <summary>
    ''' Values 0 to 9 map to digits, and higher values map to code Wert+54, so 11 becomes 'A'.
    ''' GibZahlE reverses this mapping.
    ''' </summary>
    Private Shared Function GibZeichenE(ByVal Wert As Integer) As Char
        Select Case Wert
            Case 0 To 9
                Return Convert.ToChar(Wert + 48)
            Case 10 To 37
                Return Convert.ToChar(Wert + 64 - 10)
            Case Else
                Debugger.Break()
                Return Convert.ToChar(0)
        End Select
    End Function
    Private Shared Function GibZahlE(ByVal wert As Char) As Integer
        Dim Helper As Integer

        ' Converts to upper case with the application culture so that lower-case letters decode
        ' like upper-case ones. Codes below 58 are digits, and all other codes are offset by -54.
        Helper = Convert.ToInt32(Char.ToUpper(wert, My.Application.Culture))
        If Helper < 58 Then
            Return Helper - 48
        Else
            Return Helper - 64 + 10
        End If
    End Function

    ''' <summary>
    ''' Builds the name from the program code, a 3-character base-37 type, a read-only flag, a
    ''' 3-character base-37 number, ".#0" and a base-41 page character. Type 40, number 1, writable,
    ''' page 0 gives code &amp; "013" &amp; "0" &amp; "001" &amp; ".#00".
    ''' </summary>
    Public Shared Function GetTVPFormName(ByVal sPrgKennzeichen As String, ByVal lTyp As Integer, ByVal lNr As Integer, ByVal bReadOnly As Boolean, ByVal lSeite As Integer) As String
        Dim sTemp As String = New String(" "c, 4)
        Dim sNr As String = New String(" "c, 4)
        Dim sSeite As String = New String(" "c, 2)
        sTemp = _ZahlToSpezE(lTyp, 3)
        sNr = _ZahlToSpezE(lNr, 3)
        sSeite = _ZahlToSpez(lSeite, 1)
        Return sPrgKennzeichen + sTemp + If(bReadOnly, "1", "0") + sNr + ".#0" + sSeite
    End Function

    Public Sub Load(ByVal formNr As Integer, ByVal ProgMode2Kennzeichen As String, ByVal isReadOnly As Boolean, ByVal poolid As Integer, ByVal maskenID As Integer)
        ' Uses poolid as the type argument of the name and page 0. The type stored in
        ' m_formular_typ is left unchanged.
        Dim formFile As String = IO.Path.Combine(galvolin.common.ramain.RARuntime.Instance.RAPlatz.sPoolPath, "ims", "frm", GetTVPFormName(ProgMode2Kennzeichen, poolid, formNr, isReadOnly, 0))
        Load(formFile)
    End Sub

    Public Sub Load(ByVal file As String)
        ' Splits a full path into folder and name so that the main overload can resolve it.
        Load(IO.Path.GetDirectoryName(file), IO.Path.GetFileName(file))
    End Sub

    Public Sub Load(ByVal PoolPath As String, ByVal FileName As String)
        Dim loadPath As String

        m_pool_path = PoolPath
        ' Dateiname, Pfad und Seite bestimmen
        If FileName.Length > 0 Then
            m_file_name = FileName
        Else
            If m_formular_typ = 2 Then
                ' For type 2 the leading characters of the previous name are replaced with the
                ' current page number, keeping the rest of the name.
                m_file_name = m_current_page.ToString & _
                              m_file_name.Substring(m_current_page.ToString.Length)
            Else
                ' Type 1, number 26 and page 0 give the program code followed by "001" & "0" &
                ' "01A" & ".#00".
                m_file_name = m_prg_kennzeichen & _
                              m_formular_typ.ToString("X3") & _
                              "0" & _
                              m_formular_nummer.ToString("X3") & _
                              ".#" & m_current_page.ToString("X2")
            End If
        End If

        loadPath = PoolPath
        ' The subfolder is added only for rooted paths. Type 1 uses "standard", type 2 uses
        ' "formular", type 3 adds nothing and every other type uses "ims\frm".
        If IO.Path.IsPathRooted(PoolPath) Then
            If m_formular_typ = 1 Then
                loadPath = OldFormPage.CombinePath(loadPath, "standard")
            ElseIf m_formular_typ = 2 Then
                loadPath = OldFormPage.CombinePath(loadPath, "formular")
            ElseIf m_formular_typ = 3 Then
                ' no path change
            Else
                loadPath = OldFormPage.CombinePath(loadPath, "ims\frm")
            End If
        End If
        loadPath = IO.Path.Combine(loadPath, m_file_name)

        If IO.File.Exists(loadPath) Then

            ' Seiten aus der Datei laden
            m_pages = New List(Of OldFormPage)
            Dim loaded As Boolean = True
            ' Each pass adds a new page and loads it at the index m_current_page. This relies on
            ' m_current_page equalling the list count, which holds when it is 0 on entry. Each
            ' page receives PoolPath, not loadPath.
            While loaded
                m_pages.Add(CreateRepDataPage)
                If m_pages(m_current_page).Load(PoolPath, m_file_name, m_formular_typ, m_current_page) = True Then
                    m_current_page += 1
                Else
                    loaded = False
                End If
            End While

            ' The last page added is the one whose Load returned False, so it is removed and the
            ' index is stepped back. A file whose first page fails leaves zero pages.
            m_pages.Remove(m_pages(m_current_page))
            m_current_page -= 1
        Else
            Throw New System.IO.FileNotFoundException( _
                String.Format("Die Formulardatei ""{0}"" konnten nicht gefunden werden", loadPath), _
                loadPath)
        End If

        ' Whatever the loop left, the form starts again at its first page after loading.
        m_current_page = 0

    End Sub

    ''' <summary>
    ''' Every page created during Load comes from here, so a derived form can supply its own page
    ''' type.
    ''' </summary>
    Protected Overridable Function CreateRepDataPage() As OldFormPage
        Return New OldFormPage()
    End Function

    ''' <summary>
    ''' Names that are Nothing or empty are ignored, and a Nothing value is stored as an empty
    ''' string. The value is kept in the form's dictionary and is also pushed to every page.
    ''' </summary>
    Friend Sub Set_FeldVarValue(ByVal VarName As String, ByVal Value As String)
        Dim TVPstring As String

        If Not String.IsNullOrEmpty(VarName) Then

            If String.IsNullOrEmpty(Value) Then
                TVPstring = String.Empty
            Else
                TVPstring = Value
            End If

            If m_FeldValues.ContainsKey(VarName) Then
                m_FeldValues(VarName) = TVPstring
            Else
                m_FeldValues.Add(VarName, TVPstring)
            End If
            For Each item As OldFormPage In m_pages
                item.Set_FeldVarValue(VarName, TVPstring)
            Next
        End If
    End Sub
    ''' <summary>
    ''' An unknown name returns an empty string, not Nothing.
    ''' </summary>
    Friend Function Get_FeldVarValue(ByVal VarName As String) As String
        If m_FeldValues.Keys.Contains(VarName) Then
            Return m_FeldValues(VarName)
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Checks only the pages, not m_FeldValues, so a value set here counts only if some page
    ''' reports the variable.
    ''' </summary>
    Friend Function FeldVarExists(ByVal VarName As String) As Boolean
        For Each item As OldFormPage In m_pages
            If item.FeldVarExists(VarName) Then
                Return True
            End If
        Next
        Return False
    End Function

    Friend Property Modus() As enumModus
        Get
            Return m_modus
        End Get
        Set(ByVal Value As enumModus)
            m_modus = Value
        End Set
    End Property

    Public ReadOnly Property Pages() As IEnumerable(Of OldFormPage)
        Get
            Return m_pages
        End Get
    End Property

    Public ReadOnly Property AllVariablesNames() As IEnumerable(Of String)
        Get
            ' Concatenates the variable names of all pages and drops duplicates. The query is
            ' deferred, so it reflects m_pages at the time it is enumerated.
            Return m_pages.SelectMany(Function(item As OldFormPage) item.VariableNames).Distinct()
        End Get
    End Property

    Public Function dataEditPage() As OldFormPage
        ' Returns Nothing when the index is past the end, for example after a load that left zero
        ' pages.
        If m_current_page < m_pages.Count Then
            Return m_pages(m_current_page)
        End If
        Return Nothing
    End Function

End Class

''' <summary>
''' Holds a position and size as Double values together with a font name and size. GetSubArea
''' returns one of these.
''' </summary>
Public Class SubArea
    Public Top As Double = 0
    Public Left As Double = 0
    Public Width As Double = 0
    Public Height As Double = 0
    Public Font As String = ""
    Public FontSize As Single = 0
End Class
