''' <summary>
''' Text helpers of the dialogs.
''' </summary>
Friend Module StringExtensions

    Private Const DIALOG_STYLE As String = "<style type=""text/css"">body{font-family:Verdana,Arial,sans-serif;font-size:12px;margin:4px;}a{color:#0063b1;}</style>"

    ''' <summary>
    ''' Puts the dialogs' style sheet into the head of an HTML text; plain text is made a page first.
    ''' </summary>
    Friend Function applyStyle(text As String) As String
        If Not text.TrimStart().StartsWith("<html", StringComparison.OrdinalIgnoreCase) Then
            text = "<html><body>" & text & "</body></html>"
        End If
        Dim head = text.IndexOf("<head>", StringComparison.OrdinalIgnoreCase)
        If head >= 0 Then Return text.Insert(head + "<head>".Length, DIALOG_STYLE)
        Dim html = text.IndexOf(">", text.IndexOf("<html", StringComparison.OrdinalIgnoreCase))
        Return text.Insert(html + 1, "<head>" & DIALOG_STYLE & "</head>")
    End Function

End Module
