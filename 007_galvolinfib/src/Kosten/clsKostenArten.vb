' Builds and keeps the catalogue of cost types: fixed built-in entries, time-fee entries read from
' a text file, and user-defined entries read from an XML file. The constructor fills the list, and
' the indexer and IsCalculationType answer lookups. LoadSettings and SaveSettings keep the
' per-entry filing flags in an INI file. SaveAll writes both files so that the constructor can
' read them back. Only the built-in block is sorted; entries added after the Sort call stay in the
' order they were added.
Namespace Kosten
    <Serializable>
    Public Class clsKostenArten
        Inherits List(Of clsKostenArt)
#Region "Members"
        ''' <summary>
        ''' Time-fee text file; lines after the first five are read as "key=text".
        ''' </summary>
        Private _FileZeitTypes As String
        ''' <summary>
        ''' XML file holding user-defined entries of any type except time fees.
        ''' </summary>
        Private _FileUserTypes As String
        Private Shared _mSingleton As clsKostenArten

#End Region
#Region "Callables"
        ''' <summary>
        ''' Created on first call with the "Alle" entry. Instances built with New are separate and
        ''' read the files again.
        ''' </summary>
        Public Shared Function SingletonInstance() As clsKostenArten
            If _mSingleton Is Nothing Then
                _mSingleton = New clsKostenArten(eKostenArt.dtAlle)
            End If
            SingletonInstance = _mSingleton
        End Function
        Public Sub New(Optional eFirstItem As eKostenArt = eKostenArt.dtAlle)
            Dim lLoop As Integer
            _FileZeitTypes = RAMain.RAGetPoolOrDatFileName("Zeitart.txt", "STANDARD")
            _FileUserTypes = IO.Path.Combine(RAMain.RAPlatz.sPoolPath, "Standard\Zeitart.xml")
            ' Falls back to the pool's Standard folder when the pooled lookup gives a zero-length
            ' name.
            If _FileZeitTypes.Length = 0 Then _FileZeitTypes = IO.Path.Combine(RAMain.RAPlatz.sPoolPath, "Standard\Zeitart.txt")
            ' Any other eFirstItem value leaves the "Alle" entry out.
            If eFirstItem = eKostenArt.dtAlle Then
                Me.Add(New clsKostenArt(eKostenArt.dtAlle, eKostenUnterart.dtsDefault, "Alle", ""))
            End If
            Me.Add(New clsKostenArt(eKostenArt.dtHebegebuehr, eKostenUnterart.dtsDefault, "QN", "Hebegebühren"))

            Me.Add(New clsKostenArt(eKostenArt.dtReise, eKostenUnterart.dtsPortoTypA, "KM", "Reisekosten Kilometer"))
            Me.Add(New clsKostenArt(eKostenArt.dtReise, eKostenUnterart.dtsPorto, "SO", "Reisekosten sonstige"))

            Me.Add(New clsKostenArt(eKostenArt.dtAuslage, eKostenUnterart.dtsDefault, "AU", "Porto/Telefon"))
            Me.Add(New clsKostenArt(eKostenArt.dtTelefon, eKostenUnterart.dtsDefault, "TL", "Telefon/Fax"))

            Me.Add(New clsKostenArt(eKostenArt.dtPorto, eKostenUnterart.dtsPorto, "PO", "Postauslagen"))
            Me.Add(New clsKostenArt(eKostenArt.dtPorto, eKostenUnterart.dtsPortoTypA, "QA", "Postauslagen § 152 II 1a KostO"))
            Me.Add(New clsKostenArt(eKostenArt.dtPorto, eKostenUnterart.dtsPortoTypB, "QB", "Postauslagen § 152 II 1b KostO"))

            Me.Add(New clsKostenArt(eKostenArt.dtOnline, eKostenUnterart.dtsPorto, "QJ", "Online Juris-Auskünfte"))
            Me.Add(New clsKostenArt(eKostenArt.dtOnline, eKostenUnterart.dtsPortoTypA, "QH", "Online Firmenauskünfte"))
            Me.Add(New clsKostenArt(eKostenArt.dtOnline, eKostenUnterart.dtsPortoTypB, "QC", "Online Schuldnerauskunft (CEG)"))
            Me.Add(New clsKostenArt(eKostenArt.dtOnline, eKostenUnterart.dtsKopienTypB, "QR", "Online Creditreform Wirtschaftsauskunft"))
            Me.Add(New clsKostenArt(eKostenArt.dtOnline, eKostenUnterart.dtsKopienTypC, "QP", "Online Anschriftenermittlung"))
            Me.Add(New clsKostenArt(eKostenArt.dtOnline, eKostenUnterart.dtsKopienTypD, "QZ", "Online Umzugsdatenbank"))
            Me.Add(New clsKostenArt(eKostenArt.dtOnline, eKostenUnterart.dtsKopienGNotKG, "QE", "Online EMA"))
            Me.Add(New clsKostenArt(eKostenArt.dtOnline, eKostenUnterart.dtsKopienGNotKG_Bu, "QS", "Online SCHUFA-Auskünfte"))

            Me.Add(New clsKostenArt(eKostenArt.dtKopie, eKostenUnterart.dtsPorto, "FE", "Ablichtungen erstattungsfähig"))
            Me.Add(New clsKostenArt(eKostenArt.dtKopie, eKostenUnterart.dtsPortoTypA, "FN", "Ablichtungen nicht erstattungsfähig"))
            Me.Add(New clsKostenArt(eKostenArt.dtKopie, eKostenUnterart.dtsPortoTypB, "Fa", "Ablichtungen aus Gerichts- und Behördenakten"))
            Me.Add(New clsKostenArt(eKostenArt.dtKopie, eKostenUnterart.dtsKopienTypB, "Fb", "Ablichtungen/Telefaxe für Mitteilungen an Gegner u. Beteiligte"))
            Me.Add(New clsKostenArt(eKostenArt.dtKopie, eKostenUnterart.dtsKopienTypC, "Fc", "Ablichtungen/Telefaxe für Unterrichtung des Auftraggebers"))
            Me.Add(New clsKostenArt(eKostenArt.dtKopie, eKostenUnterart.dtsKopienTypD, "Fd", "Ablichtungen/Telefaxe in sonstigen Fällen"))

            Me.Add(New clsKostenArt(eKostenArt.dtEDatei, eKostenUnterart.dtsDefault, "QU", "Elektronische Dateien"))

            Me.Add(New clsKostenArt(eKostenArt.dtKopie, eKostenUnterart.dtsKopienGNotKG, "Fr", "Ablichtungen GNotKG 32000"))
            Me.Add(New clsKostenArt(eKostenArt.dtKopie, eKostenUnterart.dtsKopienGNotKG_A3, "Fg", "Ablichtungen GNotKG 32003 (> DIN A3)"))
            Me.Add(New clsKostenArt(eKostenArt.dtKopie, eKostenUnterart.dtsKopienGNotKG_Bu, "Fu", "Ablichtungen GNotKG 32001"))

            ' In the sort, x and y are swapped, and CompareTo swaps them back, so texts are
            ' compared in ascending order without case. The exception is when y's text is "Alle":
            ' then the result is 1.
            Me.Sort(New myReverserClass())

            ' These entries come after the Sort call, so they stay unsorted at the end of the
            ' list.
            Me.Add(New clsKostenArt(eKostenArt.dtHonorarauslagen, eKostenUnterart.dtsDefault, "Hs", "Honorarauslagen sonstige"))
            If bLizenzZH Then
                Me.Add(New clsKostenArt(eKostenArt.dtZeithonorar, eKostenUnterart.dtsDefault, "ZE", "Zeithonorar"))
                Dim sTextArray() As String = Nothing
                ' A read error is shown to the user, and the list still gets the built-in entries.
                Try
                    If IO.File.Exists(_FileZeitTypes) Then
                        Using sr As New IO.StreamReader(_FileZeitTypes)
                            sTextArray = Split(sr.ReadToEnd, vbCrLf)
                        End Using
                    End If
                Catch ex As Exception
                    MessageBox.Show(ex.Message, _
                                    "Fehler beim Einlesen der Kostenarten", _
                                    MessageBoxButtons.OK, _
                                    MessageBoxIcon.Error)
                End Try
                If Not sTextArray Is Nothing Then
                    ' Starts at index 5 to skip the five fixed lines that SaveAll writes first.
                    ' Lines without "=", such as the empty one after the final line break, give
                    ' one part and are skipped. For "ZB=Besprechung" the key is "ZB" and the text
                    ' is "Besprechung". Any further "=" parts are dropped.
                    For lLoop = 5 To sTextArray.Length - 1
                        Dim sItem() = Split(sTextArray(lLoop), "=")
                        If sItem.Length > 1 Then
                            ' Time fees from the file are marked unlocked. SaveAll writes them
                            ' back to the text file.
                            Me.Add(New clsKostenArt(eKostenArt.dtZeithonorar, eKostenUnterart.dtsDefault, sItem(0), sItem(1)) With {.IsLocked = False})
                        End If
                    Next
                End If
            End If
            If IO.File.Exists(_FileUserTypes) Then
                ' FileMode.Open needs the file to exist, which the Exists check above covers.
                ' Deserialize errors are swallowed, and the entries already added stay.
                Using sr As New IO.FileStream(_FileUserTypes, IO.FileMode.Open)
                    Try
                        Dim Lister As New Xml.Serialization.XmlSerializer(GetType(List(Of clsKostenArt)))
                        For Each item As clsKostenArt In CType(Lister.Deserialize(sr), List(Of clsKostenArt))
                            ' Time fees are left out here because they are loaded from the text
                            ' file.
                            If Not item.eType.Equals(eKostenArt.dtZeithonorar) Then
                                Me.Add(item)
                            End If
                        Next
                    Catch ex As Exception
                    Finally
                        sr.Close()
                    End Try
                End Using
            End If
        End Sub
        ''' <summary>
        ''' True for fee collection, travel, other fee expenses and time fees. Telephone depends on
        ''' the setting RADat(141) containing "L". Copies count only for the GNotKG A3 subtype. All
        ''' other types give False.
        ''' </summary>
        Public Shared ReadOnly Property IsCalculationType(kostentype As eKostenArt, kostensubtype As eKostenUnterart) As Boolean
            Get
                Select Case kostentype
                    Case eKostenArt.dtHebegebuehr,
                         eKostenArt.dtReise,
                         eKostenArt.dtHonorarauslagen,
                         eKostenArt.dtZeithonorar
                        Return True
                    Case eKostenArt.dtTelefon
                        Return (RAMain.RADat(141).Contains("L"))
                    Case eKostenArt.dtKopie
                        If kostensubtype = eKostenUnterart.dtsKopienGNotKG_A3 Then
                            Return True
                        Else
                            Return False
                        End If
                End Select
                Return False
            End Get
        End Property
        Default Public ReadOnly Property Item(ByVal sKey As String) As clsKostenArt
            Get
                ' Gives the first entry in list order whose key matches. When nothing matches,
                ' indexing the empty result throws.
                Return (From x As clsKostenArt In Me Where x.sKey = sKey).ToList()(0)
            End Get
        End Property
        Public Function LoadSettings() As Boolean
            Dim nItem As clsKostenArt
            Dim sFile As String = RAMain.RAAddBackSlash(RAMain.RAPlatz.sPoolPath) & "Benutzer\Kosten.ini"
            ' Comma-joined keys, as SaveSettings writes them.
            Dim sNotDel As String = RAMain.RAGetProfile("AktenAblage", "KeysNotDel", String.Empty, sFile)
            Dim bPrint As Boolean = (RAMain.RAGetProfile("AktenAblage", "Printing", "Falsch", sFile) = "Wahr")
            For Each nItem In Me
                ' A substring test on the joined text: with "PO,QA" stored, PO and QA are kept,
                ' and every other entry is marked for deletion on filing.
                nItem.bDelOnAblage = Not sNotDel.Contains(nItem.sKey)
                ' Printing needs both the deletion flag and the single stored print setting.
                nItem.bPrintOnAblage = nItem.bDelOnAblage And bPrint
            Next
            Return (True)
        End Function
        Public Function SaveSettings() As Boolean
            Dim nItem As clsKostenArt
            Dim sFile As String = RAMain.RAAddBackSlash(RAMain.RAPlatz.sPoolPath) & "Benutzer\Kosten.ini"
            Dim sNotDel As String = String.Empty
            Dim bPrint As Boolean = False

            For Each nItem In Me
                ' There is one print setting for all entries, so the value of the last entry
                ' marked for deletion wins. Keys of the other entries are joined, so PO then QA
                ' gives "PO,QA".
                If nItem.bDelOnAblage Then : bPrint = nItem.bPrintOnAblage
                Else : sNotDel &= (If(sNotDel.Length = 0, "", ",")) & nItem.sKey : End If
            Next
            RAMain.RAPutProfile("AktenAblage", "KeysNotDel", sNotDel, sFile)
            RAMain.RAPutProfile("AktenAblage", "Printing", If(bPrint, "Wahr", "Falsch"), sFile)
            Return True
        End Function
        ''' <summary>
        ''' Appends to the text file and writes only the time-fee entries. The return value counts
        ''' every entry passed in, not only those written. It is 0 when the list is Nothing or
        ''' writing fails.
        ''' </summary>
        Public Function Save(ByRef NewItems As List(Of clsKostenArt)) As Integer
            Try
                If Not NewItems Is Nothing Then
                    Using sw As New IO.StreamWriter(_FileZeitTypes, True)
                        For Each item As clsKostenArt In NewItems
                            If item.eType = eKostenArt.dtZeithonorar Then
                                sw.WriteLine(item.sKey & "=" & item.sText)
                            End If
                        Next
                    End Using
                    Return NewItems.Count
                End If
            Catch ex As Exception
                MessageBox.Show(ex.Message, _
                                "Fehler beim Speichern der Kostenarten", _
                                MessageBoxButtons.OK, _
                                MessageBoxIcon.Error)
            End Try
            Return 0
        End Function
        Public Function SaveAll(lstItems As List(Of clsKostenArt)) As Integer
            Dim iCount As Integer = 0
            Dim bNeedsXML As Boolean = False
            ' Overwrites the text file. The five fixed lines match the five lines that the
            ' constructor skips.
            Using sw As New IO.StreamWriter(_FileZeitTypes, False)
                For Each txtLine As String In New String() {"PO=Porto", "TL=Telefon", "AU=Auslagen", "SO=Sonstiges", "ZE=Zeithonorar"}
                    sw.WriteLine(txtLine)
                    iCount += 1
                Next
                For Each item As clsKostenArt In lstItems
                    Select Case item.eType
                        Case eKostenArt.dtZeithonorar
                            sw.WriteLine(item.sKey & "=" & item.sText)
                            iCount += 1
                        Case Else
                            ' Locked entries, such as the built-in ones, are not counted. The
                            ' count is 5 plus the time fees plus the other unlocked entries. For
                            ' example, 2 time fees and 1 unlocked other entry give 8.
                            If Not item.IsLocked Then
                                bNeedsXML = True
                                iCount += 1
                            End If
                    End Select
                Next
            End Using
            ' When no other entry is unlocked, the XML file is not written and keeps its earlier
            ' content.
            If bNeedsXML Then
                ' FileMode.Create replaces the file. The whole list is written, including time
                ' fees, which the constructor skips when reading.
                Dim sr As Xml.XmlWriter = New Xml.XmlTextWriter(New IO.FileStream(_FileUserTypes, IO.FileMode.Create), System.Text.Encoding.Unicode)
                Try
                    Dim Lister As New Xml.Serialization.XmlSerializer(lstItems.GetType())
                    Lister.Serialize(sr, lstItems)
                Catch ex As Exception
                Finally
                    sr.Close()
                End Try
            End If
            Return iCount
        End Function

