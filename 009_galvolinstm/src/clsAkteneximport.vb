' Exports case files (clsAkte) to XML files and imports them back under a new case number. Export
' either loads the case by number or takes a given object, then serializes it with XmlSerializer
' to UTF-16 in a file named after the number. Import deserializes a file, assigns the target
' number, calls trenneAkte with it and stores the case through clsAktenroutinen.PutAkte with the
' new-case flags set. The older pair reports errors by message box, while AkteImportieren reports
' them only to the trace and also maps resubmission reasons and clerks before storing.
Imports galvolin.talrevik
Imports galvolin.common.xptrace
Imports galvolin.common.contracts

''' <summary>
''' Marked Serializable; the trace object created in the constructor is kept per instance.
''' </summary>
<Serializable()> _
Public Class clsAkteneximport
    Private _XPTrace As XPTrace = Nothing

    ''' <summary>
    ''' Loads the full case with RaAlleDatenLesen before writing. Without bMitNotiz the case note is
    ''' blanked in that loaded copy only, so it is absent from the file.
    ''' </summary>
    Public Function aktenExportieren(sAktennummer As String, sPfad As String, bMitNotiz As Boolean) As Boolean
        Dim ISerialize As IO.FileStream
        Dim XMLTextWriter As Xml.XmlTextWriter
        Dim XMLSerializer As Xml.Serialization.XmlSerializer
        Dim cAkte As New clsAkte

        Try
            Dim cAkten As New clsAktenroutinen

            cAkte = cAkten.getakte_net(sAktennummer, clsAktenroutinen.raEnumlleseart.RaAlleDatenLesen, True)
            If Not bMitNotiz Then cAkte.sAktenNotiz = ""
            ' "/" becomes "_" and "-" becomes "U", so "123/16-2" is written as "123_16U2.xml".
            ' FileMode.Create overwrites an existing file of that name.
            ISerialize = New IO.FileStream(FileIO.FileSystem.CombinePath(sPfad, sAktennummer.Replace("/", "_").Replace("-", "U") & ".xml"), IO.FileMode.Create)
            ' Encoding.Unicode writes UTF-16, which the importers read back through
            ' XmlSerializer's own encoding detection.
            XMLTextWriter = New Xml.XmlTextWriter(ISerialize, System.Text.Encoding.Unicode)
            XMLSerializer = New Xml.Serialization.XmlSerializer(cAkte.GetType)
            XMLSerializer.Serialize(XMLTextWriter, cAkte)
            XMLTextWriter.Close()
            ISerialize.Close()
            cAkte = Nothing
            Return True
        Catch ex As Exception
            MsgBox(ex.ToString(), MsgBoxStyle.Information, "Akten exportieren SQL")
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Same file naming and format as the other overload, but serializes the given object as is,
    ''' without loading it or removing the note.
    ''' </summary>
    Public Function aktenExportieren(cAkte As clsAkte, sPfad As String) As Boolean
        Dim ISerialize As IO.FileStream
        Dim XMLTextWriter As Xml.XmlTextWriter
        Dim XMLSerializer As Xml.Serialization.XmlSerializer
        Try
            ISerialize = New IO.FileStream(FileIO.FileSystem.CombinePath(sPfad, cAkte.sAktennummer.Replace("/", "_").Replace("-", "U") & ".xml"), IO.FileMode.Create)
            XMLTextWriter = New Xml.XmlTextWriter(ISerialize, System.Text.Encoding.Unicode)
            XMLSerializer = New Xml.Serialization.XmlSerializer(cAkte.GetType)
            XMLSerializer.Serialize(XMLTextWriter, cAkte)
            XMLTextWriter.Close()
            ISerialize.Close()
            Return True
        Catch ex As Exception
            MsgBox(ex.ToString(), MsgBoxStyle.Information, "Akten exportieren SQL")
        End Try
        Return False
    End Function

    ''' <summary>
    ''' sNeueAktennummer is only read here and replaces the number stored in the file, so the same
    ''' export can be imported under any number.
    ''' </summary>
    Public Function aktenImportieren(sDatei As String, ByRef sNeueAktennummer As String) As Boolean
        Dim ISerialize As IO.FileStream
        Dim XMLSerializer As Xml.Serialization.XmlSerializer
        Dim cAkte As New clsAkte

        Try
            Dim cAkten As New clsAktenroutinen
            ISerialize = New IO.FileStream(sDatei, IO.FileMode.Open)
            Try
                XMLSerializer = New Xml.Serialization.XmlSerializer(cAkte.GetType)
                ' Deserialize returns Object; the assignment relies on implicit conversion to
                ' clsAkte. The Finally closes the stream whether or not reading succeeded.
                cAkte = XMLSerializer.Deserialize(ISerialize)
            Catch ex3 As Exception
                MsgBox(ex3.Message)
            Finally
                ISerialize.Close()
            End Try
            ' Both flags are set before PutAkte so the case is accepted and stored as a new case.
            cAkten.AktenDLL_PutAkteZulassen = True
            cAkten.AktenDLL_PutAkteNeueAkte = True
            cAkte.sAktennummer = sNeueAktennummer
            trenneAkte(sNeueAktennummer, 0, cAkte.lAktenJahrgang, 0, False, True)
            cAkten.PutAkte(sNeueAktennummer, cAkte)
            Return True
        Catch ex2 As Exception
            MsgBox(ex2.Message, MsgBoxStyle.Information, "Akten importieren SQL")
        End Try
        Return False
    End Function


    Public Sub New()
        MyBase.New()
        _XPTrace = New XPTrace("stm.clsAkteneximport", XPtraceAssemblyDebug.modulestm)
    End Sub

    ''' <summary>
    ''' Returns False on any failure, reporting it only through the trace when debugging is on; no
    ''' message box is shown, so it suits unattended use.
    ''' </summary>
    Public Function AkteImportieren(ByVal FileName As String, ByVal ReSubMissionEditor As String, ByVal CaseFileNr As String) As Boolean
        Dim result As Boolean = False
        Dim Akte As New clsAkte
        If _XPTrace.RADebugFlag Then _XPTrace.Monitor("AkteImportieren", "In", CaseFileNr, ReSubMissionEditor)

        Try

            ' Read-only access with FileShare.ReadWrite lets the file be opened while another
            ' process still has it open for writing.
            Using xmlFileStream1 As New IO.FileStream(FileName, IO.FileMode.Open, System.IO.FileAccess.Read, IO.FileShare.ReadWrite)

                Dim xmlSerializer As New System.Xml.Serialization.XmlSerializer(Akte.GetType)
                Akte = xmlSerializer.Deserialize(xmlFileStream1)
            End Using
            Akte.sAktennummer = CaseFileNr
            trenneAkte(CaseFileNr, 0, Akte.lAktenJahrgang, 0, False, True)
            'Anlegen der Wiedervorlagen Subs
            Dim Aktenroutinen As New clsAktenroutinen() With {.AktenDLL_PutAkteZulassen = True, .AktenDLL_PutAkteNeueAkte = True}

            Dim Sachbearbeiterliste As New galvolin.stm.Sachbearbeiter.colSachbearbeiter()
            ' The reason text of each resubmission is passed to SchreibeWVGrund, and the number it
            ' returns replaces the stored reason id, so ids from the exporting system are not
            ' reused.
            For Each singleWV As clsWiedervorlagen In Akte.colWiedervorlagen
                With Aktenroutinen
                    singleWV.lWiedervorlageGrund = .SchreibeWVGrund(0, singleWV.sWiedervorlageGrundAlsText)
                End With
                ' A clerk name not found among resubmission clerks (Exists returns Nothing) is
                ' replaced by ReSubMissionEditor, so each imported resubmission ends up with a
                ' clerk known here.
                If Sachbearbeiterliste.Exists(singleWV.sWiedervorlageSB, Sachbearbeiter.colSachbearbeiter.enumSachbearbeiterArt.WiedervorlagenSB) Is Nothing Then

                    singleWV.sWiedervorlageSB = ReSubMissionEditor
                End If
            Next

            Aktenroutinen.PutAkte(CaseFileNr, Akte)

            result = True
        Catch ex As Exception
            If _XPTrace.RADebugFlag Then _XPTrace.Monitor("AkteImportieren", "Err", ex.Message)
        End Try
        If _XPTrace.RADebugFlag Then _XPTrace.Monitor("AkteImportieren", "Out", result.ToString())
        Return result
    End Function

End Class
