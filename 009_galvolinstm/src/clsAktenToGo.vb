' Exports every case of one year as a zipped XML file into a per-case folder under the pool's
' go\akten path, reporting progress through events. It walks running numbers from 1 up to the
' year's highest number and loads each case with all its data, skipping numbers that yield no
' case. Each case is serialized to XML in the temp path, zipped into its export folder, and the
' temporary XML is deleted. Starteprogress announces the count, Progress fires periodically and
' Beendeprogress fires at the end.
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports galvolin.common.contracts
Imports galvolin.common.ramain
Imports galvolin.common.razip

Public Class clsAktenToGO

    Public Event Progress(value As Integer)
    Public Event Starteprogress(Info As String, MaxValue As Integer)
    Public Event Beendeprogress()

    Public Function ErstelleXMLFuerJahrgang(Jahrgang As Integer) As Boolean
        Dim b As Boolean

        Dim strExport As String = RARuntime.Instance.RAPlatz.sPoolPath & "\go\akten\" & Jahrgang.ToString & "\"
        Dim AktenUtils As clsAktenroutinen = New clsAktenroutinen
        Dim AnzahlAktenKurz As Int32 = AktenUtils.AktenDLL_LieferLetzteAktenNr(Jahrgang)
        RaiseEvent Starteprogress("Aktenjahrgang: " & Jahrgang.ToString(), AnzahlAktenKurz)

        For AktenKurzAktueller As Integer = 1 To AnzahlAktenKurz Step 1

            ' The short number is the running number, a slash and the part of the year returned by
            ' RaSubstring.
            Dim strAktennummerKurz As String = AktenKurzAktueller.ToString & "/" & RaSubstring(Jahrgang.ToString(), 2, 2)
            Dim MomentaneAkte As clsAkte = AktenUtils.getakte_net(
             strAktennummerKurz, clsAktenroutinen.raEnumlleseart.RaAlleDatenLesen, False)

            If Not MomentaneAkte Is Nothing AndAlso MomentaneAkte.sAktennummer.Length > 0 Then

                Directory.CreateDirectory(strExport & AktenKurzAktueller.ToString)
                ' The file name adds the clerk and a two-digit department, plus the marker when
                ' present, all separated by ~. The slash becomes _, so a short number 7/23 with
                ' clerk AB and department 3 becomes 7_23~AB~03.
                strAktennummerKurz = strAktennummerKurz.Replace("/", "_") & "~" &
                 MomentaneAkte.sAktensachbearbeiter & "~" & MomentaneAkte.lReferat.ToString("00")
                If MomentaneAkte.sAktenkennzeichen.Length > 0 Then strAktennummerKurz = strAktennummerKurz & "~" &
                 MomentaneAkte.sAktenkennzeichen

                ' Progress fires at numbers 1, 33, 65 and so on, and only for numbers that
                ' produced a case.
                If AktenKurzAktueller Mod 32 = 1 Then RaiseEvent Progress(AktenKurzAktueller)

                Dim xmlDatei As String = RARuntime.Instance.RATempPath & "Akte " & strAktennummerKurz & ".xml"
                Dim zipDatei As String = strExport & AktenKurzAktueller.ToString & "\Akte " & strAktennummerKurz &
                 ".xml"
                Using s As Stream = New FileStream(xmlDatei, FileMode.Create)
                    Dim writer As XmlWriter = New XmlTextWriter(s, Text.Encoding.Unicode)
                    Dim ser As New XmlSerializer(MomentaneAkte.GetType())
                    ser.Serialize(writer, MomentaneAkte)
                End Using

                Dim zip As New RAZip
                Dim alldateien As New List(Of String)
                alldateien.Add(xmlDatei)
                ' The zip name is the export path with .xml replaced by .zip. Failures while
                ' deleting the temporary XML are ignored, so the loop continues.
                zip.Zip(alldateien, zipDatei.Replace(".xml", ".zip"), RARuntime.Instance.RADat(199))
                Try
                    File.Delete(xmlDatei)
                Catch ex As Exception

                End Try
            End If

        Next
        RaiseEvent Beendeprogress()
        Return b
    End Function
End Class
