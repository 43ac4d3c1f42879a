' Holds an account model for lists and XML, helpers that read and write numbers in a byte layout
' with a sign flag in the top byte, a reader and writer for the faerw slot file, and
' KontenDatenSQL, which loads and saves one booking year's accounts in SQL tables.
' KontenFunktionsGruppe keeps Konto entries sorted by number. The faerw class reads its file once
' in its constructor, and ZuordnenAuslagenFremdgeldKonten searches only that snapshot. kontenSave
' first calls kontenFillBinary to get the stored accounts of the year. It then deletes, updates
' and inserts inside one transaction so the tables follow the dataset passed in.
Option Explicit On 

Imports talrevik.business.stammdaten
Imports talrevik.business.windowsdatamanager
Imports galvolin.routines
Imports galvolin.common
Imports galvolin.common.ramain
Imports System.ComponentModel
Imports System.Data.Common
Imports System.IO
Imports System.Text
Imports System.IO.File
Imports System.Windows.Forms


''' <summary>
''' Serializable group of Konto entries with bounds MinKonto and MaxKonto (1 to 9999 by default).
''' Typ, SubTyp, Name and both bounds become XML attributes and Tag is left out of XML. All of these
''' except Name are hidden from property grids.
''' </summary>
<Serializable()> _
Public Class KontenFunktionsGruppe

    <Browsable(False)> _
    <System.Xml.Serialization.XmlAttribute()> _
    Public Property Typ() As KontenFunktionsTyp = KontenFunktionsTyp.Standard

    <Browsable(False)> _
    <System.Xml.Serialization.XmlAttribute()> _
    Public Property SubTyp() As KontenFunktionsSubTyp = KontenFunktionsSubTyp.None

    <System.Xml.Serialization.XmlAttribute()> _
    Public Property Name() As String = String.Empty

    <Browsable(False)> _
    <System.Xml.Serialization.XmlAttribute()> _
    Public Property MinKonto() As Integer = 1

    <Browsable(False)> _
    <System.Xml.Serialization.XmlAttribute()> _
    Public Property MaxKonto() As Integer = 9999

    <Browsable(False)> _
    <Xml.Serialization.XmlIgnore()> _
    Public Property Tag() As Object = Nothing

    Private _Konten As New List(Of Konto)
    ''' <summary>
    ''' Each read sorts the backing list by iNummer, stores that new list and returns it. A list
    ''' fetched earlier is therefore a different object after any later read, and items added to the
    ''' old reference are not in the group.
    ''' </summary>
    Public Property Konten() As List(Of Konto)
        Get
            Me._Konten = (From x In Me._Konten Order By x.iNummer).ToList
            Return Me._Konten
        End Get
        Set(ByVal value As List(Of Konto))
            Me._Konten = value
        End Set
    End Property

    ''' <summary>
    ''' Display text: a group named Bank with three entries shows "Bank (3 Konten)". Reading Konten
    ''' here also re-sorts the list.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Me.Name & " (" & Me.Konten.Count.ToString & " Konten)"
    End Function

End Class

''' <summary>
''' One account. iNummer is the only member written as an XML attribute, while sName, Tag and
''' Checked are excluded from XML. The parameterless constructor is what the XML serializer uses.
''' </summary>
<Serializable()> _
Public Class Konto

    'Neu ab Juli 2011: 
    Public Sub New()

    End Sub
    Public Sub New(ByVal iNummer As Integer, ByVal sName As String)
        Me.iNummer = iNummer
        Me.sName = sName
    End Sub

    'Neu ab Juli 2011:
    <Xml.Serialization.XmlIgnore()> _
    Public ReadOnly Property sNummerUndName() As String
        Get
            Return Me.ToString
        End Get
    End Property

    <Browsable(False)> _
    <System.Xml.Serialization.XmlAttribute()> _
    Public Property iNummer() As Integer

    ''' <summary>
    ''' Zero-pads to four digits, so 42 gives "0042", while numbers above 9999 keep all their
    ''' digits.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()> _
    Public ReadOnly Property sNummer() As String
        Get
            Return Me.iNummer.ToString("0000")
        End Get
    End Property

    <Xml.Serialization.XmlIgnore()> _
    Public Property sName() As String = "<unbekannt>"

    <Browsable(False)> _
    <Xml.Serialization.XmlIgnore()> _
    Public Property Tag() As Object = Nothing

    <Browsable(False)> _
    <Xml.Serialization.XmlIgnore()> _
    Public Property Checked() As CheckState = CheckState.Unchecked

    ''' <summary>
    ''' Number and name separated by a tab; sNummerUndName returns this same text.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Me.sNummer & vbTab & Me.sName
    End Function

End Class

