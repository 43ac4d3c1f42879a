Imports System.IO

Namespace KTV
  Friend Class KTVHelper

    ''' <summary>
    ''' Liest den Wert der Zeile "Bem=" aus einer Briefkopfdatei
    ''' </summary>
    ''' <param name="filename">path/file</param>
    ''' <returns>Value</returns>
    Public Shared Function GetBemFromKTVFile(ByVal filename As String) As String
      ' Returns empty when no line contains "Bem=".
      Dim Bem As String = String.Empty
      Using sr As StreamReader = New StreamReader(filename, System.Text.Encoding.GetEncoding(28591)) 'ISO Encoding Western European
        Dim line As String = sr.ReadLine()
        Do While (Not line Is Nothing)
          If (line.Contains("Bem=")) Then
            ' Only the first matching line is used. Text before "Bem=" is kept, e.g. "Bem=Kanzlei"
            ' gives "Kanzlei".
            Bem = line.Replace("Bem=", String.Empty)
            Exit Do
          End If
          line = sr.ReadLine()
        Loop
      End Using
      Return Bem
    End Function
  End Class
End Namespace
