' Stores and queries relations between address numbers, and checks whether an e-mail sender may
' send requests, in two implementations of the same interface. clsAdressbezugFile keeps relations
' as XML lists under adr\rel, one file per file number; the private Fill reads a file and Save
' rewrites it whole. In the file variant, Add locks the address, loads, edits and saves, while
' ReorgAdd collects entries in memory for a later ReorgSave that rebuilds files 00 to 99.
' clsAdressbezugSQL reads contact and representative relations from database tables through an
' AdrrelDS connection that is reopened when another pool is requested. Both IsRequestAuthorized
' methods return 0 when the sender is unknown, 1 when known and 3 when also authorized.
Option Explicit On

Imports galvolin.common.ramain

Friend Class clsAdressbezugFile
    Implements iclsAdressbezug

    ''' <summary>
    ''' Overrides the pool root for relation files when non-empty; otherwise the runtime pool path
    ''' is used.
    ''' </summary>
    Private m_NeuerDatenPath As String = String.Empty

    ''' <summary>
    ''' In-memory staging list filled by ReorgAdd and written by ReorgSave; it is created on the
    ''' first ReorgAdd call.
    ''' </summary>
    Private lstBezugReorg As List(Of clsAdrbezugItem)

    Property NeuerDatenPath As String Implements iclsAdressbezug.NeuerDatenPath
        Get
            Return m_NeuerDatenPath
        End Get
        Set(value As String)
            m_NeuerDatenPath = value
        End Set
    End Property

    ''' <summary>
    ''' Searches two pipe-delimited text sources for the e-mail address, then evaluates the
    ''' authorization flag that applies to the found entry. The result is 0 if not found, 1 if
    ''' found, and 1 + 2 = 3 if the flag is set.
    ''' </summary>
    Function IsRequestAuthorized(EMailAddress As String, PoolPath As String) As Integer Implements iclsAdressbezug.IsRequestAuthorized
        'Parse PoolPath find out if Interessent or Referenzadresse
        Dim Adressaendrung As Integer = 0

        'Search for EMailAddress of Interessent
        Dim retVal As Integer = 0
        Dim foadress As String = String.Empty
        ' Index 0 is the address list (files without extension, via "*."), index 1 the contact
        ' list under adr\ansp\nam ("*.txt"); searchAplistPattern must stay aligned with this
        ' array.
        Dim searchAplist As String() = {System.IO.Path.Combine(PoolPath, "nam"), System.IO.Path.Combine(System.IO.Path.Combine(System.IO.Path.Combine(PoolPath, "adr"), "ansp"), "nam")}
        Dim searchAplistPattern As String() = {"*.", "*.txt"}

        For apcnt As Integer = 0 To searchAplist.Length - 1
            ' Missing folders are skipped, so a pool with neither folder yields 0.
            If Not System.IO.Directory.Exists(searchAplist(apcnt)) Then
                Continue For
            End If
            For Each MatchFileFullName As String In System.IO.Directory.GetFiles(searchAplist(apcnt), searchAplistPattern(apcnt))
                Dim FileUsing As Integer = 0
                Dim data As String() = Nothing
                Dim use As System.IO.IOException
                'Niemals ohne den Dateizugriffsfehlerabfangcode in eine eventuell schon verschachtelte Dateioperation gehen
                Do
                    Try
                        data = System.IO.File.ReadAllLines(MatchFileFullName, System.Text.Encoding.Default)
                        FileUsing = 10
                    Catch use
                        FileUsing += 1
                        If FileUsing < 10 Then Threading.Thread.Sleep(100)
                    End Try
                Loop While FileUsing < 10
                For Each DataRow As String In data
                    ' The e-mail is field 12 in address files and field 11 in contact files; rows
                    ' too short to hold that field are skipped.
                    Dim EMailFeldIndex As Integer = If(apcnt = 0, 12, 11)
                    Dim valuesCheck As String() = DataRow.Split("|"c)
                    If valuesCheck.Length <= EMailFeldIndex Then
                        Continue For
                    End If
                    ' Case-insensitive comparison; the first matching row wins and the retVal
                    ' checks below leave all three loops.
                    If String.Compare(EMailAddress, valuesCheck(EMailFeldIndex), True) = 0 Then
                        ' Field 0 holds the address number used for the address lookup below.
                        foadress = valuesCheck(0)
                        ' Only contact rows carry the contact index, in field 12; an unparsable
                        ' value leaves 0, so the address flag is checked instead.
                        If apcnt = 1 AndAlso valuesCheck.Length > 12 AndAlso Not Integer.TryParse(valuesCheck(12), Adressaendrung) Then
                            Adressaendrung = 0
                        End If
                        retVal = 1
                        Exit For
                    End If
                Next
                If retVal = 1 Then Exit For
            Next
            If retVal = 1 Then Exit For
        Next
        If retVal = 1 Then
            Dim interessAdresse As New Adresse
            Dim AdressenDLL As New AdressenClass
            ' Points the address lookup at the pool given by the caller rather than the current
            ' one.
            AdressenDLL.AdressDLL_NeuerDatenPath = PoolPath
            AdressenDLL.GetAdresse(foadress, interessAdresse, String.Empty, String.Empty, True, False)
            ' An empty Nr means the address could not be loaded, so the result stays 1.
            If Not String.IsNullOrEmpty(interessAdresse.Nr) Then
                'Check authorization of Interessent 2
                If Adressaendrung > 0 Then
                    ' Converts the one-based index to the zero-based collection position, e.g. a
                    ' field value of 2 selects colAnsprechpartner(1).
                    Dim APNew As clsAnsprechpartner = interessAdresse.colAnsprechpartner(Adressaendrung - 1)
                    If Not APNew Is Nothing Then
                        ' A contact linked to an address number takes the flag from that
                        ' referenced address; an unlinked contact uses its own flag.
                        If APNew.lAdressnummer > 0 Then
                            Dim referenzAdresse As New Adresse
                            AdressenDLL.GetAdresse(APNew.lAdressnummer.ToString, referenzAdresse, String.Empty, String.Empty, True, False)
                            If Not String.IsNullOrEmpty(referenzAdresse.Nr) Then
                                If CBool(referenzAdresse.GetProperty("bEMailAnfragenAutorisierung")) Then retVal += 2
                            End If
                        Else
                            If APNew.bEMailAnfragenAutorisierung Then retVal += 2
                        End If
                    End If
                Else
                    If CBool(interessAdresse.GetProperty("bEMailAnfragenAutorisierung")) Then retVal += 2
                End If
            End If
        End If
        Return retVal
    End Function

    ''' <summary>
    ''' Stages a relation in memory without touching files; entries are grouped per address number,
    ''' and sDateinummer is computed only when the group is created.
    ''' </summary>
    Public Function ReorgAdd(iAdressnummer As Integer, iBezugsadresse As Integer, Bezugsart As clsAdressbezug.eBezugsart) As Boolean Implements iclsAdressbezug.ReorgAdd
        Dim FindAdrnr = iAdressnummer
        If lstBezugReorg Is Nothing Then lstBezugReorg = New List(Of clsAdrbezugItem)
        Dim lst As List(Of clsAdrbezugItem) = lstBezugReorg.FindAll(Function(x) x.Adrnr = FindAdrnr)
        Dim Bez As New clsAdrbezugItem
        Dim BezAdr As New clsBezugAdrItem
        BezAdr.BArt = Bezugsart
        BezAdr.BAdrNr = iBezugsadresse

        If lst.Count = 0 Then
            Bez.Adrnr = FindAdrnr
            ' Prefixing "00" gives at least two characters, so the tail cut at Length - 2 yields
            ' the file number that ReorgSave matches against its names 00 to 99.
            Dim strFileNr As String = "00" + FindAdrnr.ToString
            Bez.sDateinummer = strFileNr.RASubString(strFileNr.Length - 2)
            Bez.lstBezugAdr.Add(BezAdr)
            lstBezugReorg.Add(Bez)
        Else
            lst(0).lstBezugAdr.Add(BezAdr)
        End If
        lst = Nothing
        Return True
    End Function

    ''' <summary>
    ''' Rebuilds all 100 relation files from the staged list: each file 00 to 99 is deleted and
    ''' rewritten only if staged entries carry that number, so files without staged entries end up
    ''' removed. ReorgAdd must have run first.
    ''' </summary>
    Public Function ReorgSave() As Boolean Implements iclsAdressbezug.ReorgSave
        Dim i As Integer = 0
        Do
            Dim findDatName As String = i.ToString("00")
            Dim lst As List(Of clsAdrbezugItem) = lstBezugReorg.FindAll(Function(x) x.sDateinummer = findDatName)
            Dim strFile As String = ""
            findDatName = "adr\rel\" + findDatName + ".xml"
            ' Without an override this uses sPoolPath, while the private Fill uses
            ' WorkingPoolPath.
            If m_NeuerDatenPath.Length > 0 Then
                strFile = FileIO.FileSystem.CombinePath(m_NeuerDatenPath, findDatName)
            Else
                strFile = FileIO.FileSystem.CombinePath(RARuntime.Instance.RAPlatz.sPoolPath, findDatName)
            End If
            ' File.Delete raises no error for an absent file, so numbers with no existing file
            ' pass through.
            System.IO.File.Delete(strFile)
            If lst.Count > 0 Then Save(lst, strFile)
            i = i + 1
        Loop Until i > 99
        Return True
    End Function

    ''' <summary>
    ''' Adds a relation, or removes it when bRemove is set, by a locked read-modify-write of the
    ''' whole XML file holding this address number. Returns the result of Save, or False when the
    ''' user cancels while the lock is held elsewhere.
    ''' </summary>
    Public Function Add(iAdressnummer As Integer, iBezugsadresse As Integer, Bezugsart As clsAdressbezug.eBezugsart, Optional bRemove As Boolean = False) As Boolean Implements iclsAdressbezug.Add
        Dim FindAdressnummer = iAdressnummer
        Dim FindBezadr = iBezugsadresse
        Dim FindBezart = Bezugsart
        Dim bRetval As Boolean
        Dim strFile As String = String.Empty
        Dim sp As New SperrenClass
        ' The lock name is built from the seven-digit zero-padded address number plus "XML", so
        ' writers of the same address contend for one lock.
        Dim Sperrname = iAdressnummer.ToString("0000000").RASubString(5) + "XML"
        Dim i As Integer = 0

        'Do Changes in netto file
        While i < 20
            sp.bMitEigenemUnterverzeichnis = True
            If sp.Sperren(Sperrname) Then
                ' Loads every address stored in the same file, not only this one, because Save
                ' rewrites the file with the complete list; strFile receives the path to write
                ' back.
                Dim lstBezug As List(Of clsAdrbezugItem) = Fill(FindAdressnummer, strFile)
                Dim lst As List(Of clsAdrbezugItem) = lstBezug.FindAll(Function(x) x.Adrnr = FindAdressnummer)
                If bRemove Then
                    If lst.Count > 0 Then
                        ' Removes only the first relation matching both the related number and the
                        ' kind; an address entry left with no relations stays in the file.
                        Dim bez As Integer = lst(0).lstBezugAdr.FindIndex(Function(c) c.BAdrNr = FindBezadr And c.BArt = FindBezart)
                        If bez > -1 Then lst(0).lstBezugAdr.RemoveAt(bez)
                    End If
                Else
                    Dim NewBezug As New clsAdrbezugItem
                    Dim newAdrBezug As New clsBezugAdrItem
                    newAdrBezug.BArt = FindBezart
                    newAdrBezug.BAdrNr = FindBezadr
                    ' Appending does not check for an identical existing relation, so repeated
                    ' calls store duplicates.
                    If lst.Count = 0 Then
                        NewBezug.Adrnr = FindAdressnummer
                        NewBezug.lstBezugAdr.Add(newAdrBezug)
                        lstBezug.Add(NewBezug)
                    Else
                        lst(0).lstBezugAdr.Add(newAdrBezug)
                    End If
                End If
                lst = Nothing
                sp.Entsperren(Sperrname)
                bRetval = Save(lstBezug, strFile)
                Exit While
            Else
                i = i + 1
                If i < 20 Then
                    RARuntime.Instance.RABSleep(500)
                Else
                    Dim opt As MsgBoxResult
                    opt = MsgBox("Gesperrt durch " + sp.SperrInfoLesen(Sperrname) + Space(64), MsgBoxStyle.RetryCancel + MsgBoxStyle.SystemModal, "Adressbezug schreiben für Adressnummer: " + iAdressnummer.ToString)
                    If opt = MsgBoxResult.Retry Then
                        i = 0
                    Else
                        bRetval = False
                        Exit While
                    End If
                End If
            End If
        End While

        Return bRetval

    End Function

    ''' <summary>
    ''' Returns the relations of one address with names and salutation codes filled in from the
    ''' address data, since the XML stores only numbers and kinds.
    ''' </summary>
    Public Function Fill(iSuchAdressnummer As Integer) As List(Of clsAdrbezugItem) Implements iclsAdressbezug.Fill
        Dim FindAdressnummer = iSuchAdressnummer
        Dim sFile As String = ""
        ' One file holds several addresses, so the list is narrowed to the requested number; with
        ' nothing stored the result is empty.
        Dim lst As List(Of clsAdrbezugItem) = Fill(FindAdressnummer, sFile).FindAll(Function(x) x.Adrnr = FindAdressnummer)
        Dim adrDLL As New AdressenClass
        Dim iAdr As Int32
        Dim sName As String, sAnred As String

        For Each Bezug As clsAdrbezugItem In lst
            For Each BezA As clsBezugAdrItem In Bezug.lstBezugAdr
                Dim adr As New Adresse
                iAdr = BezA.BAdrNr
                adrDLL.GetAdresse(iAdr.ToString, adr, "", "", True, False)
                sName = adr.Vor_Nachname
                ' The address Code is stored as AnredeBezugAdr here, whereas the SQL variant turns
                ' the code into text via GetAnrede.
                sAnred = adr.Code
                BezA.NameBezugAdr = sName
                BezA.AnredeBezugAdr = sAnred
            Next
        Next
        Return lst
    End Function

    ''' <summary>
    ''' Resolves the relation file for an address number and returns its path through sFile even
    ''' when the file does not exist, then deserializes the stored list. Missing or unreadable files
    ''' give an empty list; errors are shown in a message box, not thrown.
    ''' </summary>
    Private Function Fill(iSuchAdressnummer As Integer, ByRef sFile As String) As List(Of clsAdrbezugItem)

        Dim data As New List(Of clsAdrbezugItem)
        Dim strFileNr As String = "00" + iSuchAdressnummer.ToString
        strFileNr = strFileNr.RASubString(strFileNr.Length - 2)
        strFileNr = "adr\rel\" + strFileNr + ".xml"

        If m_NeuerDatenPath.Length > 0 Then
            sFile = FileIO.FileSystem.CombinePath(m_NeuerDatenPath, strFileNr)
        Else
            sFile = System.IO.Path.Combine(RARuntime.Instance.RAPlatz.WorkingPoolPath, strFileNr)
        End If
        If FileIO.FileSystem.FileExists(sFile) Then
            Try
                'Open the file containing the data.
                Using Fs As System.IO.Stream = New System.IO.FileStream(sFile, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.ReadWrite)
                    'Create an instance of the XmlSerializer.
                    Dim sRead As New System.Xml.Serialization.XmlSerializer(data.GetType)
                    ' If deserialization fails, data keeps the empty list created above.
                    Try
                        'Deserialize the data and set the read object variable for later use.
                        data = CType(sRead.Deserialize(Fs), List(Of clsAdrbezugItem))
                    Catch ex As Exception
                        MsgBox(ex.Message, vbInformation, "Deserialize Adressbezug: " & iSuchAdressnummer)
                    End Try
                End Using
            Catch ex As Exception
                MsgBox(ex.Message, vbInformation, "Filestream Adressbezug: " & iSuchAdressnummer)
            End Try
        End If
        Return data
    End Function

    ''' <summary>
    ''' Serializes the complete list to sFile, replacing any existing content because of
    ''' FileMode.Create. Returns False after showing a message box when opening or serializing
    ''' fails.
    ''' </summary>
    Private Function Save(lstBezug As List(Of clsAdrbezugItem), sFile As String) As Boolean

        Try
            ' Create an instance of the FileStream class to create/write the data to the file.
            Using Fw As System.IO.Stream = New System.IO.FileStream(sFile, System.IO.FileMode.Create, System.IO.FileAccess.Write, System.IO.FileShare.Write)
                'Create an instance of the XmlSerializer.
                Dim sWriter As System.Xml.XmlWriter = New System.Xml.XmlTextWriter(Fw, Text.Encoding.UTF8)
                ' The serializer is built for List(Of clsAdrbezugItem), matching the type the
                ' private Fill deserializes.
                Dim sWrite As New System.Xml.Serialization.XmlSerializer(lstBezug.GetType)
                'Serialize the data into the file.
                Try
                    sWrite.Serialize(sWriter, lstBezug)
                Catch ex As Exception
                    MsgBox(ex.Message, vbInformation, "Serialize Adressbezug")
                    Return False
                End Try
            End Using
        Catch ex As Exception
            MsgBox(ex.Message, vbInformation, "FileStream Schreiben Adressbezug")
            Return False
        End Try
        Return True
    End Function

End Class

''' <summary>
''' Database variant: relations are read from tblAdressen, tblAdressenAnsprechpartner and
''' tblAdressenVertreter, while the write members make no changes.
''' </summary>
Friend Class clsAdressbezugSQL
    Implements iclsAdressbezug
    Private m_NeuerDatenPath As String = String.Empty
    ''' <summary>
    ''' Pool captured at construction; Fill reconnects when NeuerDatenPath differs from it.
    ''' </summary>
    Private m_AktuellerPool As String = String.Empty
    ''' <summary>
    ''' Connection shared by IsRequestAuthorized and Fill; either may close it and replace it with
    ''' one for another pool.
    ''' </summary>
    Private cADRRelDS As AdrrelDS

    Property NeuerDatenPath As String Implements iclsAdressbezug.NeuerDatenPath
        Get
            Return m_NeuerDatenPath
        End Get
        Set(value As String)
            m_NeuerDatenPath = value
        End Set
    End Property

    Function IsRequestAuthorized(EMailAddress As String, PoolPath As String) As Integer Implements iclsAdressbezug.IsRequestAuthorized
        ' Case-insensitive comparison; for a different pool the current connection is closed and
        ' one named after the last path segment is opened, and it stays in place for later calls.
        If RARuntime.Instance.RAPlatz.sPoolPath.ToLower <> PoolPath.ToLower Then
            cADRRelDS.closeConnection()
            cADRRelDS = Nothing
            PoolPath = PoolPath.RASubString(PoolPath.LastIndexOf("\") + 1)
            cADRRelDS = New AdrrelDS("selvolio", PoolPath, False, False, True)
        End If

        Dim SQL As String
        ' Nothing becomes an empty string, and single quotes are doubled so the address stays
        ' inside the SQL string literal.
        Dim sEMail As String = If(EMailAddress, String.Empty).Replace("'", "''")

        SQL = "SELECT bEMailAnfragenAutorisierung FROM tblAdressenAnsprechpartner WHERE sEMail = '" + sEMail + "'"
        ' Contacts are checked first: the first matching row alone decides, giving 3 when its flag
        ' is set and 1 otherwise.
        Using Rd As Data.Common.DbDataReader = cADRRelDS.Fill_Data(SQL)
            If Rd.HasRows Then
                While Rd.Read
                    If CBool(Rd("bEMailAnfragenAutorisierung")) Then
                        Return 3
                    Else
                        Return 1
                    End If
                End While
            End If
        End Using

        SQL = "SELECT bEMailAnfragenAutorisierung FROM tblAdressen WHERE sEMail = '" + sEMail + "'"
        ' Addresses are checked second: any matching row with the flag set gives 3, matches
        ' without it give 1, and no match in either table gives 0.
        Using Rd As Data.Common.DbDataReader = cADRRelDS.Fill_Data(SQL)
            If Rd.HasRows Then
                While Rd.Read
                    If CBool(Rd("bEMailAnfragenAutorisierung")) Then Return 3
                End While
                Return 1
            End If
        End Using
        Return 0
    End Function

    ''' <summary>
    ''' ReorgAdd, ReorgSave and Add in this class change nothing and always return True.
    ''' </summary>
    Public Function ReorgAdd(iAdressnummer As Integer, iBezugsadresse As Integer, Bezugsart As clsAdressbezug.eBezugsart) As Boolean Implements iclsAdressbezug.ReorgAdd
        Return True
    End Function

    Public Function ReorgSave() As Boolean Implements iclsAdressbezug.ReorgSave
        Return True
    End Function

    Public Function Add(iAdressnummer As Integer, iBezugsadresse As Integer, Bezugsart As clsAdressbezug.eBezugsart, Optional bRemove As Boolean = False) As Boolean Implements iclsAdressbezug.Add
        Return True
    End Function

    ''' <summary>
    ''' Turns a numeric salutation code into salutation text; Val reads the leading number, so an
    ''' empty or non-numeric code gives 0 and an empty result. Codes 5 to 8 use configured text from
    ''' RADat entries when it starts with "*", with the asterisk dropped, trimmed and converted by
    ''' RAToAnsi.
    ''' </summary>
    Private Function GetAnrede(Adr1 As String, Code As String) As String
        Select Case CInt(Val(Code))
            Case 1
                Return "Herrn"
            Case 2
                Return "Frau"
            Case 3
                ' For code 3, an Adr1 of "Fräulein" is returned unchanged unless RADat(194)
                ' contains "S".
                If Not RARuntime.Instance.RADat(194).Contains("S") And Adr1 = "Fräulein" Then Return Adr1
                If Code.Length = 0 Then
                    Return If(InStr(RARuntime.Instance.RADat(189), "K") > 0, "Sehr geehrter Kollege", "Sehr geehrter Herr Notar")
                End If
                Return "Herrn Notar"
            Case 4
                Return "Firma"
            Case 5
                Dim APAnrede As String
                If RARuntime.Instance.RADat(193).StartsWith("*") Then
                    APAnrede = RARuntime.Instance.RAToAnsi(RARuntime.Instance.RADat(193).RASubString(1).Trim)
                Else
                    APAnrede = "Herrn Rechtsanwalt"
                End If
                Return APAnrede
            Case 6
                Dim APAnrede As String
                If RARuntime.Instance.RADat(193).StartsWith("*") Then
                    APAnrede = RARuntime.Instance.RAToAnsi(RARuntime.Instance.RADat(193).RASubString(1).Trim)
                Else
                    ' Without configured text, whether RADat(145) contains "B" decides between the
                    ' two plural forms.
                    If RARuntime.Instance.RADat(145).Contains("B") Then
                        APAnrede = "Anwaltskanzlei"
                    Else
                        APAnrede = "Rechtsanwälte"
                    End If
                End If
                Return APAnrede
            Case 7
                If RARuntime.Instance.RADat(193).StartsWith("*") Then
                    Return RARuntime.Instance.RAToAnsi(RARuntime.Instance.RADat(193).Substring(1).Trim)
                End If
                Return "Frau Rechtsanwältin"
            Case 8
                If RARuntime.Instance.RADat(197).StartsWith("*") Then
                    Return RARuntime.Instance.RAToAnsi(RARuntime.Instance.RADat(197).RASubString(1).Trim)
                Else
                    Return "Eheleute"
                End If
            Case 10
                If Code.Length = 0 Then
                    Return If(RARuntime.Instance.RADat(189).Contains("K"), "Sehr geehrte Kollegin", "Sehr geehrte Frau Notarin")
                End If
                Return "Frau Notarin"
            Case Else
                Return String.Empty
        End Select
    End Function

    ''' <summary>
    ''' Returns the contact and representative relations of one address, with name and salutation
    ''' text taken directly from the joined address rows. Both queries filter on the searched
    ''' number, so the list holds at most one item.
    ''' </summary>
    Public Function Fill(iSuchAdressnummer As Integer) As List(Of clsAdrbezugItem) Implements iclsAdressbezug.Fill
        Dim SQL As String
        Dim BArt As clsAdressbezug.eBezugsart
        Dim ausgabe As New List(Of clsAdrbezugItem)
        Dim rel As clsAdrbezugItem
        Dim BezA As clsBezugAdrItem
        ' Reconnects when NeuerDatenPath names another pool; NeuerDatenPath is then replaced by
        ' its last path segment.
        If m_NeuerDatenPath.ToLower <> m_AktuellerPool.ToLower Then
            cADRRelDS.closeConnection()
            cADRRelDS = Nothing
            m_NeuerDatenPath = m_NeuerDatenPath.RASubString(m_NeuerDatenPath.LastIndexOf("\") + 1)
            cADRRelDS = New AdrrelDS("selvolio", m_NeuerDatenPath, False, True, True)
        End If
        'Liefert die Bezugsadressen
        'Where liefert nur die Adresse der der Bezug zugeordnet ist statt alle zu liefern und am Anlfang schon zu filtern
        Dim Where As String = " where tblAdressen.iAdressnummer=" + iSuchAdressnummer.ToString

        'Suchen nach Ansprechpartnern
        SQL = "SELECT dbo.tblAdressenAnsprechpartner.GUIDAdresseAP, dbo.tblAdressen.iAdressNummer, dbo.tblAdressenAnsprechpartner.GUIDAdresse, "
        SQL = SQL + "tblAdressen_1.sAnrede AS Expr1, tblAdressen_1.sVorname AS Expr2, tblAdressen_1.sNachname AS Expr3, tblAdressen_1.iAdressNummer AS Expr4, tblAdressen_1.sErsteAdresszeile AS Expr5 "
        SQL = SQL + "FROM dbo.tblAdressen INNER JOIN "
        SQL = SQL + "dbo.tblAdressenAnsprechpartner ON dbo.tblAdressen.GUIDAdresse = dbo.tblAdressenAnsprechpartner.GUIDAdresseAP INNER JOIN "
        ' tblAdressen is the owning address, joined on GUIDAdresseAP, and tblAdressen_1 the
        ' contact's address, joined on GUIDAdresse; Expr4 is the related number, and Expr1 and
        ' Expr5 feed GetAnrede.
        SQL = SQL + "dbo.tblAdressen AS tblAdressen_1 ON dbo.tblAdressenAnsprechpartner.GUIDAdresse = tblAdressen_1.GUIDAdresse" + Where

        Using rd As Data.Common.DbDataReader = cADRRelDS.Fill_Data(SQL)
            If Not rd Is Nothing AndAlso rd.HasRows Then
                Dim iAdr As Int32
                While rd.Read
                    BezA = New clsBezugAdrItem
                    BArt = clsAdressbezug.eBezugsart.AP
                    BezA.BArt = BArt
                    iAdr = CInt(rd("Expr4"))
                    BezA.BAdrNr = iAdr
                    ' First and last name are joined by a space and trimmed, so a missing first
                    ' name leaves no leading blank.
                    BezA.NameBezugAdr = (rd("Expr2").ToString + " " + rd("Expr3").ToString).Trim
                    BezA.AnredeBezugAdr = GetAnrede(rd("Expr5").ToString, rd("Expr1").ToString)
                    Dim tmpAdr As Int32
                    tmpAdr = CInt(rd("iAdressnummer"))
                    'So kommt eine Liste mit allen Ansprechpartner bezügen zurück!
                    'In diesem Modul ist BezugsAdr = Adressnummer und Adresse = Bezugsart
                    Dim lst As List(Of clsAdrbezugItem) = ausgabe.FindAll(Function(x) x.Adrnr = tmpAdr)
                    If lst.Count > 0 Then
                        lst(0).lstBezugAdr.Add(BezA)
                    Else
                        rel = New clsAdrbezugItem
                        rel.Adrnr = tmpAdr
                        rel.lstBezugAdr.Add(BezA)
                        ausgabe.Add(rel)
                    End If
                    lst = Nothing
                End While
            End If
        End Using

        'Suchen nach Vertreter und weitereVertreter
        '(verw) GUIDAdresse in tblAdressenVertreter verweißt auf sich selbst und sollte in tblAdressenVertreter sogar als Primary_Key genutzt werden :(
        '(verw) GUIDAdresseVertreter verweißt auf echte Adresse und ist der Fremdschlüssel gegen welchen gejoined wird
        SQL = "SELECT dbo.tblAdressenVertreter.GUIDAdresseVertreter, dbo.tblAdressen.iAdressNummer, tblAdressen_1.iAdressNummer AS Expr1, tblAdressen_1.sAnrede as Expr2, "
        SQL = SQL + "tblAdressen_1.sVorname, tblAdressen_1.sNachname, dbo.tblAdressenVertreter.iIDVertreter, tblAdressen_1.sErsteAdresszeile AS Expr5 "
        SQL = SQL + "FROM dbo.tblAdressen INNER JOIN "
        SQL = SQL + "dbo.tblAdressenVertreter ON dbo.tblAdressen.GUIDAdresse = dbo.tblAdressenVertreter.GUIDAdresseVertreter INNER JOIN "
        SQL = SQL + "dbo.tblAdressen AS tblAdressen_1 ON dbo.tblAdressenVertreter.GUIDAdresse = tblAdressen_1.GUIDAdresse" + Where
        Using rdbez As Data.Common.DbDataReader = cADRRelDS.Fill_Data(SQL)
            If Not rdbez Is Nothing AndAlso rdbez.HasRows Then
                While rdbez.Read
                    Dim BezV As New clsBezugAdrItem
                    With BezV
                        ' An iIDVertreter above 1 gives WVertr, otherwise Vertr.
                        If CInt(rdbez("iIDVertreter")) > 1 Then
                            .BArt = clsAdressbezug.eBezugsart.WVertr
                        Else
                            .BArt = clsAdressbezug.eBezugsart.Vertr
                        End If
                        .AnredeBezugAdr = GetAnrede(rdbez("Expr5").ToString, rdbez("Expr2").ToString)
                        .BAdrNr = CInt(rdbez("Expr1"))
                        .NameBezugAdr = (rdbez("sVorname").ToString + " " + rdbez("sNachname").ToString).Trim
                    End With
                    Dim iAdr As Int32
                    iAdr = CInt(rdbez("iAdressnummer"))
                    ' Reuses the item created by the contact rows for this owner, so contacts
                    ' precede representatives in lstBezugAdr.
                    Dim lst As List(Of clsAdrbezugItem) = ausgabe.FindAll(Function(x) x.Adrnr = iAdr)
                    If lst.Count > 0 Then
                        lst(0).lstBezugAdr.Add(BezV)
                    Else
                        rel = New clsAdrbezugItem
                        rel.Adrnr = iAdr
                        rel.lstBezugAdr.Add(BezV)
                        ausgabe.Add(rel)
                    End If
                    lst = Nothing
                End While
            End If
        End Using
        Return ausgabe
    End Function

    ''' <summary>
    ''' Records the current runtime pool and opens the initial connection with an empty pool name,
    ''' which IsRequestAuthorized and Fill later compare against and replace.
    ''' </summary>
    Public Sub New()
        m_AktuellerPool = RARuntime.Instance.RAPlatz.sPoolPath
        cADRRelDS = New AdrrelDS("SELVOLIO", "", False, True, True)
    End Sub

End Class