''' <summary>
''' Reads the integer layout that BinaryWriterVB6 produces and keeps its own count of consumed bytes
''' for EOF. Only BinReadInts, BinReadString and ReadChar advance that count, so bytes read through
''' other base-class methods are not seen by EOF.
''' </summary>
Public Class BinaryReaderVB6
    Inherits BinaryReader

    Private m_strStream As System.IO.FileStream
    ''' <summary>
    ''' Lookup pair for BinReadString: a byte found at index j of CONVERT_CHAR_FROM is replaced by
    ''' the byte at index j of CONVERT_CHAR_TO. Both arrays must keep the same length and matching
    ''' order.
    ''' </summary>
    Private CONVERT_CHAR_FROM() As Byte = {&H94, &H81, &H84, &HE1}
    Private CONVERT_CHAR_TO() As Byte = {&HF6, &HFC, &HE4, &HDF}
    ''' <summary>
    ''' fileLengthRead is the running number of bytes requested through this class; fileLengthTotal
    ''' is the stream length taken in the constructor.
    ''' </summary>
    Private fileLengthRead As Long = 0
    Private fileLengthTotal As Long = 0

    Public Sub New(ByVal myStream As System.IO.FileStream)
        MyBase.New(myStream)
        fileLengthTotal = myStream.Length
    End Sub

    Public Function BinReadInt64() As Long 'ReadInts(1000000000000000) Int18
        Return BinReadInts(8, True)
    End Function

    ''' <summary>
    ''' Two signed bytes span -32768 to 32767, so narrowing the Long result to Integer always fits.
    ''' </summary>
    Public Function BinReadInteger() As Integer 'ReadInts(10000) Int4
        Return BinReadInts(2, True)
    End Function

    ''' <summary>
    ''' Little-endian, so byte 0 is least significant. Without bMitVorzeichen every byte is
    ''' unsigned; with it, bit 0x80 of the last byte is a sign flag. Requests above 8 bytes are
    ''' capped at 8.
    ''' </summary>
    Public Function BinReadInts(ByVal iAnzahl As Integer, Optional ByVal bMitVorzeichen As Boolean = False) As Long
        Dim bReadC(8) As Byte
        Dim i As Integer
        Dim iZahl As Long
        Dim bZahlNegativ As Boolean

        If iAnzahl > 8 Then
            iAnzahl = 8
        End If
        ' From here on, iAnzahl is the index of the last (most significant) byte, not the count.
        iAnzahl = iAnzahl - 1


        bZahlNegativ = False
        bReadC = MyBase.ReadBytes(iAnzahl + 1)
        fileLengthRead += iAnzahl + 1
        iZahl = 0

        ' The sign flag is cleared before assembly, so the loop below builds only the lower 8n-1
        ' bits.
        If ((bReadC(iAnzahl) >= &H80) And bMitVorzeichen) Then
            bZahlNegativ = True
            bReadC(iAnzahl) -= &H80
        End If
        ' Walks from the last byte down to the first, shifting one byte per step; bytes 34 12 give
        ' 0x1234 = 4660.
        For i = 0 To iAnzahl
            iZahl = 256 * iZahl
            iZahl += bReadC(iAnzahl - i)
        Next i

        ' Subtracting 2^(8n-2) twice equals subtracting 2^(8n-1), and splitting it keeps each
        ' constant inside Long when n is 8. Example with bytes FE FF: the top byte becomes 7F,
        ' giving 0x7FFE = 32766, and subtracting 16384 twice gives -2.
        If (bZahlNegativ) Then
            iZahl -= CLng(Math.Pow(2, (iAnzahl * 8) + 6))
            iZahl -= CLng(Math.Pow(2, (iAnzahl * 8) + 6))
        End If

        BinReadInts = iZahl
    End Function

    Public Function BinReadDecimal() As Decimal
        ' A raw value of 123450 returns 12.345.
        BinReadDecimal = BinReadInts(8, True) / 10000 ' Cur als 4 Nachkommastellen interpretieren
    End Function

    ''' <summary>
    ''' Returns a string of exactly iLength characters; if the stream ends early, the remaining
    ''' characters stay Char 0. Bytes up to 127 map directly. Higher bytes pass through the lookup
    ''' pair and then Chr, which uses the current ANSI code page.
    ''' </summary>
    Public Function BinReadString(ByVal iLength As Integer) As String
        Dim bRead(iLength - 1) As Byte
        Dim i, j As Integer
        Dim bChar As Byte
        Dim result(iLength - 1) As Char

        fileLengthRead += iLength
        bRead = MyBase.ReadBytes(iLength)

        For i = 0 To iLength - 1
            If i >= bRead.Length Then
                Exit For
            End If
            bChar = bRead(i)
            If bChar > 127 Then 'Spezielle Umlaute (Achtung: Eigene Tabelle!)
                ' A byte above 127 with no match in CONVERT_CHAR_FROM reaches Chr unchanged.
                For j = LBound(CONVERT_CHAR_TO) To UBound(CONVERT_CHAR_TO)
                    If (bChar = CONVERT_CHAR_FROM(j)) Then
                        bChar = CONVERT_CHAR_TO(j)
                    End If
                Next
                bRead(i) = bChar
            End If

            result(i) = Chr(bRead(i))
        Next i

        Return New String(result)
    End Function

    ''' <summary>
    ''' Counts two bytes per character for EOF, whatever the base reader actually consumed.
    ''' </summary>
    Public Overrides Function ReadChar() As Char
        fileLengthRead += 2
        Return MyBase.ReadChar
    End Function

    ''' <summary>
    ''' True once the counted bytes reach the length taken in the constructor; the stream position
    ''' is not consulted.
    ''' </summary>
    Public ReadOnly Property EOF() As Boolean
        Get
            If fileLengthRead >= fileLengthTotal Then Return True
            Return False
        End Get
    End Property

