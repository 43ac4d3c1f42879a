Namespace ui
    ''' <summary>The rich text box of crtlRTFext (load, save, format, search).</summary>
    Public Class RichTextBoxPrintCtrl
        Inherits RichTextBox
    End Class
End Namespace
