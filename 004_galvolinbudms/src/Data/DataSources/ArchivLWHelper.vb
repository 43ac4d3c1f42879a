Imports galvolin.common.ramain

Namespace Data.DataSources
    ''' <summary>
    ''' Helper-Klasse um Archiv-LW-Stuktur in Dateien zu akzeptieren.
    ''' </summary>
    Friend Class ArchivLWHelper
        Public Const C_ARC_FILENAME_PREFIX = "#arc#"
        ''' <summary>
        ''' Case-insensitive and anchored only at the end, e.g. d1\12345.tif or d1\12345.tif.v#2
        ''' match.
        ''' </summary>
        Private Const REGEX_DD_FNAME = "(?i)((d[0-9]{0,3}\\\d[0-9]*(\.[a-z]{1,5}|\.[a-z]{1,5}\.v#[0-9]{1,10})))$"
        Private Shared _ddRegX As New System.Text.RegularExpressions.Regex(REGEX_DD_FNAME)

        ''' <summary>
        ''' Datei ist eine Archiv-LW-Datei genau dann, wenn sie den archivorientierten Namen trägt.
        ''' </summary>
        Public Shared Function istAusgelagerteDatei(sFile As String) As Boolean
            If String.IsNullOrEmpty(sFile) Then
                Return False
            End If

            ' Only the file name part is checked, ignoring case, so a prefix in a directory name
            ' does not count. Null or empty gives False.
            Return (System.IO.Path.GetFileName(sFile).RANoNothing().ToLower.StartsWith(C_ARC_FILENAME_PREFIX))
        End Function

        ''' <summary>
        ''' Datei-Umbenennung in die Archiv-LW-Struktur:
        ''' d1\d12345.tif  --> d1\#arc#d12345.tif
        ''' </summary>
        Public Shared Function renameFileToArchivLW(sFile As String) As String
            ' Names that already have the prefix are returned as they are, so it is never doubled.
            If String.IsNullOrEmpty(sFile) OrElse istAusgelagerteDatei(sFile) Then
                Return sFile
            End If

            Dim sName = System.IO.Path.GetFileName(sFile).RANoNothing()
            Return System.IO.Path.GetDirectoryName(sFile).CombinePath(C_ARC_FILENAME_PREFIX + sName)
        End Function

        ''' <summary>
        ''' #arc#1234_pos.tif --> 1234_pos.tif
        ''' </summary>
        Public Shared Function renameFileFromArchivLW(sFile As String) As String
            ' Removes every occurrence of the prefix, including any in directory names.
            Return sFile.RANoNothing.Replace(C_ARC_FILENAME_PREFIX, "")
        End Function

        ''' <summary>
        ''' ermittelt den DD-Dateinamen und schaut, ob dieser im Archiv liegt
        ''' </summary>
        Public Shared Function isDDFileInArchiv(sFile As String, DMSArcPath As String) As Boolean
            sFile = renameFileFromArchivLW(sFile.RANoNothing).ToLower

            If IsPathAbsolute(sFile) Then
                sFile.Replace(RARuntime.Instance.RAAddBackSlash(DMSArcPath), String.Empty)
            End If

            Return _ddRegX.IsMatch(sFile)
        End Function

        ''' <summary>
        ''' ermittelte das Datum um die Datei ins Archiv-LW-Structure abzulegen
        ''' </summary>
        Public Shared Function getReasonableStoringDate(doc As DMSDocumentFields, fParts As DMSDocumentDataSourceBase.tFileParts) As Date
            Dim dat As Date
            Dim sDD = fParts.DD
            Dim sMM = fParts.MM
            Dim sYY = fParts.YY

            'doc.Filename muss Vorrang gegenüber dem Dokumentdatum haben!
            If String.IsNullOrEmpty(sDD) Then
                sDD = doc.Dokumentdatum.Day.ToString
            End If

            'doc.Filename muss Vorrang gegenüber dem Dokumentdatum haben!
            If String.IsNullOrEmpty(sMM) Then
                sMM = doc.Dokumentdatum.Month.ToString
            End If

            'doc.Filename muss Vorrang gegenüber dem Dokumentdatum haben!
            If String.IsNullOrEmpty(sYY) Then
                sYY = doc.Dokumentdatum.Year.ToString
            End If

            ' Each part falls back to the document date on its own. If the assembled text does not
            ' parse in the current culture, e.g. day 31 of month 4, the whole document date is
            ' used.
            If Date.TryParse(String.Format("{0:00}.{1:00}.{2}", sDD, sMM, sYY), dat) = False Then
                dat = doc.Dokumentdatum
            End If

            Return dat
        End Function

        ''' <summary>
        ''' Checken, ob Datei in Archiv-LW geliefert wurde.
        ''' </summary>
        Public Shared Function isDocInArchivLW(doc As DMSDocumentFields) As Boolean
            ' The dummy source always counts as delivered to the archive drive.
            If (CShort(doc.Quelle) = CAktenChangeInfo.__shDummyQuelle__) Then
                Return True
            End If

            Dim bRet = False
            If doc.IsQuelleDDOrText Then
                bRet = istAusgelagerteDatei(doc.DateinameDruck)
            Else
                bRet = istAusgelagerteDatei(doc.Dateiname)
                ' For other sources the main file must carry the prefix, and so must the print
                ' file if one is named.
                If bRet AndAlso Not String.IsNullOrEmpty(doc.DateinameDruck) Then
                    bRet = istAusgelagerteDatei(doc.DateinameDruck)
                End If
            End If

            Return bRet
        End Function
    End Class

End Namespace