End Class 'BinaryReaderVB6

''' <summary>
''' Produces the layout BinaryReaderVB6 reads, returned as a String built with Chr, one character
''' per byte.
''' </summary>
Public Class BinaryWriterVB6

    ' Negative Zahlen als dezimal-Komplemts darstellen
    Public Function BinWriteInts(ByVal theInteger As Long, ByVal numberOfBytes As Integer) As String
        Dim bWrite(7) As Byte
        Dim i As Integer
        Dim sWrite As String = String.Empty

        ' lZwo(n) is 2^(8n-2) for n from 1 to 8. Adding it twice gives the 2^(8n-1) offset that,
        ' together with the preset sign bit, yields the n-byte two's complement.
        Dim lZwo() As Long = {0, 64, 16384L, 4194304L, 1073741824L, 274877906944L, 70368744177664L, _
                              18014398509481984L, 4611686018427387904L}

        ' Worked case for -2 in two bytes: -2 + 16384 + 16384 = 32766 (0x7FFE) and the top byte is
        ' preset to 0x80. The loop then adds FE and 7F to give FE FF, which BinReadInts turns back
        ' into -2.
        If theInteger < 0 Then
            theInteger += lZwo(numberOfBytes) + lZwo(numberOfBytes)
            bWrite(numberOfBytes - 1) += &H80
        End If
        If numberOfBytes > 8 Then
            numberOfBytes = 8
        End If
        For i = 0 To numberOfBytes - 1
            bWrite(i) += CByte(theInteger Mod 256)
            theInteger \= 256  'mpEditor-DimReplace
            sWrite &= CStr(Chr(bWrite(i)))
        Next i

        ' A remainder after the last byte means the value did not fit; 70000 in two bytes leaves
        ' 1. The user is told, and eight Chr(0) characters are returned whatever numberOfBytes
        ' was.
        If theInteger > 0 Then
            MsgBox("Zahl " & theInteger.ToString & " konnte nicht in " & numberOfBytes.ToString & " konvertiert werden. ")
            BinWriteInts = New String(Chr(0), 8)
        Else
            BinWriteInts = sWrite
        End If
    End Function


    ''' <summary>
    ''' Scales to four decimals and writes eight bytes, so 12.345 becomes 123450. CLng rounds any
    ''' finer part to the nearest unit, with halves going to even.
    ''' </summary>
    Public Function BinWriteDecimal(ByVal theDecimal As Decimal) As String
        Dim theLong As Long
        theLong = CLng(theDecimal * 10000)
        BinWriteDecimal = BinWriteInts(theLong, 8)
    End Function

End Class 'BinaryWriterVB6

