Imports System.IO
Imports System.Text
Imports galvolin.common.ramain
Imports Selvolio.Designer.OldFormLoader
Imports Xunit

''' <summary>Tests of 037_SelvolioDesignerOldFormLoader: old WinDesign/WDM form files read into pages, elements and variables.</summary>
Public Class Part037Tests

    ''' <summary>The pool (ra/dat) of a copy of start/data, on which the runtime is started as the program does.</summary>
    Private Shared ReadOnly Pool As String

    ''' <summary>Starts the runtime when the class's tests begin (test classes run one at a time).</summary>
    Shared Sub New()
        Pool = StartRuntime()
    End Sub

    Private Shared Function StartRuntime() As String
        Dim ra = Path.Combine(CopyOfStartData(), "ra")
        Dim reg As New RAclsRegistry()
        For Each v In {"DatPath=dat", "NetRAPath=dat", "ExePath=exe", "ExeRA=exe"}
            reg.WriteUserInformationString("Global", v.Split("="c)(0), Path.Combine(ra, v.Split("="c)(1)))
        Next
        reg.WriteUserInformationString("Global", "BenutzerNummer", "1")
        RARuntime.Instance.RARefresh()
        Assert.True(RARuntime.Instance.RAReadPlatz_Benutzerini())
        ' The pool path the runtime read is the folder the forms are loaded from.
        Return RARuntime.Instance.RAPlatz.sPoolPath
    End Function

    ''' <summary>
    ''' One userentr record: a 4-byte index and a 4-byte user in BitConverter's byte order, then the
    ''' text padded with NUL to 120 characters, 128 bytes in all; a text over 120 characters makes
    ''' the record longer.
    ''' </summary>
    Private Shared Function Record(index As Integer, user As Integer, text As String) As Byte()
        Return BitConverter.GetBytes(index).Concat(BitConverter.GetBytes(user)).Concat(Encoding.ASCII.GetBytes(text.PadRight(120, ChrW(0)))).ToArray()
    End Function

    <Fact>
    Public Sub TvpName_EncodesTypeNumberAndPage()
        ' False with 0 gives the .#00 ending here; True with 40 gives .#0_ in the next test.
        Assert.Equal("AB0120005.#00", OldForm.GetTVPFormName("AB", 39, 5, False, 0))
    End Sub

    <Fact>
    Public Sub TvpName_DigitsAboveNineSkipTheBackslash()
        ' base 37: 10 -> "@", 1370 = 37^2 + 1 -> "101"; base 41: 40 -> "_" (code 92 is left out)
        Assert.Equal("X00@1101.#0_", OldForm.GetTVPFormName("X", 10, 1370, True, 40))
    End Sub

    <Fact>
    Public Sub Load_ReadsPagesElementsAndVariables()
        Dim form As New OldForm()
        ' brief.#00 is read together with brief.#01 as its second page.
        form.Load(Pool, "brief.#00", 2)
        Dim pages = form.Pages.ToList()
        Assert.Equal({"brief.#00", "brief.#01"}, pages.Select(Function(p) p.FileName))
        ' Top is in device-independent pixels: 20 mm × 96 / 25.4 = 75.59.
        Assert.Equal(20 * 96 / 25.4, pages(0).TextArea.Top, 6)
        Assert.Equal(12.0F, pages(0).TextArea.FontSize)
        Dim nr = pages(0).RepElemList(0)
        Assert.Equal({"Variable", "_BK_AKTENNUMMER", "Arial", "10", "Bold", "False"},
                     {nr.Type.ToString(), nr.VarName, nr.FontFamily, nr.FontSize.ToString(), nr.FontStyle.ToString(), nr.Enabled.ToString()})
        Dim eilt = pages(0).RepElemList.Single(Function(e) e.VarName = "EILT")
        Assert.Equal(enumVarType.CheckBox, eilt.VarType)
        Assert.Equal("0", eilt.Text)
        ' The horizontal line on the second page has height 2.
        Assert.Equal(2.0, pages(1).RepElemList.Single(Function(e) e.Type = enumType.LineHoriz).Height)
        ' The variable names of both pages, in this order.
        Assert.Equal({"_BK_AKTENNUMMER", "_BK_BETREFF", "_BK_ADRESSE", "MANDANT", "EILT", "_BK_DATUM", "GEGNER"}, form.AllVariablesNames)
    End Sub

    <Fact>
    Public Sub Load_MissingFormThrowsFileNotFound()
        Dim ex = Assert.Throws(Of FileNotFoundException)(Sub() Call New OldForm().Load(Pool, "fehlt.#00", 2))
        ' The pool's formular folder is put in front of the file name given.
        Assert.Equal(Path.Combine(Pool, "formular", "fehlt.#00"), ex.FileName)
        Assert.StartsWith("Die Formulardatei", ex.Message)
    End Sub

    <Fact>
    Public Sub Load_AddsTheFormFolderOnceAndNumbersEuePagesByLeadingDigits()
        ' The folder already ends in Formular, so Load must not add it again.
        Dim dir = Path.Combine(Path.GetTempPath(), "p037-" & Guid.NewGuid().ToString("N"), "Formular")
        Directory.CreateDirectory(dir)
        For Each name In {"0Mahn.eue", "1Mahn.eue"}
            ' Each page holds one field whose variable is the first character of its file name, 0
            ' or 1.
            File.WriteAllLines(Path.Combine(dir, name), {"kopf", "end kopf", "feld", "varname=" & name(0), "end feld"})
        Next
        Dim form As New OldForm()
        form.Load(dir, "0Mahn.eue", 2)
        ' 0Mahn.eue brings in 1Mahn.eue as its next page.
        Assert.Equal({"0Mahn.eue", "1Mahn.eue"}, form.Pages.Select(Function(p) p.FileName))
        Assert.Equal({"0", "1"}, form.AllVariablesNames)
    End Sub

    <Fact>
    Public Sub LoadTvp_ReadsTheMaskByNumberFromThePool()
        Dim form As New OldForm()
        ' The mask is found by its number in the pool, not by a file name.
        form.Load(5, "AB", False, 39, 0)
        Dim page = Assert.Single(form.Pages)
        Assert.Equal({"_BK_SACHBEARBEITER", "FORDERUNG", "ZINSSATZ"}, page.VariableNames)
        ' ZINSSATZ is third in the variable list and has TabIndex 2.
        Assert.Equal(2, page.RepElemList.Single(Function(e) e.VarName = "ZINSSATZ").TabIndex)
    End Sub

    <Fact>
    Public Sub UserText_FillsTheFreeSubjectOfTheUser()
        Dim form As New OldForm()
        form.Load(Pool, "brief.#00", 2)
        Dim text = form.Pages(0).RepElemList.Where(Function(e) e.Type = enumType.Text).First()
        ' The first text element gets user 1's free subject text from userentr.bin.
        Assert.Equal("Freier Betreff: Ihre Mahnung vom", text.Text)
    End Sub

    <Fact>
    Public Sub UserText_ReadsIndexAndUserAsFourByteNumbers()
        Dim bin = Path.Combine(Pool, "Benutzer", "userentr.bin")
        ' The shipped file is kept and written back in Finally, so the other tests read it
        ' unchanged.
        Dim shipped = File.ReadAllBytes(bin)
        Try
            ' user 256 is 00 01 00 00: not user 1; index 2 of user 1 follows a record whose bytes sum above 255
            File.WriteAllBytes(bin, Record(1, 1, "eins").Concat(Record(1, 256, "fremd")).Concat(Record(&H1FF, 1, "gross")).Concat(Record(2, 1, "zwei")).ToArray())
            Dim dir = Path.Combine(Path.GetTempPath(), "p037-" & Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(dir)
            File.WriteAllLines(Path.Combine(dir, "frei.#00"), {"kopf", "end kopf", "feld", "typ=81", "end feld", "feld", "typ=82", "end feld"})
            Dim form As New OldForm()
            form.Load(dir, "frei.#00", 3)
            ' The two fields get eins and zwei; fremd and gross, the record with index 511, are
            ' not used.
            Assert.Equal({"eins", "zwei"}, form.Pages(0).RepElemList.Select(Function(e) e.Text))
        Finally
            File.WriteAllBytes(bin, shipped)
        End Try
    End Sub
End Class
