' Finds sub-file numbers whose two-digit year lies in a given range and that belong to a main
' file, works out the number each should have, and lists the documents filed under the old number.
' GetWrongAssignedAktennummern picks the candidate file numbers from those that have documents.
' GetWrongAssignedDMSDocuments maps each candidate to a new number built from its main file and
' its position among that main file's sub-files. It then queries each old number through the
' shared DocList and pairs every recent document with the new number. Nothing is written back; the
' caller only receives the pairs.
Imports galvolin.bu.dms.Data
Imports galvolin.stm
Imports galvolin.stm.clsAktenroutinen

Public Class FixMDB_UAkte_Jahrgang
    ''' <summary>
    ''' Shared by all instances of the class; it is cleared before each query so that documents of
    ''' one file number do not carry over into the next.
    ''' </summary>
    Private Shared DocList As DMSDocumentList = New DMSDocumentList

    Public Class WrongAssignedDocuments
        Public Property DMSDocumentFields As DMSDocumentFields
        Public Property NewAktennummer As Aktennummer
    End Class

    Private Function GetWrongAssignedAktennummern() As IEnumerable(Of Aktennummer)
        Dim docs = DocList.DataSource.GetAktenWithDocuments()
        Dim result As List(Of Aktennummer) = New List(Of Aktennummer)
        For Each doc As Aktennummer In docs
            'die jahrgänge 2020-... enden nicht mit Punkt, wenn das auch ausgewertet werden soll, werden sie auch durch die 
            'Bedingung ungueltig wenn die Hauptakte ein "/" enthält.
            If doc.clsAkte IsNot Nothing AndAlso
                Not String.IsNullOrEmpty(doc.clsAkte.sHauptAkteZurUnterakte) Then

                ' Keeps two-digit years 20 to 69 only: jahrgang2 = 21 is collected, while 19 or 70
                ' is not.
                If doc.jahrgang2 > 19 AndAlso doc.jahrgang2 < 70 Then
                    result.Add(doc)
                End If
            End If

        Next

        Return result
    End Function


    Public Function GetWrongAssignedDMSDocuments() As IEnumerable(Of WrongAssignedDocuments)
        Dim result As List(Of WrongAssignedDocuments) = New List(Of WrongAssignedDocuments)
        Dim wronguakten = GetWrongAssignedAktennummern()
        'geordnete Liste von Aktennr und neuer AktenrNr (sie werden gruppiert)
        Dim wronguaktenToNewAktenliste As Dictionary(Of Aktennummer, Aktennummer) = New Dictionary(Of Aktennummer, Aktennummer)

        Dim aknb As New clsAktenroutinen
        For Each wrongUakte In wronguakten
            ' A number that is already mapped is not looked up again, so the main file is read
            ' once per distinct candidate.
            If Not wronguaktenToNewAktenliste.ContainsKey(wrongUakte) Then
                Dim hueberkakte = aknb.getakte_net(wrongUakte.clsAkte.sHauptAkteZurUnterakte,
                                                  raEnumlleseart.eLeseGesamt_F, False)
                'neu durchzählen
                Dim iNeueLaufendeNr As Integer = 0
                For j As Integer = 0 To hueberkakte.colUnterAkteAlteStruktur.Count - 1
                    ' Mod 100 cuts the stored year to two digits, so 2021 becomes 21 and can be
                    ' compared with jahrgang2.
                    Dim unterAktenJahrgang As Integer = hueberkakte.colUnterAkteAlteStruktur.Item(j).lAktenJahrgang Mod 100
                    If (wrongUakte.jahrgang2 = unterAktenJahrgang) AndAlso wrongUakte.Nummer = hueberkakte.colUnterAkteAlteStruktur.Item(j).llaufendenummer Then
                        ' The new running number is the 1-based position in the main file's
                        ' sub-file list: a match at index 2 gives 3, and the new number becomes
                        ' the main file number followed by "-3".
                        iNeueLaufendeNr = j + 1
                        Exit For
                    End If
                Next
                ' If no sub-file matches both year and running number, the value stays 0 and no
                ' mapping is stored for this candidate.
                If iNeueLaufendeNr > 0 Then
                    Dim sAktenNrNEU As String = wrongUakte.clsAkte.sHauptAkteZurUnterakte & "-" &
                                              iNeueLaufendeNr.ToString
                    wronguaktenToNewAktenliste.Add(wrongUakte, New Aktennummer(sAktenNrNEU))
                End If
            End If
        Next

        'jetzt alle Dokumente selektieren die darin liegen und neu zuweisen
        Dim dateOfMDBFull As DateTime = New DateTime(2017, 8, 29)
        For Each wrongUakte In wronguakten
            DocList.Clear()
            DocList.QueryDocuments(wrongUakte)
            For Each doc In DocList
                'nach der MDBFull...
                If doc.EinfuegeDatum >= dateOfMDBFull Then
                    Dim wrongAsigned As WrongAssignedDocuments = New WrongAssignedDocuments()
                    wrongAsigned.DMSDocumentFields = doc
                    wrongAsigned.NewAktennummer = wronguaktenToNewAktenliste(wrongUakte)
                    result.Add(wrongAsigned)
                End If
            Next
        Next

        Return result
    End Function


End Class
