Imports System.Text
Imports selvolio.zv.Akten

Namespace Foko.IO.File

Friend Module RecordConverterCore

    Public Const MasterdataLength As Int32 = 11
    Public Const ZusatzbezeichungTrennerKennung As Char = "ÿ"c
    Public Const EuroKennung As Char = "î"c
    Public Const RaGebührRvgKennung As Char = "ð"c
    Public Const Verzinsungskennung As Char = "Ê"c
    Public Const ZinsänderungKennung As Char = "þ"c
    Public Const ZinsänderungKostenKennung As Char = "ý"c
    Public Const ReduzierungKennung As Char = "È"c
    Public Const MahngebührRvgKennung As Char = "ó"c
    Public Const MbGebührRvgKennung As Char = "ô"c
    Public Const VbGebührRvgKennung As Char = "õ"c
    Public Const RaGebührRvg2013Kennung As Char = "÷"c
    Public Const MahngebührRvg2013Kennung As Char = "ø"c
    Public Const MbGebührRvg2013Kennung As Char = "ù"c
    Public Const VbGebührRvg2013Kennung As Char = "ú"c
    Public Const MahngebührBragoKennung As Char = "é"c
    Public Const MbGebührBragoKennung As Char = "ê"c
    Public Const VbGebührBragoKennung As Char = "ë"c
    Public Const RaGebührBragoKennung As Char = "ï"c
    Public Const MahngebührRvg2021Kennung As Char = "å"c
    Public Const MbGebührRvg2021Kennung As Char = "æ"c
    Public Const VbGebührRvg2021Kennung As Char = "ç"c
    Public Const RaGebührRvg2021Kennung As Char = "è"c

    Public Const STR_KombZVAuftragEvtlEVGebührVon As String = " komb. ZV-Auftrag evtl. EV-Gebühr von "

    ''' <summary>
    ''' Latin-1 maps each byte 0–255 to the char with the same code, so a string decoded with it
    ''' carries the raw bytes unchanged.
    ''' </summary>
    Private ReadOnly _defaultEncoding As Encoding = Encoding.GetEncoding("iso-8859-1")
    Private ReadOnly _oemEncoding As Encoding = Encoding.GetEncoding(858)

    Public ReadOnly EuroDatum As New Date(2002, 1, 1)
    Public ReadOnly RamDmEndeDatum As New DateTime(2002, 12, 31)

    ''' <summary>
    ''' Example: LaufendeNummer 123, Jahrgang 2024, Unteraktennummer 0 gives "123/24z";
    ''' Unteraktennummer 2 gives "123/24-2z". The year always has two digits, so 2005 gives "05".
    ''' </summary>
    Public Function GetPattern(ByVal zvAktennummer As ZvAktennummer) As String
        Return String.Format("{0}/{1:00}{2}z",
                             zvAktennummer.LaufendeNummer,
                             zvAktennummer.Jahrgang Mod 100,
                             If(zvAktennummer.Unteraktennummer = 0, String.Empty, "-" & zvAktennummer.Unteraktennummer.ToString))
    End Function

    Public Sub PrepareRecordForWriting(ByVal record As String())
        ' A record of Nothing is ignored here, but PrepareRecordForReading requires a non-Nothing
        ' record.
        If Not IsNothing(record) Then
            Select Case record.Length
                Case 2, 5 'Pattern und Zahlungsmittel, bzw. Unteraktennummer, 'Pattern und Adressdatendefinition, bzw. Unteraktennummer, Anhänge aktuelles Stammdatenlayout ohne EFGH-Pfadinfo 
                    PrepareRecordForWriting(record, New Integer() {record.Length - 1}) ' SaveLaufendeNummer,Zahlungsmittel in Oem (entsprechende Codepage) umwandeln
                Case 7 ' Name 1 und Name 2 - Forderung 
                    PrepareRecordForWriting(record, New Integer() {4, 6}) 'Name 1 und Name 2, wie sie in Windows gespeichert sind in Oem (entsprechende Codepage) umwandeln
                Case MasterdataLength 'EFGH-Pfadinfo, Ginstigkeitsbestimmung, Saveart, Vollmachtsdatum, Sicherungsdatum in OEM
                    PrepareRecordForWriting(record, New Integer() {3, 7, 8, 9, 10}) 'EFGH-Pfadinfo, Ginstigkeitsbestimmung, Saveart, Vollmachtsdatum, Sicherungsdatum in OEM (entsprechende Codepage) umwandeln
                ' Records of any other length are left completely unchanged, including no blank
                ' filling.
                Case Else
                    'Nichts tun
            End Select
        End If
    End Sub

    Public Sub PrepareRecordForReading(ByVal record As String())
        ' record must not be Nothing.
        Select Case record.Length
            Case 2, 5 'Pattern und Zahlungsmittel, bzw. Unteraktennummer, 'Pattern und Adressdatendefinition, bzw. Unteraktennummer, Anhänge aktuelles Stammdatenlayout ohne EFGH-Pfadinfo 
                PrepareRecordForReading(record, New Integer() {record.Length - 1}) ' Zahlungsmittel in Oem (entsprechende Codepage) umwandeln
            Case 7 ' Name 1 und Name 2 - Forderung
                PrepareRecordForReading(record, New Integer() {4, 6}) 'Name 1 und Name 2, wie sie in Windows gespeichert sind in Oem (entsprechende Codepage) umwandeln
            Case MasterdataLength 'EFGH-Pfadinfo, Ginstigkeitsbestimmung, Saveart, Vollmachtsdatum, Sicherungsdatum in OEM
                PrepareRecordForReading(record, New Integer() {3, 7, 8, 9, 10}) 'EFGH-Pfadinfo, Ginstigkeitsbestimmung, Saveart, Vollmachtsdatum, Sicherungsdatum in OEM (entsprechende Codepage) umwandeln
            Case Else
                'Nichts tun
        End Select
    End Sub

    Private Sub PrepareRecordForWriting(ByRef record As String(), ByVal indices As Integer())
        ' This runs over every field, not just the converted ones. Null or empty becomes one
        ' space, so no field is written empty and no later call meets Nothing. Only one trailing
        ' CrLf is removed.
        For i As Integer = 0 To record.Length - 1
            If String.IsNullOrEmpty(record(i)) Then
                record(i) = " "
            End If
            If record(i).EndsWith(vbCrLf) Then
                record(i) = record(i).Remove(record(i).Length - 2)
            End If
        Next
        For Each index In indices
            ' Windows text is encoded as code page 858 and each OEM byte is kept as one Latin-1
            ' char, so writing the string as Latin-1 puts the OEM bytes into the file. Chars
            ' missing from 858 become "?".
            Dim unicodeByteArray As Byte() = Encoding.Unicode.GetBytes(record(index))
            Dim defaultByteArray As Byte() = Encoding.Convert(Encoding.Unicode, _oemEncoding, unicodeByteArray)

            record(index) = New String(_defaultEncoding.GetChars(defaultByteArray))
        Next
    End Sub


    Private Sub PrepareRecordForReading(ByVal record As String(), ByVal indices As Integer())
        For Each index In indices
            ' This reverses the write step: Latin-1 recovers the raw file bytes, which are then
            ' decoded as 858. For example, byte 0x81 read as U+0081 becomes "ü". Chars above
            ' U+00FF turn into "?".
            Dim unicodeByteArray As Byte() = Encoding.Unicode.GetBytes(record(index))
            Dim oemByteArray As Byte() = Encoding.Convert(Encoding.Unicode, _defaultEncoding, unicodeByteArray)
            record(index) = New String(_oemEncoding.GetChars(oemByteArray))
        Next
    End Sub
End Module
End Namespace