''' <summary>
''' One faerw slot as the reader builds it: both account numbers as text, with at most one of
''' Sachbearbeiter or sReferat filled.
''' </summary>
Public Class AuslagenFremdgeldZuordnung

    Private m_sKontoAuslagen As String
    Private m_sKontoFremdgeld As String
    Private m_sSachbearbeiter As String
    Private m_sReferat As String

    ''' <summary>
    ''' Display text such as "1601/1701".
    ''' </summary>
    Public ReadOnly Property sKontoAnzeige() As String
        Get
            Return m_sKontoAuslagen & "/" & m_sKontoFremdgeld
        End Get
    End Property

    Public Property sKontoAuslagen() As String
        Get
            Return m_sKontoAuslagen
        End Get
        Set(ByVal value As String)
            m_sKontoAuslagen = value
        End Set
    End Property

    Public Property sKontoFremdgeld() As String
        Get
            Return m_sKontoFremdgeld
        End Get
        Set(ByVal value As String)
            m_sKontoFremdgeld = value
        End Set
    End Property

    Public Property Sachbearbeiter() As String
        Get
            Return m_sSachbearbeiter
        End Get
        Set(ByVal value As String)
            m_sSachbearbeiter = value
        End Set
    End Property

    Public Property sReferat() As String
        Get
            Return m_sReferat
        End Get
        Set(ByVal value As String)
            m_sReferat = value
        End Set
    End Property

End Class

''' <summary>
''' Builds its list once in the constructor and resolves account pairs from that snapshot.
''' SchreibeAuslagenFremdgeldZuordnung writes a list in the same layout but does not refresh the
''' loaded one.
''' </summary>
Public Class clsLeseAuslagenFremdgeldZuordnung

    Dim listAusFremdZuordnung As List(Of AuslagenFremdgeldZuordnung)

    Public Sub New()

        Dim sFile = RARuntime.Instance.RAPlatz.sPoolPath & "\steuer\faerw"
        Try

            ' The list is created before the file is read, so a missing or failing file leaves an
            ' empty or partly filled list rather than Nothing.
            listAusFremdZuordnung = New List(Of AuslagenFremdgeldZuordnung)

            If RARuntime.Instance.RAFileExist(sFile) Then

                Dim sFileCont As String

                ' Encoding.Default is the system ANSI code page, the same encoding the writer
                ' uses.
                sFileCont = FileIO.FileSystem.ReadAllText(sFile, Encoding.Default)

                '196 Felder a 2 Zeichen, insgesamt also 392 Zeichen oder
                '196 Felder a 2 Zeichen + 2 Zeilenfortschaltungen = 198 Felder a 2 Zeichen, insgesamt also 396 Zeichen
                If sFileCont.Length >= 198 Then

                    ' 99 two-character slots. Slot i stands for the accounts 1601+i and 1701+i, so
                    ' slot 4 is 1605/1705. Blank slots produce no entry.
                    For i = 0 To 98
                        Dim sFeld As String
                        sFeld = sFileCont.Substring(i * 2, 2).Trim
                        If sFeld.Length > 0 Then
                            Dim NewAusFremdgeldZuordnung As New AuslagenFremdgeldZuordnung
                            With NewAusFremdgeldZuordnung
                                .sKontoAuslagen = (i + 1601).ToString
                                .sKontoFremdgeld = (i + 1701).ToString
                                .Sachbearbeiter = String.Empty
                                .sReferat = String.Empty
                                ' 398 characters is exactly the writer's layout (198 code
                                ' characters, CRLF, 198 marker characters). The marker for slot i
                                ' therefore starts 200 characters after its code.
                                If sFileCont.Length = 398 Then
                                    Dim sFeldHinweis As String
                                    sFeldHinweis = sFileCont.Substring((i * 2) + 200, 2).Trim
                                    If sFeldHinweis.Length > 0 Then
                                        ' Any other non-blank marker leaves both Sachbearbeiter
                                        ' and sReferat empty, yet the entry is still added.
                                        Select Case sFeldHinweis
                                            Case "SB" : .Sachbearbeiter = sFeld
                                            Case "RF" : .sReferat = sFeld
                                        End Select
                                    Else
                                        ' Without a marker the value decides: text Val reads as
                                        ' above zero, such as "05", is a Referat; anything else,
                                        ' such as "AB" or "00", is a Sachbearbeiter.
                                        If Val(sFeld) > 0 Then
                                            .sReferat = sFeld
                                        Else
                                            .Sachbearbeiter = sFeld
                                        End If
                                    End If
                                Else
                                    If Val(sFeld) > 0 Then
                                        .sReferat = sFeld
                                    Else
                                        .Sachbearbeiter = sFeld
                                    End If
                                End If
                                listAusFremdZuordnung.Add(NewAusFremdgeldZuordnung)
                            End With 'NewAusFremgeldZuordnung
                        End If
                    Next

                End If

            End If

        Catch ex As Exception
            ' Every failure, including a malformed file, ends here; the list keeps the entries
            ' added so far.
            MsgBox(ex.Message, MsgBoxStyle.Information, "Fehler beim Lesen der Datei: " & sFile)
        End Try

    End Sub

    Public Function holeAuslagenFremdgeldZuordnung() As List(Of AuslagenFremdgeldZuordnung)
        Return listAusFremdZuordnung
    End Function

    ''' <summary>
    ''' A Sachbearbeiter match wins over a Referat match, and a Referat match is used only when no
    ''' entry carries sSB. With neither, 1600/1700 is returned. Entries sit in slot order, so the
    ''' first match is the lowest account. The result is always True.
    ''' </summary>
    Public Function ZuordnenAuslagenFremdgeldKonten(ByVal ireferat As Integer, ByVal sSB As String, _
                                                    ByRef sAuslagenkonto As String, ByRef sFremdgeldkonto As String) As Boolean

        Dim listSBfind As New List(Of AuslagenFremdgeldZuordnung)
        Dim listReffind As New List(Of AuslagenFremdgeldZuordnung)
        ' The Referat is compared as two digits, so 5 looks for "05"; a value of zero or less
        ' skips the Referat search.
        If ireferat > 0 Then
            'Referat vorhanden, also versuchen, nach Referat zuzuordnen, auch wenn nach SB sortiert ist
            listReffind = listAusFremdZuordnung.FindAll(Function(c) c.sReferat = ireferat.ToString.PadLeft(2, "0"))
        End If
        listSBfind = listAusFremdZuordnung.FindAll(Function(c) c.Sachbearbeiter = sSB)
        If listReffind.Count > 0 And listSBfind.Count = 0 Then
            sAuslagenkonto = listReffind(0).sKontoAuslagen
            sFremdgeldkonto = listReffind(0).sKontoFremdgeld
        ElseIf listSBfind.Count > 0 Then
            sAuslagenkonto = listSBfind(0).sKontoAuslagen
            sFremdgeldkonto = listSBfind(0).sKontoFremdgeld
        Else
            'keine Zuordnung gefunden:
            sAuslagenkonto = "1600"
            sFremdgeldkonto = "1700"
        End If

        Return True

    End Function

    ''' <summary>
    ''' Rebuilds the whole file from the given list. Two blocks of 198 spaces are joined by CRLF.
    ''' Each entry writes its code into its slot of the first block and RF or SB at the same place
    ''' in the second; slots without an entry stay blank.
    ''' </summary>
    Public Function SchreibeAuslagenFremdgeldZuordnung(ByVal ListAusFremdZuordnung As List(Of AuslagenFremdgeldZuordnung)) As Boolean

        Dim sFile = RARuntime.Instance.RAPlatz.sPoolPath & "\steuer\faerw"
        Try

            Dim sWrite = Space(198) & vbCrLf & Space(198)

            For i = 0 To ListAusFremdZuordnung.Count - 1
                With ListAusFremdZuordnung(i)
                    Dim iKonto As Integer
                    ' The slot comes from the Auslagen account, so "1605" gives slot 4 and
                    ' character positions 9 and 10. An account below 1601 puts the start before
                    ' the string, and the Mid statement then raises into the message box.
                    iKonto = Val(.sKontoAuslagen) - 1601
                    If Val(.sReferat) > 0 Then
                        ' The Mid statement never changes the string length: a longer value is cut
                        ' to two characters, and a shorter one overwrites only its own characters.
                        Mid(sWrite, (iKonto * 2) + 1, 2) = .sReferat
                        ' Position 201 + 2·slot skips the 198 characters and the CRLF of the first
                        ' block, matching the reader's zero-based offset of 200.
                        Mid(sWrite, (iKonto * 2) + 201) = "RF"
                    Else
                        If .Sachbearbeiter.Length > 0 Then
                            Mid(sWrite, (iKonto * 2) + 1, 2) = .Sachbearbeiter
                            Mid(sWrite, (iKonto * 2) + 201) = "SB"
                        End If
                    End If
                End With
            Next

            ' Replaces the file (append is False) in the ANSI code page the constructor reads
            ' with.
            FileIO.FileSystem.WriteAllText(sFile, sWrite, False, Encoding.Default)


        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information, "Fehler beim Schreiben der Datei: " & sFile)
        End Try

    End Function

