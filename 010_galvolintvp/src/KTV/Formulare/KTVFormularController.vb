' Lists the form files of one kind found in the FORMULAR folder under the pool path of the current
' runtime workplace. GetFormulare maps the requested kind to a file extension.
' GetFormulareWithExtension then scans the folder for that extension and builds one KTVFormular
' per file, reading each description from the file through KTVHelper.
Imports galvolin.common.ramain
Imports System.IO

Namespace KTV.Formulare

    Public Class KTVFormularController

        Public Shared Function GetFormulare(ByVal formularType As EnumFormularType) As KTVFormulare

            Dim formulare As KTVFormulare

            Select Case formularType
                Case EnumFormularType.Ablageprotokoll
                    formulare = GetAblageprotokollFormulare()
                Case EnumFormularType.Aktenschilder
                    formulare = GetAktenschilderFormulare()
                Case Else
                    ' Only Ablageprotokoll and Aktenschilder are handled; any other kind throws
                    ' NotImplementedException.
                    Throw New NotImplementedException()
            End Select

            Return formulare

        End Function

        Private Shared Function GetAblageprotokollFormulare() As KTVFormulare
            Return GetFormulareWithExtension("apr")
        End Function

        Private Shared Function GetAktenschilderFormulare() As KTVFormulare
            ' The search pattern becomes "*._at".
            Return GetFormulareWithExtension("_at")
        End Function

        Private Shared Function GetFormulareWithExtension(ByVal [extension] As String) As KTVFormulare

            'Path FormularÖrdner
            Dim formulare As New KTVFormulare
            ' If this folder does not exist, Directory.GetFiles throws DirectoryNotFoundException.
            Dim PathPoolFormular As String = Path.Combine(RARuntime.Instance.RAPlatz.sPoolPath, "FORMULAR")

            'Auflistung aller Formulare die mit extension enden
            Dim fileNames As String() = System.IO.Directory.GetFiles(PathPoolFormular, "*." & [extension])

            'Befüllen der KTVFormulare Arrayliste
            For Each fileName As String In fileNames
                ' Only the bare file name is stored in the entry; the full path is used just to
                ' read the description.
                Dim name As String = System.IO.Path.GetFileName(fileName)
                'Bezeichnung aus Filename lesen
                Dim bezeichnung As String = KTV.KTVHelper.GetBemFromKTVFile(fileName)
                ' A '1' (character code 49) as the fourth character of the file name marks a
                ' read-only form, as in "abc1.apr". A name shorter than four characters makes
                ' Chars(3) throw.
                If Microsoft.VisualBasic.Asc(Path.GetFileName(fileName).Chars(3)) = 49 Then
                    'Namenszusatz für ReadOnly Formulare
                    bezeichnung &= " (RO)"
                End If
                'Formular eintragen
                formulare.Add(New KTVFormular(name, bezeichnung))
            Next

            ' A folder with no matching files yields an empty list, not Nothing.
            Return formulare
        End Function

    End Class
End Namespace