#End Region
#Region "Hilfsklasse"
        Private Class myReverserClass
            Implements IComparer(Of clsKostenArt)

            Public Function Compare(x As clsKostenArt, y As clsKostenArt) As Integer Implements IComparer(Of clsKostenArt).Compare
                ' CaseInsensitiveComparer compares two non-string objects through IComparable, so
                ' this ends in y.CompareTo(x).
                Return New CaseInsensitiveComparer().Compare(y, x)
            End Function
        End Class
#End Region
    End Class
    ''' <summary>
    ''' A single cost type: type, subtype, short key, display text, and the filing flags.
    ''' </summary>
    <Serializable>
    Public Class clsKostenArt
        Implements IComparable
        <System.ComponentModel.Browsable(False)> Public eType As eKostenArt
        <System.ComponentModel.Browsable(False)> Public eSubType As eKostenUnterart
        Public sKey As String
        Public sText As String
        <System.ComponentModel.Browsable(False)> Public bDelOnAblage As Boolean
        <System.ComponentModel.Browsable(False)> Public bPrintOnAblage As Boolean
        ''' <summary>
        ''' Built-in entries stay locked. Time fees read from the text file are set unlocked.
        ''' Entries read from XML keep the value they were saved with.
        ''' </summary>
        <System.ComponentModel.Browsable(False)> Public IsLocked As Boolean = True
        ''' <summary>
        ''' Needed by XmlSerializer when reading the user file.
        ''' </summary>
        Public Sub New()
        End Sub
        Public Sub New(ByVal Type As eKostenArt, _
                       ByVal SubType As eKostenUnterart, _
                       ByVal Key As String, _
                       ByVal Text As String)
            eType = Type
            eSubType = SubType
            sKey = Key
            sText = Text
        End Sub
        Public Function CompareTo(obj As Object) As Integer _
                    Implements IComparable.CompareTo
            ' An entry whose text is "Alle" always reports itself as greater.
            If sText = "Alle" Then
                Return 1
            Else
                ' Compares the other entry's text with this one's, so the order is reversed
                ' compared with the usual CompareTo direction.
                Return New CaseInsensitiveComparer().Compare(CType(obj, clsKostenArt).sText, sText)
            End If
        End Function
        Public Overrides Function ToString() As String
            ' For example "PO    Postauslagen": the key, four spaces, then the text.
            Return sKey & New String(" "c, 4) & sText
        End Function
    End Class
End Namespace