End Class


''' <summary>
''' Diese Klasse verarbeitet Zugriffe auf Set-Dateien
''' </summary>
''' <remarks></remarks>
Friend Class KontenDatenSQL
    Implements iKontenDaten

    Private Const FILE_NAME = "sach????.*"
    Private Const SUB_PATH = "\steuer"

    Private filePath As String
    ''' <summary>
    ''' When True, kontenSave does not load the stored accounts, so every row is inserted and
    ''' nothing is deleted or updated.
    ''' </summary>
    Private m_Konvertierung As Boolean

    Dim clsKontendaten As iKontenDaten
    Private clsSql As clsFunktionenAccess_SQL

    ''' <summary>
    ''' Points the SQL helper at aFilePath and runs its structure check on every construction.
    ''' </summary>
    Public Sub New(ByVal aFilePath As String)
        Me.filePath = aFilePath
        clsSql = New clsFunktionenAccess_SQL
        clsSql.ChangeConnection = aFilePath
        clsSql.PruefeErweitereDatenbankstruktur()
    End Sub

    'Konvertierungssicheres New()
    Public Sub New(ByVal aFilePath As String, ByVal bKonvertierung As Boolean)
        ' The structure check runs only when bKonvertierung is True, and the same flag later makes
        ' kontenSave treat the tables as empty.
        Me.filePath = aFilePath
        clsSql = New clsFunktionenAccess_SQL
        clsSql.ChangeConnection = aFilePath
        If bKonvertierung = True Then
            clsSql.PruefeErweitereDatenbankstruktur()
        End If
        m_Konvertierung = bKonvertierung
    End Sub

    'Online-Version Konstruktor ohne Parameter
    Public Sub New()
        ' Takes the pool path, but neither changes the helper's connection nor runs the structure
        ' check.
        Me.filePath = RARuntime.Instance.RAPlatz.sPoolPath
        'Db-Strukturänderung nicht prüfen
        clsSql = New clsFunktionenAccess_SQL
    End Sub

    'Zahlenwerte nur als Zahl in SQL-Befehle übernehmen
    Private Function SqlZahl(ByVal sWert As String) As String
        ' Val takes the leading number and ignores the rest, so "0042" gives "42", "12ab" gives
        ' "12" and text without digits gives "0". The invariant culture keeps a dot as the decimal
        ' separator.
        Return Val(sWert).ToString(Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Outside conversion mode, a year for which kontenFillBinary finds no accounts returns False
    ''' before any change. Otherwise stored rows missing from myFibuDS are deleted, changed ones are
    ''' updated and new ones are inserted, all between BeginTransaktion and CommitTransaktion.
    ''' </summary>
    Public Function kontenSave(ByVal myFibuDS As FibuDataset, ByVal sjahrgang As String) As Boolean Implements iKontenDaten.kontenSave
        'Vorhandene Daten einlesen:
        Dim oldFibuDS As FibuDataset
        oldFibuDS = New FibuDataset
        If Me.m_Konvertierung = False Then
            If Me.kontenFillBinary(oldFibuDS, sjahrgang) = 0 Then
                Return False
            End If
        End If
        clsSql.BeginTransaktion()
        'Hier werden alle vorhandenen Konten durchlaufen, geänderte bzw. zu löschende Konten "ausgesiebt":
        For i = 0 To oldFibuDS.KontoTab.Rows.Count - 1
            'vorhandene Daten vergleichen:
            Dim dv As DataView = myFibuDS.KontoTab.DefaultView
            ' The filter is set on the dataset's shared DefaultView and is still in place after
            ' the method.
            dv.RowFilter = "sSachkonto=" & _
                            "'" & oldFibuDS.KontoTab(i).sSachkonto & "'"
            ' Rows are matched on the four-digit sSachkonto text, but the delete uses its numeric
            ' value, so "0042" removes iKonto 42.
            If dv.Count = 0 Then
                'Datensatz löschen:
                clsSql.Delete_Data("Delete from tblfibukonto where ikonto=" & _
                                   SqlZahl(oldFibuDS.KontoTab(i).sSachkonto) & _
                                   " and iBuchjahr=" & SqlZahl(sjahrgang))
            Else
                'Konto ist noch vorhanden, vergleichen, ob geändert

                With CType(dv(0).Row, FibuDataset.KontoTabRow)
                    'MwSt-Betrag:
                    Dim sMwSt As String
                    sMwSt = .sMwSt.Trim()
                    ' The new rate goes through modFunktionen.toStringN2 before the comparison
                    ' below.
                    If sMwSt.Length > 0 Then sMwSt = modFunktionen.toStringN2(CDbl(sMwSt))
                    ' Only rate, name and opening balance are compared; no other column of a kept
                    ' row is updated here.
                    If oldFibuDS.KontoTab(i).sMwSt <> sMwSt Or _
                       oldFibuDS.KontoTab(i).sBezeichnung <> .sBezeichnung Or _
                       oldFibuDS.KontoTab(i).dAnfang <> .dAnfang Then

                        'Update Konto:
                        Dim myStr As String
                        myStr = "update tblFibuKonto set "
                        ' Apostrophes are removed rather than escaped, so a name containing one is
                        ' stored without it.
                        myStr &= "sBezeichnung='" & .sBezeichnung.Replace("'", "") & "',"
                        If sMwSt.Length > 0 Then
                            myStr &= "cmwst=" & sMwSt.Replace(",", ".") & ","
                        Else
                            myStr &= "cmwst=Null,"
                        End If
                        ' Dots are removed first and commas then become dots, so "1.234,50"
                        ' becomes "1234.50".
                        myStr &= "cAnfangsbestand=" & modFunktionen.toStringN2(.dAnfang).Replace(".", "").Replace(",", ".") & _
                        " where ikonto=" & SqlZahl(oldFibuDS.KontoTab(i).sSachkonto) & " and iBuchjahr=" & SqlZahl(sjahrgang)
                        clsSql.Update_Data(myStr)

                    End If
                End With 'dv(0).Row to FibuDataset.KontoTabRow
            End If
        Next

        'Jetzt neue Datensätze hinzufügen:
        Dim strBuchungen As String
        For i = 0 To myFibuDS.KontoTab.Rows.Count - 1
            Dim dv As DataView = oldFibuDS.KontoTab.DefaultView
            With CType(myFibuDS.KontoTab(i), FibuDataset.KontoTabRow) 'db4o
                dv.RowFilter = "sSachkonto=" & .sSachkonto

                ' Only dataset rows with no stored counterpart are inserted; existing ones were
                ' handled by the first loop.
                If dv.Count = 0 Then
                    'Datensatz einfügen:
                    strBuchungen = "insert into tblFibuKonto "
                    strBuchungen &= "(iKonto,iBuchjahr,sBezeichnung,cMwSt,sMwStKzn,cAnfangsbestand,iArt,iKontofunktion)"
                    strBuchungen &= " values(" & SqlZahl(.sSachkonto)
                    strBuchungen &= "," & SqlZahl(sjahrgang) 'Jahr
                    strBuchungen &= ",'" & _
                                    .sBezeichnung.Replace("'", "") & "'" 'Name

                    'Satz mit GUI-Feld von der alten Db4o-Strukter weg!
                    Dim sMwSt As String = .sMwSt.Trim
                    Dim sMwStKzn As String = String.Empty
                    ' An H anywhere in the text, as in "19H", moves to sMwStKzn, leaving "19" as
                    ' the rate.
                    If sMwSt.Contains("H") Then
                        sMwStKzn = "H"
                        sMwSt = sMwSt.Replace("H", "")
                    End If
                    'MwSt-Satz kann auch leer sein!!
                    'Hier wurden Konten mit Leerstring (nicht Null) bzw. 0,- zurück erkannt

                    If sMwSt.Length > 0 Then
                        sMwSt = modFunktionen.toStringN2(CDbl(sMwSt))
                    End If
                    ' An empty rate is stored as Null, not 0.
                    If sMwSt.Length > 0 Then
                        strBuchungen += "," & sMwSt.Replace(",", ".")
                    Else
                        strBuchungen &= ",Null"
                    End If

                    If sMwStKzn.Length > 0 Then
                        strBuchungen &= ",'H'"
                    Else
                        strBuchungen &= ",Null"
                    End If

                    strBuchungen &= "," & modFunktionen.toStringN2(.dAnfang).Replace(".", "").Replace(",", ".")

                    'KontenFunktion

                    Select Case CInt(.sSachkonto)
                        ' Code by account range: 8050 gives 1, 1050 gives 3 and 1200 gives 0.
                        Case 8000 To 8999 'GuV-Konten
                            strBuchungen &= ",1"
                        Case 4000 To 4999 'Sonstige Konten
                            strBuchungen &= ",2"
                        Case 1000 To 1099 'Bilanz-Konten
                            strBuchungen &= ",3"
                        Case Else
                            strBuchungen &= ",0"
                    End Select

                    'Tag
                    strBuchungen &= ",Null)"
                    ' By position in the column list, the range code fills iArt and the closing
                    ' Null fills iKontofunktion.
                    clsSql.Insert_Data(strBuchungen, True)
                End If 'dv.Count = 0
            End With 'myfibuds.Tables(0).Rows(i)
        Next

        clsSql.CommitTransaktion()
        Return True
    End Function

    ''' <summary>
    ''' Every booking year in tblFibuKonto, ascending, as text.
    ''' </summary>
    Public Function listBuchungsjahre(ByVal theFilePath As String, Optional ByVal iStartjahr As Integer = 0) As String() Implements iKontenDaten.listBuchungsjahre
        Dim list As New List(Of String)
        Dim sSelect = "SELECT DISTINCT iBuchjahr FROM tblFibuKonto ORDER BY iBuchjahr"
        Dim dbReader As DbDataReader = clsSql.Fill_Data(sSelect)
        If dbReader.HasRows Then
            Do While dbReader.Read
                list.Add(dbReader("iBuchjahr").ToString)
            Loop
        End If
        dbReader.Close()
        Return list.ToArray

    End Function

    ''' <summary>
    ''' Replaces the content of theDS.KontoTab with the accounts 1 to 9999 of one booking year (the
    ''' current year when none is given). It returns the row count, and kontenSave reads 0 as
    ''' nothing stored.
    ''' </summary>
    Public Function kontenFillBinary(ByRef theDS As FibuDataset, Optional ByVal sBuchungsJahr As String = "") As Integer Implements iKontenDaten.kontenFillBinary

        If sBuchungsJahr.Length = 0 Then sBuchungsJahr = Now.Year.ToString

        theDS.KontoTab.Clear()

        ' sSachkonto is zero-padded, so 7 gives "0007". sMwSt is the rate with a comma as decimal
        ' separator plus the marker, and is empty when both are Null. A sums the lines of bookings
        ' whose Finanzkonto is the account; B sums the lines whose iSachkonto is the account. Both
        ' count only bookings dated in that year, and dSaldo is opening balance plus receipts
        ' minus expenses, e.g. 100 + 50 - 30 = 120.
        Dim mySelect As String = _
            "SELECT RIGHT('0000' + RTRIM(A.iKonto), 4) AS sSachkonto, " & _
            "RTRIM(A.sBezeichnung) AS sBezeichnung, " & _
            "ISNULL(REPLACE(CONVERT(varchar(10),cMwSt),'.',','),'') + ISNULL(sMwStKzn,'') AS sMwSt, " & _
            "A.iArt, " & _
            "A.cAnfangsbestand as dAnfang, " & _
            "ISNULL(A.FikoEinnahme, 0) + ISNULL(B.SachkoEinnahme, 0) as dZugang, " & _
            "ISNULL(A.FikoAusgabe,0) + ISNULL(B.SachkoAusgabe,0) as dAbgang, " & _
            "A.cAnfangsbestand + (ISNULL(A.FikoEinnahme, 0) + ISNULL(B.SachkoEinnahme, 0)) - " & _
                     "(ISNULL(A.FikoAusgabe,0) + ISNULL(B.SachkoAusgabe,0)) as dSaldo, " & _
            "0 as iAddisonkonto " & _
            "FROM (SELECT tblFibuKonto.iKonto, tblFibuKonto.sBezeichnung, tblFibuKonto.iBuchjahr, " & _
                 "tblFibuKonto.cMwSt, tblFibuKonto.sMwStKzn, tblFibuKonto.iArt, tblFibuKonto.cAnfangsbestand, " & _
                 "SUM(tblFiBuTeil.cEinnahmen) as FikoEinnahme, " & _
                 "SUM(tblFiBuTeil.cAusgaben) as FikoAusgabe " & _
                 "FROM tblFibuKonto " & _
                 "LEFT OUTER JOIN tblFiBuHaupt ON tblFibuKonto.iKonto = tblFiBuHaupt.iFinanzkonto " & _
                                               "AND tblFibuKonto.iBuchjahr = YEAR(tblFiBuHaupt.dtBuchungsdatum) " & _
                 "LEFT OUTER JOIN dbo.tblFiBuTeil on tblFiBuHaupt.ID = tblFiBuTeil.tblFiBuHaupt_ID " & _
                 "GROUP BY tblFibuKonto.iKonto, tblFibuKonto.sBezeichnung, " & _
                          "tblFibuKonto.iBuchjahr, tblFibuKonto.cMwSt, " & _
                          "tblFibuKonto.sMwStKzn, tblFibuKonto.iArt, tblFibuKonto.cAnfangsbestand " & _
                 "HAVING tblFibuKonto.iBuchjahr = " & SqlZahl(sBuchungsJahr) & _
                        " AND (tblFibuKonto.iKonto BETWEEN 1 AND 9999)) A " & _
            "LEFT OUTER JOIN (SELECT iSachkonto, " & _
                                   "SUM(tblFiBuTeil.cEinnahmen) as SachkoEinnahme, " & _
                                   "SUM(tblFiBuTeil.cAusgaben) as SachkoAusgabe " & _
                              "FROM tblFibuKonto " & _
                              "LEFT OUTER JOIN tblFiBuHaupt ON tblFibuKonto.iKonto = tblFiBuHaupt.iFinanzkonto " & _
                                                            "AND tblFibuKonto.iBuchjahr = YEAR(tblFiBuHaupt.dtBuchungsdatum) " & _
                              "LEFT OUTER JOIN dbo.tblFiBuTeil on tblFiBuHaupt.ID = tblFiBuTeil.tblFiBuHaupt_ID " & _
                              "GROUP BY tblFibuKonto.iBuchjahr, iSachkonto " & _
                              "HAVING tblFibuKonto.iBuchjahr = " & SqlZahl(sBuchungsJahr) & " And iSachkonto Is Not Null) B " & _
            "ON A.iKonto = B.iSachkonto"

        mySelect += " ORDER BY iKonto"

        Dim dbReader As DbDataReader
        ' If no reader comes back, the table stays empty and 0 is returned.
        dbReader = clsSql.Fill_Data(mySelect)
        If dbReader IsNot Nothing Then
            ' DataTable.Load adds the rows to the cleared table, mapping result columns to table
            ' columns by name.
            theDS.KontoTab.Load(dbReader)
            dbReader.Close()
        End If


        Return theDS.KontoTab.Rows.Count
    End Function

End Class 'KontenDatenSQL
