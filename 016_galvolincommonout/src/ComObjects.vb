''' <summary>CreateObject of the program (galvolin.common.ramain.ComObjects): found before Microsoft.VisualBasic's in this namespace.</summary>
Friend Module ComObjects
    Friend Function CreateObject(ProgId As String, Optional ServerName As String = "") As Object
        Return galvolin.common.ramain.ComObjects.CreateObject(ProgId, ServerName)
    End Function
End Module
