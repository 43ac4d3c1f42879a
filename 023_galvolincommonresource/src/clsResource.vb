Option Strict On

''' <summary>
''' Ressourcen aus einer Assembly verarbeiten
''' </summary>
Public Class clsResource
    ''' <summary>
    ''' die infomarionsdatenbank erzeugen
    ''' </summary>
    ''' <param name="DatabaseFile">file im Dateisystem</param>
    Public Shared Function CreateMDB(ByVal DatabaseFile As String) As Boolean
        ' Stays False unless every step below completes, because the empty Catch turns any failure
        ' into a plain False.
        CreateMDB = False
        ' 4096-byte chunks, so a 10,000-byte template takes reads of 4096, 4096 and 1808 bytes.
        Dim byteBuffer(4095) As Byte

        Try

            'datenbank ausgeben

            Dim infile As System.IO.Stream = System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("galvolin.common.resource.vorlage.mdb")
            ' FileMode.Create replaces an existing file at this path.
            Dim outfile As IO.FileStream = New IO.FileStream(DatabaseFile, IO.FileMode.Create, IO.FileAccess.Write)
            'In den Buffer lesen; es darf nicht mehr gelesen werden als 
            'der Puffer vorsieht, daher ohne Filestream.Length funktioniert 
            'die erste Bedingung 
            Dim nRead As Integer = infile.Read(byteBuffer, 0, byteBuffer.Length)
            'Solange Daten zu lesen sind und nicht mehr gelesen wurde als 
            'der Puffer vorsieht 
            Do While (nRead > 0)
                'In die Datei schreiben 
                outfile.Write(byteBuffer, 0, nRead)
                'Nächste Bytes holen 
                nRead = infile.Read(byteBuffer, 0, byteBuffer.Length)
            Loop
            'Dateien schließen und Puffer freigeben 
            If Not (infile Is Nothing) Then
                infile.Close()
                infile.Dispose()
            End If
            If Not (outfile Is Nothing) Then
                outfile.Close()
                outfile.Dispose()
            End If
            If byteBuffer.Length <> 0 Then
                ReDim byteBuffer(0)
            End If

            ' Set only after both streams are closed, so True means the file was fully written.
            CreateMDB = True

        Catch

        End Try

    End Function
End Class
