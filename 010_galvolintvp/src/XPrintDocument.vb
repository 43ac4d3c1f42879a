''' <summary>
''' Print document component of the print dialog frmDruck3, with a Tag like the suite's controls.
''' </summary>
Public Class XPrintDocument
    Inherits System.Drawing.Printing.PrintDocument
    Public Property Tag As Object
End Class
