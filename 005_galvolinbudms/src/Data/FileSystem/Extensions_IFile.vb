' Extension methods on IFile that read and write text in the ANSI code page of the application's
' current culture, plus a copy that returns its destination. Both text methods build the same
' encoding, so text written by one reads back through the other under the same culture.
Imports System
Imports System.IO
Imports System.Text

Namespace Data.FileSystem
    Public Module Extensions_IFile
        <System.Runtime.CompilerServices.Extension()> _
        Public Sub WritePlainAnsiText(f As IFile, file As String, text As String)
            Dim encoding As System.Text.Encoding

            ' Characters the code page can't encode are written as "*", and bytes it can't decode
            ' come back as "*", so neither direction throws on unmappable text.
            encoding = System.Text.Encoding.GetEncoding(My.Application.Culture.TextInfo.ANSICodePage,
                                                        New System.Text.EncoderReplacementFallback("*"),
                                                        New System.Text.DecoderReplacementFallback("*"))

            f.WriteAllText(file, text, encoding)
        End Sub

        <System.Runtime.CompilerServices.Extension()> _
        Public Function ReadPlainAnsiText(f As IFile, file As String) As String
            Dim encoding As System.Text.Encoding

            encoding = System.Text.Encoding.GetEncoding(My.Application.Culture.TextInfo.ANSICodePage,
                                                        New System.Text.EncoderReplacementFallback("*"),
                                                        New System.Text.DecoderReplacementFallback("*"))

            Return f.ReadAllText(file, encoding)
        End Function

        <System.Runtime.CompilerServices.Extension()> _
        Public Function Copy(f As IFile, sourceFileName As String, destFileName As String) As String
            f.Copy(sourceFileName, destFileName, False)
            ' Returning the destination lets a caller use the copied path inline.
            Return destFileName
        End Function
    End Module
End Namespace
